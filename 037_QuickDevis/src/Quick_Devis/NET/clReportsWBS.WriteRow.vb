' Writes one BoQ row into the expanded report worksheet as a header row, or writes a database or
' overhead label row, then fills its minutes, formats the rows and hides them if needed, moving
' the shared write cursor forward. The header is built column by column from three sources: the
' condensed worksheet, the per-progress-statement expanded workbooks, and the data row's user and
' Gantt fields. The BoQ memos of every progress statement then set how many extra option rows the
' header takes. The memos are left in FillVars.BOQBuffer(Level), which FillMinutes receives, so
' the header must be written before the minutes. PositionInReport and LastPointOfInsertion are
' passed by reference, and each step reads and moves them for the caller.
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports System.Data.SQLite
Imports QDAPI.Common
Imports MelneRia

Namespace Quick_Devis.NET
Partial Class clReportsWBS
    Inherits clReports
    Implements MelneRia.IEditColumns


#Region "Variables"
#End Region
    ''' <summary>
    ''' Returns False, after a warning and with nothing written, when the condensed row's hex index
    ''' no longer matches BoQHexIndex. It also returns False when FillMinutes fails for a WBS or
    ''' call-off report. Otherwise it returns True. On return, PositionInReport has moved past every
    ''' row written here. LastPointOfInsertion may have grown through row insertion, or shrunk when
    ''' call-off rows are rolled back.
    ''' </summary>
    Friend Function WriteRowToWorkbook(Row As Integer, ProgressPosOnScreen As Double, BoQHexIndex As String, IsAMinute As Boolean, ByTotal As Integer, ForcedMode As Integer, drow As DataRow, Level As Integer, ByRef PositionInReport As Integer, ByRef LastPointOfInsertion As Integer, IsOption As Integer) As Boolean

        ' Keeps the first row of this call's block, so that colouring, formatting, hiding and the
        ' call-off rollback can address the whole block after PositionInReport has moved on.
        Dim lNewStartLoadRow As Integer = PositionInReport
        ' Height of the header block in rows, counting the extra option rows that the memos
        ' produce; 1 means a single row.
        Dim lFillOptionRows As Integer = 0
        ' Minutes are normally nested one level under the row they belong to.
        Dim lExtraLevelOfReport As Integer = Level + 1   ' level for minutes in most cases

        ' A call-off report that ignores BoQ structure keeps all minutes at level 2, under the
        ' single header written for Row = 2.
        If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportIgnoreBOQStructure Then lExtraLevelOfReport = 2 ' for call of contract reports that are ignoring BoQ structure

        ' These flags come only from the index prefix: "YYY" marks the standard database branch
        ' and "ZZZ" the overhead branch, and both set the common database flag.
        Dim HasBeenCalledForDatabseBranch As Boolean = False
        Dim HasBeenCalledForStandardDatabaseBranch As Boolean = False
        Dim HasBeenCalledForOverheadBranch As Boolean = False
        If BoQHexIndex.StartsWith("YYY") Then
            HasBeenCalledForDatabseBranch = True
            HasBeenCalledForStandardDatabaseBranch = True
        End If
        If BoQHexIndex.StartsWith("ZZZ") Then
            HasBeenCalledForDatabseBranch = True
            HasBeenCalledForOverheadBranch = True
        End If

        ' When the hex index stored in condensed column 220 differs from the one passed in, the
        ' condensed sheet is out of step with the data row. The call then warns and stops.
        ' Simulated rows (drow is Nothing) and database branches skip this check.
        If drow IsNot Nothing AndAlso CondensedValues(Row, 220).Text <> BoQHexIndex AndAlso Not HasBeenCalledForDatabseBranch Then
            MsgBox(My.Resources.Resources.CurrentEstimateNeedsReIndex, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Return False
        End If

        ' For example, IsAMinute True with MustReportDetailedrows False in a WBS report gives
        ' False, so the row gets minute formatting, row-4 user formulas and "M"-flagged columns.
        ' Or/And are not short-circuited, so every operand is evaluated.
        Dim ShowAsBranch As Boolean = IsAMinute = False Or (ReportSettings.MustReportDetailedrows And (EngineVars.State = EFillState.FillingNormal Or ReportSettings.ReportDetailsOfOptions)) Or ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes

        ' With a position of 0 or less no header is written, but the space check, minutes and
        ' formatting below still run.
        If PositionInReport > 0 Then

            If ReportSettings.ReportShowAllRows OrElse (ReportSettings.ReportShowFirstRow AndAlso IsAMinute = True) Then
                ' A call-off report that ignores BoQ structure writes only one header, for Row =
                ' 2. Later rows add their minutes under it.
                If ReportSettings.ReportType <> clReportSettings.ReportTypes.CallOffContract OrElse Not ReportSettings.ReportIgnoreBOQStructure OrElse Row = 2 Then

                    '' HANDLES THE DETAILED ROW - DESIGNATION ONLY POSITION
                    If HasBeenCalledForDatabseBranch Then ' Database ?
                        ' Column 16 links the report row back to its BoQ row: -1 for database
                        ' branches, Row for real rows, SimulatedRowInCondensed when there is no
                        ' data row.
                        DetailedValues.SetNumber(PositionInReport, 16, -1)
                    Else
                        If drow IsNot Nothing Then
                            DetailedValues.SetNumber(PositionInReport, 16, Row) ' corresponding BOQ Row

                        Else
                            DetailedValues.SetNumber(PositionInReport, 16, SimulatedRowInCondensed) ' corresponding BOQ Row
                        End If

                    End If


                    If HasBeenCalledForDatabseBranch Then ' Database ?
                        ' A database or overhead branch writes its localized label, in
                        ' ReportCulture, into every description column, bold and left-aligned, and
                        ' takes exactly one row.
                        For Each selectedCol In ColumnDescs.Values
                            If HasBeenCalledForOverheadBranch Then
                                DetailedValues.SetText(PositionInReport, selectedCol, My.Resources.Resources.ResourceManager.GetString("Estimate_Overhead", ReportSettings.ReportCulture))
                            Else
                                If HasBeenCalledForStandardDatabaseBranch Then
                                    DetailedValues.SetText(PositionInReport, selectedCol, My.Resources.Resources.ResourceManager.GetString("Estimate_Database", ReportSettings.ReportCulture))
                                End If
                            End If
                            ExpandedWorksheet.Cells(PositionInReport, selectedCol).Font.Bold = True

                            ExpandedWorksheet.Cells(PositionInReport, selectedCol).HorizontalAlignment = SpreadsheetGear.HAlign.Left
                        Next
                        PositionInReport += 1

                    Else
                        ' In case is Minute only headers

                        For CondensedCol As Integer = 0 To MaxCol

                            ' Columns in NotAllowedCols are only shaded gray and receive no value.
                            If NotAllowedCols.ContainsKey(CondensedCol) Then
                                ' this is very important when columns have been mixed during the report configuration
                                ExpandedWorksheet.Cells(PositionInReport, CondensedCol).Interior.PatternColor = Colors.Gray
                                ExpandedWorksheet.Cells(PositionInReport, CondensedCol).Interior.Pattern = Pattern.Gray16
                            Else

                                ' The column's context, read from the expanded worksheet, picks
                                ' the source: a condensed reference, a description or unit from
                                ' the expanded workbooks, or a user column.
                                Select Case GetContextOfCol(ExpandedWorksheet, CondensedCol, False)
                                    Case QDAPI.Common.Context.ColumnsCondensed

                                        If CondensedRefs.ContainsKey(CondensedCol) Then
                                            ' Where the value comes from ?
                                            Dim RefCol As Integer = CondensedRefs(CondensedCol)
                                            Select Case RefCol

                                                ' Reference 1 has an empty case, so that column
                                                ' stays blank.
                                                Case 1

                                                ' The leading apostrophe makes the spreadsheet keep
                                                ' the text as a literal string instead of parsing it
                                                ' as a number or date.
                                                Case 0 ' Row Number
                                                    ExpandedWorksheet.Cells(PositionInReport, CondensedCol).Value = "'" & Trim(CondensedWorksheet.Cells(Row, RefCol).Text)
                                                Case 2 ' Position On Screen
                                                    ExpandedWorksheet.Cells(PositionInReport, CondensedCol).Value = "'" & CondensedWorksheet.Cells(Row, RefCol).Text
                                                Case Else
                                                    ' Other condensed references are copied only from
                                                    ' column 220 upward, or for any column when the row
                                                    ' is a minute. Branch rows leave lower columns
                                                    ' empty.
                                                    If RefCol >= 220 Or IsAMinute Then
                                                        ' A Row of 1 or less means there is no real
                                                        ' condensed row to copy. Only report column 2 then
                                                        ' receives the Level, and all other columns stay
                                                        ' empty.
                                                        If Row > 1 Then
                                                            If RefCol = 220 Then ' BoqHexIndex ? attention : forced as text to prevent error "DIV/0" if value is in format A/B
                                                                ExpandedWorksheet.Cells(PositionInReport, CondensedCol).Value = "'" & CondensedWorksheet.Cells(Row, RefCol).Value
                                                            Else
                                                                ExpandedWorksheet.Cells(PositionInReport, CondensedCol).Value = CondensedWorksheet.Cells(Row, RefCol).Value
                                                            End If

                                                        Else
                                                            ' in case is creating a database branch
                                                            If CondensedCol = 2 Then
                                                                ExpandedWorksheet.Cells(PositionInReport, 2).Value = Level
                                                            End If

                                                        End If
                                                    End If


                                            End Select

                                        End If
                                    Case QDAPI.Common.Context.Description, QDAPI.Common.Context.Unit
                                        Dim ColIsInPivot As Boolean = False

                                        ' A description or unit column that is not one of the
                                        ' plain mapped ones is first checked against the
                                        ' progress-statement pivot maps. Only a column found in
                                        ' neither map takes its value from ExpandedRefs.
                                        If Not ColumnDescs.ContainsValue(CondensedCol) AndAlso Not ColumnUnits.ContainsValue(CondensedCol) Then
                                            ' Check if column is activated as pivot of any progress statement

                                            For Each ProgressStatement In ColumnDescLanguagesProgress.Keys
                                                If ColumnDescLanguagesProgress(ProgressStatement).ContainsKey(CondensedCol) Then
                                                    ColIsInPivot = True
                                                    Exit For
                                                End If

                                            Next
                                            If ColIsInPivot = False Then
                                                For Each ProgressStatement In ColumnUnitLanguagesProgress.Keys
                                                    If ColumnUnitLanguagesProgress(ProgressStatement).ContainsKey(CondensedCol) Then
                                                        ColIsInPivot = True
                                                        Exit For
                                                    End If

                                                Next
                                                If ColIsInPivot = False Then
                                                    ' The first ExpandedRefs entry whose ColInReport
                                                    ' matches supplies the value, and Exit For ignores
                                                    ' any later matches.
                                                    For Each expRef In ExpandedRefs
                                                        If expRef.ColInReport = CondensedCol Then

                                                            Dim ColInExp As Integer = expRef.ColInExpanded
                                                            ' In QmProgressStatement IDIQ mode the value is read
                                                            ' from the alternative expanded column.
                                                            If estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.QmProgressStatement Then
                                                                ColInExp = expRef.AlternativColInExpanded
                                                            End If


                                                            ' Without position-on-screen references, the source
                                                            ' row is condensed column 226 (first BoQ row in the
                                                            ' expanded sheet) minus one. For example, 15 reads
                                                            ' row 14 of Worksheets(1).
                                                            If FillVars.PosOnScreenRefs Is Nothing Then
                                                                Dim RowInExpandedVal As Integer = CInt(CondensedValues(Row, 226).Number - 1)  ' FirstBoQRowInExpandedSheet   20190904
                                                                ExpandedWorksheet.Cells(PositionInReport, CondensedCol).Value = expRef.ExpandedWorkbook.Worksheets(1).Cells(RowInExpandedVal, ColInExp).Value
                                                            Else
                                                                ' If that progress statement has no entry for this
                                                                ' position on screen, Exit Select leaves the context
                                                                ' Select. The column stays blank and the loop moves
                                                                ' to the next column.
                                                                If Not FillVars.PosOnScreenRefs(ProgressPosOnScreen).ContainsKey(expRef.ProgressStatement) Then Exit Select
                                                                Dim ProgressExpWks As IValues = CType(expRef.ExpandedWorkbook.Worksheets(0), IValues)

                                                                ' The stored index is shifted by one to address
                                                                ' worksheet 0 of the progress statement's workbook,
                                                                ' read through IValues.
                                                                Dim SpecificWorkBookRow As Integer = FillVars.PosOnScreenRefs(ProgressPosOnScreen)(expRef.ProgressStatement) + 1  ' rows changes in collection if new items are created deleted or are regrouped text #1
                                                                Dim RowInExpandedVal As Integer
                                                                ' A used item (column 221 = 1), or any item column,
                                                                ' takes its expanded row from column 226. Otherwise
                                                                ' the row comes from usage column 228. Both values
                                                                ' are reduced by one.
                                                                If ProgressExpWks(SpecificWorkBookRow, 221).Number = 1 OrElse ColumnItems.ContainsValue(CondensedCol) Then  ' If item is used / item column
                                                                    RowInExpandedVal = CInt(ProgressExpWks(SpecificWorkBookRow, 226).Number - 1)  ' FirstBoQRowInExpandedSheet   20190904
                                                                Else
                                                                    RowInExpandedVal = CInt(ProgressExpWks(SpecificWorkBookRow, 228).Number - 1) ' usage column
                                                                End If

                                                                ExpandedWorksheet.Cells(PositionInReport, CondensedCol).Value = expRef.ExpandedWorkbook.Worksheets(1).Cells(RowInExpandedVal, ColInExp).Value
                                                            End If
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If


                                        End If

                                    Case QDAPI.Common.Context.ColumnsUser
                                        ' On minute rows only, a user column marked "x" in row 2
                                        ' whose row-4 cell holds a formula gets that formula
                                        ' pasted into the current row.
                                        If ExpandedWorksheet.Cells(2, CondensedCol).Text = "x" _
                                            AndAlso ExpandedWorksheet.Cells(4, CondensedCol).Formula.StartsWith("=") _
                                            AndAlso Not ShowAsBranch Then ' PQ + :
                                            ExpandedWorksheet.Cells(4, CondensedCol).Copy(ExpandedWorksheet.Cells(PositionInReport, CondensedCol), PasteType.Formulas, PasteOperation.None, False, False)
                                        End If

                                        ' Row 9 of a user column holds case-insensitive flags: "B"
                                        ' fills it on branch rows and "M" on minute rows. A column
                                        ' may carry both.
                                        If (ShowAsBranch And ExpandedWorksheet.Cells(9, CondensedCol).Text.ToUpper.Contains("B")) OrElse (Not ShowAsBranch And ExpandedWorksheet.Cells(9, CondensedCol).Text.ToUpper.Contains("M")) Then

                                            ' Row 7 holds the column key. "_Owner" and "_MergeId"
                                            ' take the task owner and the BoQ GUID from the data
                                            ' row, and NotNull handles missing values.
                                            Select Case ExpandedWorksheet.Cells(7, CondensedCol).Text

                                                Case "_Owner" ' exception in the orde to avoid the exclamaiton 
                                                    If drow IsNot Nothing Then
                                                        DetailedValues.SetText(PositionInReport, CondensedCol, NotNull(drow("BOQTheTaskOwner")))
                                                    End If
                                                Case "_MergeId" ' exception in the orde to avoid the exclamaiton 
                                                    If drow IsNot Nothing Then
                                                        DetailedValues.SetText(PositionInReport, CondensedCol, NotNull(drow("BOQGuid")))
                                                    End If
                                            End Select

                                            ' Gantt fields are written only when the estimate
                                            ' shows a Gantt in the WBS. Each field is skipped when
                                            ' there is no data row or its value is DBNull.
                                            If estimate.GanttInWBS Then
                                                Select Case ExpandedWorksheet.Cells(7, CondensedCol).Text

                                                    Case "TaskInGantt"
                                                        If drow IsNot Nothing AndAlso Not IsDBNull(drow("TextInGantt")) Then
                                                            DetailedValues.SetText(PositionInReport, CondensedCol, drow("TextInGantt").ToString)
                                                        End If

                                                    Case "Gantt_Duration"
                                                        If drow IsNot Nothing AndAlso Not IsDBNull(drow("Duration")) Then

                                                            DetailedValues.SetNumber(PositionInReport, CondensedCol, CDbl(drow("Duration")))

                                                        End If
                                                    Case "Gantt_StartDate"
                                                        If drow IsNot Nothing AndAlso Not IsDBNull(drow("StartDate")) Then
                                                            Try
                                                                ' The Julian day is converted to a DateTime and
                                                                ' stored as an OLE Automation number, so the
                                                                ' spreadsheet can show it as a date. A failed
                                                                ' conversion is swallowed and leaves the cell empty.
                                                                Dim lDate = DateTimeFromJulianDay(CDbl(drow("StartDate")), 0)
                                                                DetailedValues.SetNumber(PositionInReport, CondensedCol, lDate.ToOADate)
                                                            Catch ex As Exception

                                                            End Try
                                                        End If

                                                    Case "Gantt_EndDate"
                                                        If drow IsNot Nothing AndAlso Not IsDBNull(drow("EndDate")) Then
                                                            Try
                                                                Dim lDate = DateTimeFromJulianDay(CDbl(drow("EndDate")), 0)
                                                                DetailedValues.SetNumber(PositionInReport, CondensedCol, lDate.ToOADate)
                                                            Catch ex As Exception

                                                            End Try
                                                        End If

                                                End Select
                                            End If
                                        End If


                                End Select
                            End If

                        Next

                        ' The memo buffer for this level is replaced every time a header is
                        ' written. It ends with one entry per progress statement, holding either
                        ' memo bytes or Nothing, and FillMinutes reads it later.
                        FillVars.BOQBuffer(Level).DataMemos = New Dictionary(Of Integer, Byte())

                        Dim lTmpBoQValue As Object = Nothing
                        If drow IsNot Nothing Then lTmpBoQValue = drow("BOQDataMemo")
                        Dim BoQMemoTmp As Byte() = Nothing

                        If Not lTmpBoQValue Is Nothing AndAlso Not IsDBNull(lTmpBoQValue) Then
                            BoQMemoTmp = CType(lTmpBoQValue, Byte())

                            ' Write2BoqFromBoqMemo returns how many rows the memo fills. Without a
                            ' memo the header stays one row.
                            lFillOptionRows = Write2BoqFromBoqMemo(PositionInReport, BoQMemoTmp, estimate.ProgressStatement)

                        Else
                            lFillOptionRows = 1
                        End If
                        FillVars.BOQBuffer(Level).DataMemos.Add(estimate.ProgressStatement, BoQMemoTmp)

                        ' add other progress statements in step 1 - bis
                        For Each ProgressStatement In ExpandedProgressStatements.Keys

                            ' The current statement is skipped here because it was already added
                            ' above. Each other statement's memo is read by statement and position
                            ' on screen.
                            If ProgressStatement <> estimate.ProgressStatement Then

                                Using SqlCmd As New SQLiteCommand("Select BoQDataMemo From Boq Where ProgressStatementItBelongs = @ProgressStatement AND BoQProgressPosOnScreen = @Progress", estimate.EstimateConnection)

                                    SqlCmd.Parameters.AddWithValue("@ProgressStatement", ProgressStatement)
                                    SqlCmd.Parameters.AddWithValue("@Progress", ProgressPosOnScreen)
                                    lTmpBoQValue = SqlCmd.ExecuteScalar
                                End Using

                                If Not lTmpBoQValue Is Nothing AndAlso Not IsDBNull(lTmpBoQValue) Then
                                    BoQMemoTmp = CType(lTmpBoQValue, Byte())
                                    ' Keeping the largest count makes the block tall enough for
                                    ' every statement. For example, if the current memo fills 1
                                    ' row and another fills 3, the block is 3 rows.
                                    lFillOptionRows = Math.Max(lFillOptionRows, Write2BoqFromBoqMemo(PositionInReport, BoQMemoTmp, ProgressStatement))
                                Else
                                    BoQMemoTmp = Nothing
                                End If
                                FillVars.BOQBuffer(Level).DataMemos.Add(ProgressStatement, BoQMemoTmp)

                            End If
                        Next


                        ' Column 15 holds the line style: 3 for a minute header and 1 for a
                        ' branch. The extra option rows below get 4 and 2.
                        DetailedValues.SetNumber(PositionInReport, 15, If(IsAMinute = True, 3, 1))


                        If Not ShowAsBranch Then
                            ' Minute rows copy the value of column 2 into column 17.
                            DetailedValues.SetNumber(PositionInReport, 17, DetailedValues(PositionInReport, 2).Number)
                        End If

                        ' fill extra rows formula
                        For Each ColInReport In FillVars.UserColsWithFormula.Keys
                            ' User formula columns tagged "Branches" get row 4's formula on the
                            ' header. Columns tagged "ExtraRows" get it on each extra option row,
                            ' and those cells are unlocked.
                            If FillVars.UserColsWithFormula(ColInReport).Contains("Branches") Then
                                ExpandedWorksheet.Cells(4, ColInReport).Copy(ExpandedWorksheet.Cells(PositionInReport, ColInReport), PasteType.Formulas, PasteOperation.None, False, False) ' Replicate formula
                            End If
                        Next


                        If lFillOptionRows > 1 Then
                            For optionRow As Integer = PositionInReport + 1 To PositionInReport + lFillOptionRows - 1

                                DetailedValues.SetNumber(optionRow, 15, If(IsAMinute = True, 4, 2)) ' line style
                                ' fill extra rows formula
                                For Each ColInReport In FillVars.UserColsWithFormula.Keys
                                    If FillVars.UserColsWithFormula(ColInReport).Contains("ExtraRows") Then
                                        ExpandedWorksheet.Cells(4, ColInReport).Copy(ExpandedWorksheet.Cells(optionRow, ColInReport), PasteType.Formulas, PasteOperation.None, False, False) ' Replicate formula
                                        ExpandedWorksheet.Cells(optionRow, ColInReport).Locked = False

                                    End If
                                Next

                            Next

                        End If

                        ' Moves past the header and its option rows; for example, lFillOptionRows
                        ' = 3 advances by 3.
                        PositionInReport += 1 + (lFillOptionRows - 1) ' the number of empty rows added by the option
                    End If


                    ' Colours columns 26 to MaxCol, from the row above the block's start down to
                    ' its last row, with the colour taken from column 26 just above
                    ' FirstRowInExpanded.
                    If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
                        ' Keeping Warnings in minutes according with detailed BoQ
                        ExpandedWorksheet.Cells(lNewStartLoadRow - 1, 26, PositionInReport - 1, MaxCol).Interior.Color = ExpandedWorksheet.Cells(FirstRowInExpanded - 1, 26).Interior.Color ' color of row status A as row does not exists in WBS
                    End If
                End If

            End If

        End If

        ' Keeps at least 100 free rows before the minutes are written. For example, with
        ' LastPointOfInsertion 5000 and position 4950, 10000 more rows are requested and the
        ' returned insertion point is kept.
        If PositionInReport > LastPointOfInsertion - 100 Then
            ' Create more space to add more rows
            LastPointOfInsertion = InsertMoreRowsInExpanded(LastPointOfInsertion, 10000)
        End If

        If IsAMinute Then

            Select Case ReportSettings.ReportType

                Case clReportSettings.ReportTypes.Minutes
                    ' Minutes reports pass no selling factors, and the result of FillMinutes is
                    ' not checked.
                    FillMinutes(PositionInReport, BoQHexIndex, LastPointOfInsertion, lExtraLevelOfReport, IsOption, Nothing, ProgressPosOnScreen, FillVars.BOQBuffer(Level))


                Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract

                    ' if is option of Detailed BoQ only
                    If ReportSettings.MustReportDetailedrows AndAlso (IsOption = 0 OrElse ReportSettings.ReportDetailsOfOptions) Then

                        ' Fill minutes according with detailed BoQ
                        Dim lPercentageOpt As Double = 1
                        ' Maps each progress statement to the forced selling price (total when
                        ' ByTotal = 1, otherwise per unit) divided by BOQSellingDataFromMinute.
                        ' For example, 1200 / 1000 gives 1.2. The factor stays 1 when the divisor
                        ' is 0.
                        Dim SellingInMinutes As New Dictionary(Of Integer, Double)

                        ' Position 0 uses only the current statement's data row. Other positions
                        ' query every BoQ row at that progress position and add one factor per
                        ' statement.
                        If ProgressPosOnScreen = 0 Then
                            If drow IsNot Nothing AndAlso drow("BOQSellingDataFromMinute") <> 0 Then
                                If ByTotal = 1 Then
                                    lPercentageOpt = drow("BOQForcedSellingTotalPrice") / drow("BOQSellingDataFromMinute")
                                Else
                                    lPercentageOpt = drow("BOQForcedSellingPricePerUnit") / drow("BOQSellingDataFromMinute")
                                End If
                            End If
                            SellingInMinutes.Add(estimate.ProgressStatement, lPercentageOpt)
                        Else

                            Dim SqlCmd As New SQLiteCommand("Select ProgressStatementItBelongs, BOQForcedSellingTotalPrice, BOQForcedSellingPricePerUnit, BOQSellingDataFromMinute From BoQ Where BoQProgressPosOnScreen = @Progress", estimate.EstimateConnection)

                            SqlCmd.Parameters.AddWithValue("@Progress", ProgressPosOnScreen)
                            Dim SqlDtb As New SQLiteDataAdapter(SqlCmd)
                            Dim TblSql As New DataTable
                            SqlDtb.Fill(TblSql)
                            SqlDtb.Dispose()
                            SqlCmd.Dispose()

                            For Each BoqRow As DataRow In TblSql.Rows
                                lPercentageOpt = 1
                                If BoqRow IsNot Nothing AndAlso BoqRow("BOQSellingDataFromMinute") <> 0 Then

                                    If ByTotal = 1 Then
                                        lPercentageOpt = BoqRow("BOQForcedSellingTotalPrice") / BoqRow("BOQSellingDataFromMinute")

                                    Else
                                        lPercentageOpt = BoqRow("BOQForcedSellingPricePerUnit") / BoqRow("BOQSellingDataFromMinute")
                                    End If

                                End If

                                SellingInMinutes.Add(CInt(BoqRow("ProgressStatementItBelongs")), lPercentageOpt)
                            Next
                        End If

                        ' If FillMinutes fails in a call-off report, this call's rows are deleted
                        ' and both cursors move back by the same count. For example, start 40 and
                        ' position 45 delete rows 40 to 44 and shift both by 5. Other report types
                        ' keep their rows. Either way the call returns False.
                        If FillMinutes(PositionInReport, BoQHexIndex, LastPointOfInsertion, lExtraLevelOfReport, IsOption, SellingInMinutes, ProgressPosOnScreen, FillVars.BOQBuffer(Level)) = False Then
                            If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
                                If PositionInReport > lNewStartLoadRow Then
                                    ExpandedWorksheet.Cells(lNewStartLoadRow, 0, PositionInReport - 1, 0).EntireRow.Delete()
                                    LastPointOfInsertion -= (PositionInReport - lNewStartLoadRow)

                                    PositionInReport -= (PositionInReport - lNewStartLoadRow)
                                End If
                            End If

                            Return False
                        End If

                    End If


            End Select
        End If ' IsAMinute

        ' Frozen Ranges
        If (ReportSettings.ReportType <> clReportSettings.ReportTypes.CallOffContract OrElse Not ReportSettings.ReportIgnoreBOQStructure OrElse Row = 2) Then

            If ShowAsBranch Then
                If ReportSettings.ReportShowAllRows OrElse (ReportSettings.ReportShowFirstRow AndAlso IsAMinute = True) Then
                    FormatAsBranch(lNewStartLoadRow)
                End If
            Else
                FormatAsAMinute(lNewStartLoadRow)
            End If

        End If
        ' Hide rows for progress statements
        If AllowedPosOnScreens IsNot Nothing Then
            ' When allowed positions are set, rows with no data row or a position outside the set
            ' are hidden from the block start through PositionInReport, except for options and
            ' Minutes reports.
            If drow Is Nothing OrElse Not AllowedPosOnScreens.Contains(CInt(drow("BoQPosOnScreen"))) Then
                If FillVars.IsOption <> 1 AndAlso ReportSettings.ReportType <> clReportSettings.ReportTypes.Minutes Then
                    ExpandedWorksheet.Cells(lNewStartLoadRow, 0, PositionInReport, 0).EntireRow.Hidden = True
                End If

            End If

        End If


        ' Advances the cursor one more row when all rows are shown or the row is a minute, under
        ' the same call-off rule.
        If ReportSettings.ReportShowAllRows Or IsAMinute Then
            If ReportSettings.ReportType <> clReportSettings.ReportTypes.CallOffContract OrElse Not ReportSettings.ReportIgnoreBOQStructure OrElse Row = 2 Then
                PositionInReport += 1
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Minute formatting here consists only of unlocking the row's free fields.
    ''' </summary>
    Friend Sub FormatAsAMinute(RowInDetailed As Integer)
        UnlockFreeFieldsForRow(RowInDetailed)
    End Sub


End Class
End Namespace
