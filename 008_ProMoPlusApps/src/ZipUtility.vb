' Wraps the Chilkat zip component to extract and build archives, logging Chilkat's last error text
' through NLog whenever a step fails. UnZip and NewZip each create, unlock and dispose their own
' Zip object, with the user's Temp directory from GetTempDir as scratch space. GetFileZipBytes
' builds on NewZip: it zips one file into a temporary archive, returns that archive's bytes and
' deletes the archive afterwards.
Imports LorsaTro.Common

Public Class ZipUtility
    Private Const ChilkatRegCode As String = "YOUR_CHILKAT_UNLOCK_CODE"
    Private Shared logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger

    ''' <summary>
    ''' Appends a backslash to the Temp environment variable; when that variable is unset the result
    ''' is just a backslash.
    ''' </summary>
    Public Shared Function GetTempDir() As String
        Return Environment.GetEnvironmentVariable("Temp") & "\"
    End Function

    ''' <summary>
    ''' Returns True only when the archive opens and Unzip does not report -1; renameTo is applied
    ''' only to a single-entry archive and is otherwise ignored.
    ''' </summary>
    Public Shared Function UnZip(ByVal zipFile As String, ByVal destDir As String, ByVal renameTo As String, Optional ByVal psw As String = Nothing) As Boolean
        Using zip As New Chilkat.Zip()
            zip.TempDir = GetTempDir()
            Dim success As Boolean = zip.UnlockComponent(ChilkatRegCode)
            If Not String.IsNullOrEmpty(psw) Then
                zip.DecryptPassword = psw
            End If

            success = zip.OpenZip(zipFile)
            If success Then
                If Not String.IsNullOrEmpty(renameTo) Then
                    If zip.NumEntries = 1 Then
                        zip.GetEntryByIndex(0).FileName = renameTo
                    End If
                End If
                Dim numFilesUnzipped As Integer = zip.Unzip(destDir)
                If numFilesUnzipped = -1 Then
                    logger.Error(zip.LastErrorText)
                    success = False
                End If
            Else
                logger.Error(zip.LastErrorText)
            End If
            Return success
        End Using
    End Function

    ''' <summary>
    ''' Create a zip file with all items in filesAndDirsToZip
    ''' </summary>
    Public Shared Function NewZip(ByVal zipFile As String, ByVal filesAndDirsToZip() As String, ByVal appendFromDir As String, Optional ByVal psw As String = Nothing, Optional ByVal encType As Integer = 4) As Boolean
        ' success stays False unless at least one AppendFiles call succeeds, so an empty or
        ' all-blank list writes no archive and only logs the error.
        Dim unlocked, success As Boolean
        Using zip As New Chilkat.Zip()
            zip.TempDir = GetTempDir()
            unlocked = zip.UnlockComponent(ChilkatRegCode)
            With zip
                .NewZip(zipFile)
                .AppendFromDir = appendFromDir
                ' Encryption type and a 256-bit key are set only for a non-empty password; encType
                ' defaults to 4.
                If Not String.IsNullOrEmpty(psw) Then
                    .Encryption = encType
                    .EncryptKeyLength = 256
                    .SetPassword(psw)
                End If
            End With
            For i = 0 To filesAndDirsToZip.Length - 1
                If Not String.IsNullOrEmpty(filesAndDirsToZip(i)) Then
                    success = zip.AppendFiles(filesAndDirsToZip(i), False) Or success
                End If
            Next
            If success Then
                success = zip.WriteZipAndClose()
                If Not success Then
                    logger.Error(zip.LastErrorText)
                End If
            Else
                logger.Error(zip.LastErrorText)
            End If

            Return success
        End Using
    End Function

    Public Shared Function GetFileZipBytes(ByVal fileName As String, ByVal psw As String) As Byte()
        Dim zipfile As String = CommonUtility.GetQdvTempFileName(".zip", "QDVTempFiles", "QDVtemp_", False)
        Try
            ' Encryption type 3 is passed instead of NewZip's default; on failure the
            ' ApplicationException propagates only after the Finally block has deleted the
            ' temporary zip.
            If NewZip(zipfile, {fileName}, "", Crypto.DecryptData(psw), 3) Then
                Return CommonUtility.GetFileBytes(zipfile)
            Else
                ' return si erreur => Exception
                Throw New ApplicationException("Zip failed")
            End If
        Finally
            ProMoPlus.Common.CommonUtility.SafeDeleteFile(zipfile, False)
        End Try
    End Function
End Class
