' Keeps per-estimate user state (profile, encrypted stored password, selected tab, task and
' article) in one binary file, EstimateSettings.dat, under the user path. The constructor loads
' the whole dictionary and picks the entry for this estimate, exposed through hu. Save_settings
' prunes old entries, adds the current form state and rewrites the file. Entries are keyed by the
' lower-cased full path, plus a second key path|ProfileID when a profile is set.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports Quick_Devis.NET
Imports LorsaTro.Common
Imports MelneRia.Utility


Namespace Quick_Devis.NET
Friend Class UserSettings

    ''' <summary>
    ''' One saved state per estimate; Init gives empty strings and the current time.
    ''' </summary>
    <Serializable>
    Public Structure Settings
        Dim FileName As String
        Dim ProfileID As String
        Dim Password As String
        Dim TabID As String
        Dim LastDate As Date
        Dim TaskIndex As String
        Dim ArticleName As String

        Public Sub Init()
            FileName = ""
            ProfileID = ""
            Password = ""
            TabID = ""
            LastDate = Date.Now
            TaskIndex = ""
            ArticleName = ""
        End Sub

    End Structure

    'Only the types of the settings file may be read back
    Private NotInheritable Class SettingsBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Accepts only the settings dictionary, Settings, its key/value pair, arrays of those
        ''' pairs, and string equality comparers from the core library; any other type throws, which
        ''' aborts Deserialize.
        ''' </summary>
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            Dim FoundType As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If FoundType IsNot Nothing Then
                If FoundType Is GetType(Dictionary(Of String, Settings)) OrElse FoundType Is GetType(Settings) OrElse FoundType Is GetType(KeyValuePair(Of String, Settings)) OrElse FoundType Is GetType(KeyValuePair(Of String, Settings)()) Then Return FoundType
                If FoundType.Assembly Is GetType(String).Assembly AndAlso GetType(IEqualityComparer(Of String)).IsAssignableFrom(FoundType) Then Return FoundType
            End If
            Throw New SerializationException("Unexpected type in settings file: " & typeName)
        End Function
    End Class


    Private _UserSettings As Settings
    Public ReadOnly Property hu As Settings
        Get
            Return _UserSettings
        End Get
    End Property

    ''' <summary>
    ''' Whole contents of the settings file, loaded by the constructor and rewritten in full by
    ''' Save_settings.
    ''' </summary>
    Public AllSettings As New Dictionary(Of String, Settings)

    Public Sub Save_settings(frmestimate As frmEstimate)
        Dim path As String
        Dim FileOnDisk As String
        Dim fs As FileStream
        Dim binaryFormatter As BinaryFormatter
        Dim oSettings As Settings
        Dim DatesToDelete As List(Of String)


        path = frmestimate.MyAPI.GetUserPath
        FileOnDisk = frmestimate.MatchingEstimate.FullPathOnDisk.ToLower
        ' FileMode.Create empties the existing file before anything is written.
        fs = New FileStream(path & "EstimateSettings.dat", FileMode.Create)

        binaryFormatter = New BinaryFormatter()
        Try

            'First remove all old settings
            DatesToDelete = New List(Of String)
            ' Keys are collected first and removed afterwards, because a Dictionary cannot change
            ' while it is enumerated; an entry saved 100 days ago is older than now minus 90 days
            ' and is dropped.
            For Each MySetting In AllSettings
                If MySetting.Value.LastDate < Date.Now.Subtract(TimeSpan.FromDays(90)) Then
                    DatesToDelete.Add(MySetting.Key)
                End If
            Next
            For Each LasSetting As String In DatesToDelete
                AllSettings.Remove(LasSetting)
            Next

            'Fill the struct with current settings
            oSettings = Nothing
            ' Assigning Nothing just above reset every field to its default.
            oSettings.FileName = FileOnDisk
            oSettings.LastDate = Date.Now
            oSettings.ProfileID = frmestimate.clUserProfile.ProfileID
            oSettings.Password = Crypto.EncryptData(frmestimate.clUserProfile.StoreThisPassword)
            oSettings.TabID = CType(frmestimate.TabControl1.SelectedTab.Tag, String)
            oSettings.TaskIndex = ""
            oSettings.ArticleName = ""
            ' TaskIndex keeps at most the first 24 characters of the node tag, and ArticleName is
            ' only saved while the tab tagged "D" is selected.
            If Not frmestimate.TreeView1.SelectedNode Is Nothing Then oSettings.TaskIndex = Left(CType(frmestimate.TreeView1.SelectedNode.Tag, String), 24)
            If oSettings.TabID = "D" Then
                If Not frmestimate.TreeView3.SelectedNode Is Nothing Then oSettings.ArticleName = CType(frmestimate.TreeView3.SelectedNode.Tag, String)
            End If

            ' The plain path key holds the latest save for the file under any profile; the
            ' constructor finds profile entries by scanning values, not by the composite key.
            If AllSettings.ContainsKey(FileOnDisk) Then
                AllSettings(FileOnDisk) = oSettings
            Else
                AllSettings.Add(FileOnDisk, oSettings)
            End If
            If oSettings.ProfileID <> "" Then
                If AllSettings.ContainsKey(FileOnDisk & "|" & oSettings.ProfileID) Then
                    AllSettings(FileOnDisk & "|" & oSettings.ProfileID) = oSettings
                Else
                    AllSettings.Add(FileOnDisk & "|" & oSettings.ProfileID, oSettings)
                End If
            End If
            binaryFormatter.Serialize(fs, AllSettings)
        Finally
            fs.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Without a file, hu keeps the Init defaults. With a ProfileId, the first value whose FileName
    ''' and ProfileID both match is taken, otherwise a fresh entry carrying both; without one, the
    ''' plain path entry is used if present.
    ''' </summary>
    Public Sub New(estimate As QDAPI.Estimate, Optional ProfileId As String = "")
        Dim path As String
        Dim FileOnDisk As String
        Dim fs As FileStream
        Dim binaryFormatter As BinaryFormatter
        Dim NewSett As Boolean

        path = estimate.MyAPI.GetUserPath
        FileOnDisk = estimate.FullPathOnDisk.ToLower
        _UserSettings.Init()
        fs = Nothing
        Try
            If File.Exists(path & "EstimateSettings.dat") Then
                fs = New FileStream(path & "EstimateSettings.dat", FileMode.Open)
                binaryFormatter = New BinaryFormatter()
                binaryFormatter.Binder = New SettingsBinder()
                AllSettings = binaryFormatter.Deserialize(fs)

                If ProfileId <> "" Then
                    'find settings for this particular combination
                    NewSett = False
                    For Each sett In AllSettings.Values
                        If sett.FileName = FileOnDisk AndAlso sett.ProfileID = ProfileId Then
                            _UserSettings = sett
                            NewSett = True
                            Exit For
                        End If
                    Next
                    If Not NewSett Then
                        _UserSettings.Init()
                        _UserSettings.FileName = FileOnDisk
                        _UserSettings.ProfileID = ProfileId
                    End If
                Else
                    If AllSettings.ContainsKey(FileOnDisk) Then
                        _UserSettings = AllSettings(FileOnDisk)
                    End If
                End If

            End If
        Catch ex2 As Exception
            ' Any read failure, including a type refused by SettingsBinder, deletes the file so
            ' the next load starts from an empty dictionary, then reports the error.
            If Not fs Is Nothing Then fs.Close()
            File.Delete(path & "EstimateSettings.dat")
            MyError(ex2, True)
        Finally
            If Not fs Is Nothing Then fs.Close()
        End Try

    End Sub

End Class
End Namespace
