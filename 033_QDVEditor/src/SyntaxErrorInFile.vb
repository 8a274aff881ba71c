' A SyntaxError that also records the name of its file.
#Region "QDV Editor: SyntaxErrorInFile"

Imports Veldevik.Syntax

Friend Class SyntaxErrorInFile
    Inherits SyntaxError
    Implements ISyntaxErrorInFile
    Public Property FileName() As String Implements ISyntaxErrorInFile.FileName
End Class
#End Region
