Imports Veldevik.Scripter.Debugger
Imports Ixdaza.EditorConnector

' Debugging the active macro: the macro debugger, its commands and the state of their buttons.
Partial Friend Class Editor

    ''' <summary>
    ''' Gives the editor a debugger for the macro (made for the active macro, it reads its owner and
    ''' language); while no session runs, it follows the macro of the active tab and keeps its
    ''' breakpoints.
    ''' </summary>
    Private Sub EnsureDebugger(mp As MacroProject)
        If mp Is Nothing Then Return
        If macroDebugger Is Nothing Then
            debuggerMacroProject = mp
            macroDebugger = New MacroDebugger(Me)
        ElseIf debuggerMacroProject IsNot mp AndAlso Not macroDebugger.Debugger.IsStarted Then
            debuggerMacroProject = mp
            macroDebugger.Initialize()
            For Each page As TabPage In tabEditors.TabPages
                Dim info As EditedFileInfo = GetEditedFileInfo(page)
                If info IsNot Nothing Then info.Edit.MacroDebugger = macroDebugger
            Next
        End If
    End Sub

    ''' <summary>
    ''' Enables the debugging commands for the state of the debugger: start (continue when stopped
    ''' in the macro), break while it runs, stop while a session runs, steps and evaluation while
    ''' stopped.
    ''' </summary>
    Public Sub UpdateDebugButtons() Implements IDebugEditor.UpdateDebugButtons
        If menuMain Is Nothing Then Return
        Dim hasMacro As Boolean = ActiveMacroProject IsNot Nothing
        Dim started As Boolean = False
        Dim state As DebuggerState = DebuggerState.Off
        If macroDebugger IsNot Nothing Then
            started = macroDebugger.Debugger.IsStarted
            state = macroDebugger.Debugger.State
        End If
        Dim stopped As Boolean = started AndAlso state = DebuggerState.Break

        mnuStartDebug.Enabled = hasMacro AndAlso (Not started OrElse stopped)
        mnuStartDebug.Text = If(started, My.Resources.Editor_Continue, My.Resources.Editor_StartDebug)
        btnStartDebug.Enabled = mnuStartDebug.Enabled
        btnStartDebug.Text = mnuStartDebug.Text
        mnuBreak.Enabled = started AndAlso state = DebuggerState.Running
        btnBreak.Enabled = mnuBreak.Enabled
        mnuStopDebug.Enabled = started
        btnStopDebug.Enabled = started
        mnuStepInto.Enabled = stopped
        btnStepInto.Enabled = stopped
        mnuStepOver.Enabled = stopped
        btnStepOver.Enabled = stopped
        mnuStepOut.Enabled = stopped
        btnStepOut.Enabled = stopped
        mnuEvaluate.Enabled = stopped
        mnuToggleBreakpoint.Enabled = tabEditors.SelectedTab IsNot Nothing
        UpdateCommands()
        If stopped Then
            SetStatus(My.Resources.Editor_DebugStopped)
        ElseIf started Then
            SetStatus(My.Resources.Editor_DebugRunning)
        End If
    End Sub

    ''' <summary>
    ''' Starts debugging the active macro: it is saved into its owner, compiled for the debugger,
    ''' and started by the owner in the program while the debugger follows it. In a session, goes on
    ''' to the next breakpoint.
    ''' </summary>
    Private Sub StartDebugging()
        Dim mp As MacroProject = ActiveMacroProject
        If mp Is Nothing Then Return
        EnsureDebugger(mp)
        If macroDebugger.Debugger.IsStarted Then
            macroDebugger.StartDebug(Nothing)
            Return
        End If
        If TryCast(mp.MacroOwner, IDebuggableMacroOwner) Is Nothing Then
            MessageBox.Show(Me, String.Format(My.Resources.Editor_CannotDebugMacroOwner, mp.MacroOwner.Name), Text,
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        SaveMacroFiles(mp)
        SaveMacroToOwner(mp)
        lvErrors.Items.Clear()
        SetStatus(String.Format(My.Resources.Editor_Compiling, mp.MacroName))
        Cursor = Cursors.WaitCursor
        Try
            macroDebugger.StartDebug(AddressOf ShowDebugCompilationErrors)
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Cursor = Cursors.Default
        End Try
        UpdateDebugButtons()
    End Sub

    Private Sub mnuStartDebug_Click(sender As Object, e As EventArgs) Handles mnuStartDebug.Click, btnStartDebug.Click
        StartDebugging()
    End Sub

    Private Sub mnuBreak_Click(sender As Object, e As EventArgs) Handles mnuBreak.Click, btnBreak.Click
        If macroDebugger IsNot Nothing AndAlso macroDebugger.Debugger.IsStarted Then macroDebugger.BreakDebug()
    End Sub

    Private Sub mnuStopDebug_Click(sender As Object, e As EventArgs) Handles mnuStopDebug.Click, btnStopDebug.Click
        If macroDebugger IsNot Nothing AndAlso macroDebugger.Debugger.IsStarted Then macroDebugger.StopDebug()
        UpdateDebugButtons()
    End Sub

    Private Sub mnuStepInto_Click(sender As Object, e As EventArgs) Handles mnuStepInto.Click, btnStepInto.Click
        If macroDebugger IsNot Nothing AndAlso macroDebugger.Debugger.State = DebuggerState.Break Then macroDebugger.Debugger.StepInto()
    End Sub

    Private Sub mnuStepOver_Click(sender As Object, e As EventArgs) Handles mnuStepOver.Click, btnStepOver.Click
        If macroDebugger IsNot Nothing AndAlso macroDebugger.Debugger.State = DebuggerState.Break Then macroDebugger.Debugger.StepOver()
    End Sub

    Private Sub mnuStepOut_Click(sender As Object, e As EventArgs) Handles mnuStepOut.Click, btnStepOut.Click
        If macroDebugger IsNot Nothing AndAlso macroDebugger.Debugger.State = DebuggerState.Break Then macroDebugger.Debugger.StepOut()
    End Sub

    Private Sub mnuToggleBreakpoint_Click(sender As Object, e As EventArgs) Handles mnuToggleBreakpoint.Click
        If ActiveSyntaxEdit IsNot Nothing Then ActiveSyntaxEdit.ToggleBreakpoint()
    End Sub

    Private Sub mnuEvaluate_Click(sender As Object, e As EventArgs) Handles mnuEvaluate.Click
        If macroDebugger IsNot Nothing AndAlso macroDebugger.Debugger.State = DebuggerState.Break Then macroDebugger.EvaluateExpression()
    End Sub

    Private Sub Edit_BreakpointToggled(sender As Object, e As EventArgs)
        If macroDebugger IsNot Nothing Then macroDebugger.UpdateBreakpointsWindow()
    End Sub

    ''' <summary>
    ''' The execution point dragged to another line in the gutter: the debugger moves it there.
    ''' </summary>
    Private Async Sub Edit_SetNextStatementRequested(sender As Object, e As SetNextStatementEventArgs)
        If macroDebugger Is Nothing OrElse macroDebugger.Debugger.State <> DebuggerState.Break Then Return
        Try
            Await macroDebugger.SetNextStatementAsync(e.TargetLine)
        Catch ex As Exception
            MessageBox.Show(Me, String.Format(My.Resources.UnableToSetNextStatement, ex.Message), Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' F1 on a symbol: the help of the macros, at the symbol's documentation entry.
    ''' </summary>
    Private Sub Edit_F1HelpRequested(sender As Object, e As HelpRequestedEventArgs)
        MelneRia.clHelp.GetHelp(Me, "Macros", e.F1Keyword)
    End Sub

End Class
