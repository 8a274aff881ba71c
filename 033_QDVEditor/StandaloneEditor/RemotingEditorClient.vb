Imports Ixdaza.EditorConnector

''' <summary>
''' The editor window as the program sees it across the channel: each call of the program is handed to the window's
''' own thread (the thread that made this object) and the program goes on at once, so that the window can call the
''' program back, on the program's window thread, while it opens a macro.
''' </summary>
Friend Class RemotingEditorClient
    Inherits MarshalByRefObject
    Implements IEditor

    Private ReadOnly editor As IEditor

    ''' <summary>
    ''' A control made on the window's thread: its BeginInvoke hands a call to that thread.
    ''' </summary>
    Private ReadOnly windowThread As New Control

    Public Sub New(editor As IEditor)
        Me.editor = editor
        windowThread.CreateControl()
    End Sub

    Public ReadOnly Property IsClosed As Boolean Implements IEditor.IsClosed
        Get
            Return editor.IsClosed
        End Get
    End Property

    Public Sub OpenMacro(macroOwner As QDVUserAPI.IMacroOwner, macroName As String, macroID As String) Implements IEditor.OpenMacro
        windowThread.BeginInvoke(New Action(Sub() editor.OpenMacro(macroOwner, macroName, macroID)))
    End Sub

    Public Sub OpenNewMacro(macroOwner As QDVUserAPI.IMacroOwner) Implements IEditor.OpenNewMacro
        windowThread.BeginInvoke(New Action(Sub() editor.OpenNewMacro(macroOwner)))
    End Sub

    Public Sub CloseMacro(macroOwner As QDVUserAPI.IMacroOwner, macroID As String) Implements IEditor.CloseMacro
        windowThread.BeginInvoke(New Action(Sub() editor.CloseMacro(macroOwner, macroID)))
    End Sub

    Public Sub CloseAllMacrosInMacroOwner(macroOwner As QDVUserAPI.IMacroOwner) Implements IEditor.CloseAllMacrosInMacroOwner
        windowThread.BeginInvoke(New Action(Sub() editor.CloseAllMacrosInMacroOwner(macroOwner)))
    End Sub

    Public Sub Close() Implements IEditor.Close
        windowThread.BeginInvoke(New Action(AddressOf editor.Close))
    End Sub

    ''' <summary>
    ''' Lives as long as the process (the program holds it for as long as the window is open).
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

End Class
