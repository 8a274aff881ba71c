Imports System.Threading

''' <summary>
''' The cancellation of the macro runs of one execution context: a run made cancelable gets a token
''' (DynamicAssemblies then instruments the macro to check it); CancelExecution signals it.
''' </summary>
Public Class ExecutionCancellationManager

    Private tokenSource As CancellationTokenSource = Nothing

    ''' <summary>
    ''' The token of the current run; CancellationToken.None (never cancelled) until a run is made
    ''' cancelable.
    ''' </summary>
    Public ReadOnly Property CancellationToken As CancellationToken
        Get
            If tokenSource Is Nothing Then Return CancellationToken.None
            Return tokenSource.Token
        End Get
    End Property

    ''' <summary>
    ''' Gives the next run a new token (also when the run is stepped in the debugger, debugMode).
    ''' </summary>
    Public Sub MakeExecutionCancelable(debugMode As Boolean)
        If tokenSource IsNot Nothing Then tokenSource.Dispose()
        tokenSource = New CancellationTokenSource()
    End Sub

    ''' <summary>
    ''' Asks the running macro to stop (it does at its next check of the token).
    ''' </summary>
    Public Sub CancelExecution()
        If tokenSource IsNot Nothing Then tokenSource.Cancel()
    End Sub

    ''' <summary>
    ''' Called when the cancelled run has ended: the token is released, so that the next run starts
    ''' uncancelled. True: the run stopped by itself (nothing was stopped by force).
    ''' </summary>
    Public Function OnAfterExecutionCanceled() As Boolean
        If tokenSource IsNot Nothing Then
            tokenSource.Dispose()
            tokenSource = Nothing
        End If
        Return True
    End Function

End Class
