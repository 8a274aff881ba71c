Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Namespace QDAPI

    Partial Public Class Common

        ' Zip archives (macro packages, compressed estimates, blobs of documents) are written with
        ' SharpZipLib; a password gives a ZipCrypto-protected archive.

        ''' <summary>The results of ExpandFile (0 = done).</summary>
        Public Enum eResult
            OK = 0
            CannotUncompressToLocation = 1
            ArchiveCorrupted = 2
            WrongPassword = 3
            FilePatternNotFound = 4
            Cancelled = 5
        End Enum

#Region "Temporary files"

        ''' <summary>
        ''' A new name of temporary file: prefix, a unique part and the extension, in the temporary
        ''' folder of the program (or, with GetAlternateTemp, the temporary folder of Windows).
        ''' </summary>
        Public Function GetQdvTempFileName(ByVal Extension As String, Optional ByVal FilePrefix As String = "QDVtemp_", Optional ByVal GetAlternateTemp As Boolean = False) As String
            Dim folder As String = If(GetAlternateTemp, Path.GetTempPath(), GeneralTempDirectory)
            Dim ext As String = If(Extension, "").Trim()
            If ext <> "" AndAlso Not ext.StartsWith(".") Then ext = "." & ext
            Return Path.Combine(folder, If(FilePrefix, "") & Guid.NewGuid().ToString("N") & ext)
        End Function

        Public Function GetIxdazaTempFileName(ByVal Extension As String, ByVal FilePrefix As String, ByVal GetAlternateTemp As Boolean) As String
            Return GetQdvTempFileName(Extension, FilePrefix, GetAlternateTemp)
        End Function

        ''' <summary>Removes the temporary files the program left (those still in use stay).</summary>
        Public Sub CleanUpQdvTempFiles()
            For Each folder In {GeneralTempDirectory, Path.GetTempPath()}
                Try
                    For Each f In Directory.GetFiles(folder, "QDVtemp_*")
                        Try
                            File.Delete(f)
                        Catch
                        End Try
                    Next
                Catch
                End Try
            Next
        End Sub

        ''' <summary>The file of the copy buffers of the program (an estimate file in the user folder).</summary>
        Public Function GetBufferFileName() As String
            Return Path.Combine(GetUserPath(), "QDVBuffer.qbf")
        End Function

#End Region

#Region "Zip archives"

        Private Shared Function MatchesPattern(name As String, pattern As String) As Boolean
            If String.IsNullOrEmpty(pattern) OrElse pattern = "*" OrElse pattern = "*.*" Then Return True
            Dim fileName As String = Path.GetFileName(name)
            Return fileName Like pattern OrElse fileName.ToLowerInvariant() Like pattern.ToLowerInvariant()
        End Function

        Private Shared Function IsZipFile(fileName As String) As Boolean
            Try
                Using fs As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Return fs.Length > 4 AndAlso fs.ReadByte() = &H50 AndAlso fs.ReadByte() = &H4B
                End Using
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Extracts files of an archive. With ExtractMultipleFiles, every file matching FilePattern
        ''' goes into the folder Destination (with its path inside the archive); otherwise the first
        ''' matching file is written to the file Destination (a folder name keeps its own name).
        ''' </summary>
        Public Function ExpandFile(ByVal ZipArchive As String, ByVal Destination As String, ByVal FilePattern As String,
                                   Optional ByVal Password As String = "", Optional ByVal ExtractMultipleFiles As Boolean = False,
                                   Optional ByVal NewFileName As String = "", Optional ByRef Message As String = "",
                                   Optional ByVal ShowProgress As Boolean = False, Optional ByVal Progress As Object = Nothing) As eResult
            If Not File.Exists(ZipArchive) Then Message = "File not found: " & ZipArchive : Return eResult.CannotUncompressToLocation
            Try
                Using zf As New ZipFile(ZipArchive)
                    If Not String.IsNullOrEmpty(Password) Then zf.Password = Password
                    Dim found As Boolean = False
                    For Each entry As ZipEntry In zf
                        If Not entry.IsFile OrElse Not MatchesPattern(entry.Name, FilePattern) Then Continue For
                        If entry.IsCrypted AndAlso String.IsNullOrEmpty(Password) Then Message = "The archive is protected by a password." : Return eResult.WrongPassword
                        Dim target As String
                        If ExtractMultipleFiles Then
                            target = Path.Combine(Destination, entry.Name.Replace("/"c, Path.DirectorySeparatorChar))
                        ElseIf Directory.Exists(Destination) OrElse Destination.EndsWith("\") OrElse Destination.EndsWith("/") Then
                            target = Path.Combine(Destination, If(NewFileName <> "", NewFileName, Path.GetFileName(entry.Name)))
                        Else
                            target = Destination
                        End If
                        Dim folder = Path.GetDirectoryName(Path.GetFullPath(target))
                        If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
                        Try
                            Using input = zf.GetInputStream(entry), output As New FileStream(target, FileMode.Create, FileAccess.Write)
                                input.CopyTo(output)
                            End Using
                        Catch ex As ZipException When entry.IsCrypted
                            Message = ex.Message
                            Return eResult.WrongPassword
                        Catch ex As IOException
                            Message = ex.Message
                            Return eResult.CannotUncompressToLocation
                        Catch ex As UnauthorizedAccessException
                            Message = ex.Message
                            Return eResult.CannotUncompressToLocation
                        End Try
                        found = True
                        If Not ExtractMultipleFiles Then Exit For
                    Next
                    If Not found Then Message = "No file " & FilePattern & " in " & ZipArchive : Return eResult.FilePatternNotFound
                End Using
                Return eResult.OK
            Catch ex As ZipException
                Message = ex.Message
                Return eResult.ArchiveCorrupted
            Catch ex As Exception
                Message = ex.Message
                Return eResult.CannotUncompressToLocation
            End Try
        End Function

        ''' <summary>Extracts one file of an archive into a folder. 0 = done.</summary>
        Public Function ExtractFileFromArchive(ByVal ZipArchive As String, ByVal DestinationFolder As String, ByVal FileInArchive As String, Optional ByVal Password As String = "") As Integer
            Dim folder As String = DestinationFolder
            If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            Return CInt(ExpandFile(ZipArchive, Path.Combine(folder, Path.GetFileName(FileInArchive)), FileInArchive, Password))
        End Function

        ''' <summary>The files a name or a pattern ("folder\*.dll", several separated by ";" or "|") gives.</summary>
        Private Shared Function ExpandFileList(files As String) As List(Of String)
            Dim result As New List(Of String)
            For Each part In If(files, "").Split({";"c, "|"c}, StringSplitOptions.RemoveEmptyEntries)
                Dim name = part.Trim()
                If name.Contains("*") OrElse name.Contains("?") Then
                    Dim folder = Path.GetDirectoryName(name)
                    If folder = "" Then folder = "."
                    If Directory.Exists(folder) Then result.AddRange(Directory.GetFiles(folder, Path.GetFileName(name)))
                ElseIf File.Exists(name) Then
                    result.Add(name)
                End If
            Next
            Return result
        End Function

        Private Shared Sub AddEntry(zos As ZipOutputStream, sourceFile As String, entryName As String, password As String)
            Dim entry As New ZipEntry(ZipEntry.CleanName(entryName)) With {.DateTime = File.GetLastWriteTime(sourceFile)}
            zos.PutNextEntry(entry)
            Using fs As New FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                fs.CopyTo(zos)
            End Using
            zos.CloseEntry()
        End Sub

        ''' <summary>
        ''' Packs files (a name, a pattern or a list) into a new archive. RenameInsideZip names the
        ''' entry when a single file is packed. With AppendToArchive the entries of an existing
        ''' archive are kept. Returns 0 when done, 1 when there is no file to pack, 2 on an error.
        ''' </summary>
        Public Function CompressFiles(ByVal FilesToCompress As String, ByVal DestinationZipArchive As String, ByVal RenameInsideZip As String, ByVal Password As String,
                                      ByVal AppendToArchive As Boolean, ByVal IncludeSubFolders As Boolean, Optional ByVal ShowProgress As Boolean = False) As Integer
            Dim files = ExpandFileList(FilesToCompress)
            If files.Count = 0 Then Return 1
            Try
                If AppendToArchive AndAlso File.Exists(DestinationZipArchive) Then
                    For Each f In files
                        Dim r = AddFileToArchive(f, DestinationZipArchive, If(files.Count = 1 AndAlso RenameInsideZip <> "", RenameInsideZip, Path.GetFileName(f)), Password)
                        If r <> 0 Then Return r
                    Next
                    Return 0
                End If
                Dim folder = Path.GetDirectoryName(Path.GetFullPath(DestinationZipArchive))
                If Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
                Dim temporary = DestinationZipArchive & ".tmp"
                Using zos As New ZipOutputStream(File.Create(temporary))
                    zos.SetLevel(6)
                    If Not String.IsNullOrEmpty(Password) Then zos.Password = Password
                    For Each f In files
                        AddEntry(zos, f, If(files.Count = 1 AndAlso Not String.IsNullOrEmpty(RenameInsideZip), RenameInsideZip, Path.GetFileName(f)), Password)
                    Next
                End Using
                If File.Exists(DestinationZipArchive) Then File.Delete(DestinationZipArchive)
                File.Move(temporary, DestinationZipArchive)
                Return 0
            Catch ex As Exception
                WriteToLog("CompressFiles: " & ex.Message)
                Return 2
            End Try
        End Function

        ''' <summary>Adds a file to an archive (created when missing) under a name; an entry of that name is replaced. 0 = done.</summary>
        Public Function AddFileToArchive(ByVal SourceFile As String, ByVal ZipArchive As String, ByVal NameInArchive As String, Optional ByVal Password As String = "") As Integer
            If Not File.Exists(SourceFile) Then Return 1
            If Not File.Exists(ZipArchive) Then Return CompressFiles(SourceFile, ZipArchive, NameInArchive, Password, False, False)
            Try
                Using zf As New ZipFile(ZipArchive)
                    If Not String.IsNullOrEmpty(Password) Then zf.Password = Password
                    zf.BeginUpdate()
                    Dim name = ZipEntry.CleanName(If(String.IsNullOrEmpty(NameInArchive), Path.GetFileName(SourceFile), NameInArchive))
                    Dim existing = zf.GetEntry(name)
                    If existing IsNot Nothing Then zf.Delete(existing)
                    zf.Add(SourceFile, name)
                    zf.CommitUpdate()
                End Using
                Return 0
            Catch ex As Exception
                WriteToLog("AddFileToArchive: " & ex.Message)
                Return 2
            End Try
        End Function

        ''' <summary>Packs all the files of a folder (with its sub-folders) into an archive.</summary>
        Public Sub StretchDirectory(ByVal Folder As String, ByVal ZipArchive As String, Optional ByVal Password As String = "")
            Dim root = Path.GetFullPath(Folder).TrimEnd(Path.DirectorySeparatorChar, "/"c) & Path.DirectorySeparatorChar
            Dim zipFull = Path.GetFullPath(ZipArchive)
            Dim temporary = Path.Combine(Path.GetTempPath(), "QDVtemp_" & Guid.NewGuid().ToString("N") & ".zip")
            Using zos As New ZipOutputStream(File.Create(temporary))
                zos.SetLevel(6)
                If Not String.IsNullOrEmpty(Password) Then zos.Password = Password
                For Each f In Directory.GetFiles(root, "*", SearchOption.AllDirectories)
                    If String.Equals(Path.GetFullPath(f), zipFull, StringComparison.OrdinalIgnoreCase) Then Continue For
                    AddEntry(zos, f, f.Substring(root.Length).Replace(Path.DirectorySeparatorChar, "/"c), Password)
                Next
            End Using
            If File.Exists(ZipArchive) Then File.Delete(ZipArchive)
            File.Move(temporary, ZipArchive)
        End Sub

        ''' <summary>Packs bytes into an archive of one entry named EntryName.</summary>
        Public Function CompressByteArray(ByVal Content As Byte(), ByVal EntryName As String) As Byte()
            If Content Is Nothing Then Return Nothing
            Using ms As New MemoryStream()
                Using zos As New ZipOutputStream(ms)
                    zos.IsStreamOwner = False
                    zos.SetLevel(6)
                    zos.PutNextEntry(New ZipEntry(ZipEntry.CleanName(If(String.IsNullOrEmpty(EntryName), "MyName", EntryName))) With {.DateTime = Date.Now})
                    zos.Write(Content, 0, Content.Length)
                    zos.CloseEntry()
                End Using
                Return ms.ToArray()
            End Using
        End Function

        Private Shared Function IsZipBytes(content As Byte()) As Boolean
            Return content IsNot Nothing AndAlso content.Length > 4 AndAlso content(0) = &H50 AndAlso content(1) = &H4B
        End Function

        ''' <summary>The bytes of the first entry of an archive in memory (bytes that are no archive come back as they are).</summary>
        Public Function InflateByteArray(ByVal Content As Byte()) As Byte()
            If Not IsZipBytes(Content) Then Return Content
            Using zf As New ZipFile(New MemoryStream(Content))
                For Each entry As ZipEntry In zf
                    If Not entry.IsFile Then Continue For
                    Using input = zf.GetInputStream(entry), output As New MemoryStream()
                        input.CopyTo(output)
                        Return output.ToArray()
                    End Using
                Next
            End Using
            Return New Byte() {}
        End Function

        ''' <summary>The name of the first entry of an archive in memory ("" when it is none).</summary>
        Public Function GetFileNameFromZippedByteArray(ByVal Content As Byte()) As String
            If Not IsZipBytes(Content) Then Return ""
            Try
                Using zf As New ZipFile(New MemoryStream(Content))
                    For Each entry As ZipEntry In zf
                        If entry.IsFile Then Return Path.GetFileName(entry.Name)
                    Next
                End Using
            Catch
            End Try
            Return ""
        End Function

        ''' <summary>Renames the (first) entry of an archive in memory; the bytes of the archive are replaced.</summary>
        Public Sub WriteFileNameInBlob(ByRef Content As Byte(), ByVal FileName As String)
            If Not IsZipBytes(Content) OrElse String.IsNullOrEmpty(FileName) Then Return
            Content = CompressByteArray(InflateByteArray(Content), Path.GetFileName(FileName))
        End Sub

#End Region

#Region "Estimate files"

        ' An estimate file is a SQLite database. A compressed estimate is an archive holding that
        ' database as its only entry (protected by the password of the estimate, if any): it takes
        ' less room to send or keep; it is expanded again before being opened.

        Private Shared ReadOnly _ExpandedEstimates As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>True when the estimate file is compressed (an archive).</summary>
        Public Shared Function IsCompressedEstimate(ByVal FileName As String) As Boolean
            Return File.Exists(FileName) AndAlso IsZipFile(FileName)
        End Function

        ''' <summary>
        ''' Expands a compressed estimate in place, so that it can be opened. ExpandedFile receives
        ''' the name of the expanded database (the same file), Password the password it was packed with.
        ''' Returns 0 when the file is expanded (or was not compressed), 1 when it cannot be, 2 when the user cancelled.
        ''' </summary>
        Public Function ExpandEstimate(ByVal FileName As String, ByRef ExpandedFile As String, Optional ByRef Password As String = "") As Integer
            Try
                If Not File.Exists(FileName) Then Return 1
                If (File.GetAttributes(FileName) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then Return 1
                If Not IsZipFile(FileName) Then
                    ExpandedFile = FileName
                    If String.IsNullOrEmpty(Password) Then Password = ReadEstimatePassword(FileName)
                    Return 0
                End If
                Dim temporary = FileName & ".expanding"
                Dim message As String = ""
                Dim result = ExpandFile(FileName, temporary, "*", Password, False, "", message)
                If result = eResult.WrongPassword AndAlso Not MustBeSilent Then
                    Dim typed As String = Interaction.InputBox(Path.GetFileName(FileName), "Password")
                    If typed = "" Then Return 2
                    Password = typed
                    result = ExpandFile(FileName, temporary, "*", Password, False, "", message)
                End If
                If result <> eResult.OK Then
                    If File.Exists(temporary) Then File.Delete(temporary)
                    Return 1
                End If
                File.Delete(FileName)
                File.Move(temporary, FileName)
                ExpandedFile = FileName
                SyncLock _ExpandedEstimates
                    _ExpandedEstimates(Path.GetFullPath(FileName)) = If(Password, "")
                End SyncLock
                Return 0
            Catch ex As Exception
                WriteToLog("ExpandEstimate: " & ex.Message)
                Return 1
            End Try
        End Function

        ''' <summary>Compresses an estimate file in place (a compressed one stays as it is). True when done.</summary>
        Public Function CompressEstimate(ByVal FileName As String, Optional ByVal Password As String = "") As Boolean
            Try
                If Not File.Exists(FileName) Then Return False
                If IsZipFile(FileName) Then Return True
                If (File.GetAttributes(FileName) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then Return False
                Data.SQLite.SQLiteConnection.ClearAllPools()
                Dim temporary = FileName & ".compressing"
                If CompressFiles(FileName, temporary, Path.GetFileNameWithoutExtension(FileName) & ".qdx", Password, False, False) <> 0 Then Return False
                File.Delete(FileName)
                File.Move(temporary, FileName)
                SyncLock _ExpandedEstimates
                    _ExpandedEstimates.Remove(Path.GetFullPath(FileName))
                End SyncLock
                Return True
            Catch ex As Exception
                WriteToLog("CompressEstimate: " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>Writes the database of a compressed estimate to Target (for opening it). True when done.</summary>
        Public Function ExpandEstimateTo(ByVal FileName As String, ByVal Target As String, Optional ByVal Password As String = "") As Boolean
            Return ExpandFile(FileName, Target, "*", Password) = eResult.OK
        End Function

        ''' <summary>The password stored in an estimate ("" when there is none or the file cannot be read).</summary>
        Friend Shared Function ReadEstimatePassword(ByVal FileName As String) As String
            Try
                Using cn As New Data.SQLite.SQLiteConnection("Data Source=""" & FileName & """;Read Only=True")
                    cn.Open()
                    Using cmd As New Data.SQLite.SQLiteCommand("SELECT OptionText FROM GlobalOptions WHERE Profile = '' AND UPPER(OptionLabel) = '#PASSWORD#'", cn)
                        Dim value = cmd.ExecuteScalar()
                        If value Is Nothing OrElse IsDBNull(value) OrElse CStr(value) = "" Then Return ""
                        Return LorsaTro.Common.Crypto.DecryptData(CStr(value))
                    End Using
                End Using
            Catch
                Return ""
            End Try
        End Function

        ''' <summary>True when the estimate is protected by a password.</summary>
        Public Function IsFileProtected(ByVal FileName As String) As Boolean
            If Not File.Exists(FileName) Then Return False
            If IsZipFile(FileName) Then
                Try
                    Using zf As New ZipFile(FileName)
                        For Each entry As ZipEntry In zf
                            If entry.IsCrypted Then Return True
                        Next
                    End Using
                Catch
                End Try
                Return False
            End If
            Return ReadEstimatePassword(FileName) <> ""
        End Function

        ''' <summary>
        ''' Checks that a file can be opened: when it is already opened (by this program or another
        ''' process) the user is told and FileName is emptied.
        ''' </summary>
        Public Sub CheckIfFileInUse(ByRef FileName As String, ByVal Silent As Boolean)
            If String.IsNullOrEmpty(FileName) OrElse Not File.Exists(FileName) Then Return
            Dim full = Path.GetFullPath(FileName)
            Dim inUse As Boolean = False
            SyncLock Estimate.RecordedEstimates
                inUse = Estimate.RecordedEstimates.Any(Function(e) String.Equals(e.FullPathOnDisk, full, StringComparison.OrdinalIgnoreCase))
            End SyncLock
            If Not inUse Then
                Try
                    Using fs As New FileStream(full, FileMode.Open, FileAccess.Read, FileShare.None)
                    End Using
                Catch ex As IOException
                    inUse = True
                Catch ex As UnauthorizedAccessException
                    ' A read-only file can still be opened (for reading).
                End Try
            End If
            If inUse Then
                If Not Silent Then MsgBox(String.Format("The file {0} is already in use.", full), MsgBoxStyle.Exclamation)
                FileName = ""
            End If
        End Sub

        ''' <summary>True when the file (or, for a missing file, its folder) cannot be written.</summary>
        Public Shared Function IsReadonly(ByVal FileName As String) As Boolean
            Try
                If File.Exists(FileName) Then
                    If (File.GetAttributes(FileName) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then Return True
                    Using fs As New FileStream(FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    End Using
                    Return False
                End If
                Dim folder = Path.GetDirectoryName(Path.GetFullPath(FileName))
                Dim probe = Path.Combine(folder, "QDVtemp_" & Guid.NewGuid().ToString("N"))
                File.WriteAllBytes(probe, New Byte() {})
                File.Delete(probe)
                Return False
            Catch
                Return True
            End Try
        End Function

#End Region

    End Class

End Namespace
