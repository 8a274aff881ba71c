Imports System.DirectoryServices.AccountManagement
Imports System.Security.Principal

''' <summary>
''' Users and groups of the Windows domain, reached with the DomainSettings given.
''' When the domain cannot be reached (no domain, wrong settings, or no directory library on this
''' system) the members that need it throw DomainNotAccessibleException; the groups of the current
''' user can then come from the offline list saved in the cache folder the last time the domain
''' answered.
''' The directory objects are only touched in the private Directory... members, so that the class
''' itself loads on systems without the directory library.
''' </summary>
Public Class ActiveDirectory
    Implements IDisposable

    Private Const OfflineGroupsFilePrefix As String = "NTGroups_"
    Private ReadOnly _cacheFolder As String
    Private ReadOnly _domainEnabled As Boolean
    Private ReadOnly _domainSettings As DomainSettings
    Private _isDomainAccessible As Boolean?

    ''' <summary>
    ''' cacheFolder keeps the offline list of the user's groups ("" keeps none). With domainEnabled
    ''' False the domain is never asked.
    ''' </summary>
    Public Sub New(cacheFolder As String, domainEnabled As Boolean, domainSettings As DomainSettings)
        _cacheFolder = If(cacheFolder, "")
        _domainEnabled = domainEnabled
        _domainSettings = domainSettings
    End Sub

#Region "Current user"

    Public Shared ReadOnly Property CurrentWindowsIdentity As WindowsIdentity
        Get
            Return WindowsIdentity.GetCurrent()
        End Get
    End Property

    ''' <summary>
    ''' DOMAIN\user of the current user.
    ''' </summary>
    Public ReadOnly Property CurrentUserNTName As String
        Get
            Return CurrentWindowsIdentity.Name
        End Get
    End Property

    ''' <summary>
    ''' The SID of the current user; "" on a system whose accounts have no Windows SID.
    ''' </summary>
    Public Function GetCurrentUserSID() As String
        Try
            Dim user As SecurityIdentifier = CurrentWindowsIdentity.User
            Return If(user Is Nothing, "", user.Value)
        Catch ex As NotImplementedException
            Return ""
        End Try
    End Function

#End Region

#Region "Domain"

    Public ReadOnly Property ContextType As ContextType
        Get
            Return CType(If(_domainSettings Is Nothing OrElse _domainSettings.DefaultSettings, 1, _domainSettings.ContextType), ContextType)
        End Get
    End Property

    ''' <summary>
    ''' Whether the domain answers; asked once.
    ''' </summary>
    Public ReadOnly Property IsDomainAccessible As Boolean
        Get
            If Not _isDomainAccessible.HasValue Then
                _isDomainAccessible = _domainEnabled AndAlso CheckIsDomainAccessible(_domainSettings)
            End If
            Return _isDomainAccessible.Value
        End Get
    End Property

    ''' <summary>
    ''' True when a connection to the domain described by domainSettings (Nothing: the domain of the
    ''' current user) can be opened.
    ''' </summary>
    Public Shared Function CheckIsDomainAccessible(domainSettings As DomainSettings) As Boolean
        Try
            Return DirectoryCanConnect(domainSettings)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A new connection to the domain: the domain of the current user for Nothing or default
    ''' settings, else the domain, container and account of the settings (decrypted).
    ''' </summary>
    Public Shared Function GetPrincipalContext(domainSettings As DomainSettings) As PrincipalContext
        If domainSettings Is Nothing OrElse domainSettings.DefaultSettings Then
            Return New PrincipalContext(ContextType.Domain)
        End If
        Dim domainName As String = NullIfEmpty(Crypto.DecryptData(domainSettings.DomainName))
        Dim containerName As String = NullIfEmpty(Crypto.DecryptData(domainSettings.ContainerName))
        Dim userName As String = NullIfEmpty(Crypto.DecryptData(domainSettings.UserName))
        Dim password As String = NullIfEmpty(Crypto.DecryptData(domainSettings.Password))
        Dim optionsText As String = Crypto.DecryptData(domainSettings.ContextOptions)
        Dim options As ContextOptions = ContextOptions.Negotiate
        If Not String.IsNullOrEmpty(optionsText) Then options = CType([Enum].Parse(GetType(ContextOptions), optionsText, True), ContextOptions)
        Return New PrincipalContext(CType(domainSettings.ContextType, ContextType), domainName, containerName, options, userName, password)
    End Function

    Private Shared Function NullIfEmpty(text As String) As String
        Return If(String.IsNullOrEmpty(text), Nothing, text)
    End Function

    Private Shared Function DirectoryCanConnect(domainSettings As DomainSettings) As Boolean
        Using context As PrincipalContext = GetPrincipalContext(domainSettings)
            Return Not String.IsNullOrEmpty(context.ConnectedServer)
        End Using
    End Function

    ''' <summary>
    ''' Runs a directory request with a connection to the domain (passed as Object, so that the
    ''' callers do not depend on the directory library), turning every failure to reach the domain
    ''' into DomainNotAccessibleException.
    ''' </summary>
    Private Function FromDirectory(Of T)(request As Func(Of Object, T)) As T
        If Not IsDomainAccessible Then Throw New DomainNotAccessibleException()
        Try
            Return DirectoryRequest(request)
        Catch ex As DomainNotAccessibleException
            _isDomainAccessible = False
            Throw
        Catch ex As IO.FileNotFoundException
            _isDomainAccessible = False
            Throw New DomainNotAccessibleException(ex)
        Catch ex As TypeLoadException
            _isDomainAccessible = False
            Throw New DomainNotAccessibleException(ex)
        End Try
    End Function

    Private Function DirectoryRequest(Of T)(request As Func(Of Object, T)) As T
        Try
            Using context As PrincipalContext = GetPrincipalContext(_domainSettings)
                Return request(context)
            End Using
        Catch ex As PrincipalServerDownException
            Throw New DomainNotAccessibleException(ex)
        End Try
    End Function

#End Region

#Region "Groups"

    ''' <summary>
    ''' Names of the groups of the current user; throws DomainNotAccessibleException without the
    ''' domain.
    ''' </summary>
    Public Function GetCurrentUserNTGroups() As List(Of String)
        Return GetCurrentUserNTGroups(False)
    End Function

    ''' <summary>
    ''' Names of the groups of the current user. Each answer of the domain is saved as the offline
    ''' list; without the domain the offline list is returned when useOfflineListIfNeeded is set
    ''' (empty when there is none), else DomainNotAccessibleException is thrown.
    ''' </summary>
    Public Function GetCurrentUserNTGroups(useOfflineListIfNeeded As Boolean) As List(Of String)
        Try
            Dim groups As List(Of String) = GetCurrentUserNTGroups2(Nothing).Keys.ToList()
            SaveOfflineGroups(groups)
            Return groups
        Catch ex As DomainNotAccessibleException
            If Not useOfflineListIfNeeded Then Throw
            Return ReadOfflineGroups()
        End Try
    End Function

    ''' <summary>
    ''' Groups of the current user, name to SID, limited to the names in filter when one is given
    ''' (names compared ignoring case).
    ''' </summary>
    Public Function GetCurrentUserNTGroups2(Optional filter As List(Of String) = Nothing) As Dictionary(Of String, String)
        Dim groups As Dictionary(Of String, String) = FromDirectory(Function(context) DirectoryGroupsOfUser(CType(context, PrincipalContext), IdentityType.Sid, GetCurrentUserSID()))
        If filter Is Nothing Then Return groups
        Dim wanted As New HashSet(Of String)(filter, StringComparer.OrdinalIgnoreCase)
        Return groups.Where(Function(item) wanted.Contains(item.Key)).ToDictionary(Function(item) item.Key, Function(item) item.Value, StringComparer.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Names of the groups of the user with that account name.
    ''' </summary>
    Public Function GetUserNTGroups(samAccountName As String) As List(Of String)
        Return FromDirectory(Function(context) DirectoryGroupsOfUser(CType(context, PrincipalContext), IdentityType.SamAccountName, samAccountName)).Keys.ToList()
    End Function

    ''' <summary>
    ''' Names of all the groups of the domain.
    ''' </summary>
    Public Function GetNTGroups() As List(Of String)
        Return FromDirectory(Function(context) DirectoryAllGroups(CType(context, PrincipalContext)))
    End Function

    Public Function GetNTGroup(samAccountName As String) As GroupPrincipal
        Return FromDirectory(Function(context) GroupPrincipal.FindByIdentity(CType(context, PrincipalContext), IdentityType.SamAccountName, samAccountName))
    End Function

    Public Function GetNTGroupFromSID(sid As String) As GroupPrincipal
        Return FromDirectory(Function(context) GroupPrincipal.FindByIdentity(CType(context, PrincipalContext), IdentityType.Sid, sid))
    End Function

    ''' <summary>
    ''' The users of the groups (of their nested groups too when recursive is set), each once.
    ''' </summary>
    Public Function GetNTGroupUsers(groupNames As String(), recursive As Boolean) As List(Of UserPrincipal)
        Return FromDirectory(Function(context) DirectoryGroupUsers(CType(context, PrincipalContext), groupNames, recursive))
    End Function

    Public Function IsUserMemberOfGroup(groupName As String, userPrincipal As UserPrincipal) As Boolean
        If userPrincipal Is Nothing Then Return False
        Return FromDirectory(Function(context) DirectoryIsMember(CType(context, PrincipalContext), groupName, userPrincipal))
    End Function

    ''' <summary>
    ''' True when the user with that account name belongs to one of the groups.
    ''' </summary>
    Public Function IsUserMemberOfNTGroupsByGroupName(samAccountName As String, groupNames As String()) As Boolean
        If groupNames Is Nothing OrElse groupNames.Length = 0 Then Return False
        Dim wanted As New HashSet(Of String)(groupNames, StringComparer.OrdinalIgnoreCase)
        Return GetUserNTGroups(samAccountName).Any(Function(name) wanted.Contains(name))
    End Function

    Private Shared Function DirectoryGroupsOfUser(context As PrincipalContext, identityType As IdentityType, identity As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Using user As UserPrincipal = UserPrincipal.FindByIdentity(context, identityType, identity)
            If user Is Nothing Then Return result
            For Each group As Principal In user.GetAuthorizationGroups()
                If group.SamAccountName IsNot Nothing AndAlso Not result.ContainsKey(group.SamAccountName) Then
                    result.Add(group.SamAccountName, If(group.Sid Is Nothing, "", group.Sid.Value))
                End If
            Next
        End Using
        Return result
    End Function

    Private Shared Function DirectoryAllGroups(context As PrincipalContext) As List(Of String)
        Dim result As New List(Of String)
        Using searcher As New PrincipalSearcher(New GroupPrincipal(context))
            For Each group As Principal In searcher.FindAll()
                If group.SamAccountName IsNot Nothing Then result.Add(group.SamAccountName)
            Next
        End Using
        result.Sort(StringComparer.OrdinalIgnoreCase)
        Return result
    End Function

    Private Shared Function DirectoryGroupUsers(context As PrincipalContext, groupNames As String(), recursive As Boolean) As List(Of UserPrincipal)
        Dim result As New List(Of UserPrincipal)
        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each groupName As String In If(groupNames, New String() {})
            Using group As GroupPrincipal = GroupPrincipal.FindByIdentity(context, IdentityType.SamAccountName, groupName)
                If group Is Nothing Then Continue For
                For Each member As Principal In group.GetMembers(recursive)
                    Dim user As UserPrincipal = TryCast(member, UserPrincipal)
                    If user IsNot Nothing AndAlso user.Sid IsNot Nothing AndAlso seen.Add(user.Sid.Value) Then result.Add(user)
                Next
            End Using
        Next
        Return result
    End Function

    Private Shared Function DirectoryIsMember(context As PrincipalContext, groupName As String, userPrincipal As UserPrincipal) As Boolean
        Using group As GroupPrincipal = GroupPrincipal.FindByIdentity(context, IdentityType.SamAccountName, groupName)
            Return group IsNot Nothing AndAlso userPrincipal.IsMemberOf(group)
        End Using
    End Function

    Private Function OfflineGroupsFileName() As String
        If _cacheFolder = "" Then Return ""
        Return Path.Combine(_cacheFolder, OfflineGroupsFilePrefix & CommonUtility.RemoveInvalidFileNameChars(CurrentUserNTName, "_") & ".dat")
    End Function

    Private Sub SaveOfflineGroups(groups As List(Of String))
        Dim fileName As String = OfflineGroupsFileName()
        If fileName = "" Then Exit Sub
        Try
            Directory.CreateDirectory(_cacheFolder)
            File.WriteAllLines(fileName, groups)
        Catch
        End Try
    End Sub

    Private Function ReadOfflineGroups() As List(Of String)
        Dim fileName As String = OfflineGroupsFileName()
        If fileName = "" OrElse Not File.Exists(fileName) Then Return New List(Of String)
        Return File.ReadAllLines(fileName).Where(Function(line) line.Trim() <> "").ToList()
    End Function

#End Region

#Region "Users and identifiers"

    Public Function GetNTUser(samAccountName As String) As UserPrincipal
        Return FromDirectory(Function(context) UserPrincipal.FindByIdentity(CType(context, PrincipalContext), IdentityType.SamAccountName, samAccountName))
    End Function

    Public Function GetNTUserFromSID(sid As String) As UserPrincipal
        Return FromDirectory(Function(context) UserPrincipal.FindByIdentity(CType(context, PrincipalContext), IdentityType.Sid, sid))
    End Function

    ''' <summary>
    ''' The user known by that name in any form (account name, DOMAIN\account, principal name, SID,
    ''' display name), or Nothing.
    ''' </summary>
    Public Function FindNTUser(name As String) As UserPrincipal
        Return FromDirectory(Function(context) DirectoryFindUser(CType(context, PrincipalContext), name))
    End Function

    Private Shared Function DirectoryFindUser(context As PrincipalContext, name As String) As UserPrincipal
        Dim user As UserPrincipal = UserPrincipal.FindByIdentity(context, name)
        If user IsNot Nothing Then Return user
        Using searcher As New PrincipalSearcher(New UserPrincipal(context) With {.DisplayName = name})
            Return TryCast(searcher.FindOne(), UserPrincipal)
        End Using
    End Function

    ''' <summary>
    ''' SID of a login (ntType 2: a group, else a user), "" when it is unknown.
    ''' </summary>
    Public Function GetSIDFromLogin(login As String, ntType As Integer) As String
        Try
            Return CType(New NTAccount(login).Translate(GetType(SecurityIdentifier)), SecurityIdentifier).Value
        Catch
        End Try
        Try
            If ntType = 2 Then
                Return FromDirectory(Function(context) DirectoryGroupSid(CType(context, PrincipalContext), login))
            End If
            Return FromDirectory(Function(context) DirectoryUserSid(CType(context, PrincipalContext), login))
        Catch ex As DomainNotAccessibleException
            Return ""
        End Try
    End Function

    Private Shared Function DirectoryGroupSid(context As PrincipalContext, login As String) As String
        Using group As GroupPrincipal = GroupPrincipal.FindByIdentity(context, login)
            Return If(group Is Nothing OrElse group.Sid Is Nothing, "", group.Sid.Value)
        End Using
    End Function

    Private Shared Function DirectoryUserSid(context As PrincipalContext, login As String) As String
        Using user As UserPrincipal = UserPrincipal.FindByIdentity(context, login)
            Return If(user Is Nothing OrElse user.Sid Is Nothing, "", user.Sid.Value)
        End Using
    End Function

    ''' <summary>
    ''' DOMAIN\account of a SID, or Nothing when it cannot be translated.
    ''' </summary>
    Public Shared Function GetAccountNameFromSID(sid As String) As String
        Try
            Return CType(New SecurityIdentifier(sid).Translate(GetType(NTAccount)), NTAccount).Value
        Catch
            Return Nothing
        End Try
    End Function

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        _isDomainAccessible = Nothing
    End Sub
End Class
