''' <summary>
''' What any holder of macros offers: who uses it, and each macro's package (the zip file of its
''' files) read out to or stored from a file. IMacroContainer adds the compiling and the rest.
''' </summary>
Public Interface IMacroContainerMinimal

    ''' <summary>
    ''' The user the macros run for.
    ''' </summary>
    ReadOnly Property UserID As String

    ''' <summary>
    ''' Writes the package of the macro to savingLocation; an existing file there is kept unless
    ''' replace is True.
    ''' </summary>
    Sub GetMacroZipFile(macroID As String, savingLocation As String, Optional replace As Boolean = True)

    ''' <summary>
    ''' Stores the package found at sourceLocation as the macro macroID, shown as displayName when
    ''' one is given.
    ''' </summary>
    Sub SaveMacroFromZipFile(macroID As String, sourceLocation As String, Optional displayName As String = "")

End Interface
