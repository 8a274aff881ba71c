' Uses the Chilkat Zip component to extract an archive, build a new one from paths, and return one
' file as zipped bytes. Each call makes its own Zip object, points its temp folder at GetTempDir
' and unlocks it before use. Failures are logged through the shared NLog logger and reported as
' False. GetFileZipBytes builds on NewZip: it writes to a temporary archive, reads it back and
' deletes it.
Imports ProMoPlus.Common

Public Class ZipUtility
  Private Shared logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()

  ''' <summary>
  ''' If the Temp variable is unset, the concatenation yields just a backslash.
  ''' </summary>
  Public Shared Function GetTempDir() As String
    Dim folder As String = ""
    folder = System.Environment.GetEnvironmentVariable("Temp") & "\"
    Return folder
  End Function

  Public Shared Function UnZip(zipFile As String, destDir As String, renameTo As String, Optional psw As String = Nothing) As Boolean
    Dim success As Boolean
    Dim zip As New Chilkat.Zip()
    zip.TempDir = GetTempDir()
    success = zip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")

    If Not String.IsNullOrEmpty(psw) Then
      zip.DecryptPassword = psw
    End If
    success = zip.OpenZip(zipFile)
    If (success = True) Then

      ' Renaming happens only for a one-entry archive, so the single extracted file gets renameTo
      ' as its name; otherwise the stored names are kept.
      If Not String.IsNullOrEmpty(renameTo) AndAlso zip.NumEntries = 1 Then
        zip.GetEntryByIndex(0).FileName = renameTo
      End If

      Dim numUnzipped As Integer = zip.Unzip(destDir)
      If (numUnzipped = -1) Then
        logger.Error(zip.LastErrorText)
        success = False
      End If
    Else
      logger.Error(zip.LastErrorText)
    End If
    Return success
  End Function

  Public Shared Function NewZip(zipFile As String, filesAndDirsToZip() As String, appendFromDir As String, Optional psw As String = Nothing, Optional encType As Integer = 4) As Boolean

    Dim success As Boolean

    Dim zip As New Chilkat.Zip()
    zip.TempDir = GetTempDir()
    Dim unlocked As Boolean = zip.UnlockComponent("YOUR_CHILKAT_UNLOCK_CODE")

    With zip
      .NewZip(zipFile)
      .AppendFromDir = appendFromDir

      If Not String.IsNullOrEmpty(psw) Then
        .Encryption = encType
        .EncryptKeyLength = 256
        .SetPassword(psw)
      End If

    End With

    For i As Integer = 0 To filesAndDirsToZip.Length - 1
      ' success becomes True once any non-empty path appends, so one good path among several is
      ' enough to write the archive.
      If Not String.IsNullOrEmpty(filesAndDirsToZip(i)) Then
        If zip.AppendFiles(filesAndDirsToZip(i), False) Then
          success = True
        End If
      End If

    Next

    If success Then
      success = zip.WriteZipAndClose()
      If (success = False) Then logger.Error(zip.LastErrorText)
    Else
      logger.Error(zip.LastErrorText)
    End If
    Return success
  End Function

  Public Shared Function GetFileZipBytes(fileName As String, psw As String) As Byte()
    Dim outputZipName As String = LorsaTro.Common.CommonUtility.GetQdvTempFileName(".zip", "QDVTempFiles", "QDVtemp_", False)
    Try
      ' The stored password is decrypted before zipping, and encryption type 3 is passed instead
      ' of NewZip's default 4.
      If NewZip(outputZipName, New String() {fileName}, "", LorsaTro.Common.Crypto.DecryptData(psw), 3) Then
        Return LorsaTro.Common.CommonUtility.GetFileBytes(outputZipName)
      Else
        Throw New ApplicationException("Zip failed")
      End If
    Finally
      ' Runs whether zipping succeeded or threw, so the temporary archive never outlives the call.
      CommonUtility.SafeDeleteFile(outputZipName)
    End Try
  End Function

End Class
