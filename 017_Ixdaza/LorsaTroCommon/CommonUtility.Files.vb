Imports Microsoft.Win32

''' <summary>
''' Files, folders and temporary files.
''' Temporary files live in a sub-folder (QDVTempFiles, QDVTempFilesMain, ...) of either the
''' system temporary folder or the alternate temporary folder of the program, and their names
''' start with a prefix (QDVtemp_, ...) so that CleanUpQdvTempFiles can find them again.
''' </summary>
Partial Public NotInheritable Class CommonUtility

#Region "Temporary folders and files"

    ''' <summary>
    ''' The program's own temporary folder, under the local application data of the user. It is
    ''' used instead of the system temporary folder for files that must survive a cleaning of the
    ''' latter (extracted embedded files, the offline list of domain groups, ...). Created if needed.
    ''' </summary>
    Public Shared Function GetAlternateTempPath() As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "QDV", "Temp")
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>
    ''' A sub-folder of the alternate temporary folder, created if needed, without a trailing
    ''' separator.
    ''' </summary>
    Public Shared Function AlternateTempPathWithSubDir(subDirectory As String) As String
        Dim folder As String = Path.Combine(GetAlternateTempPath(), If(subDirectory, ""))
        Directory.CreateDirectory(folder)
        Return folder.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)
    End Function

    Private Shared Function TempRoot(getAlternateTemp As Boolean) As String
        If getAlternateTemp Then Return GetAlternateTempPath()
        Return Path.GetTempPath()
    End Function

    ''' <summary>
    ''' A new, unused file name: [temp folder]\subDirectory\filePrefix + unique part + extension.
    ''' The extension may be given with or without its dot. The folder is created, the file is not.
    ''' </summary>
    Public Shared Function GetQdvTempFileName(extension As String, subDirectory As String, filePrefix As String, Optional getAlternateTemp As Boolean = False) As String
        Dim folder As String = Path.Combine(TempRoot(getAlternateTemp), If(subDirectory, ""))
        Directory.CreateDirectory(folder)
        Dim ext As String = If(extension, "").Trim().TrimStart("."c)
        Dim fileName As String
        Do
            fileName = Path.Combine(folder, If(filePrefix, "") & Guid.NewGuid().ToString("N") & If(ext = "", "", "." & ext))
        Loop While File.Exists(fileName)
        Return fileName
    End Function

    ''' <summary>
    ''' Same as GetQdvTempFileName.
    ''' </summary>
    Public Shared Function GetIxdazaTempFileName(extension As String, subDirectory As String, filePrefix As String, Optional getAlternateTemp As Boolean = False) As String
        Return GetQdvTempFileName(extension, subDirectory, filePrefix, getAlternateTemp)
    End Function

    ''' <summary>
    ''' Deletes the temporary files matching searchPattern (for example "QDVtemp_*") in the
    ''' sub-folder of both temporary folders, when they are at least olderThanHours old (0: all of
    ''' them). Files still in use are skipped.
    ''' </summary>
    Public Shared Sub CleanUpQdvTempFiles(searchPattern As String, subDirectory As String, olderThanHours As Integer)
        For Each root As String In New String() {Path.GetTempPath(), GetAlternateTempPath()}
            Dim folder As String = Path.Combine(root, If(subDirectory, ""))
            If Not Directory.Exists(folder) Then Continue For
            For Each fileName As String In Directory.GetFiles(folder, searchPattern)
                Try
                    If olderThanHours <= 0 OrElse File.GetLastWriteTime(fileName) < DateTime.Now.AddHours(-olderThanHours) Then
                        File.Delete(fileName)
                    End If
                Catch
                End Try
            Next
        Next
    End Sub

    ''' <summary>
    ''' Copies the file to a new temporary file with the same extension and returns its name, so
    ''' that the original can stay untouched (and unlocked) while the copy is used.
    ''' </summary>
    Public Shared Function GetTempFileCopy(fileName As String) As String
        Dim copyName As String = GetQdvTempFileName(Path.GetExtension(fileName), "QDVTempFiles", "QDVtemp_", False)
        File.Copy(fileName, copyName, True)
        Return copyName
    End Function

#End Region

#Region "Files and folders"

    ''' <summary>
    ''' Deletes the files of the folder matching searchPattern. Files that cannot be deleted are
    ''' left. Sub-folders are not touched.
    ''' </summary>
    Public Shared Sub CleanDirectory(searchPattern As String, directoryPath As String)
        If Not Directory.Exists(directoryPath) Then Exit Sub
        For Each fileName As String In Directory.GetFiles(directoryPath, searchPattern)
            Try
                File.SetAttributes(fileName, FileAttributes.Normal)
                File.Delete(fileName)
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Deletes the files matching searchPattern in the folder and in all its sub-folders, then the
    ''' sub-folders left empty, and the folder itself unless keepRootDirectory is set. Returns False
    ''' when something could not be deleted; the reasons are gathered in errorMessage.
    ''' </summary>
    Public Shared Function DeleteNonEmptyDirectory(directoryPath As String, keepRootDirectory As Boolean, searchPattern As String, ByRef errorMessage As String) As Boolean
        errorMessage = ""
        If Not Directory.Exists(directoryPath) Then Return True
        Dim messages As New List(Of String)
        DeleteDirectoryContent(directoryPath, If(String.IsNullOrEmpty(searchPattern), "*.*", searchPattern), messages)
        If Not keepRootDirectory Then
            Try
                If Directory.GetFileSystemEntries(directoryPath).Length = 0 Then Directory.Delete(directoryPath)
            Catch ex As Exception
                messages.Add(ex.Message)
            End Try
        End If
        errorMessage = String.Join(Environment.NewLine, messages)
        Return messages.Count = 0
    End Function

    Private Shared Sub DeleteDirectoryContent(directoryPath As String, searchPattern As String, messages As List(Of String))
        For Each subDirectory As String In Directory.GetDirectories(directoryPath)
            DeleteDirectoryContent(subDirectory, searchPattern, messages)
            Try
                If Directory.GetFileSystemEntries(subDirectory).Length = 0 Then Directory.Delete(subDirectory)
            Catch ex As Exception
                messages.Add(ex.Message)
            End Try
        Next
        For Each fileName As String In Directory.GetFiles(directoryPath, searchPattern)
            Try
                File.SetAttributes(fileName, FileAttributes.Normal)
                File.Delete(fileName)
            Catch ex As Exception
                messages.Add(ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Copies source over destination when destination is missing or older. A missing source
    ''' does nothing.
    ''' </summary>
    Public Shared Sub CopyNewerFile(sourceFileName As String, destinationFileName As String)
        If Not File.Exists(sourceFileName) Then Exit Sub
        If File.Exists(destinationFileName) AndAlso File.GetLastWriteTimeUtc(destinationFileName) >= File.GetLastWriteTimeUtc(sourceFileName) Then Exit Sub
        Dim folder As String = Path.GetDirectoryName(destinationFileName)
        If folder <> "" Then Directory.CreateDirectory(folder)
        File.Copy(sourceFileName, destinationFileName, True)
    End Sub

    ''' <summary>
    ''' Renames the file. newName is either a file name (the file stays in its folder) or a full
    ''' path. An existing file of that name is replaced.
    ''' </summary>
    Public Shared Sub RenameFile(fullFileName As String, newName As String)
        Dim target As String = newName
        If Path.GetDirectoryName(newName) = "" Then target = Path.Combine(Path.GetDirectoryName(fullFileName), newName)
        If IsSamePath(fullFileName, target) Then Exit Sub
        If File.Exists(target) Then File.Delete(target)
        File.Move(fullFileName, target)
    End Sub

    ''' <summary>
    ''' True when both texts name the same file or folder: compared as full paths, ignoring case
    ''' and trailing separators.
    ''' </summary>
    Public Shared Function IsSamePath(path1 As String, path2 As String) As Boolean
        If String.IsNullOrEmpty(path1) OrElse String.IsNullOrEmpty(path2) Then Return String.IsNullOrEmpty(path1) AndAlso String.IsNullOrEmpty(path2)
        Return String.Equals(NormalizePath(path1), NormalizePath(path2), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function NormalizePath(fileName As String) As String
        Dim result As String = fileName.Trim()
        Try
            result = Path.GetFullPath(result)
        Catch
        End Try
        Return result.Replace("/"c, "\"c).TrimEnd("\"c)
    End Function

    Public Shared Function GetFileBytes(fileName As String) As Byte()
        Return File.ReadAllBytes(fileName)
    End Function

    ''' <summary>
    ''' Deletes the file if it exists. A failure is ignored unless throwException is set.
    ''' </summary>
    Public Shared Sub SafeDeleteFile(fileName As String, Optional throwException As Boolean = False)
        Try
            If Not String.IsNullOrEmpty(fileName) AndAlso File.Exists(fileName) Then
                File.SetAttributes(fileName, FileAttributes.Normal)
                File.Delete(fileName)
            End If
        Catch
            If throwException Then Throw
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the user-dependent parts of a path written once for all users: %USERNAME%,
    ''' %USERDOMAIN%, %MYDOCUMENTS%, %DESKTOP%, %APPDATA%, %LOCALAPPDATA%, %TEMP% and any other
    ''' environment variable.
    ''' </summary>
    Public Shared Function AdaptPathWithUserNameAndOtherStuff(pathToAdapt As String) As String
        If String.IsNullOrEmpty(pathToAdapt) OrElse Not pathToAdapt.Contains("%") Then Return pathToAdapt
        Dim result As String = pathToAdapt
        Dim values As New Dictionary(Of String, String) From {
            {"%USERNAME%", Environment.UserName},
            {"%USERDOMAIN%", Environment.UserDomainName},
            {"%MYDOCUMENTS%", Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)},
            {"%DESKTOP%", Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)},
            {"%APPDATA%", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)},
            {"%LOCALAPPDATA%", Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)},
            {"%TEMP%", Path.GetTempPath().TrimEnd(Path.DirectorySeparatorChar)}}
        For Each item In values
            result = Microsoft.VisualBasic.Strings.Replace(result, item.Key, item.Value, 1, -1, CompareMethod.Text)
        Next
        Return Environment.ExpandEnvironmentVariables(result)
    End Function

    ''' <summary>
    ''' The TruePlanning program as registered in the Windows "App Paths", or "" when it is not
    ''' installed.
    ''' </summary>
    Public Shared Function GetPathToTruePlanning() As String
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\TruePlanning.exe", False)
                If key IsNot Nothing Then
                    Dim value As String = TryCast(key.GetValue(""), String)
                    If Not String.IsNullOrEmpty(value) AndAlso File.Exists(value.Trim(""""c)) Then Return value.Trim(""""c)
                End If
            End Using
        Catch
        End Try
        Return ""
    End Function

#End Region

End Class
