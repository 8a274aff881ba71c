''' <summary>
''' What the program asks of the macro editor: open, create and close macros of a macro owner (an
''' estimate, a set database...), close the editor. The program keeps one connector
''' (MainForm.MacroEditorConnector); the editor, in its own process, connects to it.
''' </summary>
Public Interface IEditorConnector

    ''' <summary>
    ''' An editor has connected and has not been disconnected.
    ''' </summary>
    ReadOnly Property IsEditorConnected As Boolean

    ''' <summary>
    ''' An editor is connected and its window is still open.
    ''' </summary>
    ReadOnly Property IsEditorOpened As Boolean

    ''' <summary>
    ''' The environment (temporary files, database paths, interface language) the editor works in.
    ''' </summary>
    ReadOnly Property QdvEnvironment As IQdvEnvironment

    ''' <summary>
    ''' The address the editor connects to; Nothing while the connector does not listen.
    ''' </summary>
    ReadOnly Property Url As String

    Sub OpenMacro(macroOwner As QDVUserAPI.IMacroOwner, macroName As String, macroID As String)
    Sub OpenNewMacro(macroOwner As QDVUserAPI.IMacroOwner)
    Sub CloseMacro(macroOwner As QDVUserAPI.IMacroOwner, macroID As String)
    Sub CloseAllMacrosInMacroOwner(macroOwner As QDVUserAPI.IMacroOwner)
    Sub CloseEditor()

End Interface
