' Keeps an ordered list of report profile file names, either recent or preferred according to the
' file name given, held in the main settings. The constructor copies the matching settings list
' and, only when it is empty, reads a legacy binary file from the user path instead. Each change
' trims the list to 25, writes it back to settings and deletes that legacy file, so later loads
' come from settings alone.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports MelneRia

Namespace Quick_Devis.NET
'Class used to stock recently used Report profiles
Class clRecentProfiles
    Private _ProfileFiles As New List(Of String)
    Private FileNameDat As String
    Private MyAPI As QDAPI.Common

    Sub SaveRecentProfiles()
        Dim sPath As String = MyAPI.GetUserPath
        ' Any other file name updates neither settings list but still deletes its legacy file.
        If FileNameDat = "RecentReportProfiles.dat" Then
            MyAPI.MainSettings.RecentReportProfiles = New List(Of String)(_ProfileFiles)
        ElseIf FileNameDat = "PreferReportProfiles.dat" Then
            MyAPI.MainSettings.PreferentialReportProfiles = New List(Of String)(_ProfileFiles)
        End If
        'Moved from Main Form This is there because when populating the list of profiles 
        'It won't work if the user is allowed to rename the file from windows explorer if they are still stocked in the RecentReportProfiles.dat file
        If File.Exists(sPath & FileNameDat) Then
            File.Delete(sPath & FileNameDat)
        End If
    End Sub
    Public ReadOnly Property ProfileFiles As List(Of String)
        Get
            ' Callers get a copy, so editing it does not change the stored list.
            Return New List(Of String)(_ProfileFiles)
        End Get
    End Property
    Public Sub New(MyAPI As QDAPI.Common, FileName As String)
        Me.MyAPI = MyAPI
        FileNameDat = FileName

        Dim sPath As String = MyAPI.GetUserPath
        Dim fs As FileStream = Nothing
        If FileNameDat = "RecentReportProfiles.dat" Then
            _ProfileFiles = New List(Of String)(MyAPI.MainSettings.RecentReportProfiles)
        Else
            _ProfileFiles = New List(Of String)(MyAPI.MainSettings.PreferentialReportProfiles)
        End If
        Try
            If _ProfileFiles.Count = 0 Then
                If File.Exists(sPath & FileNameDat) Then
                    fs = New FileStream(sPath & FileNameDat,
                             FileMode.Open)
                    Dim formatter As New BinaryFormatter
                    formatter.Binder = New ProfileListBinder()
                    _ProfileFiles = CType(formatter.Deserialize(fs), List(Of String))
                End If
            End If
        Catch ex As Exception
            ' On any failure the legacy file is closed, deleted and the error reported; the list
            ' keeps the empty copy taken from settings.
            If fs IsNot Nothing Then fs.Close()
            File.Delete(sPath & FileNameDat)
            MyError(ex, True)
        Finally
            If fs IsNot Nothing Then fs.Close()
        End Try
    End Sub
    Sub ProfileUsed(FileName As String)
        ' Moves the name to the front and drops entries beyond 25. Example: a full list of 25 plus
        ' a new name reaches 26 and loses the entry at index 25, while a name already present only
        ' moves.
        If _ProfileFiles.Contains(FileName) Then _ProfileFiles.Remove(FileName)
        _ProfileFiles.Insert(0, FileName)
        Do While _ProfileFiles.Count > 25
            _ProfileFiles.RemoveAt(25)
        Loop
        SaveRecentProfiles()
    End Sub
    Sub ProfileDelete(FileName As String)
        If _ProfileFiles.Contains(FileName) Then _ProfileFiles.Remove(FileName)
        ' This trim only has an effect when the list was loaded with more than 25 entries.
        Do While _ProfileFiles.Count > 25
            _ProfileFiles.RemoveAt(25)
        Loop
        SaveRecentProfiles()
    End Sub
    Sub ProfileErase()
        _ProfileFiles.Clear()
        SaveRecentProfiles()
    End Sub
    Public Function SelectProfile(MyAPI As QDAPI.Common) As String
        ' The form receives the internal list itself rather than a copy; cancelling returns an
        ' empty string.
        Dim MyForm = New frmReportProfiles(MyAPI, _ProfileFiles, FileNameDat)
        If MyForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return MyForm.FileName
        Else
            Return ""
        End If
    End Function

    'Only a list of strings may be read back from the old profile file
    Private Class ProfileListBinder
        Inherits SerializationBinder
        Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
            ' With throwOnError set to False an unknown type comes back as Nothing, matches none
            ' of the three allowed types and falls through to the exception.
            Dim FoundType As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If FoundType Is GetType(List(Of String)) OrElse FoundType Is GetType(String) OrElse FoundType Is GetType(String()) Then
                Return FoundType
            End If
            Throw New SerializationException("Unexpected type in the profile list file.")
        End Function
    End Class
End Class
End Namespace
