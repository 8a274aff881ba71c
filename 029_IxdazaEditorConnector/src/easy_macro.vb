' Publishes an editor connector as a .NET Remoting object over an IPC channel, so that a separate
' standalone editor process can reach it. The provider starts that process and passes it the
' connector's URL. GetConnector creates a single connector and starts its server.
' RemotingEditorProvider ends this host's earlier editor processes, launches a new one with Url as
' its argument, and then polls until the connector reports an editor. Macro calls go to the
' connected editor through cached owner wrappers. RemotingExecutionContextProvider sends calls
' coming from the remote side back onto the dispatcher thread that created it.
Imports Ixdaza
Imports Qdv.Common
Imports Qdv.Common.Ipc
Imports Qdv.StandaloneEditor
Imports System.IO
Imports QDAPI.Estimate
Imports Ixdaza.UserApi
Imports System.Runtime.Remoting

Public Class RemotingEditorConnector
    Inherits EditorConnectorBase

    ''' <summary>
    ''' The table does not keep its keys alive, and each wrapper lives as long as its original
    ''' owner. Repeated calls for the same owner therefore hand the editor the same wrapper object.
    ''' </summary>
    Private ReadOnly safeMacroOwners As New System.Runtime.CompilerServices.ConditionalWeakTable(Of QDVUserAPI.IMacroOwner, RemotingMacroOwner)
    Private serverChannel As System.Runtime.Remoting.Channels.Ipc.IpcChannel
    Private internalRef As ObjRef
    ''' <summary>
    ''' Set only after both channel registration and marshalling succeed, so a failed start is
    ''' attempted again by the next GetConnector.
    ''' </summary>
    Private serverActive As Boolean = False
    ''' <summary>
    ''' The object URI under which the connector is published. Url combines it with the channel
    ''' address.
    ''' </summary>
    Private ReadOnly connectorObjectUri As String = "Qdv.EditorConnector.IEditorConnector.rem"

    ''' <summary>
    ''' Private, so instances are created only through GetConnector.
    ''' </summary>
    Private Sub New(qdvApi As QDAPI.Common)
        MyBase.New(qdvApi)
        _QdvEnvironment = New RemotingQdvEnvironment(qdvApi)
    End Sub

    Private Shared Shadows instance As RemotingEditorConnector = Nothing
    Private Shared Shadows ReadOnly lock As New Object
    ''' <summary>
    ''' StartServer runs on every call, not only the first, which retries a server that failed to
    ''' start. qdvApi is used only when the instance is first created; later arguments are ignored.
    ''' </summary>
    Public Shared Shadows Function GetConnector(qdvApi As QDAPI.Common) As IEditorConnector
        SyncLock lock
            If instance Is Nothing Then instance = New RemotingEditorConnector(qdvApi)

            instance.StartServer()
            Return instance
        End SyncLock
    End Function

    Private Sub StartServer()
        If Not serverActive Then
            Dim clientProvider As New System.Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider
            Dim serverProvider As New System.Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider
            ' Full filter level lets the server deserialize any serializable type sent to it,
            ' including object references passed back for callbacks, not only the restricted set
            ' allowed at Low.
            serverProvider.TypeFilterLevel = System.Runtime.Serialization.Formatters.TypeFilterLevel.Full

            ' Both names come from Me.Guid, so each connector gets its own port. For a Guid g, the
            ' port is "Qdv_EditorConnector_g".
            Dim portName As String = String.Format("Qdv_{0}", Me.Guid)
            Dim ipcPortName As String = String.Format("Qdv_EditorConnector_{0}", Me.Guid)

            Dim props As New Hashtable
            props("name") = portName
            props("portName") = ipcPortName
            ' Only the current Windows account is authorized to connect to the IPC port.
            props("authorizedGroup") = System.Security.Principal.WindowsIdentity.GetCurrent().Name

            serverChannel = New System.Runtime.Remoting.Channels.Ipc.IpcChannel(props, clientProvider, serverProvider)

            Try
                ' Any failure here, such as an already registered channel name, is caught silently
                ' and leaves serverActive False.
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(serverChannel, False)
                ' Publishes this instance at connectorObjectUri, so that clients connecting to the
                ' channel get a proxy to it.
                internalRef = System.Runtime.Remoting.RemotingServices.Marshal(Me, connectorObjectUri)
                serverActive = True
            Catch ex As System.Runtime.Remoting.RemotingException
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Disconnecting makes existing remote proxies fail. Clearing instance makes the next
    ''' GetConnector build a new connector.
    ''' </summary>
    Private Sub StopServer()
        If serverActive Then
            System.Runtime.Remoting.RemotingServices.Disconnect(Me)

            Try
                System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(serverChannel)
            Catch ex As Exception
            End Try

            instance = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Owners that are already wrapped pass through unchanged. Otherwise the cached wrapper is
    ''' returned, or a new one is created and cached, so wrapping the same owner twice gives one
    ''' object.
    ''' </summary>
    Private Function GetSafeMacroOwner(macroOwner As QDVUserAPI.IMacroOwner) As QDVUserAPI.IMacroOwner
        Dim safeMacroOwner = TryCast(macroOwner, RemotingMacroOwner)
        If safeMacroOwner IsNot Nothing Then
            Return safeMacroOwner
        End If
        If safeMacroOwners.TryGetValue(macroOwner, safeMacroOwner) Then
            Return safeMacroOwner
        End If
        safeMacroOwner = New RemotingMacroOwner(macroOwner)
        safeMacroOwners.Add(macroOwner, safeMacroOwner)
        Return safeMacroOwner
    End Function

    ''' <summary>
    ''' Each forwarding method returns quietly when no editor is attached. A RemotingException, such
    ''' as one raised when the editor process has gone, is swallowed so the host carries on.
    ''' </summary>
    Public Overrides Sub OpenMacro(macroOwner As QDVUserAPI.IMacroOwner, macroName As String, macroID As String)
        If Me.Editor Is Nothing Then
            Return
        End If
        Try
            Dim safeMacroOwner = GetSafeMacroOwner(macroOwner)
            Me.Editor.OpenMacro(safeMacroOwner, macroName, macroID)
        Catch ex As Runtime.Remoting.RemotingException
            Return
        End Try
    End Sub

    Public Overrides Sub OpenNewMacro(macroOwner As QDVUserAPI.IMacroOwner)
        If Me.Editor Is Nothing Then
            Return
        End If
        Try
            Dim safeMacroOwner = GetSafeMacroOwner(macroOwner)
            Me.Editor.OpenNewMacro(safeMacroOwner)
        Catch ex As Runtime.Remoting.RemotingException
            Return
        End Try
    End Sub

    Public Overrides Sub CloseMacro(macroOwner As QDVUserAPI.IMacroOwner, macroID As String)
        ' The close operations also skip an editor that reports itself closed; the open operations
        ' do not check this.
        If Me.Editor Is Nothing OrElse Me.Editor.IsClosed Then
            Return
        End If
        Try
            Dim safeMacroOwner = GetSafeMacroOwner(macroOwner)
            Me.Editor.CloseMacro(safeMacroOwner, macroID)
        Catch ex As Runtime.Remoting.RemotingException
            Return
        End Try
    End Sub

    Public Overrides Sub CloseAllMacrosInMacroOwner(macroOwner As QDVUserAPI.IMacroOwner)
        If Me.Editor Is Nothing OrElse Me.Editor.IsClosed Then
            Return
        End If
        Try
            Dim safeMacroOwner = GetSafeMacroOwner(macroOwner)
            Me.Editor.CloseAllMacrosInMacroOwner(safeMacroOwner)
        Catch ex As Runtime.Remoting.RemotingException
            Return
        End Try
    End Sub

    Public Overrides Sub CloseEditor()
        If Me.Editor Is Nothing OrElse Me.Editor.IsClosed Then
            Return
        End If
        Try
            Me.Editor.Close()
        Catch ex As Runtime.Remoting.RemotingException
            Return
        End Try
    End Sub

    Private ReadOnly _QdvEnvironment As IQdvEnvironment
    Public Overrides ReadOnly Property QdvEnvironment As IQdvEnvironment
        Get
            Return _QdvEnvironment
        End Get
    End Property

    ''' <summary>
    ''' Holds the lock so it never reads the channel while GetConnector is creating or starting the
    ''' server. Returns Nothing when the server is not active or has no URL for the URI.
    ''' </summary>
    Public Overrides ReadOnly Property Url As String
        Get
            SyncLock lock
                If serverActive Then
                    Dim urls = serverChannel.GetUrlsForUri(connectorObjectUri)
                    If urls.Length > 0 Then
                        Return urls(0)
                    End If
                End If
                Return Nothing
            End SyncLock
        End Get
    End Property

