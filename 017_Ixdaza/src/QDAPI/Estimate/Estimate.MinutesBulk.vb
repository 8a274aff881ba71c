Imports System.Data
Imports System.Globalization

Namespace QDAPI

    Partial Public Class Estimate

#Region "Operations on every minute of the version (user API: IEstimateVersion)"

        ''' <summary>
        ''' The rows of every minute of the current version (detail rows only; the database of the
        ''' estimate left out unless asked), in task and line order.
        ''' </summary>
        Private Function LoadAllDetailRows(Optional withDatabaseOfEstimate As Boolean = False) As List(Of MinuteRowImage)
            Return LoadMinuteRowsWhere("ProgressStatementItBelongs = @Version AND LineNumber > 0" & If(withDatabaseOfEstimate, "", " AND TaskIndex <> @Db"),
                                       P("@Version", ProgressStatement), P("@Db", DatabaseOfEstimateIndex))
        End Function

        ''' <summary>True when a value of a row equals the value asked (numbers compared as numbers, texts ignoring case; Nothing/DBNull = "").</summary>
        Private Shared Function MinuteValueMatches(actual As Object, wanted As Object) As Boolean
            If actual Is DBNull.Value Then actual = Nothing
            If wanted Is DBNull.Value Then wanted = Nothing
            If actual Is Nothing OrElse wanted Is Nothing Then
                Return If(actual, "").ToString() = If(wanted, "").ToString()
            End If
            Dim a As Double, b As Double
            If (TypeOf wanted Is Double OrElse TypeOf wanted Is Single OrElse TypeOf wanted Is Integer OrElse TypeOf wanted Is Long OrElse TypeOf wanted Is Decimal OrElse TypeOf wanted Is Boolean) AndAlso
               Double.TryParse(Convert.ToString(actual, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, a) Then
                b = Convert.ToDouble(wanted, CultureInfo.InvariantCulture)
                Return Math.Abs(a - b) <= 0.0000000001 * Math.Max(1, Math.Abs(b))
            End If
            Return String.Equals(Convert.ToString(actual, CultureInfo.InvariantCulture), Convert.ToString(wanted, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Writes UpdateFields into every row of the minutes of the version whose fields equal all
        ''' of IdentifyFields (empty or Nothing: every row) and none of ExcludeFields. With
        ''' OnlyFlagForRecalc the tasks are only flagged to be computed, otherwise they are computed
        ''' at once. Returns the number of rows written.
        ''' </summary>
        Public Function WriteRowInfoForUpdate(IdentifyFields As Dictionary(Of String, Object), UpdateFields As Dictionary(Of String, Object),
                                              Optional OnlyFlagForRecalc As Boolean = True, Optional ExcludeFields As Dictionary(Of String, Object) = Nothing) As Integer
            If UpdateFields Is Nothing OrElse UpdateFields.Count = 0 Then Return 0
            If VersionFrozen Then Throw New InvalidOperationException("The version of the estimate is frozen.")
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim places As New Dictionary(Of String, MinuteFieldPlace)(StringComparer.OrdinalIgnoreCase)
            Dim matching As New List(Of KeyValuePair(Of String, Integer))
            For Each image In LoadAllDetailRows()
                Dim ok As Boolean = True
                If IdentifyFields IsNot Nothing Then
                    For Each kvp In IdentifyFields
                        If Not MinuteValueMatches(MinuteRowValue(image, kvp.Key, definitions, places), kvp.Value) Then
                            ok = False
                            Exit For
                        End If
                    Next
                End If
                If ok AndAlso ExcludeFields IsNot Nothing Then
                    For Each kvp In ExcludeFields
                        If MinuteValueMatches(MinuteRowValue(image, kvp.Key, definitions, places), kvp.Value) Then
                            ok = False
                            Exit For
                        End If
                    Next
                End If
                If ok Then matching.Add(New KeyValuePair(Of String, Integer)(CStr(image.Row("TaskIndex")), image.LineNumber))
            Next
            If matching.Count = 0 Then Return 0
            Dim owned = BeginOwnTransaction()
            Try
                For Each row In matching
                    Dim fields As New Dictionary(Of String, Object)(UpdateFields, StringComparer.OrdinalIgnoreCase)
                    WriteRowInfo(fields, row.Key, row.Value, False, True, True, True, True)
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            If Not OnlyFlagForRecalc Then
                For Each task In matching.Select(Function(r) r.Key).Distinct().ToList()
                    ComputeTask(task)
                Next
            End If
            mustrecord = True
            Return matching.Count
        End Function

        ''' <summary>
        ''' The quantity of an item (rows whose Reference is Reference) in the whole estimate: each
        ''' row's quantity times the internal quantity of its task; the overhead minute counted
        ''' unless ExcludeOverheadMinute.
        ''' </summary>
        Public Function GetTotalQuantityForReference(Reference As String, Optional ExcludeOverheadMinute As Boolean = False) As Double
            If String.IsNullOrEmpty(Reference) Then Return 0
            Dim internal As New Dictionary(Of String, Double)(StringComparer.Ordinal)
            For Each row As DataRow In GetDataTable("SELECT BoQLinkedToParent AS Task, SUM(BoQInternalQuantity) AS Quantity FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQIsAMinute <> 0 GROUP BY BoQLinkedToParent",
                                                    P("@Version", ProgressStatement)).Rows
                If row("Task") IsNot DBNull.Value Then internal(CStr(row("Task"))) = If(row("Quantity") Is DBNull.Value, 0.0, CDbl(row("Quantity")))
            Next
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim places As New Dictionary(Of String, MinuteFieldPlace)(StringComparer.OrdinalIgnoreCase)
            Dim total As Double = 0
            For Each image In LoadAllDetailRows()
                Dim task As String = CStr(image.Row("TaskIndex"))
                Dim isHat As Boolean = task = HatIndex
                If isHat AndAlso ExcludeOverheadMinute Then Continue For
                If Not MinuteValueMatches(MinuteRowValue(image, "Reference", definitions, places), Reference) Then Continue For
                Dim factor As Double
                If Not internal.TryGetValue(task, factor) Then
                    If Not isHat Then Continue For ' a minute no item of the BoQ uses
                    factor = 1
                End If
                total += CDbl(image.Row("Quantity")) * factor
            Next
            Return total
        End Function

        ''' <summary>The longest description of the rows whose Reference is Reference ("" when none).</summary>
        Public Function GetLargestDescriptionForReference(Reference As String) As String
            If String.IsNullOrEmpty(Reference) OrElse Reference.Trim() = "" Then Return ""
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim places As New Dictionary(Of String, MinuteFieldPlace)(StringComparer.OrdinalIgnoreCase)
            Dim largest As String = ""
            For Each image In LoadAllDetailRows(True)
                If Not MinuteValueMatches(MinuteRowValue(image, "Reference", definitions, places), Reference) Then Continue For
                Dim description = MinuteRowValue(image, "Description", definitions, places)
                Dim text As String = If(description Is Nothing OrElse description Is DBNull.Value, "", description.ToString())
                If text.Length > largest.Length Then largest = text
            Next
            Return largest
        End Function

        ''' <summary>
        ''' Turns the groups of rows of every minute into sets: the header of a group becomes the
        ''' header of a set (quantity 1 when it had none) and its rows go one level deeper with
        ''' their quantities per unit of it; the group marks go. Unless PreserveSets, the sets
        ''' there were are first flattened (their rows keep their quantities).
        ''' </summary>
        Public Sub ClearSetsAndMakeGroupsSets(PreserveSets As Boolean)
            If VersionFrozen Then Throw New InvalidOperationException("The version of the estimate is frozen.")
            Dim owned = BeginOwnTransaction()
            Try
                If Not PreserveSets Then
                    ExecSql("UPDATE Minutes SET SetDepth = 0, QuantityPerUnit = 1, SetVisibility = 0, DataIsWrong = 1, SellingDataIsWrong = 1 " &
                            "WHERE ProgressStatementItBelongs = @Version AND LineNumber > 0 AND SetDepth <> 0", P("@Version", ProgressStatement))
                End If
                Dim tasks = GetDataTable("SELECT DISTINCT TaskIndex FROM Minutes WHERE ProgressStatementItBelongs = @Version AND LineNumber > 0 AND IsGroupHeader = 1",
                                         P("@Version", ProgressStatement)).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("TaskIndex"))).ToList()
                For Each task In tasks
                    MakeIsGroupHeaderConsistent(task)
                    Dim rows = GetDataTable("SELECT RowID, LineNumber, IsGroupHeader, SetDepth, Quantity FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber > 0 ORDER BY LineNumber",
                                            P("@Version", ProgressStatement), P("@Task", task)).Rows.Cast(Of DataRow)().ToList()
                    ' The groups: a row marked 1 and the rows marked 2 after it.
                    Dim groups As New List(Of Integer())
                    For i As Integer = 0 To rows.Count - 1
                        If CInt(rows(i)("IsGroupHeader")) <> 1 Then Continue For
                        Dim last As Integer = i
                        While last + 1 < rows.Count AndAlso CInt(rows(last + 1)("IsGroupHeader")) = 2
                            last += 1
                        End While
                        groups.Add({i, last})
                    Next
                    ' Last groups first, so the depths of the inner groups are set by their own header.
                    For Each g In groups.AsEnumerable().Reverse()
                        Dim header = rows(g(0))
                        If CDbl(header("Quantity")) = 0 Then ExecSql("UPDATE Minutes SET Quantity = 1 WHERE RowID = @ID", P("@ID", header("RowID")))
                        ' A set header has a depth of 1 or more (0 is a row outside any set).
                        If g(1) > g(0) Then SetStatusOfSet(task, CInt(header("LineNumber")), CInt(rows(g(1))("LineNumber")), Math.Max(1, CInt(header("SetDepth"))), True)
                    Next
                    ExecSql("UPDATE Minutes SET IsGroupHeader = 0 WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND IsGroupHeader <> 0",
                            P("@Version", ProgressStatement), P("@Task", task))
                    AdaptQuantitiesInSets2(task, 1, Integer.MaxValue)
                    FlagTaskForRecalc(task)
                Next
                If Not PreserveSets Then
                    For Each row As DataRow In GetDataTable("SELECT DISTINCT TaskIndex FROM Minutes WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0", P("@Version", ProgressStatement)).Rows
                        If Not tasks.Contains(CStr(row("TaskIndex"))) Then FlagTaskForRecalc(CStr(row("TaskIndex")))
                    Next
                End If
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            MustRecalcDetailRows = True
        End Sub

        ''' <summary>
        ''' Deletes from every minute (not the database of the estimate) the rows whose selling price
        ''' is nil: rows outside the sets, and sets whose header has none (with all their rows); a
        ''' row inside a set goes with its set only.
        ''' The costs are to be computed again first for the prices to be right.
        ''' </summary>
        Public Sub RemoveAllRowsHavingNoSellingPrice()
            If VersionFrozen Then Throw New InvalidOperationException("The version of the estimate is frozen.")
            Dim tasks = GetDataTable("SELECT DISTINCT TaskIndex FROM Minutes WHERE ProgressStatementItBelongs = @Version AND LineNumber > 0 AND TaskIndex <> @Db",
                                     P("@Version", ProgressStatement), P("@Db", DatabaseOfEstimateIndex)).Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("TaskIndex"))).ToList()
            Dim owned = BeginOwnTransaction()
            Try
                For Each task In tasks
                    Dim rows = GetDataTable("SELECT LineNumber, SetDepth, LineSellingTotalPrice FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber > 0 ORDER BY LineNumber",
                                            P("@Version", ProgressStatement), P("@Task", task)).Rows.Cast(Of DataRow)().ToList()
                    ' Blocks of rows: a top row and the rows of its set.
                    Dim blocks As New List(Of Integer())
                    Dim i As Integer = 0
                    While i < rows.Count
                        Dim depth As Integer = CInt(rows(i)("SetDepth"))
                        Dim last As Integer = i
                        ' A row outside the sets (depth 0) stands alone; a header takes its set.
                        While depth >= 1 AndAlso last + 1 < rows.Count AndAlso CInt(rows(last + 1)("SetDepth")) > depth
                            last += 1
                        End While
                        Dim price As Double = If(rows(i)("LineSellingTotalPrice") Is DBNull.Value, 0.0, CDbl(rows(i)("LineSellingTotalPrice")))
                        If price = 0 Then blocks.Add({CInt(rows(i)("LineNumber")), CInt(rows(last)("LineNumber")) - CInt(rows(i)("LineNumber")) + 1})
                        i = last + 1
                    End While
                    If blocks.Count = 0 Then Continue For
                    Dim deleted As Integer = blocks.Sum(Function(b) b(1))
                    For Each block In blocks.AsEnumerable().Reverse()
                        DeleteRowsFromDetail(task, block(0), block(1), False)
                    Next
                    ' A minute keeps at least one (empty) row.
                    If deleted = rows.Count Then InsertRowsIntoDetail(task, 0, 1)
                    FlagTaskForRecalc(task)
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            MustRecalcDetailRows = True
        End Sub

        ''' <summary>The names of the internal articles (the database of the estimate), sorted.</summary>
        Public Function GetArticleNames() As List(Of String)
            Dim result As New List(Of String)
            For Each row As DataRow In GetDataTable("SELECT DISTINCT InternalArticleName FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Db AND InternalArticleName <> '' ORDER BY InternalArticleName",
                                                    P("@Version", ProgressStatement), P("@Db", DatabaseOfEstimateIndex)).Rows
                result.Add(CStr(row("InternalArticleName")))
            Next
            Return result
        End Function

#End Region

#Region "Total mode of the items of the BoQ"

        ''' <summary>
        ''' Takes every item of the BoQ out of the total mode (BoQByTotal: its minute priced the whole
        ''' quantity): the quantities of the top rows of its minute are divided by the quantity of
        ''' the item, so the prices stay the same. Returns the number of items changed.
        ''' </summary>
        Public Function RemoveTotalModeEverywhere() As Integer
            If VersionFrozen Then Throw New InvalidOperationException("The version of the estimate is frozen.")
            Dim items = GetDataTable("SELECT RowID, BoQHexIndex, BoQLinkedToParent, BoQIsAMinute, BoQQuantity FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQByTotal <> 0",
                                     P("@Version", ProgressStatement))
            If items.Rows.Count = 0 Then Return 0
            Dim owned = BeginOwnTransaction()
            Try
                For Each item As DataRow In items.Rows
                    Dim quantity As Double = CDbl(item("BoQQuantity"))
                    Dim task As String = If(item("BoQLinkedToParent") Is DBNull.Value OrElse CStr(item("BoQLinkedToParent")) = "", CStr(item("BoQHexIndex")), CStr(item("BoQLinkedToParent")))
                    If CLng(item("BoQIsAMinute")) <> 0 AndAlso quantity <> 0 AndAlso quantity <> 1 Then
                        ExecSql("UPDATE Minutes SET Quantity = Quantity / @Quantity, DataIsWrong = 1, SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber > 0 AND SetDepth = 0",
                                P("@Quantity", quantity), P("@Version", ProgressStatement), P("@Task", task))
                        AdaptQuantitiesInSets2(task, 1, Integer.MaxValue)
                    End If
                    ExecSql("UPDATE BoQ SET BoQByTotal = 0, BOQDataIsWrong = 1, BOQSellingDataIsWrong = 1 WHERE RowID = @ID", P("@ID", item("RowID")))
                    FlagTaskForRecalc(task)
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            MustRecalcDetailRows = True
            Return items.Rows.Count
        End Function

#End Region

    End Class

End Namespace
