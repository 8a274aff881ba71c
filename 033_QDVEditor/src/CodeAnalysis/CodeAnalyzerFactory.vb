' Hands out one CodeAnalyzer per language code, creating it on first request and caching it in a
' shared dictionary so later calls get the same instance. Only "C#" and "VB.NET" produce an
' analyzer; any other code yields Nothing, which is cached as well.
Namespace CodeAnalysis
Class CodeAnalyzerFactory
    Private Sub New()
    End Sub

    Public Shared Function GetCodeAnalyzer(ByVal langCode As String) As CodeAnalyzer
        Dim Result As CodeAnalyzer = Nothing
        If Not analyzers.TryGetValue(langCode, Result) Then
            ' not found
            Result = CreateSyntaxParserCodeAnalyzer(langCode)
            analyzers.Add(langCode, Result)
        End If
        Return Result
    End Function

    Private Shared Function CreateSyntaxParserCodeAnalyzer(ByVal langCode As String) As CodeAnalyzer
        Dim Result As CodeAnalyzer
        Select Case langCode
            Case "C#"
                Result = New CsharpCodeAnalyzer()
            Case "VB.NET"
                Result = New VbCodeAnalyzer()
            Case Else
                Result = Nothing
        End Select
        Return Result
    End Function


    Private Shared analyzers As New Dictionary(Of String, CodeAnalyzer)()
End Class
End Namespace
