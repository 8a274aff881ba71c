''' <summary>
''' Debug tool windows that can be active, with None meaning no window.
''' </summary>
Enum DebugWindowKind
    None
    Callstack
    Watches
    Breakpoints
    Locals
    Threads
    Output
    Errors
End Enum
