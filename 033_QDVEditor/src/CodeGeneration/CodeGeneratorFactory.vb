' Hands out one Roslyn-based C# or VB.NET event-handler generator per macro project, creating it
' on first request and caching it in a shared dictionary. On every request the cached generator's
' parser is pointed at the file open in the edit's tab, so one generator serves all files of a
' project.
Imports Veldevik.Scripter
Imports Veldevik.Syntax.Parsers.Roslyn
Imports QDV_Editor.CodeGeneration
Imports System.Collections.Generic
Imports Ixdaza.Macro
Imports Veldevik.Editor
Imports Veldevik.Scripter.Debugger.VeldeVik

Namespace CodeGeneration
Friend Class CodeGeneratorFactory
    ''' <summary>
    ''' Keyed by project reference, and entries are never removed here. A Nothing result for an
    ''' unsupported language is cached too, so later calls for that project return Nothing without
    ''' retrying.
    ''' </summary>
    Private Shared generators As New Dictionary(Of QDV_Editor.MacroProject, CodeGenerator)

    Private Sub New()
    End Sub

    Public Shared Function GetCodeGenerator(edit As IQdvEdit) As CodeGenerator
        Dim macroProject As MacroProject = edit.MacroProject
        If macroProject Is Nothing Then Return Nothing
        Dim langCode As String = macroProject.MacroLanguage
        Dim generator As CodeGenerator = Nothing
        If (Not generators.TryGetValue(macroProject, generator)) Then
            generator = CodeGeneratorFactory.CreateRoslynCodeGenerator(edit)
            generators.Add(macroProject, generator)
        End If

        Dim rcg As RoslynCodeGenerator = TryCast(generator, RoslynCodeGenerator)
        If Not rcg Is Nothing Then
            ' An empty or missing file name leaves the parser's previous FileName in place.
            Dim fileName As String = Editor.GetEditedFileName(edit.EditTabPage)
            If Not String.IsNullOrEmpty(fileName) Then
                rcg.Parser.FileName = fileName
            End If
        End If

        Return generator
    End Function

    ''' <summary>
    ''' Maps "C#" and "VB.NET" to the matching CodeDom provider and loader parser language; any
    ''' other code yields Nothing.
    ''' </summary>
    Private Shared Function CreateCodeDomCodeGenerator(langCode As String) As CodeGenerator
        Dim cdp As CodeDom.Compiler.CodeDomProvider
        Dim sl As FormEditorLoader.SupportedLanguage
        Select Case langCode
            Case "C#"
                sl = FormEditorLoader.SupportedLanguage.CSharp
                cdp = New Microsoft.CSharp.CSharpCodeProvider
            Case "VB.NET"
                sl = FormEditorLoader.SupportedLanguage.VB
                cdp = New Microsoft.VisualBasic.VBCodeProvider
            Case Else
                Return Nothing
        End Select

        Return New CodeDomCodeGenerator(New FormEditorLoader.Parser(sl), cdp, langCode)
    End Function

    Private Shared Function CreateRoslynCodeGenerator(edit As IQdvEdit) As CodeGenerator
        Dim macroProject As MacroProject = edit.MacroProject
        If macroProject Is Nothing Then Return Nothing
        Dim roslynParser As RoslynParser = TryCast(edit.Parser, RoslynParser)
        Select Case macroProject.MacroLanguage
            Case "C#"
                Dim parser As New CsParser(macroProject.RoslynSolution)
                ' When the edit already has a Roslyn parser, it is passed to Assign on the new
                ' parser before the generator takes the new one.
                If Not roslynParser Is Nothing Then parser.Assign(roslynParser)
                Return New CsharpRoslynCodeGenerator(parser)
            Case "VB.NET"
                Dim parser As New VbParser(macroProject.RoslynSolution)
                If Not roslynParser Is Nothing Then parser.Assign(roslynParser)
                Return New VbRoslynCodeGenerator(parser)
            Case Else
                Return Nothing
        End Select
    End Function

End Class
End Namespace
