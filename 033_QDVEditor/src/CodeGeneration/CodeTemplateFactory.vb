' Picks the starter-code template for a language code, C# or VB.NET, and passes the API version
' through; other codes yield Nothing.
Namespace CodeGeneration

Friend Class CodeTemplateFactory

    Private Sub New()
    End Sub

    Public Shared Function GetCodeTemplate(langCode As String, apiVersion As Ixdaza.Macro.UserApiVersion) As CodeTemplate
        Select Case langCode
            Case "C#"
                Return New CsharpCodeTemplate(apiVersion)
            Case "VB.NET"
                Return New VbCodeTemplate(apiVersion)
            Case Else
                Return Nothing
        End Select
    End Function

End Class
End Namespace
