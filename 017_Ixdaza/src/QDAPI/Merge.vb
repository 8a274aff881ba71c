Imports System.Data

Namespace QDAPI.EstimateData

    ''' <summary>An item of the WBS as the merge of estimates shows it.</summary>
    Public Class BoQRow
        Public BOQHexIndex As String = ""
        ''' <summary>A task (it has minutes), not a branch.</summary>
        Public BOQIsAMinute As Boolean
        Public BOQLabel As String = ""
        Public BOQDescription As String = ""

        ''' <summary>Every item of the WBS of the current version of an estimate, in the order of the screen.</summary>
        Public Shared Function ReadAll(ByVal Estimate As Estimate) As List(Of BoQRow)
            Dim result As New List(Of BoQRow)
            For Each r As DataRow In Estimate.GetDataTable("SELECT BoQHexIndex, BoQIsAMinute, BoQLabel, BoQDataMemo, BoQDescription FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 AND LENGTH(BoQHexIndex) = 24 ORDER BY BoQPosOnScreen, BoQHexIndex",
                                                          Estimate.P("@Version", Estimate.ProgressStatement)).Rows
                Dim row As New BoQRow With {.BOQHexIndex = CStr(r(0)), .BOQIsAMinute = CInt(If(IsDBNull(r(1)), 0, r(1))) <> 0, .BOQLabel = CStr(If(IsDBNull(r(2)), "", r(2)))}
                ' The description of the item; the first row of its memo when the column is empty.
                row.BOQDescription = CStr(If(IsDBNull(r(4)), "", r(4)))
                Dim memo = TryCast(r(3), Byte())
                If row.BOQDescription = "" AndAlso memo IsNot Nothing Then
                    Try
                        Dim img = BlobManager.GetBoqTaskImage(memo)
                        If img IsNot Nothing AndAlso img.BoQTaskBuffer IsNot Nothing AndAlso img.BoQTaskBuffer.Length > 0 Then row.BOQDescription = img.BoQTaskBuffer(0).Description
                    Catch
                    End Try
                End If
                result.Add(row)
            Next
            Return result
        End Function
    End Class

    ''' <summary>
    ''' Copies minutes from one estimate into another (the merge of estimates): the rows of a task
    ''' of the source are added after the rows of a task of the destination.
    ''' </summary>
    Public Class MergeEstimate

        Private ReadOnly _Source As Estimate
        Private ReadOnly _Destination As Estimate
        Private Const SourceAlias As String = "MergeSource"

        Public Sub New(ByVal Source As Estimate, ByVal Destination As Estimate)
            _Source = Source
            _Destination = Destination
        End Sub

        ''' <summary>Copies the rows of a task of the source after the rows of a task of the destination. Returns the number of rows copied.</summary>
        Private Function CopyTask(sourceTask As String, destinationTask As String) As Integer
            Dim last = _Source.Scalar("SELECT MAX(LineNumber) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task",
                                      Estimate.P("@Version", _Source.ProgressStatement), Estimate.P("@Task", sourceTask))
            If last Is Nothing OrElse IsDBNull(last) OrElse CInt(last) < 1 Then Return 0
            Dim destinationLast = _Destination.Scalar("SELECT MAX(LineNumber) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task",
                                                      Estimate.P("@Version", _Destination.ProgressStatement), Estimate.P("@Task", destinationTask))
            Dim shift = If(destinationLast Is Nothing OrElse IsDBNull(destinationLast), 0, CInt(destinationLast))
            Dim copied = _Destination.CopyMinuteRowsBetween(SourceAlias, _Source.ProgressStatement, sourceTask, 1, CInt(last),
                                                            "main", _Destination.ProgressStatement, destinationTask, shift, True)
            _Destination.FlagAllRowsAsDirty(destinationTask)
            Return copied
        End Function

        Private Sub Run(action As Action)
            If _Source.IsTransactionPending() Then Throw New InvalidOperationException("The source estimate has a pending transaction.")
            _Destination.AttachEstimate(_Source.FullPathInCache, SourceAlias, True)
            Dim owned = _Destination.BeginOwnTransaction()
            Try
                action()
                _Destination.EndOwnTransaction(owned, True)
            Catch
                _Destination.EndOwnTransaction(owned, False)
                Throw
            Finally
                _Destination.AttachEstimate("", SourceAlias, False)
            End Try
            _Destination.MustBeSaved = True
        End Sub

        ''' <summary>Adds the rows of the overhead minute of the source to the overhead minute of the destination.</summary>
        Public Sub MergeOverheadMinute(ByVal UseDatabaseOfEstimate As Boolean)
            Run(Sub() CopyTask(Common.OverheadMinuteIndex, Common.OverheadMinuteIndex))
        End Sub

        ''' <summary>Adds the rows of each source task to its destination task. Returns the number of rows copied.</summary>
        Public Function CopyMatchingTasks(ByVal Pairs As List(Of (BoQRow, BoQRow)), ByVal Merge As MergeEstimate, ByVal UseDatabaseOfEstimate As Boolean, ByVal ForceToEvaluatePerformances As Boolean) As Integer
            Dim total As Integer = 0
            Run(Sub()
                    For Each pair In Pairs
                        Dim sourceTask = pair.Item1.BOQHexIndex
                        Dim linked = _Source.Scalar("SELECT BoQLinkedToParent FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex",
                                                    Estimate.P("@Version", _Source.ProgressStatement), Estimate.P("@Hex", sourceTask))
                        If linked IsNot Nothing AndAlso Not IsDBNull(linked) AndAlso CStr(linked) <> "" Then sourceTask = CStr(linked)
                        total += CopyTask(sourceTask, pair.Item2.BOQHexIndex)
                    Next
                End Sub)
            Return total
        End Function

    End Class

End Namespace

Namespace QDAPI.UiServices

    ''' <summary>What the window of the merge of estimates asks of the API.</summary>
    Public Class MergeEstimate

        ''' <summary>Fills a tree with the WBS of an estimate: each node is named by the index of its item and carries its BoQRow.</summary>
        Public Shared Sub LoadWbsTreeView(ByVal Estimate As Estimate, ByVal Tree As TreeView)
            Tree.BeginUpdate()
            Try
                Tree.Nodes.Clear()
                Dim nodes As New Dictionary(Of String, TreeNode)
                For Each row In EstimateData.BoQRow.ReadAll(Estimate)
                    Dim node As New TreeNode((row.BOQLabel & " " & row.BOQDescription).Trim()) With {.Name = row.BOQHexIndex, .Tag = row}
                    Dim level = Common.SignificantLevel(row.BOQHexIndex)
                    Dim parent As TreeNode = Nothing
                    If level > 1 AndAlso nodes.TryGetValue(Common.SignificantPart(row.BOQHexIndex).Substring(0, (level - 1) * 3).PadRight(24, "0"c), parent) Then
                        parent.Nodes.Add(node)
                    Else
                        Tree.Nodes.Add(node)
                    End If
                    nodes(row.BOQHexIndex) = node
                Next
                If Tree.Nodes.Count > 0 Then Tree.Nodes(0).Expand()
            Finally
                Tree.EndUpdate()
            End Try
        End Sub

    End Class

End Namespace