End Class

Public Class RemotingEditorProvider
    Implements IEditorProvider

    Private connector As IEditorConnector
    Sub New(connector As IEditorConnector)
        Me.connector = connector
    End Sub

    Private Const EDITOR_EXECUTABLE_NAME As String = "Qdv.StandaloneEditor"

    ''' <summary>
    ''' Shared by all providers; every launched editor process is added to this one manager.
    ''' </summary>
    Private Shared editorJob As ChildProcessManager = New ChildProcessManager

    ''' <summary>
    ''' Returns no editor object. The launched process gets the connector URL, and callers then use
    ''' WaitUntilEditorIsConnected.
    ''' </summary>
    Public Function CreateEditor() As IEditor Implements IEditorProvider.CreateEditor
        Me.KillExistingStandaloneEditors()
        Me.LaunchStandaloneEditor()
        Return Nothing
    End Function

    ''' <summary>
    ''' Kills only processes whose command line contains the executable name and whose parent is
    ''' this process. Same-named editors started elsewhere are left running. Errors on one process
    ''' skip to the next, and every Process object is disposed.
    ''' </summary>
    Private Sub KillExistingStandaloneEditors()
        Try
            Dim editors = System.Diagnostics.Process.GetProcessesByName(EDITOR_EXECUTABLE_NAME)
            Dim currentProcessId As Integer
            Using currentProcess = Process.GetCurrentProcess()
                currentProcessId = currentProcess.Id
            End Using
            For Each editor In editors
                Dim editorExProcess As ProcessEx = Nothing
                Try
                    editorExProcess = New ProcessEx(editor)
                    If editorExProcess.CommandLine.ToLower().Contains(String.Format("{0}.exe", EDITOR_EXECUTABLE_NAME).ToLower()) AndAlso editorExProcess.ParentProcessId = currentProcessId AndAlso Not editor.HasExited Then
                        editor.Kill()
                    End If
                Catch ex As Exception
                Finally
                    ' The CObj cast allows the disposal check whether or not ProcessEx statically
                    ' implements IDisposable.
                    Dim disposableWrapper = TryCast(CObj(editorExProcess), IDisposable)
                    If disposableWrapper IsNot Nothing Then disposableWrapper.Dispose()
                    editor.Dispose()
                End Try
            Next editor
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LaunchStandaloneEditor()
        ' The editor executable must sit beside the executing assembly. If it is missing, a
        ' FileNotFoundException carrying the path is thrown.
        Dim executablePath = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), String.Format("{0}.exe", EDITOR_EXECUTABLE_NAME))
        If Not System.IO.File.Exists(executablePath) Then
            Throw New System.IO.FileNotFoundException(executablePath)
        End If
        ' Url is the only argument. When the server is not active it is Nothing, so the editor
        ' starts without a connector address.
        Dim editorProcess = Process.Start(New ProcessStartInfo() With {.FileName = executablePath, .Arguments = connector.Url, .WindowStyle = ProcessWindowStyle.Normal})
        Try
            ' If the process cannot be added to the manager, the editor still runs.
            editorJob.AddProcess(editorProcess)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Polls every 50 ms; a timeout of 10 seconds gives 10000 ms, about 200 checks. A value of zero
    ''' or less returns False without checking. Values above 2147483 overflow the Integer
    ''' multiplication and throw OverflowException.
    ''' </summary>
    Public Function WaitUntilEditorIsConnected(timeoutSeconds As Integer) As Boolean Implements IEditorProvider.WaitUntilEditorIsConnected
        Dim startTime As DateTime = DateTime.Now
        Dim timeoutMilliseconds As Integer = timeoutSeconds * 1000
        While DateTime.Now.Subtract(startTime).TotalMilliseconds < timeoutMilliseconds
            If connector.IsEditorConnected Then
                Return True
            End If
            System.Threading.Thread.Sleep(50)
        End While
        Return False
    End Function
End Class

''' <summary>
''' A remotable wrapper around an execution context provider that runs each forwarded call on the
''' dispatcher captured at construction.
''' </summary>
Friend Class RemotingExecutionContextProvider
    Inherits MarshalByRefObject
    Implements QDVUserAPI.IExecutionContextProvider

    Private ReadOnly executionContextProvider As QDVUserAPI.IExecutionContextProvider
    Private ReadOnly dispatcher As System.Windows.Threading.Dispatcher

    Sub New(executionContextProvider As QDVUserAPI.IExecutionContextProvider)
        ' CurrentDispatcher belongs to the constructing thread and creates one if that thread has
        ' none. It must therefore be built on the thread that owns the wrapped provider.
        Me.dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
        Me.executionContextProvider = executionContextProvider
    End Sub

    Public ReadOnly Property CancellationToken As Threading.CancellationToken Implements QDVUserAPI.IExecutionContextProvider.CancellationToken
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Public ReadOnly Property QdvProxy As QDVUserAPI.QdvProxy Implements QDVUserAPI.IExecutionContextProvider.QdvProxy
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    ''' <summary>
    ''' Invoke at Send priority blocks the remote caller until the wrapped call finishes on the
    ''' dispatcher thread.
    ''' </summary>
    Public Sub MakeExecutionCancelable(debugMode As Boolean) Implements QDVUserAPI.IExecutionContextProvider.MakeExecutionCancelable
        dispatcher.Invoke(New Action(Of Boolean)(AddressOf executionContextProvider.MakeExecutionCancelable),
                          System.Windows.Threading.DispatcherPriority.Send,
                          debugMode)
    End Sub

    ''' <summary>
    ''' Waits up to 5 seconds. If the call is still queued, it is aborted so it never runs. If it
    ''' has started, the wait continues without a limit. Completed or aborted operations need
    ''' nothing more.
    ''' </summary>
    Public Sub CancelExecution() Implements QDVUserAPI.IExecutionContextProvider.CancelExecution
        Dim cancelOperation = dispatcher.BeginInvoke(New Action(AddressOf executionContextProvider.CancelExecution),
                                                    System.Windows.Threading.DispatcherPriority.Send)
        Dim waitTime = TimeSpan.FromSeconds(5)
        Select Case cancelOperation.Wait(waitTime)
            Case System.Windows.Threading.DispatcherOperationStatus.Pending
                cancelOperation.Abort()
            Case System.Windows.Threading.DispatcherOperationStatus.Executing
                cancelOperation.Wait()
            Case Else
                ' Do nothing
        End Select
    End Sub

    Public Sub OnBeforeMacroExecute(context As UserApi.ICommonCallingContext) Implements QDVUserAPI.IExecutionContextProvider.OnBeforeMacroExecute
        Throw New NotImplementedException()
    End Sub
    Public Sub OnAfterMacroExecute(context As UserApi.ICommonCallingContext) Implements QDVUserAPI.IExecutionContextProvider.OnAfterMacroExecute
        Throw New NotImplementedException()
    End Sub
    Public Sub UpdateMacroButton(macroButtonNumber As Integer, macroButtonNewData As QDAPI.Estimate.ButtonMacros) Implements QDVUserAPI.IExecutionContextProvider.UpdateMacroButton
        Throw New NotImplementedException()
    End Sub
    Public Function OnAfterExecutionCanceled() As Boolean Implements QDVUserAPI.IExecutionContextProvider.OnAfterExecutionCanceled
        ' Blocks at Normal priority and returns the wrapped provider's result to the remote
        ' caller.
        Return dispatcher.Invoke(Of Boolean)(New Func(Of Boolean)(AddressOf executionContextProvider.OnAfterExecutionCanceled), System.Windows.Threading.DispatcherPriority.Normal)
    End Function

    Public Function GetCallingContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As UserApi.ICommonCallingContext Implements QDVUserAPI.IExecutionContextProvider.GetCallingContextForUserMacros
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Returning Nothing gives the object an unlimited lease, so its remote proxy does not expire
    ''' while the editor holds it.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function
End Class
