' Syntax error contract that also records which file holds the error.
Imports Veldevik.Syntax

Friend Interface ISyntaxErrorInFile
    Inherits ISyntaxError
    Property FileName As String
End Interface
