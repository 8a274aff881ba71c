''' <summary>
''' A macro editor window, in this process or in the editor's own.
''' </summary>
Public Interface IEditor

    ''' <summary>
    ''' The window has been closed; the other members then do nothing.
    ''' </summary>
    ReadOnly Property IsClosed As Boolean

    Sub OpenMacro(macroOwner As QDVUserAPI.IMacroOwner, macroName As String, macroID As String)
    Sub OpenNewMacro(macroOwner As QDVUserAPI.IMacroOwner)
    Sub CloseMacro(macroOwner As QDVUserAPI.IMacroOwner, macroID As String)
    Sub CloseAllMacrosInMacroOwner(macroOwner As QDVUserAPI.IMacroOwner)
    Sub Close()

End Interface
