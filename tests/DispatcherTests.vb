' Tests the Dispatcher, which takes the handlers from the host object given to its constructor.
' Methods marked with ActionHandler handle the action named in the attribute. Dispatch reads the
' message's type and payload, converts the payload to the type declared in the attribute, and
' passes the connection id or the caller's callbacks as the handler's parameters ask. Unmarked
' methods and unregistered actions are ignored. The last test covers ClientConnection, a shared
' registry of named connections that is looked up by the thread that added them.
Imports Newtonsoft.Json.Linq

Public Class DispatcherTests

    ''' <summary>
    ''' The property names a and b match the payload's JSON keys.
    ''' </summary>
    Public Class SumPayload
        Public Property a As Integer
        Public Property b As Integer
    End Class

    Public Class Host
        ''' <summary>
        ''' No message dispatched in these tests produces -1, so an unchanged -1 shows that no
        ''' handler ran.
        ''' </summary>
        Public LastSum As Integer = -1
        Public LastConnection As String

        ''' <summary>
        ''' The attribute's second argument is the type the payload is converted to: {a:2, b:3}
        ''' becomes a SumPayload holding 2 and 3.
        ''' </summary>
        <Dispatcher.ActionHandler("ADD", GetType(SumPayload))>
        Public Function Add(connectionId As String, payload As SumPayload) As Object
            LastConnection = connectionId
            LastSum = payload.a + payload.b
            Return LastSum
        End Function

        ''' <summary>
        ''' Without the attribute this method must not be reached, even by a message whose type is
        ''' its name; -100 would show that it had been.
        ''' </summary>
        Public Function NotAHandler(payload As SumPayload) As Object
            LastSum = -100
            Return Nothing
        End Function
    End Class

    Public Class CallbacksHost
        Public Received As Dispatcher.ClientsCallbacks

        ''' <summary>
        ''' No payload type is given, and the handler's only parameter receives the callbacks.
        ''' </summary>
        <Dispatcher.ActionHandler("PING")>
        Public Function Ping(callbacks As Dispatcher.ClientsCallbacks) As Object
            Received = callbacks
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub RoutesAnActionToItsMarkedHandler()
        Dim host As New Host
        ' Nothing is passed as the first constructor argument; the handlers come from host.
        Dim d As New Dispatcher.Dispatcher(Nothing, host)
        ' Json.NET's parser accepts the unquoted keys and single quotes used here.
        d.Dispatch(JObject.Parse("{type:'ADD', payload:{a:2, b:3}}"), New Dispatcher.ClientsCallbacks(), "c1")
        Assert.Equal(5, host.LastSum)
        Assert.Equal("c1", host.LastConnection)
    End Sub

    <Fact>
    Public Sub IgnoresUnknownAndUnregisteredActions()
        Dim host As New Host
        Dim d As New Dispatcher.Dispatcher(Nothing, host)
        d.Dispatch(JObject.Parse("{type:'NotAHandler', payload:{a:2, b:3}}"), New Dispatcher.ClientsCallbacks(), "c1")
        Assert.Equal(-1, host.LastSum)
        ' After Unregister, the same message that summed 2 and 3 in the first test leaves LastSum
        ' at -1.
        d.Unregister("ADD")
        d.Dispatch(JObject.Parse("{type:'ADD', payload:{a:2, b:3}}"), New Dispatcher.ClientsCallbacks(), "c1")
        Assert.Equal(-1, host.LastSum)
    End Sub

    <Fact>
    Public Sub AHandlerWithOnlyCallbacksGetsTheCallersCallbacks()
        Dim host As New CallbacksHost
        Dim d As New Dispatcher.Dispatcher(Nothing, host)
        ' Assert.Same checks that this very instance, built with three no-op delegates, reaches
        ' the handler.
        Dim callbacks As New Dispatcher.ClientsCallbacks(Sub(m, a) Return, Sub(m, a) Return, Sub(m, a) Return)
        d.Dispatch(JObject.Parse("{type:'PING', payload:{}}"), callbacks, "c1")
        Assert.Same(callbacks, host.Received)
    End Sub

    <Fact>
    Public Sub RepliesGoToTheConnectionOfTheCallingThread()
        Dim first As New Dispatcher.ClientConnection With {.UserID = "user"}
        Dim second As New Dispatcher.ClientConnection With {.UserID = "user"}
        Try
            Dispatcher.ClientConnection.AddClientConnection("first", first)
            ' The second connection has the same UserID but is added from another thread. The
            ' lookup on the test thread still returns first, so connections are found by thread,
            ' not by user.
            Dim other As New Threading.Thread(Sub() Dispatcher.ClientConnection.AddClientConnection("second", second))
            other.Start()
            other.Join()
            Assert.Same(first, Dispatcher.ClientConnection.GetClientConnectionFromCurrentThread())
        Finally
            ' The registry is shared across tests, so both entries are removed even when an
            ' assertion fails.
            Dispatcher.ClientConnection.RemoveClientConnection("first")
            Dispatcher.ClientConnection.RemoveClientConnection("second")
        End Try
    End Sub

End Class
