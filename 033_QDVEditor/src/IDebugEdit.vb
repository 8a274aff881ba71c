' Contract for an editor tab that acts as a debug target: the host pushes in changes to the
' execution stop, the stack frame and breakpoints, and the tab raises requests back out.
Imports Veldevik.Scripter.Debugger

Friend Interface IDebugEdit
    Event SetNextStatementRequested As EventHandler(Of SetNextStatementEventArgs)
    Event BreakpointToggled As EventHandler

    Property MacroDebugger As MacroDebugger

    Sub UpdateAfterExecutionStopped(executionPos As ExecutionPosition)
    Sub ClearDebugStyles(executionPos As ExecutionPosition)
    Sub UpdateAfterClearStackFrame(stackFrame As StackFrame)
    ''' <summary>
    ''' Takes both the new frame and an execution position, unlike the clear call, which takes only
    ''' the frame.
    ''' </summary>
    Sub UpdateAfterSwitchStackFrame(stackFrame As StackFrame, executionPos As ExecutionPosition)
    Sub UpdateAfterBreakpointStateChanged(breakpoint As Breakpoint)
    Sub UpdateAfterBreakpointDeleted(breakpoint As Breakpoint)
    Sub ToggleBreakpoint()
    Sub RedrawAllBreakpoints()
    Function GetSymbolAtCursor() As String
End Interface
