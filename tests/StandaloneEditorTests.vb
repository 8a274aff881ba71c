Imports System.Threading.Tasks

''' <summary>
''' The macro editor in a process of its own (Qdv.StandaloneEditor.exe), as the macro list starts it.
''' </summary>
Public Class StandaloneEditorTests

    ''' <summary>
    ''' From the macro list (ribbon "Open macro"), Create opens the new macro in the editor's process, where the user names
    ''' it, changes its code and runs it: the macro runs against the estimate of the program.
    ''' </summary>
    <Fact>
    Public Sub CreateFromTheMacroListOpensTheMacroInTheEditorProcessWhereItRuns()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Dim shown As New List(Of String)
        Dim answer = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                      If f.GetType().Name <> "frmOpenMacro" Then Return False
                                                                      If f.Tag Is Nothing Then
                                                                          f.Tag = "done"
                                                                          CType(EstimateModulesTests.Friendly(f, "btnCreate"), Button).PerformClick()
                                                                      End If
                                                                      Return True
                                                                  End Function)
        Dim connector As Ixdaza.EditorConnector.IEditorConnector = Nothing
        Try
            w.Form_Activate(Nothing, Nothing)
            Elegant.Ui.ApplicationCommands.OpenQDVMacro.Execute()
            connector = CType(EstimateWindowTests.TheProgram().MainWindow.MacroEditorConnector, Ixdaza.EditorConnector.IEditorConnector)
            Assert.True(connector.IsEditorOpened)
            ' the editor's window thread, in its process, reached through the editor the connector holds
            Dim editorThread = CType(EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(connector, "Editor"), "windowThread"), Control)
            Assert.Equal("", InTheEditor(editorThread, AddressOf NameTheNewMacro))
            Assert.Equal("Job1: run ended.", InTheEditor(editorThread, AddressOf RunTheMacro))
        Finally
            answer.Stop()
            If connector IsNot Nothing Then connector.CloseEditor()
        End Try
        Assert.Equal(6.0, CDbl(w.MatchingEstimate.GetGlobalVariables()("GLV_Run").Value))
        EstimateWindowTests.CloseWindow(w)
    End Sub

    ''' <summary>
    ''' Does work in the editor's process, on its window thread, as its user does there; meanwhile the program's window
    ''' thread answers the editor's calls.
    ''' </summary>
    Private Shared Function InTheEditor(editorThread As Control, work As Func(Of String)) As String
        Dim done = Task.Run(Function() CStr(editorThread.Invoke(work)))
        While Not done.Wait(50)
            Application.DoEvents()
        End While
        Return done.Result
    End Function

    ''' <summary>In the editor's process: the new macro named "Job1" in the editor's dialog.</summary>
    Public Shared Function NameTheNewMacro() As String
        Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "CreateMacro")
        If dialog Is Nothing Then Return "no dialog"
        CType(EstimateModulesTests.Friendly(dialog, "txtMacroName"), TextBox).Text = "Job1"
        CType(EstimateModulesTests.Friendly(dialog, "btnSave"), Button).PerformClick()
        Return ""
    End Function

    ''' <summary>In the editor's process: the macro's code set to write a global variable of the estimate, and run.</summary>
    Public Shared Function RunTheMacro() As String
        Dim editor = Application.OpenForms.Cast(Of Form)().First(Function(f) f.GetType().Name = "Editor")
        Dim edit = CType(EstimateModulesTests.Friendly(editor, "ActiveEdit"), Veldevik.Editor.SyntaxEdit)
        edit.Source.Text = edit.Source.Text.Replace("MessageBox.Show(""Hello World!"")",
            "Es.CurrentVersion.GlobalVariables.SetVariableValue(""GLV_Run"", 6, Ixdaza.UserApi.GlobalVariableType.TypeNumeric)")
        edit.Modified = True
        CType(EstimateModulesTests.Friendly(editor, "mnuRun"), ToolStripMenuItem).PerformClick()
        Return CType(EstimateModulesTests.Friendly(editor, "lblStatus"), ToolStripStatusLabel).Text
    End Function

End Class
