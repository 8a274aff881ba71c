Imports System.Data
Imports System.Globalization

Namespace QDAPI

    Partial Public Class Estimate

#Region "Sets and groups of rows of the minutes"

        ' A set is a header row (SetDepth d, d >= 1) followed by its rows (SetDepth > d). The rows of
        ' a set keep their quantity per unit of the set (QuantityPerUnit): their quantity is that
        ' multiplied by the quantity of the header. A group is a run of rows shown collapsed under a
        ' first row: IsGroupHeader 1 on the first row, 2 on the others.

        Private Function SetDepthsOfTask(taskIndex As String) As SortedDictionary(Of Integer, Integer)
            Dim result As New SortedDictionary(Of Integer, Integer)
            For Each row As DataRow In GetDataTable("SELECT LineNumber, SetDepth FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber > 0 ORDER BY LineNumber",
                                                    P("@Version", ProgressStatement), P("@Task", taskIndex)).Rows
                result(CInt(row("LineNumber"))) = CInt(row("SetDepth"))
            Next
            Return result
        End Function

        ''' <summary>
        ''' The line of the header of the outermost set holding a line (-1 when the line is in no set).
        ''' DepthOfRow receives the depth of the line; NrOfLinesInSet the number of lines of that set,
        ''' its header included. With Depth >= 0, the set looked for is the one whose header has that depth.
        ''' </summary>
        Public Function GetMainHeaderRowOfSet(TaskIndex As String, LineNumber As Integer, ByRef DepthOfRow As Integer, ByRef NrOfLinesInSet As Integer,
                                              Optional Depth As Integer = -1) As Integer
            Dim depths = SetDepthsOfTask(TaskIndex)
            DepthOfRow = 0
            NrOfLinesInSet = 0
            If Not depths.ContainsKey(LineNumber) Then Return -1
            DepthOfRow = depths(LineNumber)
            If DepthOfRow <= 0 Then Return -1
            Dim lines = depths.Keys.ToList()
            Dim index = lines.IndexOf(LineNumber)
            ' Up to the header wanted: the first row above (or this row) with the depth looked for,
            ' or the outermost header (depth 1).
            Dim target As Integer = If(Depth >= 1, Depth, 1)
            Dim header As Integer = -1
            For i As Integer = index To 0 Step -1
                Dim d = depths(lines(i))
                If d <= 0 Then Exit For
                If d = target OrElse (Depth < 0 AndAlso d < target) Then
                    header = i
                    Exit For
                End If
            Next
            If header < 0 Then Return -1
            Dim headerDepth = depths(lines(header))
            Dim last As Integer = header
            While last + 1 < lines.Count AndAlso depths(lines(last + 1)) > headerDepth
                last += 1
            End While
            NrOfLinesInSet = last - header + 1
            Return lines(header)
        End Function

        ''' <summary>The last line of the set whose header, of depth Depth, is at LineNumber (LineNumber itself when it has no rows).</summary>
        Public Function GetLastLineOfSet(Depth As Integer, TaskIndex As String, LineNumber As Integer) As Integer
            Dim depths = SetDepthsOfTask(TaskIndex)
            Dim last As Integer = LineNumber
            For Each kvp In depths
                If kvp.Key <= LineNumber Then Continue For
                If kvp.Value <= Depth Then Exit For
                last = kvp.Key
            Next
            Return last
        End Function

        ''' <summary>
        ''' Where a row (by RowID) stands in the sets of its minute: RowLineNumber its line,
        ''' LastSetRowNumber the last line of the set holding it, SetClosingLine the line of the
        ''' header of that set (the row itself when it heads a set), Rate the quantity of the row per
        ''' unit of the header, RedirectionTaskID its task, SetVariables the set variables
        ''' (VARIABLES_FOR_SETS) of the headers above it, outermost first, and SpecialInfo (made when
        ''' Nothing) what its tooltip shows. False when the row is in no set (SpecialInfo is filled
        ''' all the same).
        ''' </summary>
        Public Function GetCurrentSetInfo(RowID As Long, ByRef RowLineNumber As Integer, ByRef LastSetRowNumber As Integer, ByRef SetClosingLine As Integer,
                                          ByRef Rate As Double, Optional ForTooltip As Boolean = False, Optional ByRef RedirectionTaskID As String = "",
                                          Optional SetVariables As List(Of String) = Nothing, Optional ByRef SpecialInfo As SpecialinfoOnSetForTooltip = Nothing) As Boolean
            If SpecialInfo Is Nothing Then SpecialInfo = New SpecialinfoOnSetForTooltip
            Dim task As String = ""
            Dim line As Integer = -1
            GetTaskAndLineNr(RowID, task, line)
            Rate = 1
            If line < 1 Then Return False
            RedirectionTaskID = task
            RowLineNumber = line
            Dim rows = LoadMinuteRows(task, 1, -1)
            Dim index = rows.FindIndex(Function(r) r.LineNumber = line)
            If index < 0 Then Return False
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim places As New Dictionary(Of String, MinuteFieldPlace)(StringComparer.OrdinalIgnoreCase)
            Dim text As Func(Of Integer, String, String) =
                Function(i, field)
                    Dim value = MinuteRowValue(rows(i), field, definitions, places)
                    Return If(value Is Nothing OrElse value Is DBNull.Value, "", Convert.ToString(value, Globalization.CultureInfo.CurrentCulture))
                End Function
            Dim depth As Integer = CInt(rows(index).Row("SetDepth"))
            SpecialInfo.currentRowDescription = text(index, "Description")
            SpecialInfo.currentRowUnit = text(index, "Unit")
            SpecialInfo.currentRowReferenceToArticle = text(index, "ReferenceToInternalArticle")
            Dim throughput As String = text(index, "THROUGHPUT_PACE")
            SpecialInfo.currentRowThroughPut = If(throughput = "" OrElse throughput = "0", "1", throughput)
            SpecialInfo.currentRowUnitOfThroughput = text(index, "UNITSOFTHROUGHPUT")
            ' The headers of the sets holding the row: walking up, each first row above with a
            ' smaller depth (a set header has a depth of 1 or more).
            Dim headers As New List(Of Integer)
            Dim level As Integer = depth
            For i As Integer = index - 1 To 0 Step -1
                Dim d = CInt(rows(i).Row("SetDepth"))
                If d < level AndAlso d >= 1 Then
                    headers.Insert(0, i)
                    level = d
                End If
                If level <= 1 Then Exit For
            Next
            Dim headsASet As Boolean = depth >= 1 AndAlso index + 1 < rows.Count AndAlso CInt(rows(index + 1).Row("SetDepth")) > depth
            For Each h In headers
                SpecialInfo.descriptionsOfParents.Add(text(h, "Description"))
                SpecialInfo.unitsOfParents.Add(text(h, "Unit"))
                SpecialInfo.rowNumbersMatchingHeadings.Add(rows(h).LineNumber)
                If SetVariables IsNot Nothing Then SetVariables.Add(text(h, "VARIABLES_FOR_SETS"))
            Next
            If headsASet Then SpecialInfo.rowNumbersMatchingHeadings.Add(line)
            Dim header As Integer
            If headers.Count > 0 Then
                header = headers(headers.Count - 1)
            ElseIf headsASet Then
                header = index
            Else
                Return False
            End If
            Dim headerDepth = CInt(rows(header).Row("SetDepth"))
            Dim last As Integer = header
            While last + 1 < rows.Count AndAlso CInt(rows(last + 1).Row("SetDepth")) > headerDepth
                last += 1
            End While
            LastSetRowNumber = rows(last).LineNumber
            SetClosingLine = rows(header).LineNumber
            Dim headerQuantity As Double = CDbl(rows(header).Row("Quantity"))
            Rate = If(header = index OrElse headerQuantity = 0, 1, CDbl(rows(index).Row("Quantity")) / headerQuantity)
            Return True
        End Function

        ''' <summary>
        ''' How a row of the database of the estimate is used: LinkedBaseRow receives the line of the
        ''' internal article it refers to (0 when none), Quantity its quantity, ExcludedQuantity the
        ''' quantity taken by options.
        ''' </summary>
        Public Sub GetStatusOfSet(TaskIndex As String, LineNumber As Integer, ByRef LinkedBaseRow As Integer, ByRef Quantity As Double,
                                  ByRef ExcludedQuantity As Double, Optional Depth As Integer = -1)
            LinkedBaseRow = 0
            Quantity = 0
            ExcludedQuantity = 0
            Dim rows = LoadMinuteRows(TaskIndex, LineNumber, LineNumber)
            If rows.Count = 0 Then Return
            Quantity = CDbl(rows(0).Row("Quantity"))
            Dim reference As String = CStr(rows(0).Row("ReferenceToInternalArticle"))
            If reference <> "" Then
                Dim first As Integer, last As Integer
                DbaseTree?.GetLineNrsFromArticleName(reference, first, last)
                If first > 0 Then LinkedBaseRow = first
            End If
        End Sub

        ''' <summary>
        ''' Makes the rows StartingRow to EndingRow a set: the first row is its header (depth
        ''' HeaderDepth), the others go one level deeper. With SetQuantitiesPerUnits, the quantities of
        ''' the rows become per unit of the header.
        ''' </summary>
        Public Sub SetStatusOfSet(TaskIndex As String, StartingRow As Integer, EndingRow As Integer, HeaderDepth As Integer, Optional SetQuantitiesPerUnits As Boolean = True)
            Dim owned = BeginOwnTransaction()
            Try
                Dim rows = LoadMinuteRows(TaskIndex, StartingRow, EndingRow)
                If rows.Count = 0 Then
                    EndOwnTransaction(owned, True)
                    Return
                End If
                Dim headerQuantity As Double = CDbl(rows(0).Row("Quantity"))
                Dim baseDepth As Integer = CInt(rows(0).Row("SetDepth"))
                For i As Integer = 0 To rows.Count - 1
                    Dim depth As Integer = If(i = 0, HeaderDepth, HeaderDepth + Math.Max(1, CInt(rows(i).Row("SetDepth")) - baseDepth))
                    Dim quantityPerUnit As Double = CDbl(rows(i).Row("QuantityPerUnit"))
                    If SetQuantitiesPerUnits AndAlso i > 0 Then quantityPerUnit = If(headerQuantity = 0, CDbl(rows(i).Row("Quantity")), CDbl(rows(i).Row("Quantity")) / headerQuantity)
                    ExecSql("UPDATE Minutes SET SetDepth = @Depth, QuantityPerUnit = @PerUnit, DataIsWrong = 1, SellingDataIsWrong = 1 WHERE RowID = @ID",
                            P("@Depth", depth), P("@PerUnit", If(i = 0, 1.0, quantityPerUnit)), P("@ID", rows(i).RowID))
                Next
                FlagTaskForRecalc(TaskIndex)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
        End Sub

        ''' <summary>Makes the rows a group (first row 1, others 2), or, with Reset, ungroups them.</summary>
        Public Sub SetStatusOfGroup(TaskIndex As String, StartingRow As Integer, EndingRow As Integer, Reset As Boolean)
            Dim owned = BeginOwnTransaction()
            Try
                If Reset Then
                    ExecSql("UPDATE Minutes SET IsGroupHeader = 0 WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber <= @To",
                            P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@From", StartingRow), P("@To", EndingRow))
                Else
                    ExecSql("UPDATE Minutes SET IsGroupHeader = CASE WHEN LineNumber = @From THEN 1 ELSE 2 END WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber <= @To",
                            P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@From", StartingRow), P("@To", EndingRow))
                End If
                FlagTaskForRecalc(TaskIndex)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
        End Sub

        ''' <summary>Moves the rows one level deeper (Increase) or one level up in the sets.</summary>
        Public Sub ChangeSetDepth(TaskIndex As String, StartingRow As Integer, EndingRow As Integer, Increase As Boolean)
            Dim owned = BeginOwnTransaction()
            Try
                ExecSql("UPDATE Minutes SET SetDepth = MAX(0, SetDepth + @Delta), DataIsWrong = 1, SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber <= @To",
                        P("@Delta", If(Increase, 1, -1)), P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@From", StartingRow), P("@To", EndingRow))
                FlagTaskForRecalc(TaskIndex)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
        End Sub

        ''' <summary>
        ''' Gives the rows of sets the quantity of their header times their quantity per unit (from
        ''' FirstLine to LastLine). Returns True when a quantity changed.
        ''' </summary>
        Public Function AdaptQuantitiesInSets2(TaskIndex As String, FirstLine As Integer, LastLine As Integer) As Boolean
            Dim changed As Boolean = False
            Dim rows = LoadMinuteRows(TaskIndex, 1, -1)
            ' The quantity of the header of each open level.
            Dim headers As New Dictionary(Of Integer, Double)
            For Each image In rows
                Dim depth As Integer = CInt(image.Row("SetDepth"))
                Dim quantity As Double = CDbl(image.Row("Quantity"))
                For Each level In headers.Keys.Where(Function(k) k >= depth).ToList()
                    headers.Remove(level)
                Next
                If depth > 0 Then
                    Dim parentLevel = headers.Keys.Where(Function(k) k < depth).DefaultIfEmpty(-1).Max()
                    If parentLevel >= 0 AndAlso image.LineNumber >= FirstLine AndAlso image.LineNumber <= LastLine Then
                        Dim expected As Double = CDbl(image.Row("QuantityPerUnit")) * headers(parentLevel)
                        If Math.Abs(expected - quantity) > 0.0000000001 Then
                            ExecSql("UPDATE Minutes SET Quantity = @Quantity, DataIsWrong = 1, SellingDataIsWrong = 1 WHERE RowID = @ID", P("@Quantity", expected), P("@ID", image.RowID))
                            quantity = expected
                            changed = True
                        End If
                    End If
                    headers(depth) = quantity
                End If
            Next
            If changed Then FlagTaskForRecalc(TaskIndex)
            Return changed
        End Function

        ''' <summary>Gives the rows of sets between FirstLine and LastLine the quantity their header calls for.</summary>
        Public Sub CheckAndAdaptQuantities(TaskIndex As String, FirstLine As Integer, LastLine As Integer)
            AdaptQuantitiesInSets2(TaskIndex, FirstLine, LastLine)
        End Sub

        ''' <summary>Repairs the group marks of a task: a row marked 2 must follow a row of its group.</summary>
        Public Sub MakeIsGroupHeaderConsistent(TaskIndex As String)
            Dim previous As Integer = 0
            For Each row As DataRow In GetDataTable("SELECT RowID, IsGroupHeader FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber > 0 ORDER BY LineNumber",
                                                    P("@Version", ProgressStatement), P("@Task", TaskIndex)).Rows
                Dim mark As Integer = CInt(row("IsGroupHeader"))
                If mark = 2 AndAlso previous = 0 Then
                    ExecSql("UPDATE Minutes SET IsGroupHeader = 1 WHERE RowID = @ID", P("@ID", row("RowID")))
                    mark = 1
                End If
                previous = mark
            Next
        End Sub

        ''' <summary>Makes the header rows of the groups carry the sums of their rows in every task.</summary>
        Public Sub MakeGroupFormulasConsistent()
            For Each row As DataRow In GetDataTable("SELECT DISTINCT TaskIndex FROM Minutes WHERE ProgressStatementItBelongs = @Version AND IsGroupHeader <> 0",
                                                    P("@Version", ProgressStatement)).Rows
                MakeIsGroupHeaderConsistent(CStr(row("TaskIndex")))
            Next
        End Sub

        ''' <summary>True when rows of sets copy values across their set (values of a header written into its rows).</summary>
        Public ReadOnly Property HandleCopyAcrossGroup As Boolean
            Get
                Dim definitions = LoadMinuteFieldDefinitions()
                Return definitions.Values.Any(Function(d) d.Table.Columns.Contains("FormulaOnGroups") AndAlso CStr(d("FormulaOnGroups")) <> "")
            End Get
        End Property

        ''' <summary>True when a field may be edited on a collapsed group (fields summing their rows may not).</summary>
        Public Function IsEditableOnCollapsedGroup(ColumnID As String, Optional ForPaste As Boolean = False) As Boolean
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim definition As DataRow = Nothing
            If Not definitions.TryGetValue(ColumnID, definition) Then Return True
            Return CInt(definition("WhichTotal")) = 0 AndAlso CInt(definition("SumGroupsKind")) = 0
        End Function

        ''' <summary>The evaluated quantity of a set: the variable QEVAL of the variables of the set ("NAME=value" separated by ";" or new lines; 0 when it has none).</summary>
        Public Function GetEvaluatedQuantityFromSetVariables(Variables As String) As Double
            If String.IsNullOrEmpty(Variables) Then Return 0
            For Each part In Variables.Split(New Char() {";"c, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
                Dim equal = part.IndexOf("="c)
                If equal <= 0 Then Continue For
                If part.Substring(0, equal).Trim().Equals("QEVAL", StringComparison.OrdinalIgnoreCase) Then
                    Dim number As Double
                    Dim text = part.Substring(equal + 1).Trim()
                    If Double.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, number) OrElse
                       Double.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, number) Then Return number
                End If
            Next
            Return 0
        End Function

        ''' <summary>True when rows of a minute are named by formulas of the WBS (by their guid).</summary>
        Public Function UsedInBoQReferences(TaskIndex As String, FirstLine As Integer, NrOfLines As Integer) As Boolean
            If NrOfLines < 1 Then Return False
            For Each row As DataRow In GetDataTable("SELECT Guid FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber < @To AND Guid <> ''",
                                                    P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@From", FirstLine), P("@To", FirstLine + NrOfLines)).Rows
                If CLng(Scalar("SELECT COUNT(*) FROM DataBoQFreeCols WHERE TextValue LIKE @Guid", P("@Guid", "%" & CStr(row("Guid")) & "%"))) > 0 Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' For each line of a task (FromLine to ToLine, -1 = all), the fields its workbook writes
        ''' (its return columns: the rows of VarsUsage of type 2).
        ''' </summary>
        Public Function GetReturnColumnIds(TaskIndex As String, FromLine As Integer, ToLine As Integer, Optional AlsoHidden As Boolean = False) As Dictionary(Of Integer, List(Of String))
            Dim result As New Dictionary(Of Integer, List(Of String))
            For Each row As DataRow In GetDataTable("SELECT m.LineNumber, v.ColumnID FROM Minutes m INNER JOIN VarsUsage v ON m.RowID = v.IDInMinutes WHERE m.ProgressStatementItBelongs = @Version AND m.TaskIndex = @Task " &
                                                    "AND m.LineNumber >= @From AND m.LineNumber <= @To AND v.Type = 2 AND v.ColumnID <> ''",
                                                    P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@From", If(FromLine < 0, 0, FromLine)), P("@To", If(ToLine < 0, Integer.MaxValue, ToLine))).Rows
                Dim line As Integer = CInt(row("LineNumber"))
                If Not result.ContainsKey(line) Then result.Add(line, New List(Of String))
                If Not result(line).Contains(CStr(row("ColumnID"))) Then result(line).Add(CStr(row("ColumnID")))
            Next
            Return result
        End Function

#End Region

    End Class

End Namespace
