' Supplies macro execution context without a calling tab page. Cancellation calls are forwarded to
' an owned ExecutionCancellationManager. A single QdvProxy is built on first use from the
' QDAPI.Common given to the constructor, and each calling context is created from that proxy's
' manager. The before and after execution hooks and macro button updates do nothing.
Imports System.Threading
Imports Ixdaza.UserApi

Class NoContextExecutionContextProvider
    Implements IExecutionContextProvider

    Private ReadOnly qdvApi As QDAPI.Common
    Private ReadOnly cancellationManager As ExecutionCancellationManager = New ExecutionCancellationManager
    Private _QdvProxy As QdvProxy

    ''' <summary>
    ''' Interface members are implemented as Private, so callers can reach them only through
    ''' IExecutionContextProvider.
    ''' </summary>
    Private ReadOnly Property CancellationToken As CancellationToken Implements IExecutionContextProvider.CancellationToken
        Get
            Return cancellationManager.CancellationToken
        End Get
    End Property

    Private ReadOnly Property QdvProxy As QdvProxy Implements IExecutionContextProvider.QdvProxy
        Get
            ' The proxy is created on first access and then reused, so every calling context
            ' shares it; its two other constructor arguments are Nothing.
            If Me._QdvProxy Is Nothing Then
                Me._QdvProxy = New QdvProxy(Me.qdvApi, Nothing, Nothing)
            End If
            Return Me._QdvProxy
        End Get
    End Property

    Public Sub New(qdvApi As QDAPI.Common)
        Me.qdvApi = qdvApi
    End Sub

    Private Sub MakeExecutionCancelable(debugMode As Boolean) Implements IExecutionContextProvider.MakeExecutionCancelable
        cancellationManager.MakeExecutionCancelable(debugMode)
    End Sub

    Private Sub CancelExecution() Implements IExecutionContextProvider.CancelExecution
        cancellationManager.CancelExecution()
    End Sub

    Private Function OnAfterExecutionCanceled() As Boolean Implements IExecutionContextProvider.OnAfterExecutionCanceled
        Return cancellationManager.OnAfterExecutionCanceled()
    End Function

    Public Function GetCallingContextForUserMacros(
        callingEventName As String,
        isFromEventMacro As Boolean,
        isForeignMacro As Boolean
    ) As ICommonCallingContext Implements IExecutionContextProvider.GetCallingContextForUserMacros
        ' Each call builds a new context with tab page NO_TAB_PAGE, set ID -1, no user object and
        ' MustCancel cleared, then copies in the caller's event details.
        Dim ctx As New QDVAPIFunctions.CallingContext(Me.QdvProxy.QdvManager)
        ctx.CallingTabPage = QDAPI.CallingTabPage.NO_TAB_PAGE
        ctx.MustCancel = False
        ctx.UserDefinedObject = Nothing
        ctx.CallingContextSetInfo.ID = -1
        ctx.CallingEventName = callingEventName
        ctx.IsFromEventMacro = isFromEventMacro
        ctx.IsForeignMacro = isForeignMacro
        Return ctx
    End Function

    Public Sub OnBeforeMacroExecute(context As ICommonCallingContext) Implements IExecutionContextProvider.OnBeforeMacroExecute
    End Sub

    Public Sub OnAfterMacroExecute(context As ICommonCallingContext) Implements IExecutionContextProvider.OnAfterMacroExecute
    End Sub

    Public Sub UpdateMacroButton(macroButtonNumber As Integer, macroButtonNewData As QDAPI.Estimate.ButtonMacros) Implements IExecutionContextProvider.UpdateMacroButton
    End Sub
End Class
