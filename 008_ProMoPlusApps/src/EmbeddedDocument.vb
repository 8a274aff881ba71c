''' <summary>
''' Holds one document's bytes with its owner, project, name, path and type.
''' </summary>
Public Class EmbeddedDocument

    Public Whoown As String
    Public ProjectID As Integer
    Public FileName As String
    Public FilePath As String
    Public DocumentType As DocumentType
    Public Data() As Byte

End Class
