Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Ipc
Imports Ixdaza.EditorConnector

''' <summary>
''' The macro editor in a process of its own, as the program starts it (029 RemotingEditorProvider): its argument is
''' the address of the program's editor connector. The editor window works in the program's environment, connects to
''' the connector, which sends it the macros to open, and the process ends when the window is closed.
''' </summary>
Module StandaloneEditor

    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()

        ' The channel of this process: the connector and the macro owners are called in the program, the program calls
        ' the editor here; objects go both ways by reference.
        Dim props As New Hashtable
        props("portName") = "Qdv_StandaloneEditor_" & Guid.NewGuid().ToString("N")
        props("authorizedGroup") = System.Security.Principal.WindowsIdentity.GetCurrent().Name
        Dim serverProvider As New BinaryServerFormatterSinkProvider With {.TypeFilterLevel = Runtime.Serialization.Formatters.TypeFilterLevel.Full}
        ChannelServices.RegisterChannel(New IpcChannel(props, New BinaryClientFormatterSinkProvider, serverProvider), False)

        Dim connector = CType(Activator.GetObject(GetType(IEditorConnector), args(0)), IEditorConnector)
        Dim editor As New RemotingEditorClient(New QDV_Editor.LocalEditorProvider(connector.QdvEnvironment).CreateEditor())
        CType(connector, IEditorServer).ConnectEditor(editor)
        AddHandler Application.Idle, Sub() If editor.IsClosed Then Application.ExitThread()
        Application.Run()
    End Sub

End Module
