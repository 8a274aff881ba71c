' Extracts zip archives and compresses files into one, with an optional password. Extraction
' filters by filePattern, which defaults to *.*.
Imports Ixdaza.CommonApi

Public Interface IZipFile

    Sub ExtractZip(ByVal zipArchive As String, ByVal destinationPath As String, Optional ByVal filePattern As String = "*.*", Optional ByVal password As String = "", Optional ByVal extractMultipleFiles As Boolean = False)

    Sub CompressFilesToZip(ByVal filesToCompress As String, ByVal destinationZipArchive As String, Optional ByVal renameInsideZip As String = "", Optional ByVal password As String = "")

End Interface
