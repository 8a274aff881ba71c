''' <summary>
''' The side of the connector the editor talks to: an editor registers itself when it starts and is
''' dropped when it goes away (or before a new one is started).
''' </summary>
Public Interface IEditorServer

    ''' <summary>
    ''' Makes editor the one the connector sends the macros to.
    ''' </summary>
    Sub ConnectEditor(editor As IEditor)

    ''' <summary>
    ''' Forgets the connected editor, if any.
    ''' </summary>
    Sub DisconnectEditor()

End Interface
