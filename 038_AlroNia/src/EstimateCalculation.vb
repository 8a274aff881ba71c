' Partial class that copies bill-of-quantities data from the estimate's SQLite connection into the
' two worksheets of the estimate's WBS workbook. InitWBS must run first: it caches the workbook
' set, the condensed and expanded worksheets and their value views, which every other method
' writes through. AdaptValues reads BoQ rows with OpenRecordsetUpdate and hands each one to
' AdaptRowInWorkbook, which writes prices, discounts, coefficients and formulas into fixed columns
' of the condensed sheet. AdaptWBSColumnInExpanded fills one expanded-sheet column from a
' one-field view, finding each target row through numbers stored in condensed-sheet cells;
' AdaptAllGanttInfoInWBS and AdaptAllSumOfTextFields call it once per selected column. Each batch
' of writes sits between BeginUpdate and EndUpdate, with EndUpdate in a Finally block.
Partial Public Class EstimateCalculation

#Region "Variables"
    Private WBSWorkbookSet As SpreadsheetGear.IWorkbookSet
    Private CondensedWorksheet As SpreadsheetGear.IWorksheet
    Private ExpandedWorksheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Value views over the condensed (index 0) and expanded (index 1) worksheets, used for fast
    ''' SetNumber, SetText and SetFormula calls by row and column index.
    ''' </summary>
    Private CondensedValues As SpreadsheetGear.Advanced.Cells.IValues
    Private DetailedValues As SpreadsheetGear.Advanced.Cells.IValues

    Private Workbook As SpreadsheetGear.IWorkbook

    Private Workbookset As SpreadsheetGear.IWorkbookSet

    Private TabNameSummary As String
    Private TabNameCurrency As String
    Private TabNamePlanner As String
    Private estimate As QDAPI.Estimate
    Private Settings As QDAPI.QDVSettingsMain
    Private ReIndex As ReIndexDelegate
    Private Refresh As RefreshDelegate

    Private ShowMissingListSub As MissingListDelegate
    Private clUndo As MelneRia.clUndoBase2
    Public Mgmt As LorsaTro.ManagementBridge.IManagementBridge
    Public Event CalculationException As CalculationExceptionEventHandler

    Public ProjectSource As Integer

    ' This is used only in the new method for the BoQ view
    Public _varcols As Dictionary(Of String, QDAPI.ColumnDefiner)

