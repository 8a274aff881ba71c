' Builds the WBS report's expanded worksheet: it writes the header and total rows, clears branch
' rows, limits rows by BoQ level, and starts the fill by reading BoQ rows and writing them through
' WriteRowToWorkbook. FillInBooksInit resets the cursor state in FillVars and FillVarsBase,
' inserts a block of blank rows and chooses AllowedPosOnScreens. It then writes the leading rows
' until it reaches the row at screen position 1. HandleNewRow handles one later row: it gets its
' level from the hex index, closes totals when the level drops, writes the row when its option
' flag matches the pass, and records it in BOQBuffer at that level. FillBoQBuffer adds owner,
' guid, call-off and Gantt data to that same slot, so FillVars.x must be set first. Calculation
' stays manual during the fill and is restored to automatic in a Finally block.
Imports System.Data.SQLite
Imports MelneRia
Imports SpreadsheetGear
Imports Elegant.Ui
Imports Ixdaza.DynamicCompilation
Imports Ixdaza.Macro
Imports QDV_GUI
Imports QDV_VsConnector
Imports LorsaTroGroupManager
Imports QDVUserAPI
Imports LorsaTro.WorkbookView
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports LorsaTro.ManagementBridge
Imports SyveVik

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports

    Implements IEditColumns

#Region "Class specific variabled"











#End Region

