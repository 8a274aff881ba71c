''' <summary>
''' Makes an editor: in this process (the editor then comes back at once) or in a process of its own
''' (Nothing comes back; the editor connects to the connector by itself).
''' </summary>
Public Interface IEditorProvider

    Function CreateEditor() As IEditor

    ''' <summary>
    ''' Waits at most timeoutSeconds for the editor to connect; True when it did.
    ''' </summary>
    Function WaitUntilEditorIsConnected(timeoutSeconds As Integer) As Boolean

End Interface
