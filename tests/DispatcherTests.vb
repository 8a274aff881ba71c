Imports Newtonsoft.Json.Linq

Public Class DispatcherTests

    Public Class SumPayload
        Public Property a As Integer
        Public Property b As Integer
    End Class

    Public Class Host
        Public LastSum As Integer = -1
        Public LastConnection As String

        <Dispatcher.ActionHandler("ADD", GetType(SumPayload))>
        Public Function Add(connectionId As String, payload As SumPayload) As Object
            LastConnection = connectionId
            LastSum = payload.a + payload.b
            Return LastSum
        End Function

        Public Function NotAHandler(payload As SumPayload) As Object
            LastSum = -100
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub RoutesAnActionToItsMarkedHandler()
        Dim host As New Host
        Dim d As New Dispatcher.Dispatcher(Nothing, host)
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
        d.Unregister("ADD")
        d.Dispatch(JObject.Parse("{type:'ADD', payload:{a:2, b:3}}"), New Dispatcher.ClientsCallbacks(), "c1")
        Assert.Equal(-1, host.LastSum)
    End Sub

End Class
