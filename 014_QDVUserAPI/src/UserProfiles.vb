' Presents the estimate's user profiles through the API. UserProfiles reads the profile table over
' the estimate's database connection on first use of Profiles or on Refresh, and builds a
' UserProfile from each row. Lookups by ID are answered from that list. The active profile is
' cached after its first lookup and dropped by Refresh, while the default profile is looked up
' again on every access.
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.Profiles

Friend Class UserProfile
    Implements IUserProfile

    Private _ID As String
    Public Property ID As String Implements IUserProfile.ID
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property
    
    Private _FullName As String
    Public Property FullName As String Implements IUserProfile.FullName
        Get
            Return _FullName
        End Get
        Set(ByVal value As String)
            _FullName = value
        End Set
    End Property
    
    Private _NTGroup As String
    Public Property NTGroup As String Implements IUserProfile.NTGroup
        Get
            Return _NTGroup
        End Get
        Set(ByVal value As String)
            _NTGroup = value
        End Set
    End Property

    ''' <summary>
    ''' Private so outside code must supply all three values; FromInternalFormat still uses it
    ''' through an object initializer.
    ''' </summary>
    Private Sub New()
    End Sub

    Friend Sub New(ByVal profileId As String, ByVal profileFullName As String, ByVal profileNtGroup As String)
        ID = profileId
        FullName = profileFullName
        NTGroup = profileNtGroup
    End Sub

    Friend Shared Function FromInternalFormat(ByVal internalProfile As QDAPI.UserProfile) As UserProfile
        ' Copies ID, full name and group from the internal profile into a new object that is not
        ' linked to the list held by UserProfiles.
        Dim result As New UserProfile With {._ID = internalProfile.ProfileID, ._FullName = internalProfile.FullName,
                                          ._NTGroup = internalProfile.NTGroup}
        Return result
    End Function

End Class

Friend Class UserProfiles
    Implements IUserProfiles

    Protected ReadOnly underlyingEstimate As QDAPI.Estimate
    Private _Estimate As IEstimate
    Public ReadOnly Property Estimate As Ixdaza.UserApi.IEstimate Implements Ixdaza.UserApi.Profiles.IUserProfiles.Estimate
        Get
            Return _Estimate
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until the first load. Afterwards the same list object is cleared and refilled,
    ''' so the sequence returned by Profiles reflects later refreshes.
    ''' </summary>
    Private _Profiles As IList(Of UserProfile) = Nothing
    Public ReadOnly Property Profiles As System.Collections.Generic.IEnumerable(Of IUserProfile) Implements IUserProfiles.Profiles
        Get
            If _Profiles Is Nothing Then
                RetrieveProfiles()
            End If
            Return _Profiles
        End Get
    End Property

    Private _ActiveProfile As IUserProfile = Nothing
    Public ReadOnly Property ActiveProfile As IUserProfile Implements IUserProfiles.ActiveProfile
        Get
            If _ActiveProfile Is Nothing Then
                ' Only the ID is taken from the estimate. The object returned is the matching
                ' entry of Profiles, or Nothing if none matches, and a Nothing result is looked up
                ' again on the next access.
                Dim profileID As String = underlyingEstimate.UserProfile.ProfileID
                _ActiveProfile = GetProfileByID(profileID)
            End If
            Return _ActiveProfile
        End Get
    End Property

    Public ReadOnly Property DefaultProfile As Ixdaza.UserApi.Profiles.IUserProfile Implements Ixdaza.UserApi.Profiles.IUserProfiles.DefaultProfile
        Get
            Dim defaultProfileID As String = underlyingEstimate.DefaultProfileID
            ' A null or empty default ID yields Nothing without loading profiles.
            If String.IsNullOrEmpty(defaultProfileID) Then
                Return Nothing
            Else
                Return GetProfileByID(defaultProfileID)
            End If
        End Get
    End Property

    Friend Sub New(ByVal underlyingEstimate As QDAPI.Estimate, apiEstimate As IEstimate)
        MyBase.New
        Me.underlyingEstimate = underlyingEstimate
        _Estimate = apiEstimate
    End Sub

    Public Function GetProfileByID(profileID As String) As IUserProfile Implements IUserProfiles.GetProfileByID
        ' Reads Profiles, so the first call triggers loading; with duplicate IDs, the first in
        ' list order wins.
        Return Profiles.FirstOrDefault(Function(profile) profile.ID = profileID)
    End Function
    
    Private Sub RetrieveProfiles()
        Dim tmpID As String
        Dim tmpFullName As String
        Dim tmpPwd As String
        Dim tmpNTGroup As String

        ' Existing objects are kept aside so a reload updates them in place by ID instead of
        ' replacing them; profiles no longer in the table drop out.
        Dim additionalProfiles As List(Of UserProfile) = If(_Profiles Is Nothing, New List(Of UserProfile), _Profiles.ToList())
        Dim loadedProfiles As New List(Of UserProfile)
        tmpID = ""
        tmpFullName = ""
        tmpPwd = ""
        tmpNTGroup = ""

        'let's get user info
        Using cmd As Data.Common.DbCommand = _
            underlyingEstimate.ConMgr.CreateCommand("Select * from UserProfileNames order by ProfileID")
            ' The query orders rows by ProfileID, and that order is kept in the resulting list.
            Using da As Data.Common.DbDataAdapter = underlyingEstimate.ConMgr.CreateDataAdapter(cmd)
                Dim dt As New Data.DataTable
                da.Fill(dt)
                For i As Integer = 0 To dt.Rows.Count - 1
                    Dim dr As Data.DataRow = dt.Rows(i)
                    tmpID = dr.Item("ProfileId").ToString
                    tmpFullName = dr.Item("FullName").ToString
                    tmpPwd = LorsaTro.Common.Crypto.DecryptData(dr.Item("Password").ToString)
                    tmpNTGroup = dr.Item("NTGroup").ToString

                    Dim profToAdd As UserProfile = additionalProfiles.FirstOrDefault(Function(prof) prof.ID = tmpID)
                    If profToAdd IsNot Nothing Then
                        profToAdd.ID = tmpID
                        profToAdd.FullName = tmpFullName
                        profToAdd.NTGroup = tmpNTGroup
                    Else
                        profToAdd = New UserProfile(tmpID, tmpFullName, tmpNTGroup)
                    End If
                    loadedProfiles.Add(profToAdd)
                Next
            End Using
        End Using

        If _Profiles Is Nothing Then
            _Profiles = New List(Of UserProfile)
        End If
        ' The list is rebuilt only after all rows were read, so a failing query leaves the
        ' previous contents in place.
        _Profiles.Clear()
        For Each loadedProfile As UserProfile In loadedProfiles
            _Profiles.Add(loadedProfile)
        Next
    End Sub

    Public Sub Refresh() Implements Ixdaza.UserApi.Profiles.IUserProfiles.Refresh
        RetrieveProfiles()
        ' The active profile is cleared after the reload, so its next access resolves against the
        ' new list.
        _ActiveProfile = Nothing
    End Sub
    
End Class
