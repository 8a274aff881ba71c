' Repairs a macro's library references when its last compile failed with errors naming
' GetMacroOwner, or naming both Qdv.Macro and IMacroContainer. TransformCode asks
' IsTranformationRequired first. It then fills an empty reference list with the default API 2
' libraries, adds Qdv.Macro if it is missing and saves the reference keys to the macro's
' properties file. Source files themselves are not rewritten.
Imports Ixdaza.Macro
Imports System.CodeDom.Compiler
Friend Class EstimateLegacyMacroCodeTransformation2
    Inherits MacroCodeTransformation

    Private Shared ReadOnly WRONG_LINE As String = NormalizeWhitespaces("Es.CurrentWBS.Estimate = Es.CurrentEstimate")

    Public Overrides Function TransformCode(macroFolder As String, codeFiles As IEnumerable(Of String), linkedLibraries As Dictionary(Of String, String), macroLanguage As String, lastCompilerErrors As CodeDom.Compiler.CompilerErrorCollection) As Boolean
        Dim changed As Boolean = False
        If IsTranformationRequired(macroFolder, codeFiles, linkedLibraries, macroLanguage, lastCompilerErrors) Then
            ' An empty list is filled with the defaults first, so Qdv.Macro ends up next to them
            ' rather than as the only reference.
            If linkedLibraries.Count = 0 Then SetDefaultReferences(linkedLibraries)
            Dim referenceKey As String = "Qdv.Macro"
            ' add reference to Qdv.Macro
            If Not linkedLibraries.ContainsKey(referenceKey) Then
                linkedLibraries.Add(referenceKey, "")
                ' The file is saved only when the key was really added, and only then does the
                ' method report a change.
                SaveReferencesToPropertiesFile(macroFolder, linkedLibraries.Keys)
                changed = True
            End If
        End If
        Return changed
    End Function

    Private Shared Sub SetDefaultReferences(ByVal references As Dictionary(Of String, String))
        Dim defaultReferences As List(Of String) = New List(Of String)
        ' The defaults are gathered into a new list and copied in as keys with empty values,
        ' replacing whatever the dictionary held.
        MacroCodeAnalyser.FixReferencedLibrariesIfNeeded(defaultReferences, UserApiVersion.Api2, False, -1D)
        references.Clear()
        For Each ref As String In defaultReferences
            references.Add(ref, "")
        Next
    End Sub

    Public Overrides Function IsTranformationRequired(macroFolder As String, codeFiles As IEnumerable(Of String), linkedLibraries As Dictionary(Of String, String), macroLanguage As String, lastCompilerErrors As CodeDom.Compiler.CompilerErrorCollection) As Boolean
        For Each err As CompilerError In lastCompilerErrors
            ' The first matching error is enough; an empty error collection means no change is
            ' needed.
            If err.ErrorText.Contains("GetMacroOwner") OrElse (
                err.ErrorText.Contains("Qdv.Macro") AndAlso err.ErrorText.Contains("IMacroContainer")
            ) Then
                Return True
            End If
        Next

        Return False
    End Function

    Protected Overrides Function TransformFileCode(code As String, macroLanguage As String) As String
        Return Nothing
    End Function


End Class
