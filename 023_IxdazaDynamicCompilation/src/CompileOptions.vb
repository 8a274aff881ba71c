''' <summary>
''' Options applied to dynamic compiled code: compiling and loading
''' </summary>
<Flags>
Public Enum CompileOptions
    ''' <summary>
    ''' None applied options
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Fix references problems, for example missing 3rd party references
    ''' </summary>
    FixReferences = 1
    ''' <summary>
    ''' Good compile or not, just ignore it. Use in some cases like callbacks when the compiler should be use as a black box.
    ''' </summary>
    SilentOnCompilerErrors = 2

    ''' <summary>
    ''' Normal is an alias of FixReferences with value 1, so Normal Or SilentOnCompilerErrors
    ''' equals 3, and HasFlag(Normal) is true for FixReferences.
    ''' </summary>
    Normal = FixReferences

    ''' <summary>
    ''' Names the macro owners (014) use when a macro's dll is rebuilt from its package (recompiling,
    ''' converting to another file version): references fixed, errors not shown (the caller reports).
    ''' </summary>
    DllCreation = FixReferences Or SilentOnCompilerErrors
    DllCreationCheckCompilation = FixReferences Or SilentOnCompilerErrors
End Enum
