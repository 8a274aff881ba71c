Imports Microsoft.CodeAnalysis
Imports Microsoft.CodeAnalysis.FindSymbols
Imports QDV_Editor.CodeAnalysis
Imports QDV_Editor.CodeGeneration
Imports Veldevik.Syntax.Parsers.Roslyn

' The views of the active file's code: the code explorer (its symbols), the navigation bar (its
' types and members, and the events a form can handle) and the references of a symbol.
Partial Friend Class Editor

    ''' <summary>
    ''' The Roslyn document of the active tab, with the tab's current text.
    ''' </summary>
    Private Function ActiveDocument() As Document
        Dim edit As QdvEdit = ActiveEdit
        If edit Is Nothing Then Return Nothing
        Dim parser As RoslynParser = TryCast(edit.Parser, RoslynParser)
        If parser Is Nothing Then Return Nothing
        Return parser.Repository.Document
    End Function

    ''' <summary>
    ''' Shows the symbols of the active file in the code explorer and the navigation bar.
    ''' </summary>
    Private Sub UpdateCodeViews()
        codeViewsTimer.Stop()
        Dim edit As QdvEdit = ActiveEdit
        If edit Is Nothing Then
            codeExplorer.Clear()
            navigationBar.Initialize(Nothing, Nothing)
            Return
        End If
        Try
            Dim document As Document = ActiveDocument()
            codeExplorer.UpdateExplorer(document)
            Dim language As String = If(edit.MacroProject IsNot Nothing, edit.MacroProject.MacroLanguage, "VB.NET")
            navigationBar.Initialize(TryCast(edit.Parser, RoslynParser), CodeAnalyzerFactory.GetCodeAnalyzer(language))
            navigationBar.CursorPositionInCode = edit.Position
        Catch ex As Exception
            Trace.TraceError(ex.ToString())
        End Try
    End Sub

    Private Sub Edit_SourceStateChanged(sender As Object, e As Veldevik.Common.NotifyEventArgs)
        ' Parsing goes on while the user types: the views follow once the text rests.
        If sender Is ActiveEdit Then
            codeViewsTimer.Stop()
            codeViewsTimer.Start()
        End If
    End Sub

    Private Sub Edit_CaretMoved(sender As Object, e As EventArgs)
        Dim edit As QdvEdit = TryCast(sender, QdvEdit)
        If edit Is Nothing OrElse edit IsNot ActiveEdit Then Return
        navigationBar.CursorPositionInCode = edit.Position
        If edit.Modified Then
            codeViewsTimer.Stop()
            codeViewsTimer.Start()
        End If
    End Sub

    Private Sub codeViewsTimer_Tick(sender As Object, e As EventArgs) Handles codeViewsTimer.Tick
        UpdateCodeViews()
    End Sub

    Private Sub mnuRefreshExplorer_Click(sender As Object, e As EventArgs) Handles mnuRefreshExplorer.Click
        UpdateCodeViews()
    End Sub

    ''' <summary>
    ''' Puts the caret of the active file on a syntax node of it.
    ''' </summary>
    Private Sub GoToNode(node As SyntaxNode)
        Dim edit As QdvEdit = ActiveEdit
        Dim document As Document = ActiveDocument()
        If edit Is Nothing OrElse document Is Nothing OrElse node Is Nothing Then Return
        Dim position As Point = RoslynHelper.GetPointFromPosition(document, node.SpanStart)
        edit.MakeVisible(position, True)
        edit.Focus()
    End Sub

    Private Sub codeExplorer_DoubleClick(sender As Object, e As EventArgs) Handles codeExplorer.DoubleClick
        GoToNode(codeExplorer.SelectedCodeElement)
    End Sub

    ''' <summary>
    ''' A member chosen in the navigation bar: the caret goes to it. An event of a form's component:
    ''' its handler is shown, written first when the form has none.
    ''' </summary>
    Private Sub navigationBar_SelectedCodeElementChanged(sender As Object, e As CodeElementSelector.SelectedCodeElementChangedEventArgs) Handles navigationBar.SelectedCodeElementChanged
        Dim edit As QdvEdit = ActiveEdit
        Dim selection As CodeElementSelector.SelectionResult = e.SelectedCodeElementData
        If edit Is Nothing OrElse selection Is Nothing Then Return
        Select Case selection.Action
            Case CodeElementSelector.CodeElementAction.Navigate
                edit.MakeVisible(selection.CursorPositionInCode, True)
                edit.Focus()
            Case CodeElementSelector.CodeElementAction.ShowOrCreateEventHandler
                If edit.ReadOnly Then Return
                Dim generator As CodeGenerator = CodeGeneratorFactory.GetCodeGenerator(edit)
                If generator Is Nothing Then Return
                Dim result As CodeGeneratorResult = generator.GetOrInsertEventhandler(edit.Source.Text, selection.EventTarget, selection.EventDescriptor)
                If result Is Nothing Then Return
                If result.FinalCode IsNot Nothing AndAlso result.FinalCode <> edit.Source.Text Then
                    edit.Source.Text = result.FinalCode
                    edit.Modified = True
                End If
                If result.CursorPositionAbsolute >= 0 Then
                    edit.MakeVisible(edit.Source.AbsolutePositionToTextPoint(result.CursorPositionAbsolute), True)
                End If
                edit.Focus()
                UpdateCodeViews()
        End Select
    End Sub

    ''' <summary>
    ''' The references of the symbol under the caret, in the macro's opened files, listed in the
    ''' references window.
    ''' </summary>
    Private Sub mnuFindReferences_Click(sender As Object, e As EventArgs) Handles mnuFindReferences.Click
        Dim edit As QdvEdit = ActiveEdit
        Dim document As Document = ActiveDocument()
        If edit Is Nothing OrElse document Is Nothing Then Return
        Try
            Dim model As SemanticModel = RoslynHelper.GetModel(document)
            Dim position As Integer = RoslynHelper.GetPositionFromPoint(document, edit.Position)
            If model Is Nothing OrElse position < 0 Then Return
            Dim symbol As ISymbol = SymbolFinder.FindSymbolAtPositionAsync(model, position, document.Project.Solution.Workspace).Result
            symbolResults.Clear()
            If symbol IsNot Nothing Then
                Dim references As IList(Of ReferencedSymbol) = SymbolFinder.FindReferencesAsync(symbol, document.Project.Solution).Result.ToList()
                symbolResults.FillReferences(references, If(edit.MacroProject IsNot Nothing, edit.MacroProject.MacroID, ""))
            End If
            tabDebug.SelectedTab = symbolResults
        Catch ex As Exception
            Trace.TraceError(ex.ToString())
        End Try
    End Sub

    Private Sub symbolResults_SymbolResultSelected(sender As Object, e As SymbolResultsList.SymbolResultEventArgs) Handles symbolResults.SymbolResultSelected
        GoToLocation(e.SymbolInfo)
    End Sub

End Class
