Imports Ixdaza.EditorConnector

Partial Public Class LocalEditorProvider

    ''' <summary>
    ''' The editor made by CreateEditor lives in this process and is usable as soon as it is
    ''' returned: there is nothing to wait for.
    ''' </summary>
    Public Function WaitUntilEditorIsConnected(timeoutSeconds As Integer) As Boolean Implements IEditorProvider.WaitUntilEditorIsConnected
        Return True
    End Function

End Class