#End Region
    ''' <summary>
    ''' Caches the WBS workbook objects only when the estimate has a WBS workbook, so the other
    ''' methods need that workbook to exist. It also sets MarketWithCoefficients from the IDIQ mode.
    ''' </summary>
    Public Sub InitWBS()
        If Not estimate.WBSWorkbook Is Nothing Then
            WBSWorkbookSet = estimate.GetWBSWorkbook.WorkbookSet
            CondensedWorksheet = estimate.GetWBSWorkbook.Worksheets(0)
            ExpandedWorksheet = estimate.GetWBSWorkbook.Worksheets(1)
            CondensedValues = CondensedWorksheet
            DetailedValues = ExpandedWorksheet
        End If

        ' Both "WithCoefficients" kinds set the flag to True. That makes OpenRecordsetUpdate
        ' select the coefficient columns in conventional mode too. Any other mode leaves the flag
        ' as it was.
        Select Case estimate.IdiqMode
            Case QDAPI.Estimate.IdiqModeKind.ConventionalNoCoefficients, QDAPI.Estimate.IdiqModeKind.MarketNoCoefficients
                MarketWithCoefficients = False
            Case QDAPI.Estimate.IdiqModeKind.ConventionalWithCoefficients, QDAPI.Estimate.IdiqModeKind.MarketWithCoefficients
                MarketWithCoefficients = True
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Builds and runs a UNION ALL query. The first half returns minute BoQ rows joined to their
    ''' Minutes row, with the error flags and SumForced. The second half returns BoQ rows that are
    ''' not minutes, with those three fields as 0. Both halves are limited to the current progress
    ''' statement.
    ''' </summary>
    Private Function OpenRecordsetUpdate(Optional ByVal WhereClause As String = "", Optional ByVal TaskIndex As String = "") As DataTable
        Dim SimpleWhere As String
        If WhereClause <> "" Then
            ' Replace rewrites every "WHERE " in the caller's text, so the condition must begin
            ' with "WHERE ". For example, "WHERE BOQPosOnScreen >= 0" with statement 3 becomes
            ' "WHERE b.ProgressStatementItBelongs = 3 AND BOQPosOnScreen >= 0" for the plain half.
            ' The joined half also requires m.LineNumber = 0.
            SimpleWhere = WhereClause.Replace("WHERE ", "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ")
            WhereClause = WhereClause.Replace("WHERE ", "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.LineNumber = 0 AND ")
        Else
            ' With no caller condition, only the progress statement filters the rows, and the
            ' joined half has no LineNumber = 0 restriction.
            SimpleWhere = "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement
            WhereClause = "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement
        End If

        Dim Idx1 As String = ""
        Dim Idx2 As String = ""
        Dim FieldsToCheck As String

        FieldsToCheck = "BoQGuid"
        ' UNION ALL pairs columns by position, so Idx1 and Idx2 must list the same fields in the
        ' same order. The non-minute half supplies constant zeros where the minute half reads the
        ' error flags and SumForced.
        If MarketWithCoefficients Then
            Idx1 = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQIsAMinute, BOQQuantity, BOQIsAnOption, BOQByTotal, BOQPricePerUnit, BOQTotalPrice, BOQSellingPricePerUnit, BOQSellingTotalPrice, BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice, BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, " & FieldsToCheck & ", BOQSPPerUnitAfterCoeffs, BOQSPTotalAfterCoeffs, BOQCoCValue00, BOQCoCValue01, BOQCoCValue02, BOQCoCValue03, BOQCoCValue04, DataIsWrong as BOQDataIsWrong, SellingDataIsWrong as BOQSellingDataIsWrong, SumForced"
            Idx2 = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQIsAMinute, BOQQuantity, BOQIsAnOption, BOQByTotal, BOQPricePerUnit, BOQTotalPrice, BOQSellingPricePerUnit, BOQSellingTotalPrice, BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice, BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, " & FieldsToCheck & ", BOQSPPerUnitAfterCoeffs, BOQSPTotalAfterCoeffs, BOQCoCValue00, BOQCoCValue01, BOQCoCValue02, BOQCoCValue03, BOQCoCValue04, 0 as BOQDataIsWrong, 0 as BOQSellingDataIsWrong, 0 as SumForced"
        Else
            Idx1 = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQIsAMinute, BOQQuantity, BOQIsAnOption, BOQByTotal, BOQPricePerUnit, BOQTotalPrice, BOQSellingPricePerUnit, BOQSellingTotalPrice, BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice, BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, " & FieldsToCheck & ", DataIsWrong as BOQDataIsWrong, SellingDataIsWrong as BOQSellingDataIsWrong, SumForced"
            Idx2 = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQIsAMinute, BOQQuantity, BOQIsAnOption, BOQByTotal, BOQPricePerUnit, BOQTotalPrice, BOQSellingPricePerUnit, BOQSellingTotalPrice, BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice, BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, " & FieldsToCheck & ", 0 as BOQDataIsWrong, 0 as BOQSellingDataIsWrong, 0 as SumForced"
        End If

        ' That's what I was looking for a lot of time to optimize the old routine...
        '   Note: I did not write also IDPendingChange and IDAlreadyApplied because they must be true only at the end of the sessione
        Dim recSQL As String = "SELECT " & Idx1 & " FROM BoQ b INNER JOIN Minutes m ON b.BoQLinkedToParent = m.TaskIndex " & WhereClause
        recSQL &= " UNION ALL SELECT " & Idx2 & " FROM BoQ b " & SimpleWhere & " AND BoQIsAMinute = 0"
        ' Rows come out by screen position, with the hex index breaking ties, so callers walk them
        ' in sheet order.
        recSQL &= " ORDER BY BOQPosOnScreen, BOQHexIndex"

        Dim rs2 As New DataTable

        Dim NextRec3 As New SQLite.SQLiteDataAdapter(recSQL, estimate.EstimateConnection)
        ' The parameter is bound only when a task index is given. In that case the caller's
        ' condition must contain @TaskIndex, and the single binding serves that placeholder in
        ' both halves of the union.
        If TaskIndex <> "" Then NextRec3.SelectCommand.Parameters.AddWithValue("@TaskIndex", TaskIndex)
        NextRec3.Fill(rs2)
        Return rs2
    End Function

    ''' <summary>
    ''' Every numeric write to the condensed sheet in AdaptRowInWorkbook goes through here except
    ''' the option and SumForced flags. A value beyond plus or minus 1E40, such as 1E41, becomes an
    ''' =NA() formula instead of a number.
    ''' </summary>
    Private Sub SetNumberInCondensed(ByVal Row As Integer, ByVal Column As Integer, ByVal Value As Double)
        If Value > 10 ^ 40 OrElse Value < -10 ^ 40 Then
            CondensedValues.SetFormula(Row, Column, "=NA()")
        Else
            CondensedValues.SetNumber(Row + 0, Column + 0, Value)
        End If

    End Sub

    ''' <summary>
    ''' Row is the zero-based condensed-sheet row and drow a row from OpenRecordsetUpdate. Cells
    ''' tied to a pending recalculation or to wrong data get =NA() instead of the stored value.
    ''' Quantity is written only when AlsoQuantity is True.
    ''' </summary>
    Public Sub AdaptRowInWorkbook(ByVal Row As Integer, ByVal drow As DataRow, ByVal AlsoQuantity As Boolean)

        Dim DataIsWrong As Boolean
        Dim SellingDataIsWrong As Boolean
        Dim MustRecalcDetailRows As Boolean
        Dim MustRecalcDetailRowsSelling As Boolean
        Dim MustRecalcBoQRows As Boolean

        DataIsWrong = drow("BOQDataIsWrong")
        SellingDataIsWrong = drow("BOQSellingDataIsWrong")
        MustRecalcDetailRows = estimate.MustRecalcDetailRows
        MustRecalcDetailRowsSelling = estimate.MustRecalcDetailRowsSelling
        MustRecalcBoQRows = estimate.MustRecalcBoQRows

        With CondensedValues
            If AlsoQuantity Then
                Dim Quantity As Double = drow("BOQQuantity")
                SetNumberInCondensed(Row, 3, Quantity)
            End If

            ' Column 224 receives the option flag; the column 15 formula below reads it back
            ' through the A1 reference HQ.
            .SetNumber(Row + 0, 224 + 0, drow("BOQIsAnOption"))         ' Is entree / plat

            'icol 4 and 5 Price per unit / Total price
            'icol 6 and 7 need the col 4 and col 5 not to be 0

            .SetNumber(Row + 0, 232 + 0, drow("SumForced"))              ' Sum or forced value

            ' Only minute rows get prices, discount and selling price; other rows keep whatever
            ' those cells already hold.
            Dim isAMinute As Boolean = drow("BoQIsAMinute")
            If isAMinute Then
                Dim BOQByTotal As Boolean = drow("BOQByTotal")
                Dim ForcedMode As Integer = drow("BOQForcedMode")
                ' A pending detail-row recalculation or a wrong-data flag means the stored price
                ' is not used. Column 4 (per unit) or column 5 (by total), whichever the row is
                ' priced by, gets =NA(), and the other cell is left untouched.
                If (MustRecalcDetailRows Or DataIsWrong) Then
                    If Not BOQByTotal Then
                        .SetFormula(Row + 0, 4 + 0, "=NA()")
                    Else
                        .SetFormula(Row + 0, 5 + 0, "=NA()")
                    End If
                Else
                    If Not BOQByTotal Then
                        SetNumberInCondensed(Row, 4, drow("BOQPricePerUnit"))
                    Else
                        SetNumberInCondensed(Row, 5, drow("BOQTotalPrice"))
                    End If
                End If

                Dim Coefficient As Double

                ' Forced mode 1 uses the forced coefficient. Mode 2 derives the coefficient from
                ' the forced selling price over the cost price, so 150 over 120 gives 1.25. Any
                ' other mode uses BOQCoeff.
                If drow("BOQForcedMode") = 1 Then
                    Coefficient = drow("BOQForcedCoeff")
                ElseIf drow("BOQForcedMode") = 2 Then
                    ' When both prices are zero, 0/0 is avoided by treating the coefficient as 1,
                    ' which gives a discount of 0.
                    If drow("BOQPricePerUnit") = 0 And drow("BOQForcedSellingPricePerUnit") = 0 Then
                        Coefficient = 1
                    Else
                        Coefficient = drow("BOQForcedSellingPricePerUnit") / drow("BOQPricePerUnit")
                    End If
                Else
                    Coefficient = drow("BOQCoeff")
                End If
                ' The discount is a percentage: coefficient 1.25 gives 100 - 80 = 20, and 0.8
                ' gives 100 - 125 = -25.
                Dim Discount As Double = 100 - 100 / Coefficient
                ' A zero coefficient makes 100/0 infinite in Double arithmetic, so the discount is
                ' forced to 0 afterwards.
                If Coefficient = 0 Then Discount = 0

                SetNumberInCondensed(Row, 6, Discount)

                ' The selling price per unit becomes =NA() only when a selling or BoQ
                ' recalculation is pending or the selling data is wrong, and the row is priced per
                ' unit, and forced mode is not 2. In mode 2 the forced price is the input itself,
                ' so it is kept.
                If (MustRecalcDetailRowsSelling Or SellingDataIsWrong Or MustRecalcBoQRows) AndAlso Not BOQByTotal AndAlso ForcedMode <> 2 Then
                    .SetFormula(Row + 0, 7 + 0, "=NA()")
                Else
                    SetNumberInCondensed(Row, 7, drow("BOQForcedSellingPricePerUnit"))
                End If

            End If

            ' And binds tighter than OrElse. In market mode only minute rows get coefficients; in
            ' conventional-with-coefficients mode every row does.
            If estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.MarketWithCoefficients And isAMinute OrElse estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.ConventionalWithCoefficients Then
                SetNumberInCondensed(Row, 9, drow("BOQCoCValue00"))
                SetNumberInCondensed(Row, 10, drow("BOQCoCValue01"))
                SetNumberInCondensed(Row, 11, drow("BOQCoCValue02"))
                SetNumberInCondensed(Row, 12, drow("BOQCoCValue03"))
                SetNumberInCondensed(Row, 13, drow("BOQCoCValue04"))

                ' SetFormula takes a zero-based row, but A1 references are one-based, hence Row +
                ' 1. Row 5 yields "=J6*K6*L6*M6*N6", the product of the five coefficients written
                ' to columns 9 to 13.
                .SetFormula(Row, 14,
                    "=J" & Row + 1 & "*K" & Row + 1 & "*L" & Row + 1 & "*M" & Row + 1 & "*N" & Row + 1)

                Dim rd As QDAPI.Estimate.RoundingsStruc = estimate.GetRoundingLevels()
                ' When the option flag in HQ is 0, column 15 multiplies the selling price in H by
                ' each coefficient J to N in turn, rounding to the BoQ decimals after every step;
                ' otherwise it holds 0. With 2 decimals, H=10 and J=1.333 first gives 13.33.
                ' ListSeparator separates the function arguments.
                .SetFormula(Row, 15,
                        "=IF(HQ" & Row + 1 & "=0" & ListSeparator & "ROUND(ROUND(ROUND(ROUND(ROUND(H" & Row + 1 & "*J" & Row + 1 & ListSeparator & rd.RoundingDecimalsInBoQ & ")*K" & Row + 1 & ListSeparator & rd.RoundingDecimalsInBoQ & ")*L" & Row + 1 & ListSeparator & rd.RoundingDecimalsInBoQ & ")*M" & Row + 1 & ListSeparator & rd.RoundingDecimalsInBoQ & ")*N" & Row + 1 & ListSeparator & rd.RoundingDecimalsInBoQ & ")" & ListSeparator & "0)")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rewrites the condensed-sheet cells for every positioned BoQ row, or only the row whose hex
    ''' index equals taskindex, then recalculates the workbook set.
    ''' </summary>
    Public Sub AdaptValues(ByVal taskindex As String)
        Try
            WBSWorkbookSet.BeginUpdate()
            Dim rs3 As DataTable = New DataTable
            ' No table prefix is needed here: OpenRecordsetUpdate inserts the progress-statement
            ' filter after "WHERE ". Rows with a negative screen position are left out.
            Dim Where As String = "WHERE " & "BOQPosOnScreen >= 0"
            If taskindex <> "" Then
                Where &= " AND BOQHexIndex = @TaskIndex"
            End If
            rs3 = OpenRecordsetUpdate(Where, taskindex)

            For i As Integer = 0 To rs3.Rows.Count - 1
                Dim rowz3 As DataRow = rs3.Rows(i)
                Dim Rowcc3 As Integer
                Rowcc3 = rowz3("BOQPosOnScreen")
                ' The sheet row is the screen position plus one. Quantity is not rewritten.
                AdaptRowInWorkbook(Rowcc3 + 1, rowz3, False)
            Next

        Finally
            ' EndUpdate and Calculate sit in Finally, so the update opened above is always closed
            ' and the workbook recalculates even if the query throws.
            WBSWorkbookSet.EndUpdate()

            WBSWorkbookSet.Calculate()
        End Try
    End Sub

    ''' <summary>
    ''' Gets the last used rows for each worksheet.
    ''' <example>This piece of code gets all the populated rows info of the excel grid.
    ''' <code>
    ''' Dim LastRows As EstimateCalculation.RowInfo = getLastRows
    '''   TotalHeaderRow = LastRows.TotalHeaderRow
    '''  FirstRowInExpanded = LastRows.FirstRowInExpanded
    '''  LastRowInCondensed = LastRows.LastRowInCondensed
    '''  LastRowInExpanded = LastRows.LastRowInExpanded
    '''  FreeArea = LastRows.FreeArea
    ''' </code></example>
    ''' </summary>
    Private Function getLastRows() As EstimateCalculation.RowInfo
        ' The first data rows are fixed at 2 (condensed) and 12 (expanded). The last rows come
        ' from each sheet's used range: first row plus row count minus one.
        With getLastRows
            .FirstRowInCondensed = 2
            .FirstRowInExpanded = 12

            .LastRowInCondensed = CondensedWorksheet.UsedRange.Row + CondensedWorksheet.UsedRange.RowCount - 1
            .LastRowInExpanded = ExpandedWorksheet.UsedRange.Row + ExpandedWorksheet.UsedRange.RowCount - 1
            ' The number stored in condensed cell (2, 228) drives the remaining rows. A value of
            ' 50 gives LastNormalRow 48, TotalHeaderRow 49 and FreeArea 52.
            .LastNormalRow = CondensedValues(2, 228).Number - 2
            .TotalHeaderRow = CondensedValues(2, 228).Number - 1
            .FreeArea = .TotalHeaderRow + 3

        End With
    End Function

    ''' <summary>
    ''' Hands the expanded sheet and its data row span to the estimate, which loads the user
    ''' columns. The update bracket is closed even if loading fails.
    ''' </summary>
    Public Sub LoadUserColsInBoQ(ByVal SellingToo As Boolean)
        WBSWorkbookSet.BeginUpdate()
        Try
            Dim rowinfo As EstimateCalculation.RowInfo = getLastRows()
            estimate.LoadUserColsOfExpandedBoQ(ExpandedWorksheet, SellingToo, rowinfo.FirstRowInExpanded, rowinfo.LastRowInExpanded)
        Finally
            WBSWorkbookSet.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Copies one field from the BoQ view into expanded-sheet column Column, for one task or all of
    ''' them. It writes only when the marker letters in header rows 6 and 9 of that column allow it,
    ''' and blanks or zeroes the cell otherwise.
    ''' </summary>
    Public Sub AdaptWBSColumnInExpanded(ByVal taskindex As String, ByVal Column As Integer, ByVal ColumnID As String)

        ' "Description".ToUpper gives "DESCRIPTION", and StartsWith is case-sensitive, so only IDs
        ' beginning with the uppercase "DESCRIPTION_" or "UNIT_" return here.
        If ColumnID.StartsWith("Description".ToUpper & "_") OrElse ColumnID.StartsWith("Unit".ToUpper & "_") Then Exit Sub   ' Thses fields are maintained in the non-WBS mode

        Dim Fmt As Ixdaza.CommonApi.FieldFormat : Fmt = Ixdaza.CommonApi.FieldFormat.Text

        Dim IsSellingPrice As Boolean = False
        ' An ID missing from varcols, or a Column of 0 or less, skips the filter below and keeps
        ' the Text format without selling-price handling.
        If varcols.ContainsKey(ColumnID) And Column > 0 Then
            Dim TestColumn As QDAPI.ColumnDefiner : TestColumn = varcols(ColumnID)
            ' The method returns without writing in three cases. The first is a source outside
            ' calculated, Gantt, BoQ, resources and WBS hierarchy (with three named IDs excepted).
            ' The second is a Gantt column while Gantt is off in WBS. The third is a BoQ column,
            ' or a resources column not WBS-oriented (AndAlso binds first), whose sum type is not
            ' one of the four listed.
            If (TestColumn.FromWhichTableWBS <> QDAPI.FromWhichTableEnum.CalculatedInCalcWBS AndAlso TestColumn.FromWhichTableWBS <> QDAPI.FromWhichTableEnum.TaskTable_Ganttified AndAlso TestColumn.ColumnId <> "TaskInGantt" _
                                        AndAlso TestColumn.FromWhichTableWBS <> QDAPI.FromWhichTableEnum.BoQTableItself AndAlso TestColumn.FromWhichTableWBS <> QDAPI.FromWhichTableEnum.ResourcesTable AndAlso TestColumn.FromWhichTableWBS <> QDAPI.FromWhichTableEnum.WBS_WBSHierarchyTableItself AndAlso TestColumn.ColumnId <> "WBS_Level" _
                                        AndAlso TestColumn.ColumnId <> "GroupSellingTotalPrice") _
                OrElse ((TestColumn.FromWhichTableWBS = QDAPI.FromWhichTableEnum.TaskTable_Ganttified OrElse TestColumn.ColumnId = "TaskInGantt") AndAlso estimate.GanttInWBS = False) _
                OrElse ((TestColumn.FromWhichTableWBS = QDAPI.FromWhichTableEnum.BoQTableItself OrElse TestColumn.FromWhichTableWBS = QDAPI.FromWhichTableEnum.ResourcesTable AndAlso TestColumn.WBSOrientedReturnField = False) _
                AndAlso Not (TestColumn.SumType = QDAPI.ColumnDefiner.ESumType.userEditableOnce OrElse TestColumn.SumType = QDAPI.ColumnDefiner.ESumType.Custom_with_subtotals OrElse TestColumn.SumType = QDAPI.ColumnDefiner.ESumType.FixedLevelValue OrElse TestColumn.SumType = QDAPI.ColumnDefiner.ESumType.cumulativeSum)) Then
                Exit Sub
            End If

            Fmt = TestColumn.FieldFormat
            ' Cumulative BoQ sums and the group selling total get the per-unit or total conversion
            ' in the currency branch below.
            If (TestColumn.FromWhichTableWBS = QDAPI.FromWhichTableEnum.BoQTableItself AndAlso TestColumn.SumType = QDAPI.ColumnDefiner.ESumType.cumulativeSum) OrElse ColumnID = "GroupSellingTotalPrice" Then
                IsSellingPrice = True
            End If
        End If

        WBSWorkbookSet.BeginUpdate()
        ' A whole-column refresh switches to manual calculation so the many writes do not each
        ' recalculate. A single-task refresh keeps the current mode, and the Finally block
        ' restores automatic only in the first case.
        If taskindex = "" Then WBSWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual

        Try
            ' The progress-statement filter is written out here because this query reads the view
            ' directly, not through OpenRecordsetUpdate.
            Dim Where As String = "WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND " & "BOQPosOnScreen >= 0"
            If taskindex <> "" Then
                Where &= " AND BOQHexIndex = @TaskIndex"
            End If

            ' The group selling total is read from BOQSellingDataFromMinute. From here on, the
            ' replaced ID is used for the view, the query and the varcols lookups.
            If ColumnID = "GroupSellingTotalPrice" Then
                ColumnID = "BOQSellingDataFromMinute"
            End If
            Dim fields As New List(Of String)
            fields.Add(ColumnID)
            ' The view is rebuilt with only this field before reading it. ColumnID is concatenated
            ' into the SQL, so it must name a column of that view.
            estimate.CreateBoQView("BoQView", QDAPI.Estimate.KindAndNames.BoQ, fields)
            Dim maincom As New SQLite.SQLiteCommand("Select BOQPosOnScreen, " & ColumnID & ", BOQQuantity, BOQByTotal from BoQView " & Where & " Order By BOQPosOnScreen", estimate.EstimateConnection)
            If taskindex <> "" Then maincom.Parameters.AddWithValue("@TaskIndex", taskindex)
            Dim MainDA As New SQLite.SQLiteDataAdapter(maincom)
            Dim rs3 As DataTable = New DataTable
            Dim Rowcc3 As Integer
            Dim RowccC As Integer
            Dim view3 As DataRow
            Try
                ' If the view cannot be read the error goes to the outer handler. The outer Finally
                ' still restores calculation and ends the update.
                MainDA.Fill(rs3)
            Catch ex As Exception
                Throw
            Finally
                ' Adapter and command are disposed whether Fill succeeds or not.
                MainDA.Dispose()
                maincom.Dispose()
            End Try
            For Each view3 In rs3.Rows
                ' The condensed row is the screen position plus one, as in AdaptValues.
                Rowcc3 = view3("BOQPosOnScreen") + 1
                With DetailedValues
                    ' ConditionToCheck is the zero test on condensed column 221. Column 226 holds
                    ' a one-based expanded row number, so subtracting one gives the index to
                    ' write.
                    Dim ConditionToCheck As Boolean = CondensedWorksheet.Cells(Rowcc3, 221).Value = 0
                    RowccC = CondensedWorksheet.Cells(Rowcc3, 226).Value - 1

                    ' Always update, even not repetitive interesting fields
                    If (ConditionToCheck AndAlso ExpandedWorksheet.Cells(9, Column).Text.ToUpper.Contains("B")) OrElse (Not ConditionToCheck AndAlso ExpandedWorksheet.Cells(9, Column).Text.ToUpper.Contains("M")) OrElse ExpandedWorksheet.Cells(9, Column).Text = "" Then
                        Select Case Fmt

                            Case Ixdaza.CommonApi.FieldFormat.CustomDate

                                ' A Julian day of 0 or a date in year 1900 leaves the cell blank.
                                ' Other dates are stored as OLE automation serial numbers, and any
                                ' failure while converting or writing also leaves it blank.
                                If view3(ColumnID) = 0 Then
                                    .SetText(RowccC + 0, Column + 0, "")
                                Else
                                    Dim k As Date = QDAPI.Common.DateTimeFromJulianDay(view3(ColumnID), 0)
                                    If k.Year = 1900 Then
                                        .SetText(RowccC + 0, Column + 0, "")
                                    Else
                                        Try
                                            .SetNumber(RowccC + 0, Column + 0, k.ToOADate)
                                        Catch ex As Exception
                                            .SetText(RowccC + 0, Column + 0, "")
                                        End Try
                                    End If
                                End If

                            Case Ixdaza.CommonApi.FieldFormat.CurrencyTwoDec, Ixdaza.CommonApi.FieldFormat.CurrencyFourDec
                                If Not ConditionToCheck Then
                                    If IsSellingPrice Then
                                        ' When the row is priced by total and the column has no
                                        ' "W" in header row 6, the value is divided by quantity
                                        ' (1200 over 4 gives 300), provided quantity is not 0.
                                        ' When the row is priced per unit and the column has "W",
                                        ' it is multiplied (300 times 4 gives 1200). Otherwise the
                                        ' value is copied.
                                        If view3("BOQBytotal") AndAlso Not ExpandedWorksheet.Cells(6, Column).Text.Contains("W") AndAlso view3("BOQQuantity") <> 0 Then
                                            .SetNumber(RowccC + 0, Column + 0, view3(ColumnID) / view3("BOQQuantity"))
                                        ElseIf Not view3("BOQBytotal") AndAlso ExpandedWorksheet.Cells(6, Column).Text.Contains("W") Then
                                            .SetNumber(RowccC + 0, Column + 0, view3(ColumnID) * view3("BOQQuantity"))
                                        Else
                                            .SetNumber(RowccC + 0, Column + 0, view3(ColumnID))
                                        End If
                                    Else
                                        .SetNumber(RowccC + 0, Column + 0, view3(ColumnID))
                                    End If
                                Else
                                    .SetNumber(RowccC + 0, Column + 0, view3(ColumnID))
                                End If

                            ' Columns known to varcols are written as text. Other values are
                            ' assigned through the cell's Value, which keeps their data type.
                            Case Ixdaza.CommonApi.FieldFormat.Text
                                If varcols.ContainsKey(ColumnID) Then
                                    .SetText(RowccC + 0, Column + 0, view3(ColumnID).ToString)
                                Else
                                    ExpandedWorksheet.Cells(RowccC, Column).Value = view3(ColumnID)
                                End If
                        End Select

                    Else
                        ' Rows the header markers exclude are cleared: 0 for dates and currency,
                        ' empty text for text.
                        Select Case Fmt
                            Case Ixdaza.CommonApi.FieldFormat.CustomDate
                                .SetNumber(RowccC + 0, Column + 0, 0)

                            Case Ixdaza.CommonApi.FieldFormat.CurrencyTwoDec, Ixdaza.CommonApi.FieldFormat.CurrencyFourDec
                                .SetNumber(RowccC + 0, Column + 0, 0)

                            Case Ixdaza.CommonApi.FieldFormat.Text
                                .SetText(RowccC + 0, Column + 0, "")
                        End Select


                    End If

                    ' This is probably not needed
                    RowccC = CondensedWorksheet.Cells(Rowcc3, 228).Value - 1
                    ' The second target row comes from condensed column 228, minus one. A stored
                    ' value of 1 or less gives an index of 0 or less and is skipped, as are
                    ' columns with "W" in header row 6.
                    If RowccC > 0 AndAlso Not ExpandedWorksheet.Cells(6, Column).Text.Contains("W") Then
                        ' Header row 9 containing "T" writes the raw value, with no per-unit or
                        ' total conversion; otherwise the cell is cleared.
                        If ExpandedWorksheet.Cells(9, Column).Text.ToUpper.Contains("T") Then

                            Select Case Fmt
                                Case Ixdaza.CommonApi.FieldFormat.CustomDate
                                    If view3(ColumnID) = 0 Then
                                        .SetText(RowccC + 0, Column + 0, "")
                                    Else
                                        Dim k As Date = QDAPI.Common.DateTimeFromJulianDay(view3(ColumnID), 0)
                                        If k.Year = 1900 Then
                                            .SetText(RowccC + 0, Column + 0, "")
                                        Else
                                            Try
                                                .SetNumber(RowccC + 0, Column + 0, k.ToOADate)
                                            Catch ex As Exception
                                                .SetText(RowccC + 0, Column + 0, "")
                                            End Try
                                        End If
                                    End If

                                Case Ixdaza.CommonApi.FieldFormat.CurrencyTwoDec, Ixdaza.CommonApi.FieldFormat.CurrencyFourDec
                                    .SetNumber(RowccC + 0, Column + 0, view3(ColumnID))

                                Case Ixdaza.CommonApi.FieldFormat.Text
                                    If varcols.ContainsKey(ColumnID) Then
                                        .SetText(RowccC + 0, Column + 0, view3(ColumnID).ToString)
                                    Else
                                        ExpandedWorksheet.Cells(RowccC, Column).Value = view3(ColumnID)
                                    End If
                            End Select

                        Else
                            Select Case Fmt
                                Case Ixdaza.CommonApi.FieldFormat.CustomDate
                                    .SetNumber(RowccC + 0, Column + 0, 0)
                                Case Ixdaza.CommonApi.FieldFormat.CurrencyTwoDec, Ixdaza.CommonApi.FieldFormat.CurrencyFourDec
                                    .SetNumber(RowccC + 0, Column + 0, 0)
                                Case Ixdaza.CommonApi.FieldFormat.Text
                                    .SetText(RowccC + 0, Column + 0, "")
                            End Select
                        End If
                    End If
                End With
            Next
        Catch ex As Exception
            ' A view needing more joined tables than SQLite's 64-table limit ends the method
            ' silently, though the Finally block still restores calculation and ends the update.
            ' Any other error is rethrown after the Finally block runs.
            If ex.Message.Contains("64 tables in a join") Then
                Exit Sub
            Else
                Throw ex
            End If
        Finally
            If taskindex = "" Then WBSWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
            WBSWorkbookSet.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the whole of each WBS column whose ID is one of the four Gantt fields, using an
    ''' empty task index.
    ''' </summary>
    Public Sub AdaptAllGanttInfoInWBS()
        Dim colsWBS As Dictionary(Of Integer, QDAPI.Common.ColumnsWBS) = estimate.GetColumnDefinitionWBS()
        For Each item As QDAPI.Common.ColumnsWBS In colsWBS.Values
            Select Case item.ColumnID
                Case "TaskInGantt", "Gantt_Duration", "Gantt_StartDate", "Gantt_EndDate"
                    AdaptWBSColumnInExpanded("", item.Column, item.ColumnID)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Scans expanded-sheet columns 26 to 255 and stops at the first empty header in row 0. A
    ''' column is refreshed in full when row 0 is "User", row 2 is empty and row 8 contains "E"; its
    ''' column ID is read from row 7.
    ''' </summary>
    Public Sub AdaptAllSumOfTextFields()
        For i As Integer = 26 To 255
            If ExpandedWorksheet.Cells(0, i).Text = "" Then Exit For
            ' And evaluates all three cell reads even when the first test already fails.
            If ExpandedWorksheet.Cells(0, i).Text = "User" And ExpandedWorksheet.Cells(2, i).Text = "" And ExpandedWorksheet.Cells(8, i).Text.Contains("E") Then
                AdaptWBSColumnInExpanded("", i, ExpandedWorksheet.Cells(7, i).Text)

            End If

        Next
    End Sub

End Class