#Region "Class specific routines"

    ''' <summary>
    ''' Writes header text from two sources: first for columns mapped to condensed columns, then for
    ''' columns from expanded references. Text goes into the total header row and, when HeaderRow
    ''' &gt; 0, into a second header row. Columns in NotAllowedCols get only a solid gray fill. The
    ''' sheet is unprotected on entry and protected again at the end.
    ''' </summary>
    Friend Sub FillColumnHeadersLocal(TotalHeaderRow As Int32, HeaderRow As Int32)

        ' Add column names in Total header
        Unprotect()
        ' CondensedRefs maps an expanded column index to its condensed column index.
        For Each ExpandedCol As Int32 In CondensedRefs.Keys
            If NotAllowedCols.ContainsKey(ExpandedCol) Then
                ' The gray block spans TotalHeaderRow to TotalHeaderRow + 2, so a total header at
                ' row 10 grays rows 10–12 of that column.
                ExpandedWorksheet.Cells(TotalHeaderRow, ExpandedCol, TotalHeaderRow + 2, ExpandedCol).Interior.PatternColor = Colors.Gray
                ExpandedWorksheet.Cells(TotalHeaderRow, ExpandedCol, TotalHeaderRow + 2, ExpandedCol).Interior.Pattern = Pattern.Solid
                If HeaderRow > 0 Then
                    ExpandedWorksheet.Cells(HeaderRow, ExpandedCol).Interior.PatternColor = Colors.Gray
                    ExpandedWorksheet.Cells(HeaderRow, ExpandedCol).Interior.Pattern = Pattern.Solid
                End If
                Continue For
            End If

            Dim CondensedCol As Int32 = CondensedRefs(ExpandedCol)

            ' Only columns whose condensed counterpart is a grand-total column get a header or
            ' formulas here. All other mapped columns are left untouched.
            If Not CondensedGrandTotalCols.Contains(CondensedCol) Then Continue For ' Nothing special

            If estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.Master OrElse estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.Created Then

                ' Contort columns if necessary
                If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract _
                    AndAlso CondensedCol >= 7 _
                    AndAlso CondensedCol <= 8 Then

                    ' In IDIQ Master or Created mode, a call-off report remaps condensed columns 7
                    ' and 8 to 15 and 16. Header text then comes from those columns, and column 16
                    ' still gets the VAT formulas below.
                    Select Case CondensedCol
                        Case 7
                            CondensedCol = 15
                        Case 8
                            CondensedCol = 16
                    End Select

                    ' Handle missing columns
                    Dim CondensedSellingPriceCol As Integer = -1
                    ' Scans the mapping for expanded columns tied to condensed columns 7 and 8. If
                    ' either is absent, only a warning follows; CondensedCol is not changed.
                    Dim CondensedSellingPriceTotalCol As Integer = -1
                    For Each tmpExpandedCol As Int32 In CondensedRefs.Keys
                        If CondensedRefs(tmpExpandedCol) = 7 Then
                            CondensedSellingPriceCol = tmpExpandedCol
                        End If
                        If CondensedRefs(tmpExpandedCol) = 8 Then
                            CondensedSellingPriceTotalCol = tmpExpandedCol
                        End If
                    Next
                    If CondensedSellingPriceCol = -1 OrElse CondensedSellingPriceTotalCol = -1 Then
                        ' The warning is shown only when an estimate form is attached. Without a
                        ' form the missing columns pass silently.
                        If Me.frmEstimate IsNot Nothing Then
                            MsgBox(My.Resources.Resources.SellingPriceColumnsMissing, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        End If
                    End If
                End If

            End If

            ' Copy Header in Cell
            ExpandedWorksheet.Cells(TotalHeaderRow, ExpandedCol).Value = CondensedWorksheet.Cells(2, CondensedCol).Value
            ' Header labels are always read from row 2 of the condensed sheet.
            If HeaderRow > 0 Then
                ExpandedWorksheet.Cells(HeaderRow, ExpandedCol).Value = CondensedWorksheet.Cells(2, CondensedCol).Value
            End If

            ' Add formulas
            If CondensedCol = 8 OrElse CondensedCol = 16 Then
                ' Cell indices are zero-based while A1 rows are one-based, so row number
                ' TotalHeaderRow + 1 in the text names the total header row itself. For
                ' TotalHeaderRow = 9, zero-based row 10 gets "=X10*VATRate", the VAT on the total.
                ' Row 11 gets "=X10+X11", the total plus that VAT.
                DetailedValues.SetFormula(TotalHeaderRow + 1, ExpandedCol, "=" & QDAPI.Common.GetColumnAsLetters(ExpandedCol) & (TotalHeaderRow + 1).ToString & "*VATRate")
                DetailedValues.SetFormula(TotalHeaderRow + 2, ExpandedCol, "=" & QDAPI.Common.GetColumnAsLetters(ExpandedCol) & (TotalHeaderRow + 1).ToString & "+" &
                    QDAPI.Common.GetColumnAsLetters(ExpandedCol) & (TotalHeaderRow + 2).ToString)
            End If

        Next

        ' Add column names in minutes
        For Each ExpRefInfo In ExpandedRefs
            ' Second pass over columns that come from expanded workbooks; the gray fill for
            ' disallowed columns is the same as above.
            If NotAllowedCols.ContainsKey(ExpRefInfo.ColInReport) Then
                ExpandedWorksheet.Cells(TotalHeaderRow, ExpRefInfo.ColInReport, TotalHeaderRow + 2, ExpRefInfo.ColInReport).Interior.PatternColor = Colors.Gray
                ExpandedWorksheet.Cells(TotalHeaderRow, ExpRefInfo.ColInReport, TotalHeaderRow + 2, ExpRefInfo.ColInReport).Interior.Pattern = Pattern.Solid
                If HeaderRow > 0 Then
                    ExpandedWorksheet.Cells(HeaderRow, ExpRefInfo.ColInReport).Interior.PatternColor = Colors.Gray
                    ExpandedWorksheet.Cells(HeaderRow, ExpRefInfo.ColInReport).Interior.Pattern = Pattern.Solid
                End If
                Continue For
            End If

            Dim CondensedCol As Int32 = ExpRefInfo.AlternativColInExpanded
            ' Cell (2, 228) of the first sheet holds a language number. One less than that number
            ' is the row on the second sheet holding the header in that language; a stored 3 reads
            ' row 2.
            Dim LanguageInexpanded As Int32 = ExpRefInfo.ExpandedWorkbook.Worksheets(0).Cells(2, 228).Value - 1

            ExpandedWorksheet.Cells(TotalHeaderRow, ExpRefInfo.ColInReport).Value = ExpRefInfo.ExpandedWorkbook.Worksheets(1).Cells(LanguageInexpanded, CondensedCol).Value

            If HeaderRow > 0 Then

                ' A column that is a description column in any progress language, or a description
                ' or item column, keeps its existing header-row text.
                Dim NoDesc As Boolean = False
                For Each Language As Int32 In ColumnDescLanguagesProgress.Keys
                    If ColumnDescLanguagesProgress(Language).ContainsKey(ExpRefInfo.ColInReport) Then NoDesc = True
                Next
                If Not NoDesc AndAlso Not ColumnDescs.ContainsValue(ExpRefInfo.ColInReport) AndAlso Not ColumnItems.ContainsValue(ExpRefInfo.ColInReport) Then
                    ExpandedWorksheet.Cells(HeaderRow, ExpRefInfo.ColInReport).Value = ExpRefInfo.ExpandedWorkbook.Worksheets(1).Cells(LanguageInexpanded, CondensedCol).Value
                End If
            End If

        Next

        ' Copy header color
        Try
            ' The color comes from the estimate information "BOQHEADERCOLOR" as an ARGB integer.
            ' It is applied from column 26 to MaxCol over the three total rows. A missing or
            ' non-numeric value throws and is ignored, leaving the existing fill.
            Dim HeaderColor = System.Drawing.Color.FromArgb(CInt(estimate.GetInformationValue(UCase("BoQHeaderColor"), False)))
            ExpandedWorksheet.Cells(TotalHeaderRow, 26, TotalHeaderRow + 2, MaxCol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(HeaderColor)
        Catch ex As Exception

        End Try

        FormatRow(TotalHeaderRow, 14, Nothing, True, False, False)

        ' Calculation options for total row
        SetCalculationOptionsInternal(TotalHeaderRow)

        ' Balances the Unprotect at the start; any new exit path must still reach this call.
        Protect()
    End Sub

    ''' <summary>
    ''' Clears a branch row's values across columns 26 to MaxCol, keeping description and item
    ''' columns and user columns whose formula mentions "Branches". Which other cells are cleared
    ''' depends on each column's context. Free fields are then unlocked for the row.
    ''' </summary>
    Private Sub FormatAsBranch(RowInDetailed As Int32)

        ' Clear row
        For Colonne = 26 To MaxCol
            ' NoDesc becomes True once any progress language lists this column as a description
            ' column; the inner loop stops at the first hit.
            Dim NoDesc As Boolean = False     ' Init
            For Each Language In ColumnDescLanguagesProgress.Keys
                If ColumnDescLanguagesProgress(Language).ContainsKey(Colonne) Then
                    NoDesc = True
                    Exit For
                End If
            Next
            If NoDesc = False AndAlso (Not ColumnDescs.ContainsValue(Colonne) AndAlso Not ColumnItems.ContainsValue(Colonne)) Then
                If FillVars.UserColsWithFormula.ContainsKey(Colonne) AndAlso FillVars.UserColsWithFormula(Colonne).Contains("Branches") Then
                    ' Do nothing
                Else
                    Select Case GetContextOfCol(ExpandedWorksheet, Colonne, False)
                        ' AndAlso binds tighter than OrElse, so a trailer or variable cell is kept
                        ' in two cases: row 7 of the column holds text starting with "_", or the
                        ' text in row 9 contains "B" in any case. Otherwise it is cleared.
                        Case QDAPI.Common.Context.Trailer, QDAPI.Common.Context.Variable
                            ' Display if there is not a variable as measurement
                            If DetailedValues(7, Colonne) IsNot Nothing AndAlso DetailedValues(7, Colonne).Text.StartsWith("_") OrElse _
                            ExpandedWorksheet.Cells(9, Colonne).Text.ToUpper.Contains("B") Then   ' Keep BS as variables
                            Else
                                ExpandedWorksheet.Cells(RowInDetailed, Colonne).ClearContents()
                            End If
                        Case QDAPI.Common.Context.ColumnItem, QDAPI.Common.Context.ColumnDesc
                            ExpandedWorksheet.Cells(RowInDetailed, Colonne).ClearContents()
                        Case QDAPI.Common.Context.Gantt
                            ' Nothing to do
                        Case QDAPI.Common.Context.NoContext
                            ' A column with no context is cleared only when it maps to a condensed
                            ' column that is not in CondensedKeepColsOnBranch. Unmapped columns
                            ' are left as they are.
                            If CondensedRefs.ContainsKey(Colonne) Then
                                Dim CorrCol As Int32 = CondensedRefs(Colonne)
                                If Not CondensedKeepColsOnBranch.Contains(CorrCol) Then
                                    ExpandedWorksheet.Cells(RowInDetailed, Colonne).ClearContents()
                                End If
                            End If
                    End Select
                End If
            End If
        Next

        UnlockFreeFieldsForRow(RowInDetailed)

    End Sub

    ''' <summary>
    ''' Returns the screen positions of BoQ rows in the current progress statement whose
    ''' three-character hex group after the given level is '000', in ascending order. Level 7
    ''' returns Nothing. The group starts at 1 + (Level + 1) * 3: level 0 checks characters 4–6 and
    ''' level 1 checks characters 7–9, with SQLite substr counting from 1.
    ''' </summary>
    Private Function GetAllowedAccordingToLevel(Level As Int32) As List(Of Int32)

        If Level = 7 Then
            Return Nothing
        End If

        ' Get posonscreen of allowed rows
        Dim AllowedLevelPositions As Int32 = 1 + (Level + 1) * 3  '1=level of root

        ' The progress statement and start position are passed as parameters; only the literal
        ' '000' sits in the SQL text.
        Dim SQLCmd As New SQLiteCommand("Select BoQPosOnScreen From BoQ Where ProgressStatementItBelongs = @ProgressStatement AND " &
                         "substr(BoQHexindex,@LevelPosition,3)" & " = '000' order by BoqPosOnScreen", estimate.EstimateConnection)
        SQLCmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        SQLCmd.Parameters.AddWithValue("@LevelPosition", AllowedLevelPositions)

        Dim AllowedRows As New List(Of Int32)
        Dim SQLAdapt As New SQLiteDataAdapter(SQLCmd)
        Dim SQLTbl As New DataTable

        ' The adapter and command are disposed even when Fill throws; the exception still reaches
        ' the caller.
        Try
            SQLAdapt.Fill(SQLTbl)
        Finally
            SQLAdapt.Dispose()
            SQLCmd.Dispose()
        End Try

        For Each RowItm As DataRow In SQLTbl.Rows
            ' Column 0 is BoQPosOnScreen. A query with no matches yields an empty list, not
            ' Nothing.
            AllowedRows.Add(RowItm.Item(0))
        Next

        Return AllowedRows

    End Function

    ''' <summary>
    ''' Prepares the expanded sheet and writes the BoQ rows up to screen position 1. It resets the
    ''' cursor and buffer state, inserts the blank rows and chooses the allowed positions. Rows
    ''' after position 1 are not read in this method. When ForOptions and ReportCoreEstimate are
    ''' both set, it returns after the header row setup without reading rows.
    ''' </summary>
    Protected Overrides Sub FillInBooksInit(ForOptions As Boolean, FirstRowInExpanded As Int32)
        '================================================================
        ' Handle columns and fill rows in condensed
        '================================================================

        Dim RowInCondensed As Int32 = 2

        FirstMinuteRow = 0
        ' Positionning of cursor
        FillVarsBase.CurrentRowInexpanded = FirstRowInExpanded
        FillVars.ForOptions = ForOptions
        FillVars.RowInTbl = 1
        FillVars.RowInPosOnScreenRefs = 1

        FillVars.x = 0 ' variable to use for address array
        ' ReDim 8 gives slots 0–8, one per level. Slot 0 is seeded with condensed row 2 and
        ' progress position 1 so that level-0 lookups have a parent.
        ReDim FillVars.BOQBuffer(8)
        FillVars.BOQBuffer(0).Row = 2 ' Row attribute = 0 for isDeleted, no sense
        FillVars.BOQBuffer(0).ProgressPosOnScreen = 1
        FillVars.IsOption = 0

        ' Insert enough blank rows for structure
        ExpandedWorksheet.Range(FillVarsBase.CurrentRowInexpanded, 0, FillVarsBase.CurrentRowInexpanded + 10000, 0).EntireRow.Insert()
        FillVarsBase.InsertionPoint = FillVarsBase.CurrentRowInexpanded + 10001

        FillVars.Counter = 1 'init
        FillVars.LastLevel = 0 'init

        ' Initialize uppermost row in results
        Dim Spacing As Int32 = ReportSettings.Spacing
        ' With Spacing = 8 the row height is 8 * 13 / 8 = 13.
        ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 1, 0).EntireRow.RowHeight = Spacing * 13 / 8  ' 13/8 Factor given the row height in inch
        DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded - 1, 15, 7)

        ' This exit comes before the Try, so calculation mode is never switched for this case.
        If ForOptions AndAlso ReportSettings.ReportCoreEstimate Then Exit Sub ' Nothing to do in CoC
        FillVars.FirstBlock = True
        Try
            ' Get reference condensed sheets
            ' Option 1: no command on rows. Taking them all in condensed to get format and formula even without data in Progress Statement
            ' Option 2: no command on rows and IDIQ working on.
            If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso
                (ReportSettings.ReportIgnoreBOQStructure OrElse estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.WorkingOn) Then
                ' Clears the level list for call-off reports that ignore BoQ structure or run in
                ' IDIQ WorkingOn mode.
                AllowedPosOnScreens = Nothing
            ElseIf ReportSettings.ReportLevel >= 0 AndAlso ReportSettings.ReportLevel < 7 Then
                ' An IDIQ Created call-off report cannot be limited by level. The user is warned
                ' with the requested level and the list is cleared.
                If estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.Created AndAlso ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
                    MsgBox(String.Format(My.Resources.Resources.ReportIsRestrictedToLevel, ReportSettings.ReportLevel, vbNewLine), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    AllowedPosOnScreens = Nothing
                Else
                    ' Manage level
                    If AllowedPosOnScreens Is Nothing Then
                        ' The list is computed only when none is held yet; an existing list is
                        ' reused as is.
                        AllowedPosOnScreens = GetAllowedAccordingToLevel(ReportSettings.ReportLevel)
                    End If
                End If
            End If

            ' Automatic recalculation is off while rows are written. The outer Finally turns it
            ' back on and forces one full Calculate.
            wbView.ActiveWorkbookSet.Calculation = Calculation.Manual

            ' Fill in Column Type vars
            FillColumnTables()

            ' Errors inside the fill are collected here and shown after the sheet is protected
            ' again, instead of being thrown.
            Dim EncounteredAnomaly As Boolean = False
            Dim AnomalyReason As String = ""

            wbView.BackgroundCalculation = False

            Unprotect()

            Try
                State = ClassState.Busy

                ' Hide zeros
                ExpandedWorksheet.WindowInfo.DisplayZeros = False

                ' Get info about search and group conditions.
                GetRelevantCols()

                ' Open the recordset for the BOQ Table. (Query holding selected detail items
                Dim Querypart As String = "WHERE (BOQPosOnScreen >= 0"
                ' The filter always keeps non-negative screen positions. Each flag ORs in one
                ' special hex index, so with both set the clause reads "WHERE (BOQPosOnScreen >= 0
                ' OR BOQHexIndex = 'YYY…' OR BOQHexIndex = 'ZZZ…')".
                If ReportSettings.ReportDatabaseOfEstimate Then
                    Querypart &= " OR BOQHexIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY'"
                End If
                If ReportSettings.ReportOverheadCostsMinute Then
                    Querypart &= " OR BOQHexIndex = 'ZZZZZZZZZZZZZZZZZZZZZZZZ'"
                End If
                Querypart &= ")"

                FillVars.tbl = OpenRecordset(Querypart)

                ' Browse rows to fill workbook
                Dim PosOnScreen As Int32 = 0
                For Each Row As DataRow In FillVars.tbl.Rows

                    PosOnScreen = Row.Item("BOQPosOnScreen")

                    ' Catch Minute row
                    If PosOnScreen = 1 AndAlso ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes _
                        AndAlso Not ReportSettings.MustReportDetailedrows Then
                        ' A Minutes report without detailed rows stops at position 1. Because the
                        ' A1 range is one-based, "r+1:InsertionPoint" spans zero-based rows r to r
                        ' + 10000, so the rest of the inserted blank block is removed.
                        wbView.DisplayReference = ""
                        ' Delete added rows
                        ExpandedWorksheet.Range(Format(FillVarsBase.CurrentRowInexpanded + 1, "0") & ":" & FillVarsBase.InsertionPoint.ToString).EntireRow.Delete()
                        Exit For
                    End If

                    If ReportSettings.ReportShowAllRows Then
                        FillUserFields(PosOnScreen, FillVarsBase.CurrentRowInexpanded)
                        FillWBSFields(PosOnScreen, FillVarsBase.CurrentRowInexpanded, "B")
                    End If
                    ' Fill expanded row Columns
                    Dim OldExpandedRow As Int32 = FillVarsBase.CurrentRowInexpanded

                    ' Every row read here uses condensed row 2 and progress position 1. A negative
                    ' screen position is passed in the slot that HandleNewRow fills with
                    ' BOQIsAMinute.
                    WriteRowToWorkbook(RowInCondensed, 1, Row.Item("BoQHexIndex"), (PosOnScreen < 0), 0, 0, Row, 0, FillVarsBase.CurrentRowInexpanded, FillVarsBase.InsertionPoint, 0)

                    ' New row inserted
                    If FillVarsBase.CurrentRowInexpanded > OldExpandedRow Then
                        ' The cursor only moves when a row was actually written. The new row gets
                        ' its height, and column 15 is set to 7 as for the first row.
                        ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 1, 0).EntireRow.RowHeight = Spacing * 13 / 8  ' 13/8 Factor given the row height in inch
                        DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded - 1, 15, 7)
                    End If

                    ' Fill in BoQ Buffer
                    If PosOnScreen = 1 Then
                        ' The row at position 1 is buffered into slot 0, since x was reset above,
                        ' and the loop ends.
                        FillBoQBuffer(Row)
                        Exit For ' Now build condensed
                    End If

                    ' RowInTbl counts the table rows consumed here.
                    FillVars.RowInTbl += 1

                Next

            Catch ex As Exception
                EncounteredAnomaly = True
                AnomalyReason = ex.Message & vbNewLine & ex.StackTrace

            Finally
                ' Busy state and protection are undone even after a failure.
                State = ClassState.Idle
                Protect()
            End Try

            ' Anomaly handling
            If EncounteredAnomaly Then

                MsgBox(String.Format(My.Resources.Resources.BoQ_Msg_Anomaly, vbNewLine & vbNewLine, vbNewLine & vbNewLine & AnomalyReason),
                        MsgBoxStyle.Critical, My.Resources.Resources.General_Error)

            End If

        Catch ex As Exception
            ' Failures outside the inner block, including a failing level query, go to MyError.
            MyError(ex, True)

        Finally

            wbView.ActiveWorkbookSet.Calculation = Calculation.Automatic
            wbView.ActiveWorkbookSet.Calculate()

        End Try

    End Sub

    ''' <summary>
    ''' Handles one BoQ row, read either from drow or, when drow is Nothing, from the progress
    ''' statement workbook cells. It writes the row if it belongs to the current pass and always
    ''' refreshes the BOQBuffer slot for its level, unless the row is skipped at the start.
    ''' </summary>
    Private Sub HandleNewRow(drow As DataRow, ByRef ShowIndexMessage As Boolean, ByRef TheMessage As String)

        ' Call-off reports drop rows whose total price and forced selling total are both numeric
        ' zero, unless TakeAllRowsRegardlessTheirQuantities is set. A skipped row leaves the
        ' buffer and LastLevel unchanged.
        If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso Not ReportSettings.TakeAllRowsRegardlessTheirQuantities _
        AndAlso IsNumeric(drow.Item("BOQTotalPrice")) AndAlso drow.Item("BOQTotalPrice") = 0 AndAlso
            IsNumeric(drow.Item("BOQForcedSellingTotalPrice")) AndAlso drow.Item("BOQForcedSellingTotalPrice") = 0 Then
            Exit Sub ' Skip nul rows

        End If

        With FillVars

            Dim ProgressPosOnScreen As Double = 0
            If .PosOnScreenRefs IsNot Nothing Then
                ' Takes the key at position RowInPosOnScreenRefs, which FillInBooksInit starts at
                ' 1.
                ProgressPosOnScreen = .PosOnScreenRefs.Keys(.RowInPosOnScreenRefs)
            End If

            ' Handle structure of Detailed BOQ
            Dim ByTotal As Int32 = 0                   ' Clear variables before reading settings. Managed by detailed values
            Dim BoQHexIndex As String = ""
            Dim BOQIsAMinute As Boolean = False
            Dim BOQForcedMode As Int32 = 0

            If drow Is Nothing Then
                ' Get row from progress statement
                ' Find the first occurrence of progresspositiononscreen in one of the progress statements
                For Each Language As Int32 In .PosOnScreenRefs(ProgressPosOnScreen).Keys
                    ' Only the first language listed for this position is read; the Exit For stops
                    ' after it.
                    Dim Row As Int32 = .PosOnScreenRefs(ProgressPosOnScreen)(Language)
                    Dim PS As IWorkbook = ExpandedProgressStatements(Language)

                    ByTotal = PS.Worksheets(0).Cells(Row + 1, 223).Value
                    BoQHexIndex = PS.Worksheets(0).Cells(Row + 1, 220).Value
                    .IsOption = PS.Worksheets(0).Cells(Row + 1, 224).Value
                    BOQIsAMinute = (PS.Worksheets(0).Cells(Row + 1, 221).Value = 1)   'Minutes
                    BOQForcedMode = PS.Worksheets(0).Cells(Row + 1, 229).Value

                    Exit For

                Next

            Else

                ByTotal = QDAPI.Common.Bool2SQLValue(drow.Item("BOQByTotal"))
                BoQHexIndex = drow.Item("BoQHexIndex")
                .IsOption = drow.Item("BoQIsAnOption")
                BOQIsAMinute = drow.Item("BOQIsAMinute")   'Minutes
                BOQForcedMode = drow.Item("BOQForcedMode")

            End If

            Dim Total As Object = ""
            ' The suffix is appended to item texts below for by-total rows, but only when detailed
            ' rows are reported.
            If ByTotal = 1 Then Total = " (" & My.Resources.Resources.General_TOTAL & ")"

            Try

                'Order of column
                .x = GetLevel(BoQHexIndex)

                ' Start new group if level decreases
                If .x < .LastLevel Then
                    ' When the level drops, totals are closed down to the new level; going from
                    ' level 3 to level 2 calls FillTotalRow(2).
                    FillTotalRow(.x)
                End If

                .LastLevel = .x

                ' Level 
                ' Consider level if counter.x(the level) = 2 (holds minutes and  items). Not the sub items.
                If (ReportSettings.MustReportDetailedrows OrElse ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract) And
                   (EngineVars.State = EFillState.FillingNormal Or ReportSettings.ReportDetailsOfOptions) Or
                   ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
                    ' And binds tighter than Or, and neither short-circuits. The test is
                    ' ((detailed OrElse call-off) And (normal fill Or option details)) Or Minutes.
                    ' When it holds, LastLevel is one above x, so a following row at the same
                    ' level x = 2 sees 2 < 3 and closes the previous row's total.
                    .LastLevel += 1
                End If

                ' Fill in condensed results
                ' Option not treated in CoC
                Dim TheWriteCondition As Boolean
                ' Non-option rows are written only in the normal pass, and option rows only when
                ' ForOptions is set.
                If .IsOption = 0 Then
                    TheWriteCondition = Not .ForOptions
                Else
                    TheWriteCondition = .ForOptions
                End If
                Dim BoQPosOnScreen As Int32 = 0
                ' Rows from a progress statement keep position 0. Such rows skip the user and WBS
                ' fields and get a simulated buffer row.
                If drow IsNot Nothing Then BoQPosOnScreen = drow.Item("BOQPosOnScreen")

                Dim ExpandedRow As Int32 = FillVarsBase.CurrentRowInexpanded

                If TheWriteCondition Then

                    If ReportSettings.ReportShowAllRows OrElse (BOQIsAMinute AndAlso ReportSettings.ReportShowFirstRow) Then
                        If BoQPosOnScreen > 0 Then FillUserFields(BoQPosOnScreen, FillVarsBase.CurrentRowInexpanded)
                        If BoQPosOnScreen > 0 Then FillWBSFields(BoQPosOnScreen, FillVarsBase.CurrentRowInexpanded, If(BOQIsAMinute, "M", "B"))
                    End If

                    ' Fill expanded row Columns. In case of condensed BoQ, skip detailed row
                    Dim OldExpandedRow As Int32 = FillVarsBase.CurrentRowInexpanded
                    ' The condensed row is the screen position plus one.
                    WriteRowToWorkbook(BoQPosOnScreen + 1, ProgressPosOnScreen, BoQHexIndex, BOQIsAMinute, ByTotal, BOQForcedMode, drow, .x, FillVarsBase.CurrentRowInexpanded, FillVarsBase.InsertionPoint, .IsOption)

                    ' New row inserted
                    If FillVarsBase.CurrentRowInexpanded > OldExpandedRow AndAlso
                        (Not (ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportIgnoreBOQStructure)) Then
                        ' Hidden rows keep their height. The height and column 15 are not touched
                        ' at all for call-off reports that ignore BoQ structure.
                        If Not ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 1, 0).EntireRow.Hidden Then
                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 1, 0).EntireRow.RowHeight = ReportSettings.Spacing * 13 / 8  ' 13/8 Factor given the row height in inch
                        End If
                        DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded - 1, 15, 7)
                    End If
                End If

                ' Fill in BoQ Buffer

                ' In Case of simulated
                If BoQPosOnScreen > 0 Then
                    ' Screen position 5 maps to condensed row 6. Rows without a position take
                    ' SimulatedRowInCondensed, which is then decreased so each simulated row gets
                    ' its own value.
                    .BOQBuffer(.x).Row = BoQPosOnScreen + 1
                Else
                    .BOQBuffer(.x).Row = SimulatedRowInCondensed
                    SimulatedRowInCondensed -= 1
                End If
                .BOQBuffer(.x).IsOption = .IsOption
                .BOQBuffer(.x).ProgressPosOnScreen = ProgressPosOnScreen
                ' A row counts as written only when it was eligible and the cursor actually
                ' advanced.
                .BOQBuffer(.x).IsWritten = TheWriteCondition AndAlso FillVarsBase.CurrentRowInexpanded > ExpandedRow

                ' The item dictionary is replaced for every row, so old item texts never carry
                ' over within the slot.
                .BOQBuffer(.x).Items = New Dictionary(Of Int32, String)
                For Each ItemExpandedCol As Int32 In ColumnItems.Values
                    ' a possible filter can follow here !
                    If (.IsOption = 0 And Not .ForOptions) Or (.IsOption > 0 And .ForOptions) Then

                        ' ExpandedRow is the cursor before writing, so this reads the trimmed text
                        ' of the row just written, or an empty string when the cell has no value.
                        .BOQBuffer(.x).Items.Add(ItemExpandedCol, If(DetailedValues(ExpandedRow, ItemExpandedCol) IsNot Nothing, Trim(ExpandedWorksheet.Cells(ExpandedRow, ItemExpandedCol).Text), ""))

                        If ReportSettings.MustReportDetailedrows Then
                            If .BOQBuffer(.x).Items(ItemExpandedCol) <> "" Then
                                ' Empty items stay empty; only non-empty texts get the total
                                ' suffix.
                                .BOQBuffer(.x).Items(ItemExpandedCol) &= Total
                            End If
                        End If
                    Else
                        .BOQBuffer(.x).Items(ItemExpandedCol) = ""
                    End If
                Next

                ' Following if condition removed from preceding ones, otherwise test item column will have to be reported.
                If Not (drow Is Nothing) Then
                    ' Only rows from the database get owner, guid and ByTotal. A row from a
                    ' progress statement leaves those fields as the slot last held them.
                    FillBoQBuffer(drow)
                    .BOQBuffer(.x).ByTotal = ByTotal = 1
                End If

            Catch ex As Exception
                MyError(ex, True)
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Copies database fields into the buffer slot at FillVars.x, so callers must set x first. A
    ''' Nothing row does nothing.
    ''' </summary>
    Private Sub FillBoQBuffer(drow As DataRow)

        'Copy retrieval Detailed Columns' files into Condensed

        If drow Is Nothing Then Exit Sub

        With FillVars

            .BOQBuffer(.x).Owner = drow.Item("BOQTheTaskOwner")
            .BOQBuffer(.x).MergeId = drow.Item("BOQGuid")

            If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
                ' Call-off values are copied only for call-off reports; for other types these
                ' fields keep what the slot held before.
                .BOQBuffer(.x).BoQCoCValue00 = drow.Item("BOQCoCValue00")
                .BOQBuffer(.x).BoQCoCValue01 = drow.Item("BOQCoCValue01")
                .BOQBuffer(.x).BoQCoCValue02 = drow.Item("BOQCoCValue02")
                .BOQBuffer(.x).BoQCoCValue03 = drow.Item("BOQCoCValue03")
                .BOQBuffer(.x).BoQCoCValue04 = drow.Item("BOQCoCValue04")
            End If

            ' Gantt data is read only when the estimate shows Gantt in the WBS and the row has
            ' task text. Start and end are converted from Julian day to OLE Automation date
            ' numbers. A failure partway is swallowed and leaves the fields set before it.
            If estimate.GanttInWBS AndAlso Not IsDBNull(drow.Item("TextInGantt")) Then
                Try
                    .BOQBuffer(.x).TaskInGantt = drow.Item("TextInGantt").ToString
                    .BOQBuffer(.x).GanttDuration = drow.Item("Duration")
                    .BOQBuffer(.x).GanttStartDate = QDAPI.Common.DateTimeFromJulianDay(drow.Item("StartDate"), 0).ToOADate
                    .BOQBuffer(.x).GanttEndDate = QDAPI.Common.DateTimeFromJulianDay(drow.Item("EndDate"), 0).ToOADate

                Catch ex As Exception
                End Try
            End If

        End With

    End Sub

#End Region

End Class
End Namespace
