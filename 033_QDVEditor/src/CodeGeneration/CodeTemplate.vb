' Base for language-specific starter source: each subclass builds designer, form, class and module
' text from a file name, with imports chosen by the stored API version.
Imports Ixdaza.Macro

Namespace CodeGeneration
Friend MustInherit Class CodeTemplate
    Protected ReadOnly apiVersion As UserApiVersion

    Public Sub New(apiVersion As UserApiVersion)
        Me.apiVersion = apiVersion
    End Sub

    Public MustOverride Function GetDesignerCode(fileName As String) As String

    Public MustOverride Function GetFormCode(fileName As String) As String

    Public MustOverride Function GetClassCode(fileName As String) As String

    Public MustOverride Function GetModuleCode(fileName As String) As String

End Class
End Namespace
