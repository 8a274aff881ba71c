' Models a task with no identity of its own in the WBS: depth is fixed at 1 and kind at Article.
' Every field read, field write, deletion and sub-task creation throws InvalidOperationException.
' The minute is the only data that can be read, and it is built from the underlying estimate.
Imports Ixdaza.UserApi

Friend Class VirtualTask
    Inherits Task


    ''' <summary>
    ''' The base receives Nothing for its third and sixth arguments; only the WBS, the hex id and
    ''' the two estimates are kept.
    ''' </summary>
    Public Sub New(ByVal wbs As Wbs, ByVal hexId As String, underlyingEstimate As QDAPI.Estimate, ByVal apiEstimate As QDVEstimate)
        MyBase.New(wbs, hexId, Nothing, underlyingEstimate, apiEstimate, Nothing)
    End Sub

    Public Overrides ReadOnly Property DepthLevel As Integer
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property Kind As Ixdaza.UserApi.TaskKind
        Get
            Return TaskKind.Article
        End Get
    End Property

    ''' <summary>
    ''' Records that the lookup ran, so an absent minute is cached as Nothing too and the Minute is
    ''' constructed at most once.
    ''' </summary>
    Private minuteResolved As Boolean = False
    Private _Minute As Minute = Nothing
    Public Overrides ReadOnly Property Minute As Ixdaza.UserApi.IMinute
        Get
            If Me.minuteResolved = False Then
                _Minute = New Minute(Me, Me.underlyingEstimate, Me.apiEstimate)
                ' A minute with zero rows is reported as Nothing rather than as an empty minute.
                If _Minute.GetRowsCount < 1 Then _Minute = Nothing
                Me.minuteResolved = True
            End If
            Return _Minute
        End Get

    End Property

    ''' <summary>
    ''' All mutating and field access members throw instead of doing nothing, so callers cannot
    ''' mistake a virtual task for one backed by data.
    ''' </summary>
    Public Overrides Sub DeleteTask(Optional ByVal AllowMoveDataUp As Boolean = False, Optional ByVal AutoRenumbering As Boolean = True)
        Throw New InvalidOperationException("The task is only virtual.")
    End Sub

    Public Overrides Sub SetFieldsValuesToDb(ByVal ColumnNamesWithValues As System.Collections.Generic.Dictionary(Of String, Object))
        Throw New InvalidOperationException("The task is only virtual.")
    End Sub

    Public Overrides Sub SetFieldValue(ByVal ColumnName As String, ByVal NewValue As Object, Optional ByVal WriteWhereForBranches As Ixdaza.UserApi.PositionInWbsBranch = Ixdaza.UserApi.PositionInWbsBranch.entireBranch)
        Throw New InvalidOperationException("The task is only virtual.")
    End Sub

    Public Overrides Function CreateNewSubTask() As Ixdaza.UserApi.ITask
        Throw New InvalidOperationException("The task is only virtual.")
    End Function

    Public Overrides Function GetFieldsValuesFromDb(ByVal ColumnIDs As System.Collections.Generic.List(Of String)) As System.Collections.Generic.Dictionary(Of String, Object)
        Throw New InvalidOperationException("The task is only virtual.")
    End Function

    Public Overrides Function GetFieldValue(ByVal ColumnName As String, ByVal ReadWhereForBranches As Ixdaza.UserApi.PositionInWbsBranch) As Object
        Throw New InvalidOperationException("The task is only virtual.")
    End Function
End Class
