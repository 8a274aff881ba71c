' Wraps the archive routines of a QDAPI.Common object behind the API's zip interface, turning
' their integer status codes into QdvApiException errors with a specific error ID.
Imports Ixdaza.UserApi

Friend Class ZipFile
    Implements IZipFile

    Private qdvApi As QDAPI.Common

    Public Sub New(ByVal qdvApi As QDAPI.Common)
        ' The wrapped object is required, because every method calls straight into it.
        If qdvApi Is Nothing Then Throw New ArgumentNullException("qdvApi")
        Me.qdvApi = qdvApi
    End Sub

    ''' <summary>
    ''' By default every file matches the pattern and no password is passed.
    ''' </summary>
    Public Sub ExtractZip(zipArchive As String, destinationPath As String, Optional filePattern As String = "*.*",
                          Optional password As String = "", Optional extractMultipleFiles As Boolean = False) _
        Implements IZipFile.ExtractZip
        ' Status 0 means success, and 1 to 4 each raise the same message with a different error
        ' ID. Any other value returns without an exception.
        Select Case qdvApi.ExpandFile(zipArchive, destinationPath, filePattern, password, extractMultipleFiles, "", "", False, Nothing)
            Case 0
                Return
            Case 1
                ' Failed to uncompress to the specified location.
                Throw New QdvApiException(My.Resources.Resources.ZipExtractionFailed, ErrorIDs.CouldntUncompressZipToLocation)
            Case 2
                ' The archive is corrupted.
                Throw New QdvApiException(My.Resources.Resources.ZipExtractionFailed, ErrorIDs.ZipIsCorrupted)
            Case 3
                ' The password is incorrect for some files in the archive.
                Throw New QdvApiException(My.Resources.Resources.ZipExtractionFailed, ErrorIDs.WrongZipPwd)
            Case 4
                ' The file to read in the archive does not exists.
                Throw New QdvApiException(My.Resources.Resources.ZipExtractionFailed, ErrorIDs.FilePatternNotFound)
        End Select
    End Sub

    Public Sub CompressFilesToZip(filesToCompress As String, destinationZipArchive As String, Optional renameInsideZip As String = "",
                                  Optional password As String = "") Implements IZipFile.CompressFilesToZip
        ' Unlike extraction, every nonzero status raises one error, whose message names the source
        ' files and the destination archive.
        Dim result As Integer = qdvApi.CompressFiles(filesToCompress, destinationZipArchive, renameInsideZip, password, False, False, False)

        If result <> 0 Then
            Throw New QdvApiException(String.Format(My.Resources.Resources.CouldntCompressToZip, filesToCompress, destinationZipArchive), ErrorIDs.CouldntCompressFilesToZip)
        End If

    End Sub

End Class
