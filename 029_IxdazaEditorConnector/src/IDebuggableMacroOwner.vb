''' <summary>
''' A macro owner whose compiled macros the editor's debugger can start: the macro runs in the
''' program, against the owner, while the editor follows it.
''' </summary>
Public Interface IDebuggableMacroOwner

    ''' <summary>
    ''' Starts the compiled macro found at assemblyPath and returns at once; macroFinished is called
    ''' when the macro has ended, whatever its outcome.
    ''' </summary>
    Sub StartCompiledMacro(assemblyPath As String, macroFinished As Action)

End Interface
