' Holds the outcome of one generation request. The constructor marks every field unset: Nothing
' for text and data, -1 for positions and None for the operation.
Imports Microsoft.VisualBasic

Namespace CodeGeneration
Friend Class CodeGeneratorResult

    Public Sub New()
        Me.OriginalCode = Nothing
        Me.FinalCode = Nothing
        Me.InsertedCode = Nothing
        Me.InsertedCodePositionAbsolute = -1
        Me.UserData = Nothing
        Me.Operation = CodeGeneratorOperation.None
        Me.CursorPositionAbsolute = -1
    End Sub

    Public Property OriginalCode As String
    Public Property FinalCode As String
    Public Property InsertedCode As String
    Public Property InsertedCodePositionAbsolute As Integer

    Public Property UserData As Object
    Public Property Operation As CodeGeneratorOperation
    Public Property CursorPositionAbsolute As Integer

End Class
End Namespace
