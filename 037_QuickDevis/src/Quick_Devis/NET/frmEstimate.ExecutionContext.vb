' Part of the estimate form that exposes an execution context: cancellation requests are passed on
' to a privately owned ExecutionCancellationManager, whose token is published to callers, and a
' QdvProxy is built on first access and then reused. The form also builds its window caption from
' the estimate path and an optional profile file, shortening long paths.
Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Implements MelneRia.IEstimateOptions
    Implements Global.QDAPI.IMacrosFrmEstimate
    Implements QDVUserAPI.IExecutionContextProvider

#Region "IExecutionContextProvider 1/2"
    ''' <summary>
    ''' One manager per form, created with it, so every run started through this form shares the
    ''' same token.
    ''' </summary>
    Private ReadOnly cancellationManager As QDVUserAPI.ExecutionCancellationManager = New QDVUserAPI.ExecutionCancellationManager()

    Public ReadOnly Property CancellationToken As System.Threading.CancellationToken Implements QDVUserAPI.IExecutionContextProvider.CancellationToken
        Get
            Return cancellationManager.CancellationToken
        End Get
    End Property
    Private _QdvProxy As QDVUserAPI.QdvProxy
    Public ReadOnly Property QdvProxy As QDVUserAPI.QdvProxy Implements QDVUserAPI.IExecutionContextProvider.QdvProxy
        Get
            ' Built on first use, so MyAPI and EstimateHandler must already be set by then; later
            ' reads return the same cached instance.
            If _QdvProxy Is Nothing Then
                _QdvProxy = New QDVUserAPI.QdvProxy(MyAPI, EstimateWithFrmFactory.GetFactory(MyAPI, EstimateHandler), Nothing)
            End If
            Return _QdvProxy
        End Get
    End Property
    Public Sub MakeExecutionCancelable(debugMode As Boolean) Implements QDVUserAPI.IExecutionContextProvider.MakeExecutionCancelable
        Me.cancellationManager.MakeExecutionCancelable(debugMode)
    End Sub
    Public Sub CancelExecution() Implements QDVUserAPI.IExecutionContextProvider.CancelExecution
        Me.cancellationManager.CancelExecution()
    End Sub
    Public Function OnAfterExecutionCanceled() As Boolean Implements QDVUserAPI.IExecutionContextProvider.OnAfterExecutionCanceled
        Return Me.cancellationManager.OnAfterExecutionCanceled()
    End Function
#End Region

    ''' <summary>
    ''' An empty profile gives just the full estimate path; otherwise both paths are shortened and
    ''' the profile goes in brackets.
    ''' </summary>
    Friend Sub AdaptCaptionWithProfileFileName(ByVal ProfileFile As String)

        If ProfileFile <> "" Then

            Dim ShortenedEstimatePath As String = MatchingEstimate.FullPathOnDisk
            Dim FileDecomposed() = MatchingEstimate.FullPathOnDisk.Split("\")
            ' Only paths with more than four segments are shortened, keeping the first two and the
            ' last two: "C:\a\b\c\d.qdv" splits into 5 parts and becomes "C:\a\...\c\d.qdv".
            If FileDecomposed.Count > 4 Then ShortenedEstimatePath = FileDecomposed(0) & "\" & FileDecomposed(1) & "\...\" & FileDecomposed(FileDecomposed.Count - 2) & "\" & FileDecomposed(FileDecomposed.Count - 1)

            FileDecomposed = ProfileFile.Split("\")
            If FileDecomposed.Count > 4 Then ProfileFile = FileDecomposed(0) & "\" & FileDecomposed(1) & "\...\" & FileDecomposed(FileDecomposed.Count - 2) & "\" & FileDecomposed(FileDecomposed.Count - 1)

            Me.Text = ShortenedEstimatePath & "    (" & ProfileFile & ")"
        Else
            Me.Text = MatchingEstimate.FullPathOnDisk
        End If

    End Sub
End Class

End Namespace
