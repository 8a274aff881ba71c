' Builds a new cash statement worksheet, or refreshes an existing one, from the planner sheet and
' the time-frame sheets. It first checks the sheet layout through its row mnemonics. It then
' resizes the liability and outcome blocks to one row per planner row plus one per time frame with
' cash flow, and works out the date range and the number of month columns. Next it copies the
' column template while keeping user formulas, spreads the values into the months, trims empty
' trailing months and writes the totals, cumulative and interest formulas. Workbook-set update
' batching and calculation mode are shared state that the Finally block always restores; the undo
' stack is reset on completion.
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic.FileIO
Imports LorsaTro.Common.Planner.PlannerData
Imports LorsaTro.Common
Imports MelneRia.QDAPI
Imports SpreadsheetGear
Imports SpreadsheetGear.Charts
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Drawing
Imports System.Runtime.InteropServices
Imports LorsaTroAPI.QDAPI
Imports LorsaTroAPI.QDAPI.Common
Imports LorsaTroAPI.QDAPI.Planner
Imports LorsaTroAPI.QDAPI.Environment
Imports System.Globalization
Imports LorsaTro.Common.Undo

Partial Public Class EstimateCalculation
    ''' <summary>
    ''' This function creates the cash sheet if it does not exist. It fills also the cash sheet.
    ''' </summary>
    '''<remarks>
    '''Created 21/01/2014
    ''' Updated   09/02/2016 2.5.1.3 two overhead and additional option areas
    ''' Updated 04/03/2016 2.5.3.0 calendar offset for additional options 
    ''' Updated 28/03/2016 2.5.3.9 calculation bug 
    ''' Updated 05/04/2016 2.5.4.0 time frames payment date
    ''' Updated 03/06/2016 2.5.5.3 Calculation in gantt for overheads
    ''' updated 25/06/2016 2.5.7.0 date format specific for string that are in fact dates.
    '''   2.5.7.1 - New algorithms for defining date ranges for resources: calculate rate sheets as well
    '''           - Defining the cash statement with all time frames
    '''  updated 5/8/2016 2.5.9.0 - a pointer dayFrame becomes a general parameter to remember the first day of a displayed range in a gantt chart display.
    ''' updated 06/10/2016 2.6.0.5 - 3rd option: estimate in %, added on cash.
    '''18/07/2017 bug on summary
    '''02/03/2018 new row hidden to release
    '''17/04/2018 TF with not start date with flexible management
    '''19/04/2018 more flexible and adapted to new rate sheet management
    ''' 10/06/2019 do the update in one go
    '''</remarks>
    Private Function CreateOrFillCash(CashData As SpreadsheetGear.IWorksheet) As Boolean

        ' Keeps the caller's calculation mode so the Finally block can put it back. Automatic mode
        ' is forced so that formulas written during the rebuild are evaluated before later steps
        ' read cell values back, such as the column trimming that tests cells for nonzero values.
        Dim lCalculationState As SpreadsheetGear.Calculation = Workbookset.Calculation
        Workbookset.Calculation = SpreadsheetGear.Calculation.Automatic
        ' Set only when GetRowMnemonics finds no mnemonic markers at all. The sheet is then
        ' treated as a blank template: its row count comes from A3, its column count from A2 + 10,
        ' and it gets the one-time ConformToNewVersion7040086 pass.
        Dim bCashIsNew As Boolean = False
        'version 2.3.14
        Dim bNoPlanner As Boolean = False

        ' The window state is captured only when the cash sheet is active. The scroll values stay
        ' -1 otherwise, and the restore steps near the end run only for values above 0 or a
        ' non-Nothing selection.
        Dim WasScrollRow As Integer = -1
        Dim WasScrollColumn As Integer = -1
        Dim WasSelection As SpreadsheetGear.IRange = Nothing
        Try
            ' Paired with EndUpdate in the Finally block. Because Return inside Try still runs
            ' Finally, the early exits for a damaged sheet or failed column copy also end the
            ' batch and restore the calculation mode.
            Workbookset.BeginUpdate()

            ' Index of the last used row, clamped to 0. For example, a used range of 60 rows
            ' unhides rows 0..59. All rows are unhidden first so that HideEmptyRows and
            ' HideEmptyRowsInResources at the end start from a fully visible sheet.
            Dim LastRowUsed As Integer = CInt(IIf(CashData.UsedRange.RowCount - 1 > 0, CashData.UsedRange.RowCount - 1, 0))
            CashData.Range(0, 0, LastRowUsed, 0).EntireRow.Hidden = False
            Dim sheetPlanner As SpreadsheetGear.IWorksheet = Nothing
            'New code for dealing with planner columns:
            If estimate.GanttFeature = Estimate.EGantt.NO Then
                ' Without a Gantt feature, sheetPlanner stays Nothing and lastTimeFrameCol is 0,
                ' so every loop over planner rows and columns is skipped and only time frames feed
                ' the cash statement.
                bNoPlanner = True
            End If
            If Not bNoPlanner Then
                sheetPlanner = Workbook.Worksheets(TabNamePlanner)
            End If
            Dim TimeFramesReference As Boolean = False
            ' The planner's last column bounds every later scan of planner columns, which all
            ' start at column 3 (D).
            Dim lastTimeFrameCol As Integer = If(bNoPlanner, 0, QDAPI.Estimate.GetLastColumn(sheetPlanner))
            If Not bNoPlanner Then
                ' Any planner column whose row-10 marker is "x" (trimmed, any case) is turned into
                ' a "Cash" column. The later loops compare against the exact text "Cash", so this
                ' normalisation must run first. The sheet is unprotected before the first change
                ' and protected again only if something changed, both with an empty password.
                For i As Integer = 3 To lastTimeFrameCol
                    If sheetPlanner.Cells(10, i).Text.Trim.ToLower = "x" Then
                        If Not TimeFramesReference Then
                            sheetPlanner.Unprotect("")
                        End If
                        TimeFramesReference = True
                        sheetPlanner.Cells(10, i).Value = "Cash"
                    End If
                Next
                If TimeFramesReference Then
                    sheetPlanner.Protect("")
                End If
            End If
            If CashData Is Workbook.ActiveWorksheet Then
                If CashData.WindowInfo.Panes.Count > 0 Then
                    Try
                        ' Pane 1 is read inside a Try because the pane collection may not expose
                        ' it; a failure just leaves the -1 / Nothing markers so nothing is
                        ' restored later.
                        WasScrollRow = CashData.WindowInfo.Panes(1).ScrollRow
                        WasScrollColumn = CashData.WindowInfo.Panes(1).ScrollColumn
                        WasSelection = CashData.WindowInfo.RangeSelection
                    Catch
                    End Try
                End If
            End If
            Dim OldBoardMnemo As Integer = 0
            Dim BoardMnemonics As CashMnemonics
            ' OldBoardMnemo receives the number of mnemonic rows found. Zero means a new sheet and
            ' 19 is the only count accepted for an existing one. Any other count shows the
            ' damaged-sheet message and returns True. At that point the rows have already been
            ' unhidden and the planner "x" markers converted, and the undo stack is not reset.
            BoardMnemonics = GetRowMnemonics(CashData, OldBoardMnemo)
            If OldBoardMnemo = 0 Then
                bCashIsNew = True
            ElseIf OldBoardMnemo <> 19 Then
                MyMsgBoxForAPI(My.Resources.Resources.CashIsDamaged, MsgBoxStyle.Critical)
                Return True
            End If
            Dim nbRowsInCash As Integer = 12
            If bCashIsNew Then
                nbRowsInCash = CInt(CashData.Cells(2, 0).Value)
                CashData.Range("IJ:IS").EntireColumn.Delete(DeleteShiftDirection.Left)
                CashData.Range("I:R").EntireColumn.Insert(InsertShiftDirection.Down)
            Else
                nbRowsInCash = BoardMnemonics.Total_Liabilities - 1
            End If
            ' The layout needs at least 12, i.e. one liability row starting at row 12, so smaller
            ' stored values are raised to 12.
            If nbRowsInCash < 12 Then
                nbRowsInCash = 12
            End If

            Dim nbRowsInPlanner As Integer = GetNbRowsInPlannerDataSheet()

            'We search for timeframes for which payment time is specified and that have cash flow: insert rows on cash statement.
            Dim TimeFrames() As QDAPI.Estimate.TimeFramesKinds = Nothing
            Dim nTotalPayment As Integer = 0

            'version 2.4.1.0 payment in days 
            Dim nMaxDaysPayment As Integer = 0
            ' Fills TimeFrames and nTotalPayment through its arguments. TimeFrames can stay
            ' Nothing when there are no time frames, which is why every later use checks IsNothing
            ' first.
            estimate.GetNbRowsInTimeFrameSheets(Workbook, nTotalPayment, TimeFrames)

            Dim nbRowsWithPayment As Integer = 0
            'version 2.4.0 time frames in days
            If Not IsNothing(TimeFrames) Then
                ' Counts the time frames that have cash flow, since each gets its own row in both
                ' blocks. It also records the largest positive payment shift among them, capped at
                ' 365 days. For example, shifts of 30 and 400 give nMaxDaysPayment = 365, which
                ' later extends the end of the cash horizon.
                For i As Integer = 0 To TimeFrames.Length - 1
                    If TimeFrames(i).HasCashFlow Then
                        'version 2.4.0 read the number of days offset 
                        If TimeFrames(i).ShiftPaymentInDays > 0 Then
                            If TimeFrames(i).ShiftPaymentInDays > nMaxDaysPayment Then
                                nMaxDaysPayment = TimeFrames(i).ShiftPaymentInDays
                                If nMaxDaysPayment > 365 Then
                                    nMaxDaysPayment = 365
                                End If
                            End If
                        End If
                        nbRowsWithPayment = nbRowsWithPayment + 1
                    End If
                Next
            End If
            ' One row per planner row plus one per cash-flow time frame, with a floor of 1 so each
            ' block keeps at least one row even with no data.
            Dim nbTotalRowsInPlannerAndTimeFrames As Integer = nbRowsInPlanner + nbRowsWithPayment
            If nbTotalRowsInPlannerAndTimeFrames <= 0 Then
                nbTotalRowsInPlannerAndTimeFrames = 1
            End If

            'If the cash already contains the time frame rows, check that they still match the time frames.
            Dim bDateMustBeModified As Boolean = False
            Dim CashPositionRowTimeFrames = 12 + nbRowsInPlanner
            If nbRowsWithPayment > 0 Then
                For i As Integer = 0 To TimeFrames.Length - 1
                    If TimeFrames(i).HasCashFlow Then
                        Dim formulaInCash As String = CashData.Cells(CashPositionRowTimeFrames, 1).Formula.ToLower.Replace("'", "")
                        Dim expectedFormula As String = "=""" & TimeFrames(i).TimeFrameID & """&"" - ""&'" & TimeFrames(i).TimeFrameID & "'!A" & (TimeFrames(i).RowPositionInSourceSheet + 1).ToString & ""
                        expectedFormula = expectedFormula.ToLower.Replace("'", "")
                        If formulaInCash <> expectedFormula Then
                            bDateMustBeModified = True
                            Exit For
                        End If
                        formulaInCash = CashData.Cells(CashPositionRowTimeFrames, 5).Formula.ToLower.Replace("'", "")
                        expectedFormula = "=SUM('" & TimeFrames(i).TimeFrameID.ToLower & "'!" & TimeFrames(i).StartColumnForCosts & (TimeFrames(i).RowPositionInSourceSheet + 1).ToString & ":" & TimeFrames(i).EndColumnForCosts & (TimeFrames(i).RowPositionInSourceSheet + 1).ToString & ")"
                        expectedFormula = expectedFormula.ToLower.Replace("'", "")
                        If formulaInCash <> expectedFormula Then
                            bDateMustBeModified = True
                            Exit For
                        End If
                        CashPositionRowTimeFrames += 1
                    End If
                Next
            End If
            ' With nbRowsInCash = 11 + current row count, the test nbRowsInCash - 11 compares the
            ' old row count with the new one. For example, 19 - 11 = 8 against 8 needed means no
            ' resize. Otherwise both blocks are shrunk to a single row and then grown back. B:H of
            ' the first row in each block is cleared and S:T is set to 0.
            If nbTotalRowsInPlannerAndTimeFrames <> nbRowsInCash - 11 Or bDateMustBeModified Then
                CashData.Cells(12, 1, 12, 7).Value = ""
                ' Index of the first outcome row. With nbRowsInCash = 19 it is 12 + 19 - 1 - 7 =
                ' 23, i.e. two rows below the liability total at 20 and the outcome header at 22.
                CashData.Cells(12 + nbRowsInCash - 1 - 7, 1, 12 + nbRowsInCash - 1 - 7, 7).Value = ""
                CashData.Cells(12, 18, 12, 19).Value = 0
                CashData.Cells(12 + nbRowsInCash - 1 - 7, 18, 12 + nbRowsInCash - 1 - 7, 19).Value = 0
                If nbRowsInCash > 12 Then
                    ' Deletes every outcome row except the first (rows 24..30 when nbRowsInCash is
                    ' 19), then every liability row except the first (13..19). The lower block
                    ' goes first so that its row indices are not shifted by the upper deletion.
                    CashData.Cells(nbRowsInCash + 5, 1, nbRowsInCash + 5 + (nbRowsInCash - 13), 1).EntireRow.Delete(DeleteShiftDirection.Up)
                    CashData.Cells(13, 1, nbRowsInCash, 1).EntireRow.Delete(DeleteShiftDirection.Up)
                End If
                ' Grows each block back from one row to nbTotalRowsInPlannerAndTimeFrames rows by
                ' inserting below its first row. For 5 rows, liabilities get rows 13..16 and
                ' outcome rows 21..24. The first outcome row is then at 15 + 5 = 20, since the
                ' liability total is at 17 and the header at 19.
                If nbTotalRowsInPlannerAndTimeFrames > 1 Then
                    CashData.Cells(13, 0,
                                          13 + (nbTotalRowsInPlannerAndTimeFrames - 2),
                                          0).EntireRow.Insert(InsertShiftDirection.Right)

                    CashData.Cells(16 + nbTotalRowsInPlannerAndTimeFrames, 0,
                                                 16 + nbTotalRowsInPlannerAndTimeFrames + (nbTotalRowsInPlannerAndTimeFrames - 2),
                                                 0).EntireRow.Insert(InsertShiftDirection.Right)
                End If
                'fill back in the cash statement
                ImplementBasicFormulas(CashData, 12, nbRowsInPlanner, nbTotalRowsInPlannerAndTimeFrames, nbRowsWithPayment > 0)
                ImplementBasicFormulas(CashData, 15 + nbTotalRowsInPlannerAndTimeFrames, nbRowsInPlanner, nbTotalRowsInPlannerAndTimeFrames, nbRowsWithPayment > 0)
                'Implement basic formulas for time frames
                Dim RowIndexInCash As Integer = 12 + nbRowsInPlanner
                If nbRowsWithPayment > 0 Then
                    For iFormulaOnEntry As Integer = 0 To TimeFrames.Length - 1
                        If TimeFrames(iFormulaOnEntry).HasCashFlow Then
                            CashData.Cells(RowIndexInCash, 1).Formula = "=""" & TimeFrames(iFormulaOnEntry).TimeFrameID & """&"" - ""&'" & TimeFrames(iFormulaOnEntry).TimeFrameID & "'!A" & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheet + 1).ToString & ""
                            CashData.Cells(RowIndexInCash, 5).Formula = "=SUM('" & TimeFrames(iFormulaOnEntry).TimeFrameID.ToLower & "'!" & TimeFrames(iFormulaOnEntry).StartColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheet + 1).ToString & ":" & TimeFrames(iFormulaOnEntry).EndColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheet + 1).ToString & ")"
                            CashData.Cells(RowIndexInCash, 6).Formula = "=SUM('" & TimeFrames(iFormulaOnEntry).TimeFrameID.ToLower & "'!" & TimeFrames(iFormulaOnEntry).StartColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheetForOverhead + 1).ToString & ":" & TimeFrames(iFormulaOnEntry).EndColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheetForOverhead + 1).ToString & ")"
                            CashData.Cells(RowIndexInCash, 7).Formula = "=SUM('" & TimeFrames(iFormulaOnEntry).TimeFrameID.ToLower & "'!" & TimeFrames(iFormulaOnEntry).StartColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheetForOptionalArea + 1).ToString & ":" & TimeFrames(iFormulaOnEntry).EndColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheetForOptionalArea + 1).ToString & ")"
                            CashData.Cells(RowIndexInCash, 3).Formula = "=IF(AND(E" & (RowIndexInCash + 1).ToString & "" & "<>0" & ListSeparator & "C" & (RowIndexInCash + 1).ToString & "" & "<>0)" & ListSeparator & "E" & (RowIndexInCash + 1).ToString & "" & "-C" & (RowIndexInCash + 1).ToString & "" & ListSeparator & "0)"
                            RowIndexInCash += 1
                        End If
                    Next
                    'Formula for the import of time frames
                    RowIndexInCash = 15 + nbTotalRowsInPlannerAndTimeFrames + nbRowsInPlanner
                    For iFormulaOnEntry As Integer = 0 To TimeFrames.Length - 1
                        If TimeFrames(iFormulaOnEntry).HasCashFlow Then
                            CashData.Cells(RowIndexInCash, 1).Formula = "=""" & TimeFrames(iFormulaOnEntry).TimeFrameID & """&"" - ""&'" & TimeFrames(iFormulaOnEntry).TimeFrameID & "'!A" & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheet + 1).ToString & ""
                            CashData.Cells(RowIndexInCash, 5).Formula = "=SUM('" & TimeFrames(iFormulaOnEntry).TimeFrameID.ToLower & "'!" & TimeFrames(iFormulaOnEntry).StartColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheet + 1).ToString & ":" & TimeFrames(iFormulaOnEntry).EndColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheet + 1).ToString & ")"
                            CashData.Cells(RowIndexInCash, 6).Formula = "=SUM('" & TimeFrames(iFormulaOnEntry).TimeFrameID.ToLower & "'!" & TimeFrames(iFormulaOnEntry).StartColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheetForOverhead + 1).ToString & ":" & TimeFrames(iFormulaOnEntry).EndColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheetForOverhead + 1).ToString & ")"
                            CashData.Cells(RowIndexInCash, 7).Formula = "=SUM('" & TimeFrames(iFormulaOnEntry).TimeFrameID.ToLower & "'!" & TimeFrames(iFormulaOnEntry).StartColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheetForOptionalArea + 1).ToString & ":" & TimeFrames(iFormulaOnEntry).EndColumnForCosts & (TimeFrames(iFormulaOnEntry).RowPositionInSourceSheetForOptionalArea + 1).ToString & ")"
                            CashData.Cells(RowIndexInCash, 3).Formula = "=IF(AND(E" & (RowIndexInCash + 1).ToString & "" & "<>0" & ListSeparator & "C" & (RowIndexInCash + 1).ToString & "" & "<>0)" & ListSeparator & "E" & (RowIndexInCash + 1).ToString & "" & "-C" & (RowIndexInCash + 1).ToString & "" & ListSeparator & "0)"
                            RowIndexInCash += 1
                        End If
                    Next
                End If
                ' Stores 11 + row count, the value that nbRowsInCash must equal on the next run
                ' for the row-count test to pass.
                CashData.Cells(2, 0).Value = 13 + (nbTotalRowsInPlannerAndTimeFrames - 2)
            End If

            'Mnemonics of the header and total rows.
            CashData.Cells(11, 8).Value = "Header_Liabilities"
            CashData.Cells(11 + nbTotalRowsInPlannerAndTimeFrames + 1, 8).Value = "Total_Liabilities"
            CashData.Cells(11 + nbTotalRowsInPlannerAndTimeFrames + 1 + 2, 8).Value = "Header_Outcome"
            CashData.Cells(11 + nbTotalRowsInPlannerAndTimeFrames + 1 + 2 + nbTotalRowsInPlannerAndTimeFrames + 1, 8).Value = "Total_Outcome"
            If bCashIsNew Then
                CashData.Cells(11 + nbTotalRowsInPlannerAndTimeFrames + 1 + 2 + nbTotalRowsInPlannerAndTimeFrames + 2 + 1, 8).Value = "Header_AdditionalOutcome"
            End If
            BoardMnemonics = GetRowMnemonics(CashData, OldBoardMnemo)
            If bCashIsNew Then
                ' Runs only on a new sheet, after the mnemonics have been read again, so that it
                ' works with the final row positions of the resized blocks.
                ConformToNewVersion7040086(CashData, nbTotalRowsInPlannerAndTimeFrames, BoardMnemonics)
            End If

            Dim TotalLiabilities As Integer = nbTotalRowsInPlannerAndTimeFrames + 1

            'Creation of the missing name if needed.
            PlaceLocalizedNAmes(CashData, BoardMnemonics)
            ' Recalculates after names are placed so the values read by the date and column steps
            ' below reflect the new layout.
            Workbookset.Calculate()

            Dim nDecalage As Integer = 0
            Dim bAddonsToDisplay As Boolean = False
            ' If the month-offset list box is missing, FillBoxes creates the controls and the
            ' shape is looked up again, leaving nDecalage at 0. Otherwise its list index becomes
            ' nDecalage, the number of extra month columns added to the horizon and to the trimmed
            ' width.
            Dim AddMonthOption As IShape = GetControlShapeByName(CashData,
                    "AddMonthBox")
            If IsNothing(AddMonthOption) Then
                'Creation of the checkboxes
                FillBoxes()
                AddMonthOption = GetControlShapeByName(CashData, "AddMonthBox")
            Else
                'version 2.3.34.4
                'option offset in months in the cash sheet
                nDecalage = AddMonthOption.ControlFormat.ListIndex
            End If
            ' The option check box decides whether the second option area of the planner is added
            ' into cash values. A missing box is created and leaves the option off, and a value of
            ' 0 also means off.
            Dim OptionBox As IShape = GetControlShapeByName(CashData, "OptionCheckBox")
            If IsNothing(OptionBox) Then
                'Creation of the checkboxes
                FillBoxes()
                OptionBox = GetControlShapeByName(CashData, "OptionCheckBox")
            ElseIf OptionBox.ControlFormat.Value = 0 Then
                bAddonsToDisplay = False
            Else
                bAddonsToDisplay = True
            End If
            ' Sentinel bounds: minimums start at a far-future date and maximums at a far-past
            ' date, so the first real date found replaces them.
            Dim dDateMin As Date = CDate("2099.1.1")
            Dim dPlannerMaxDate As Date = CDate("1900.1.1")
            Dim dAdditionalOptionMaxDate As Date = CDate("1900.1.1")
            Dim dCashMinimum As Date = CDate("2099.1.1")
            Dim dCashMaximum As Date = CDate("1900.1.1")
            Dim dDate As Date
            Dim yFirstDayTf As Integer
            Dim mFirstDayTf As Integer
            'range of the time frames with cash flow or time resources
            If Not IsNothing(TimeFrames) Then
                ' The start of each time frame with cash flow or time resources is snapped back to
                ' the start of its period before it widens the minimum. A decade goes to 1 January
                ' of the nearest earlier year ending in 0, a year to 1 January, a semester to the
                ' first day of its three-month quarter, and any other period to the first of its
                ' month.
                For i As Integer = 0 To TimeFrames.Length - 1
                    'we force the starting date of time frame.
                    If TimeFrames(i).HasCashFlow Or TimeFrames(i).MustListTimeResources Then
                        dDate = TimeFrames(i).StartDate
                        Select Case TimeFrames(i).SortOfPeriod
                            Case EPeriod.DECADE
                                Dim l As Integer = dDate.Year
                                Dim indexInYears As Integer = 0
                                ' Steps the year back until its text ends in "0", at most ten
                                ' steps. For example, a year ending in 7 moves back 7 years.
                                Do
                                    If l.ToString.EndsWith("0") Then
                                        Exit Do
                                    Else
                                        l = l - 1
                                        indexInYears += 1
                                    End If
                                Loop Until indexInYears > 9

                                dDate = New Date(l, 1, 1)
                            Case EPeriod.YEAR
                                dDate = New Date(dDate.Year, 1, 1)
                            Case EPeriod.SEMESTER
                                Select Case dDate.Month
                                    Case 1, 2, 3
                                        dDate = New Date(dDate.Year, 1, 1)
                                    Case 4, 5, 6
                                        dDate = New Date(dDate.Year, 4, 1)
                                    Case 7, 8, 9
                                        dDate = New Date(dDate.Year, 7, 1)
                                    Case 10, 11, 12
                                        dDate = New Date(dDate.Year, 10, 1)
                                End Select
                            Case Else
                                If dDate.Day > 1 Then
                                    dDate = New Date(dDate.Year, dDate.Month, 1)
                                End If

                        End Select
                        If dDate < dCashMinimum Then
                            dCashMinimum = dDate
                        End If
                        dDate = CDate("1900.1.1")

                        ' End of the time frame is the unsnapped start plus NrOfPeriods period
                        ' lengths. Decades are ten years, semesters three months each, weeks seven
                        ' days. A MONTH frame of 6 periods ends six months after its start day.
                        Select Case TimeFrames(i).SortOfPeriod
                            Case EPeriod.DECADE
                                dDate = TimeFrames(i).StartDate.AddYears(TimeFrames(i).NrOfPeriods * 10)
                            Case EPeriod.YEAR
                                dDate = TimeFrames(i).StartDate.AddYears(TimeFrames(i).NrOfPeriods)
                            Case EPeriod.SEMESTER
                                dDate = TimeFrames(i).StartDate.AddMonths(TimeFrames(i).NrOfPeriods * 3)
                            Case EPeriod.MONTH
                                dDate = TimeFrames(i).StartDate.AddMonths(TimeFrames(i).NrOfPeriods)
                            Case EPeriod.WEEK
                                dDate = TimeFrames(i).StartDate.AddDays(TimeFrames(i).NrOfPeriods * 7)
                            Case EPeriod.DAY
                                dDate = TimeFrames(i).StartDate.AddDays(TimeFrames(i).NrOfPeriods)
                        End Select
                        If dDate > dCashMaximum Then
                            dCashMaximum = dDate
                        End If
                    End If
                Next
                ' The latest time-frame end is pushed out by the largest time-frame payment shift
                ' so that delayed payments still fall inside the month columns.
                dCashMaximum = dCashMaximum.AddDays(nMaxDaysPayment)
            End If

            'Largest payment delay of the cash columns of the planner.
            Dim nRowRel As Integer = 0
            ' Largest payment delay declared in the row-11 header of the planner's Cash columns.
            ' The text before "EOM" (any case) is taken, so "30 EOM" gives 30 and "45" gives 45.
            ' Non-numeric text or values outside 0..365 count as 0; OrElse ensures CInt is never
            ' reached for non-numeric text.
            Dim nMaxPaymentDelay As Integer = 0
            If Not bNoPlanner Then
                For nColSheet As Integer = 3 To lastTimeFrameCol
                    If sheetPlanner.Cells(10, nColSheet).Value = "Cash" Then
                        Dim sPaymentName As String = Trim(sheetPlanner.Cells(11, nColSheet).Text)
                        Dim sPaymentDelay As String = sPaymentName
                        Dim nOffsetInDays As Integer = 0
                        If InStr(UCase(sPaymentName), "EOM") > 0 Then
                            sPaymentDelay = Trim(Left(sPaymentName, InStr(UCase(sPaymentName), "EOM") - 1))
                        End If
                        If Not IsNumeric(sPaymentDelay) OrElse CInt(sPaymentDelay) < 0 OrElse CInt(sPaymentDelay) > 365 Then
                            sPaymentDelay = "0"
                        End If
                        nOffsetInDays = CInt(sPaymentDelay)
                        If nOffsetInDays > nMaxPaymentDelay Then
                            nMaxPaymentDelay = nOffsetInDays
                        End If
                    End If
                Next
            End If

            Dim bThereAreActuals As Boolean = False

            'goal: calculate the date range of the planner rows
            'version 2.5.7 - this function is no longer a long loop for xlAnd check.
            If Not bNoPlanner Then

                ' A planner row counts as having values when a Cash, List or Breakdown column
                ' holds a nonzero number. The scan stops at the first such column, so bThereIsCash
                ' is True only when that first nonzero column is a Cash column.
                For nRowRel = 13 To 13 + (nbRowsInPlanner - 1)
                    Dim bPrestaOrOverhead As Boolean = False
                    Dim bThereIsCash As Boolean = False
                    For nColGantt As Integer = 3 To lastTimeFrameCol
                        Dim sAreaname = sheetPlanner.Cells(10, nColGantt).Text.Trim
                        If sAreaname = "Cash" OrElse sAreaname = "List" OrElse sAreaname = "Breakdown" Then
                            If IsNumeric(sheetPlanner.Cells(nRowRel, nColGantt).Value) Then
                                If sheetPlanner.Cells(nRowRel, nColGantt).Value <> 0 Then
                                    bPrestaOrOverhead = True
                                    If sheetPlanner.Cells(10, nColGantt).Text.Trim = "Cash" Then
                                        bThereIsCash = True
                                    End If
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If bPrestaOrOverhead Then
                        ' Column B of the planner row holds the start as an OLE date number and
                        ' column C an optional day offset (0 when not numeric). The minimum uses
                        ' the start, and the maximum uses start + offset. Rows whose first nonzero
                        ' value is in a Cash column also update dAdditionalOptionMaxDate.
                        If IsNumeric(sheetPlanner.Cells(nRowRel, 1).Value) Then
                            Dim RowPlannerDate As Date
                            If Date.FromOADate(sheetPlanner.Cells(nRowRel, 1).Value) < dDateMin Then
                                dDateMin = Date.FromOADate(sheetPlanner.Cells(nRowRel, 1).Value)
                            End If
                            'version 2.3.34.4 fix start date
                            'version 2.3.34.6 fix add days
                            Dim ActDecalage As Double = 0
                            If IsNumeric(sheetPlanner.Cells(nRowRel, 2).Value) Then
                                ActDecalage = sheetPlanner.Cells(nRowRel, 2).Value
                            End If
                            RowPlannerDate = Date.FromOADate(sheetPlanner.Cells(nRowRel, 1).Value)
                            If RowPlannerDate.AddDays(ActDecalage) > dPlannerMaxDate Then
                                RowPlannerDate = Date.FromOADate(sheetPlanner.Cells(nRowRel, 1).Value)
                                dPlannerMaxDate = RowPlannerDate.AddDays(ActDecalage)
                            End If
                            If bThereIsCash Then
                                RowPlannerDate = Date.FromOADate(sheetPlanner.Cells(nRowRel, 1).Value)
                                If RowPlannerDate.AddDays(ActDecalage) > dAdditionalOptionMaxDate Then
                                    RowPlannerDate = Date.FromOADate(sheetPlanner.Cells(nRowRel, 1).Value)
                                    dAdditionalOptionMaxDate = RowPlannerDate.AddDays(ActDecalage)
                                End If
                            End If
                            bThereAreActuals = True
                        End If

                    End If
                Next
            End If

            ' With no planner row carrying values, all three bounds fall back to the current
            ' moment so the month loop below still has a valid, empty range.
            If Not bThereAreActuals Then
                dDateMin = Now
                dPlannerMaxDate = Now
                dAdditionalOptionMaxDate = Now
            End If

            'goal: extend the cash statement to all timeframes
            If nbRowsWithPayment > 0 OrElse Not IsNothing(TimeFrames) Then
                If dCashMinimum < dDateMin Then
                    dDateMin = dCashMinimum
                End If
                If dCashMaximum > dPlannerMaxDate Then
                    dPlannerMaxDate = dCashMaximum
                End If
            End If

            ' The end of the horizon is the latest planner or time-frame date plus the largest
            ' planner payment delay. It bounds the month-counting loop below.
            dAdditionalOptionMaxDate = dPlannerMaxDate.AddDays(nMaxPaymentDelay)
            yFirstDayTf = dDateMin.Year
            ' S5 and S6 hold the year and month of the first month column. The DATE formulas
            ' written into rows 7 and 8 read their year and month from rows 5 and 6 of each
            ' column.
            CashData.Cells("S5").Value = yFirstDayTf
            mFirstDayTf = dDateMin.Month
            CashData.Cells("S6").Value = mFirstDayTf
            Dim FirstMonthToEvaluate As Date = CDate(Format(dDateMin.Year, "0000") & "." & Format(dDateMin.Month, "00") & ".01")
            FirstMonthToEvaluate = FirstMonthToEvaluate.AddMonths(2)
            FirstMonthToEvaluate = FirstMonthToEvaluate.AddDays(-1)

            ' Month cursor starting one month after the first month, with December rolling over to
            ' January of the next year.
            Dim nextMonth As Integer = mFirstDayTf + 1
            Dim nextYear As Integer = yFirstDayTf
            If nextMonth > 12 Then
                nextMonth = 1
                nextYear = nextYear + 1
            End If

            'begin loop on every month to calculate nNbMonths
            Dim nNbMonths As Integer = 0
            ' Counts month columns by stepping from dDateMin until the end of the horizon is
            ' passed. Each step adds the length of the month two after the cursor's previous
            ' value. For a start in January and an end 70 days later, the steps add 31 (March), 30
            ' (April) and 31 (May): 31 and 61 are still short of 70, and 92 passes it, giving 3
            ' months.
            FirstMonthToEvaluate = dDateMin
            While FirstMonthToEvaluate < dAdditionalOptionMaxDate
                If nextMonth < 12 Then
                    nextMonth = nextMonth + 1
                Else
                    nextMonth = 1
                    nextYear = nextYear + 1
                End If
                FirstMonthToEvaluate = FirstMonthToEvaluate.AddDays(DateTime.DaysInMonth(nextYear, nextMonth))
                nNbMonths += 1
            End While

            ' Index of the last month column. Months start at column 18 (S), so 3 months with
            ' nDecalage 0 give 20 + 2 = 22, i.e. columns S..W. The width is kept within 19..250.
            ' The too-many-columns message is shown here only when there are no time frames at
            ' all.
            Dim nNbMonthsSup As Integer = 20 + (nNbMonths - 1) + nDecalage
            If nNbMonthsSup < 19 Then
                nNbMonthsSup = 19
            End If
            If nNbMonthsSup > 250 Then
                'version 2.3.13
                If nbRowsWithPayment <= 0 AndAlso IsNothing(TimeFrames) Then
                    MyMsgBoxForAPI(My.Resources.Resources.UnableToDisplayAllColumns, vbExclamation + vbOKOnly, My.Resources.Resources.TooManyColumns)
                End If
                'version 2.3.13 end
                nNbMonthsSup = 250
            End If
            ' If the planner's own end lies beyond the horizon shifted by nDecalage months, the
            ' extra months between them are counted the same way. All but one of them are added to
            ' the width.
            Dim dShiftedMaxDate As Date = dAdditionalOptionMaxDate.AddMonths(nDecalage)
            If dPlannerMaxDate > dShiftedMaxDate Then
                nextMonth = dShiftedMaxDate.Month
                nextYear = dShiftedMaxDate.Year
                nNbMonths = 0
                FirstMonthToEvaluate = dShiftedMaxDate
                While FirstMonthToEvaluate < dPlannerMaxDate
                    If nextMonth < 12 Then
                        nextMonth = nextMonth + 1
                    Else
                        nextMonth = 1
                        nextYear = nextYear + 1
                    End If
                    FirstMonthToEvaluate = FirstMonthToEvaluate.AddDays(DateTime.DaysInMonth(nextYear, nextMonth))
                    nNbMonths += 1
                End While
                If nNbMonths > 1 Then
                    nNbMonthsSup = nNbMonthsSup + (nNbMonths - 1)
                End If
            End If
            ' Final clamp to 19..250, this time always warning when columns are cut off. After
            ' this, nNbMonthsSup is at most 250.
            If nNbMonthsSup < 19 Then
                nNbMonthsSup = 19
            End If
            If nNbMonthsSup > 250 Then
                MyMsgBoxForAPI(My.Resources.Resources.UnableToDisplayAllColumns, vbExclamation + vbOKOnly, My.Resources.Resources.TooManyColumns)
                nNbMonthsSup = 250
            End If

            Dim LastColSup As Integer
            If nNbMonthsSup > 19 Then
                LastColSup = CashData.Cells(1, 8).Value
                If bCashIsNew Then
                    LastColSup = CashData.Cells(1, 0).Value
                    LastColSup = LastColSup + 10
                End If
                ' Formula buffers indexed (column offset from S, row offset in block), one per
                ' block: additional liabilities, additional outcome after its summary row,
                ' invoicing, and income after its summary row. VB upper bounds are inclusive, so
                ' offsets 0..LastColSup-18 fit.
                Dim CashRange(CInt(IIf(LastColSup - 18 > 0, LastColSup - 18, 0)), BoardMnemonics.Total_AdditionalLiability - BoardMnemonics.Header_AdditionalLiability - 2) As String
                Dim CashRangeBis(CInt(IIf(LastColSup - 18 > 0, LastColSup - 18, 0)), BoardMnemonics.Total_AdditionalOutcome + 1 - BoardMnemonics.Header_AdditionalOutcome - 2) As String
                Dim CashRangeBbis(CInt(IIf(LastColSup - 18 > 0, LastColSup - 18, 0)), BoardMnemonics.Total_Invoicing - BoardMnemonics.Header_Invoicing - 2) As String
                Dim CashRangeBter(CInt(IIf(LastColSup - 18 > 0, LastColSup - 18, 0)), BoardMnemonics.Total_Income + 1 - BoardMnemonics.Header_Income - 2) As String
                If LastColSup > 19 Then
                    ' The summary rows under the additional-outcome and income headers are cleared
                    ' first; they get fresh CONSOLIDATECASHFLOW array formulas once the final
                    ' width is known.
                    CashData.Range(BoardMnemonics.Header_AdditionalOutcome + 1, 18, BoardMnemonics.Header_AdditionalOutcome + 1, LastColSup).ClearContents()
                    CashData.Range(BoardMnemonics.Header_Income + 1, 18, BoardMnemonics.Header_Income + 1, LastColSup).ClearContents()

                    For i As Integer = BoardMnemonics.Header_AdditionalLiability + 1 To BoardMnemonics.Total_AdditionalLiability - 1
                        If CashData.Cells(i, 8).Value <> "AUTOMATIC" Then
                            For j As Integer = 0 To LastColSup - 18
                                CashRange(j, i - (BoardMnemonics.Header_AdditionalLiability + 1)) = CashData.Cells(i, j + 18).Formula
                            Next
                        Else
                            CashData.Cells(i, 18, i, LastColSup).ClearContents()
                        End If
                    Next
                    For i As Integer = BoardMnemonics.Header_AdditionalOutcome + 2 To BoardMnemonics.Total_AdditionalOutcome - 1
                        If CashData.Cells(i, 8).Value <> "AUTOMATIC" Then
                            For j As Integer = 0 To LastColSup - 18
                                CashRangeBis(j, i - (BoardMnemonics.Header_AdditionalOutcome + 2)) = CashData.Cells(i, j + 18).Formula
                            Next
                        Else
                            CashData.Cells(i, 18, i, LastColSup).ClearContents()
                        End If
                    Next
                    For i As Integer = BoardMnemonics.Header_Invoicing + 1 To BoardMnemonics.Total_Invoicing - 1
                        If CashData.Cells(i, 8).Value <> "AUTOMATIC" Then
                            For j As Integer = 0 To LastColSup - 18
                                CashRangeBbis(j, i - (BoardMnemonics.Header_Invoicing + 1)) = CashData.Cells(i, j + 18).Formula
                            Next
                        Else
                            CashData.Cells(i, 18, i, LastColSup).ClearContents()
                        End If
                    Next
                    For i As Integer = BoardMnemonics.Header_Income + 2 To BoardMnemonics.Total_Income - 1
                        If CashData.Cells(i, 8).Value <> "AUTOMATIC" Then
                            For j As Integer = 0 To LastColSup - 18
                                CashRangeBter(j, i - (BoardMnemonics.Header_Income + 2)) = CashData.Cells(i, j + 18).Formula
                            Next
                        Else
                            CashData.Cells(i, 18, i, LastColSup).ClearContents()
                        End If
                    Next
                End If

                Dim bIToo As Boolean = False
                Try
                    ' Copies all of column T onto columns U..nNbMonthsSup so that every month
                    ' column carries T's formulas and formats. If the copy throws, rows whose T
                    ' formula uses SpreadCashOnRow or ConsolidateCashFlow are cleared across S..IT
                    ' (18..253) and the copy is retried once.
                    CashData.Cells(0, 19, 0, 19).EntireColumn.Copy(CashData.Cells(0, 20, 0, nNbMonthsSup).EntireColumn)
                Catch
                    bIToo = True
                    Try
                        For j As Integer = 12 To CashData.UsedRange.RowCount - 1
                            If CashData.Cells(j, 19).Formula <> "" Then
                                If CashData.Cells(j, 19).Formula.ToLower.Contains("SpreadCashOnRow".ToLower) Then
                                    CashData.Cells(j, 18, j, 253).ClearContents()
                                ElseIf CashData.Cells(j, 19).Formula.ToLower.Contains("Consolidatecashflow".ToLower) Then
                                    CashData.Cells(j, 18, j, 253).ClearContents()
                                End If
                            End If
                        Next
                    Catch

                    End Try
                End Try
                If bIToo Then
                    Try
                        CashData.Cells(0, 19, 0, 19).EntireColumn.Copy(CashData.Cells(0, 20, 0, nNbMonthsSup).EntireColumn)
                    Catch ex As Exception
                        ' A second failure reports the error, restores the calculation mode,
                        ' resets the undo stack and returns True. The Finally block then ends the
                        ' update batch as well.
                        MyMsgBoxForAPI(My.Resources.Resources.CannotAdaptColumns & vbNewLine & vbNewLine & My.Resources.Resources.MakeSureNoArrays & vbNewLine & vbNewLine & ex.Message, vbCritical)
                        Workbookset.Calculate()
                        Workbookset.Calculation = lCalculationState
                        If Not clUndo Is Nothing Then
                            clUndo.InitUndoStack()
                        End If
                        Return True
                    End Try
                End If
                ' The copy also spread T's content into the body rows of the four blocks, so
                ' columns U onward are cleared there before the saved user formulas are put back.
                For i As Integer = BoardMnemonics.Header_AdditionalLiability + 1 To BoardMnemonics.Total_AdditionalLiability - 1
                    CashData.Cells(i, 20, i, nNbMonthsSup).ClearContents()
                Next
                For i As Integer = BoardMnemonics.Header_AdditionalOutcome + 2 To BoardMnemonics.Total_AdditionalOutcome - 1
                    CashData.Cells(i, 20, i, nNbMonthsSup).ClearContents()
                Next
                For i As Integer = BoardMnemonics.Header_Invoicing + 1 To BoardMnemonics.Total_Invoicing - 1
                    CashData.Cells(i, 20, i, nNbMonthsSup).ClearContents()
                Next
                For i As Integer = BoardMnemonics.Header_Income + 2 To BoardMnemonics.Total_Income - 1
                    CashData.Cells(i, 20, i, nNbMonthsSup).ClearContents()
                Next
                ' Restores the saved formulas of non-AUTOMATIC rows at their original columns
                ' S..LastColSup, in the same row order as they were saved.
                If LastColSup > 19 Then
                    For i As Integer = BoardMnemonics.Header_AdditionalLiability + 1 To BoardMnemonics.Total_AdditionalLiability - 1
                        If CashData.Cells(i, 8).Value <> "AUTOMATIC" Then
                            For j As Integer = 0 To LastColSup - 18
                                CashData.Cells(i, j + 18).Formula = CashRange(j, i - (BoardMnemonics.Header_AdditionalLiability + 1))
                            Next
                        End If
                    Next
                    For i As Integer = BoardMnemonics.Header_AdditionalOutcome + 2 To BoardMnemonics.Total_AdditionalOutcome - 1
                        If CashData.Cells(i, 8).Value <> "AUTOMATIC" Then
                            For j As Integer = 0 To LastColSup - 18
                                CashData.Cells(i, j + 18).Formula = CashRangeBis(j, i - (BoardMnemonics.Header_AdditionalOutcome + 2))
                            Next
                        End If
                    Next
                    For i As Integer = BoardMnemonics.Header_Invoicing + 1 To BoardMnemonics.Total_Invoicing - 1
                        If CashData.Cells(i, 8).Value <> "AUTOMATIC" Then
                            For j As Integer = 0 To LastColSup - 18
                                CashData.Cells(i, j + 18).Formula = CashRangeBbis(j, i - (BoardMnemonics.Header_Invoicing + 1))
                            Next
                        End If
                    Next
                    For i As Integer = BoardMnemonics.Header_Income + 2 To BoardMnemonics.Total_Income - 1
                        If CashData.Cells(i, 8).Value <> "AUTOMATIC" Then
                            For j As Integer = 0 To LastColSup - 18
                                CashData.Cells(i, j + 18).Formula = CashRangeBter(j, i - (BoardMnemonics.Header_Income + 2))
                            Next
                        End If
                    Next
                End If

                Workbookset.Calculate()
            End If
            ' Totals in G:H of the two main blocks are right-aligned, and G:H of the four
            ' additional blocks are reset to General format.
            CashData.Range(BoardMnemonics.Total_Liabilities, 6, BoardMnemonics.Total_Liabilities, 7).HorizontalAlignment = HAlign.Right
            CashData.Range(BoardMnemonics.Total_Outcome, 6, BoardMnemonics.Total_Outcome, 7).HorizontalAlignment = HAlign.Right
            CashData.Range(BoardMnemonics.Header_AdditionalLiability + 1, 6, BoardMnemonics.Total_AdditionalLiability - 1, 7).NumberFormat = "General"
            CashData.Range(BoardMnemonics.Header_AdditionalOutcome + 1, 6, BoardMnemonics.Total_AdditionalOutcome - 1, 7).NumberFormat = "General"
            CashData.Range(BoardMnemonics.Header_Invoicing + 1, 6, BoardMnemonics.Total_Invoicing - 1, 7).NumberFormat = "General"
            CashData.Range(BoardMnemonics.Header_Income + 1, 6, BoardMnemonics.Total_Income - 1, 7).NumberFormat = "General"

            'erase all unused columns at once.
            If nNbMonthsSup < 255 Then
                Dim refpic As Boolean = CashData.Cells("IV5").Locked
                Dim refpic2 As Boolean = CashData.Cells("IV6").Locked
                CashData.Range(0, nNbMonthsSup + 1, 0, 255).EntireColumn.Delete()
                CashData.Cells("IV2").Value = "CASHDATA"
                CashData.Cells("IV3").Value = "NATIVE"
                AddMonthOption.ControlFormat.LinkedCell = "IV5"
                OptionBox.ControlFormat.LinkedCell = "IV6"
                CashData.Cells("IV5").Locked = refpic
                CashData.Cells("IV6").Locked = refpic2
            End If

            'version 2.3.0.7
            For iFromJan As Integer = 18 To nNbMonthsSup
                Dim LetterCol As String = CommonUtility.GetSpreadsheetLetters(iFromJan)
                CashData.Cells(6, iFromJan).Formula = "=DATE(" & LetterCol & "5" & ListSeparator & LetterCol & "6" & ListSeparator & "1)"
                CashData.Cells(7, iFromJan).Formula = "=DATE(" & LetterCol & "5" & ListSeparator & LetterCol & "6+1" & ListSeparator & "0)"
            Next

            '2.2.12.12 Manage date column and planner in the loop.
            'We get all data cells from the planner and copy it in the cash statement.
            Dim nTotPrestation As Double = 0
            Dim PlannerDate As Date
            Dim ValueATCoord As Double
            Dim APlannerComment As String

            If Not bNoPlanner Then
                ' Planner row r maps to cash row r-1 in the liability block, so planner row 13
                ' fills cash row 12. Only rows whose cash column C holds a date number are spread;
                ' that date is the start and column D the total.
                For nRowRel = 13 To 13 + (nbRowsInPlanner - 1)
                    If IsNumeric(CashData.Cells(nRowRel - 1, 2).Value) Then
                        'version grouping rows
                        nTotPrestation = 0
                        If IsNumeric(CashData.Cells(nRowRel - 1, 3).Value) Then
                            nTotPrestation = CashData.Cells(nRowRel - 1, 3).Value
                        End If
                        PlannerDate = Date.FromOADate(CashData.Cells(nRowRel - 1, 2).Value)
                        For nColSheet As Integer = 3 To lastTimeFrameCol
                            If sheetPlanner.Cells(10, nColSheet).Value = "Cash" Then
                                ' For each Cash column, the planner value is added to the same
                                ' cell in the first option area, nbRowsInPlanner + 3 rows lower.
                                ' The second option area, twice that distance lower, is added only
                                ' when the option box is checked. With 10 planner rows, row 13
                                ' adds rows 26 and 39. The cell comment, or the column header's
                                ' comment, goes along as the origin note.
                                ValueATCoord = sheetPlanner.Cells(nRowRel, nColSheet).Value
                                'The comment contains the origin if from another worksheet.
                                APlannerComment = If(sheetPlanner.Cells(nRowRel, nColSheet).Comment IsNot Nothing, (sheetPlanner.Cells(nRowRel, nColSheet).Comment).ToString, "")
                                If APlannerComment = "" Then
                                    APlannerComment = If(sheetPlanner.Cells(10, nColSheet).Comment IsNot Nothing, (sheetPlanner.Cells(10, nColSheet).Comment).ToString, "")
                                End If
                                'Adding offset from option areas
                                ValueATCoord += sheetPlanner.Cells(nRowRel + nbRowsInPlanner + 3, nColSheet).Value()
                                If bAddonsToDisplay Then
                                    ValueATCoord += sheetPlanner.Cells(nRowRel + (nbRowsInPlanner + 3) * 2, nColSheet).Value()
                                End If

                                If ValueATCoord <> 0 Then
                                    SpreadDataOnCash(CashData, PlannerDate, nRowRel - 1, nTotPrestation, nNbMonthsSup, ValueATCoord, 0, APlannerComment, False)
                                    'version 2.5.2.0
                                    Dim sPaymentName As String = Trim(sheetPlanner.Cells(11, nColSheet).Text)
                                    Dim sPaymentDelay As String = sPaymentName
                                    Dim nOffsetInDays As Integer = 0
                                    Dim bPaymentRule = False

                                    If InStr(UCase(sPaymentName), "EOM") > 0 Then
                                        bPaymentRule = True
                                        sPaymentDelay = Trim(Left(sPaymentName, InStr(UCase(sPaymentName), "EOM") - 1))
                                    End If
                                    If Not IsNumeric(sPaymentDelay) OrElse CInt(sPaymentDelay) < 0 OrElse CInt(sPaymentDelay) > 365 Then
                                        sPaymentDelay = "0"
                                    End If
                                    nOffsetInDays = CInt(sPaymentDelay)

                                    SpreadDataOnCash(CashData, PlannerDate, nRowRel - 1 + nbTotalRowsInPlannerAndTimeFrames + 3, nTotPrestation, nNbMonthsSup, ValueATCoord,
                                                     nOffsetInDays, APlannerComment, bPaymentRule)
                                End If
                            End If
                        Next
                    End If
                Next
            End If

            'New chapter: we update the cash statement to import timeframes data.
            Dim LastrowCollumnSequenceWithActuals As Integer = 13 + (nbRowsInPlanner - 1)
            If nbRowsWithPayment > 0 OrElse Not IsNothing(TimeFrames) Then
                ' Time-frame values go into the rows after the planner rows, from column 18 to the
                ' last month, with dDateMin as the first month and row count + 3 as the distance
                ' to the outcome block. The final False selects the first pass.
                estimate.FillCashFlowForTimeFrames(CashData, TimeFrames, LastrowCollumnSequenceWithActuals, 18, nNbMonthsSup, dDateMin, bAddonsToDisplay, nbTotalRowsInPlannerAndTimeFrames + 3, False)
            End If

            Dim nRowAfterPlannerLists As Integer = 0
            ' Writes the planner data and time-frame lists below the main blocks and returns,
            ' through nRowAfterPlannerLists, the row where those lists start. The second
            ' time-frame fill runs only when that row is known, with True selecting the list pass.
            DealWithPlannerDataAndTimeFrameLists(BoardMnemonics, lastTimeFrameCol, sheetPlanner, CashData, nNbMonthsSup, nbRowsInPlanner, bAddonsToDisplay, nRowAfterPlannerLists, nbRowsWithPayment, bNoPlanner)
            If nbRowsWithPayment > 0 OrElse Not IsNothing(TimeFrames) Then
                If nRowAfterPlannerLists > 0 Then
                    estimate.FillCashFlowForTimeFrames(CashData, TimeFrames, nRowAfterPlannerLists, 18, nNbMonthsSup, dDateMin, bAddonsToDisplay, nbTotalRowsInPlannerAndTimeFrames + 3, True)
                End If
            End If

            'Delete the columns after the last month with values
            If nMaxPaymentDelay > 0 OrElse Not IsNothing(TimeFrames) Then
                Workbookset.Calculate()
                Dim nNbMonthsOnly As Integer = nNbMonthsSup

                Dim iColFirstPrestation As Integer = nNbMonthsSup

                'we are going to loop during the first sequence of values
                Do While iColFirstPrestation > 19
                    For iLigneCash As Integer = 12 To 12 + (nbTotalRowsInPlannerAndTimeFrames - 1)
                        If CashData.Cells(iLigneCash, iColFirstPrestation).Value <> 0 Then
                            Exit Do
                        End If
                    Next
                    iColFirstPrestation -= 1
                Loop
                Dim iColtimeframes As Integer = nNbMonthsSup
                'let's loop during the second sequence of values (timeframes)
                Do While iColtimeframes > 19
                    For iLigneCash As Integer = 12 + nbTotalRowsInPlannerAndTimeFrames + 3 To 12 + (nbTotalRowsInPlannerAndTimeFrames - 1) + (nbTotalRowsInPlannerAndTimeFrames + 3)
                        If CashData.Cells(iLigneCash, iColtimeframes).Value <> 0 Then
                            Exit Do
                        End If
                    Next
                    iColtimeframes -= 1
                Loop
                If iColFirstPrestation > iColtimeframes Then
                    nNbMonthsOnly = iColFirstPrestation
                Else
                    nNbMonthsOnly = iColtimeframes
                End If
                nNbMonthsOnly = nNbMonthsOnly + nDecalage

                'Version 2.5.7 last month with data should be displayed in the cash statement.
                Dim jColActuals As Integer = nNbMonthsSup
                Do While jColActuals > 19
                    For jLigneCash As Integer = nRowAfterPlannerLists To CashData.UsedRange.RowCount - 1
                        If CashData.Cells(jLigneCash, jColActuals).Value <> 0 Then
                            Exit Do
                        End If
                    Next
                    jColActuals -= 1
                Loop
                If nNbMonthsOnly <= jColActuals Then
                    nNbMonthsOnly = jColActuals
                End If

                If nNbMonthsOnly + 1 <= nNbMonthsSup Then
                    Dim refpic As Boolean = CashData.Cells("IV5").Locked
                    Dim refpic2 As Boolean = CashData.Cells("IV6").Locked
                    ' Deleting columns shifts fresh columns into the IV area again, so the
                    ' markers, control links and lock flags are reapplied as in the earlier trim.
                    CashData.Range(0, nNbMonthsOnly + 1, 0, nNbMonthsSup).EntireColumn.Delete()
                    CashData.Cells("IV2").Value = "CASHDATA"
                    CashData.Cells("IV3").Value = "NATIVE"
                    AddMonthOption.ControlFormat.LinkedCell = "IV5"
                    OptionBox.ControlFormat.LinkedCell = "IV6"
                    CashData.Cells("IV5").Locked = refpic
                    CashData.Cells("IV6").Locked = refpic2
                    nNbMonthsSup = nNbMonthsOnly
                End If
            End If
            ' Summary rows receive array formulas over S..last month. The additional-outcome
            ' summary consolidates the additional-liability block, and the income summary
            ' consolidates the invoicing block. Arguments are column K of the block rows and the
            ' block's month area. The +2 and +1 terms turn 0-based mnemonic rows into 1-based A1
            ' row numbers.
            With CashData.Range(BoardMnemonics.Header_AdditionalOutcome + 1, 18, BoardMnemonics.Header_AdditionalOutcome + 1, nNbMonthsSup)
                .FormulaArray = String.Format("=CONSOLIDATECASHFLOW(K{0}: K{1}{3}S{0}:{2}{1})", BoardMnemonics.Header_AdditionalLiability + 2.ToString, BoardMnemonics.Total_AdditionalLiability.ToString, CommonUtility.GetSpreadsheetLetters(nNbMonthsSup), ListSeparator)
            End With

            With CashData.Range(BoardMnemonics.Header_Income + 1, 18, BoardMnemonics.Header_Income + 1, nNbMonthsSup)
                .FormulaArray = String.Format("=CONSOLIDATECASHFLOW(K{0}:K{1}{3}S{0}:{2}{1})", BoardMnemonics.Header_Invoicing + 2.ToString, BoardMnemonics.Total_Invoicing.ToString, CommonUtility.GetSpreadsheetLetters(nNbMonthsSup), ListSeparator)
            End With
            ' Medium top and bottom borders frame columns B:K of each of the four additional
            ' blocks.
            CashData.Range(BoardMnemonics.Header_AdditionalLiability, 1, BoardMnemonics.Total_AdditionalLiability, 10).Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Medium
            CashData.Range(BoardMnemonics.Header_Income, 1, BoardMnemonics.Total_Income, 10).Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Medium
            CashData.Range(BoardMnemonics.Header_Invoicing, 1, BoardMnemonics.Total_Invoicing, 10).Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Medium
            CashData.Range(BoardMnemonics.Header_AdditionalOutcome, 1, BoardMnemonics.Total_AdditionalOutcome, 10).Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Medium
            CashData.Range(BoardMnemonics.Header_AdditionalLiability, 1, BoardMnemonics.Total_AdditionalLiability, 10).Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Medium
            CashData.Range(BoardMnemonics.Header_Income, 1, BoardMnemonics.Total_Income, 10).Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Medium
            CashData.Range(BoardMnemonics.Header_Invoicing, 1, BoardMnemonics.Total_Invoicing, 10).Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Medium
            CashData.Range(BoardMnemonics.Header_AdditionalOutcome, 1, BoardMnemonics.Total_AdditionalOutcome, 10).Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Medium

            ' Total formulas for every block over all month columns. The final flag is True only
            ' for the two main blocks, liabilities and outcome.
            PushFormulasOnTotals(CashData, BoardMnemonics.Header_Liabilities, BoardMnemonics.Total_Liabilities, nNbMonthsSup, True)
            PushFormulasOnTotals(CashData, BoardMnemonics.Header_Outcome, BoardMnemonics.Total_Outcome, nNbMonthsSup, True)
            PushFormulasOnTotals(CashData, BoardMnemonics.Header_AdditionalLiability, BoardMnemonics.Total_AdditionalLiability, nNbMonthsSup, False)
            PushFormulasOnTotals(CashData, BoardMnemonics.Header_AdditionalOutcome, BoardMnemonics.Total_AdditionalOutcome, nNbMonthsSup, False)
            PushFormulasOnTotals(CashData, BoardMnemonics.Header_Invoicing, BoardMnemonics.Total_Invoicing, nNbMonthsSup, False)
            PushFormulasOnTotals(CashData, BoardMnemonics.Header_Income, BoardMnemonics.Total_Income, nNbMonthsSup, False)
            'Fill the left of the cash statement
            For iRow As Integer = BoardMnemonics.Header_AdditionalLiability + 1 To BoardMnemonics.Total_AdditionalLiability - 1
                If CashData.Cells(iRow, 8).Value = "AIDED" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "AIDED", False, bCashIsNew, False)
                ElseIf CashData.Cells(iRow, 8).Value = "AUTOMATIC" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "AUTOMATIC", False, bCashIsNew, False)
                ElseIf CashData.Cells(iRow, 8).Value = "FORMULA" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "FORMULA", False, bCashIsNew, False)
                Else
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "MANUAL", False, bCashIsNew, False)
                End If
            Next
            'version 2.3.27.5 overall cash flow
            PushCashFormulas(CashData, BoardMnemonics.Header_AdditionalOutcome + 1, nNbMonthsSup, "SUMMARY", False, bCashIsNew, True)

            For iRow As Integer = BoardMnemonics.Header_AdditionalOutcome + 2 To BoardMnemonics.Total_AdditionalOutcome - 1
                If CashData.Cells(iRow, 8).Value = "AIDED" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "AIDED", False, bCashIsNew, True)
                ElseIf CashData.Cells(iRow, 8).Value = "AUTOMATIC" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "AUTOMATIC", False, bCashIsNew, True)
                ElseIf CashData.Cells(iRow, 8).Value = "FORMULA" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "FORMULA", False, bCashIsNew, True)
                Else
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "MANUAL", False, bCashIsNew, True)
                End If
            Next


            For iRow As Integer = BoardMnemonics.Header_Invoicing + 1 To BoardMnemonics.Total_Invoicing - 1
                If CashData.Cells(iRow, 8).Value = "AIDED" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "AIDED", False, bCashIsNew, False)
                ElseIf CashData.Cells(iRow, 8).Value = "AUTOMATIC" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "AUTOMATIC", False, bCashIsNew, False)
                ElseIf CashData.Cells(iRow, 8).Value = "FORMULA" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "FORMULA", False, bCashIsNew, False)
                Else
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "MANUAL", False, bCashIsNew, False)
                End If
            Next
            'version 2.3.30 
            PushCashFormulas(CashData, BoardMnemonics.Header_Income + 1, nNbMonthsSup, "SUMMARY", False, bCashIsNew, True)
            For iRow As Integer = BoardMnemonics.Header_Income + 2 To BoardMnemonics.Total_Income - 1
                If CashData.Cells(iRow, 8).Value = "AIDED" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "AIDED", False, bCashIsNew, True)
                ElseIf CashData.Cells(iRow, 8).Value = "AUTOMATIC" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "AUTOMATIC", False, bCashIsNew, True)
                ElseIf CashData.Cells(iRow, 8).Value = "FORMULA" Then
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "FORMULA", False, bCashIsNew, True)
                Else
                    PushCashFormulas(CashData, iRow, nNbMonthsSup, "MANUAL", False, bCashIsNew, True)
                End If
            Next

            'Formulas for the cumulative outcome.
            With CashData.Cells(BoardMnemonics.Cumulative_Outcome, 18)
                ' Cumulative outcome: S holds the two outcome totals of the first month, and each
                ' later column adds its own two totals to the previous cumulative. Totals of 100
                ' and 20 in S and 50 and 0 in T give 120 and then 170.
                .Formula = String.Format("=$S${0}+$S${1}", BoardMnemonics.Total_Outcome + 1.ToString, BoardMnemonics.Total_AdditionalOutcome + 1.ToString)
            End With
            For jMonth As Integer = 19 To nNbMonthsSup
                With CashData.Cells(BoardMnemonics.Cumulative_Outcome, jMonth)
                    .Formula = String.Format("=${2}${0}+${2}${1}+${4}${3}", BoardMnemonics.Total_Outcome + 1.ToString, BoardMnemonics.Total_AdditionalOutcome + 1.ToString, CommonUtility.GetSpreadsheetLetters(jMonth), BoardMnemonics.Cumulative_Outcome + 1.ToString, CommonUtility.GetSpreadsheetLetters(jMonth - 1))
                End With
            Next
            ' Cumulative income follows the same running-sum pattern using only the income total
            ' row.
            With CashData.Cells(BoardMnemonics.Cumulative_Income, 18)
                .Formula = String.Format("=$S${0}", BoardMnemonics.Total_Income + 1.ToString)
            End With
            For jMonth As Integer = 19 To nNbMonthsSup
                With CashData.Cells(BoardMnemonics.Cumulative_Income, jMonth)
                    .Formula = String.Format("=${1}${0}+${3}${2}", BoardMnemonics.Total_Income + 1.ToString, CommonUtility.GetSpreadsheetLetters(jMonth), BoardMnemonics.Cumulative_Income + 1.ToString, CommonUtility.GetSpreadsheetLetters(jMonth - 1))
                End With
            Next
            ' Overall cash flow is cumulative income minus cumulative outcome for each month.
            ' Interest applies only to a positive balance and financial charges only to a negative
            ' one, each at a monthly rate of the row's own H value / 12. A balance of 12000 at
            ' 0.06 gives 60.
            For jMonth As Integer = 18 To nNbMonthsSup
                With CashData.Cells(BoardMnemonics.Overall_CashFlow, jMonth)
                    .Formula = String.Format("=${2}${0}-${2}${1}", BoardMnemonics.Cumulative_Income + 1.ToString, BoardMnemonics.Cumulative_Outcome + 1.ToString, CommonUtility.GetSpreadsheetLetters(jMonth))
                End With

                'version 2.3.22 interest only if positive
                With CashData.Cells(BoardMnemonics.Interest, jMonth)
                    .Formula = String.Format("=IF(${0}${1}>0{3}${0}{1}*($H${2}/12){3}0)", CommonUtility.GetSpreadsheetLetters(jMonth), BoardMnemonics.Overall_CashFlow + 1.ToString, BoardMnemonics.Interest + 1.ToString, ListSeparator)
                End With

                With CashData.Cells(BoardMnemonics.Financial_Charges, jMonth)
                    .Formula = String.Format("=IF(${0}${1}<0{3}-${0}{1}*($H${2}/12){3}0)", CommonUtility.GetSpreadsheetLetters(jMonth), BoardMnemonics.Overall_CashFlow + 1.ToString, BoardMnemonics.Financial_Charges + 1.ToString, ListSeparator)
                End With
            Next
            ' Both margins subtract the sum of the liability total and the additional-liability
            ' total, from the invoicing total and from the income total respectively.
            For jMonth As Integer = 18 To nNbMonthsSup
                With CashData.Cells(BoardMnemonics.Invoicing_Minus_Liabilities, jMonth)
                    .Formula = String.Format("=${3}${0}-(${3}${1}+${3}${2})", BoardMnemonics.Total_Invoicing + 1.ToString, BoardMnemonics.Total_Liabilities + 1.ToString, BoardMnemonics.Total_AdditionalLiability + 1.ToString, CommonUtility.GetSpreadsheetLetters(jMonth))
                End With
                With CashData.Cells(BoardMnemonics.Income_Minus_Liabilities, jMonth)
                    .Formula = String.Format("=${3}${0}-(${3}${1}+${3}${2})", BoardMnemonics.Total_Income + 1.ToString, BoardMnemonics.Total_Liabilities + 1.ToString, BoardMnemonics.Total_AdditionalLiability + 1.ToString, CommonUtility.GetSpreadsheetLetters(jMonth))
                End With
            Next
            ' I2 keeps the final last column for the next run's LastColSup. A2 is cleared so only
            ' a brand-new template is sized from it.
            CashData.Cells(1, 8).Value = nNbMonthsSup
            CashData.Cells(1, 0).Value = ""
            CashData.WindowInfo.DisplayZeros = False
            ' Row 10 labels each month as month/last two year digits, for example 3/24, built from
            ' rows 5 and 6 of the column.
            For jMonth As Integer = 18 To nNbMonthsSup
                CashData.Cells(9, jMonth).Formula = "=" & CommonUtility.GetSpreadsheetLetters(jMonth) & "6&""/""&RIGHT(" & CommonUtility.GetSpreadsheetLetters(jMonth) & "5" & ListSeparator & "2)"
            Next

            'After formulas are pushed we finish with the sheet presentation
            CashData.Range("A:H").EntireColumn.Hidden = False
            CashData.Range(1, 18, 1, nNbMonthsSup).EntireColumn.Hidden = False
            'Hide the intermediate columns.
            CashData.Range("I:I").EntireColumn.Hidden = True
            CashData.Range("L:R").EntireColumn.Hidden = True
            CashData.Cells(0, 0, 2, 0).Font.Color = CashData.Cells(0, 0).Interior.Color
            CashData.WindowInfo.ScrollRow = 0
            CashData.WindowInfo.SplitRows = 10
            CashData.WindowInfo.FreezePanes = True

            ' Row hiding runs last because it depends on the final values, after every formula and
            ' spread is in place.
            EnsureColumnsAndRowsAreVisible()

            HideEmptyRows(CashData, nNbMonthsSup, BoardMnemonics)
            HideEmptyRowsInResources(CashData, nNbMonthsSup, nRowAfterPlannerLists)
            ' The planner sheet is scrolled to the top with its first 12 rows frozen.
            If Not bNoPlanner Then
                If Not IsNothing(Workbook.Worksheets(TabNamePlanner)) Then
                    Workbook.Worksheets(TabNamePlanner).WindowInfo.ScrollRow = 0
                    Workbook.Worksheets(TabNamePlanner).WindowInfo.SplitRows = 12
                    Workbook.Worksheets(TabNamePlanner).WindowInfo.FreezePanes = True
                End If
            End If
            ' The captured scroll position and selection are put back, each in its own Try so that
            ' one failure does not block the others.
            If WasScrollRow > 0 Then
                Try
                    CashData.WindowInfo.Panes(1).ScrollRow = WasScrollRow
                Catch
                End Try
            End If
            If WasScrollColumn > 0 Then
                Try
                    CashData.WindowInfo.Panes(1).ScrollColumn = WasScrollColumn
                Catch
                End Try
            End If
            If Not WasSelection Is Nothing Then
                Try
                    CashData.WindowInfo.RangeSelection = WasSelection
                Catch
                End Try
            End If
            ' Global names are defined from the final mnemonic rows, after all row and column
            ' changes.
            DefineGlobalNames(CashData, BoardMnemonics)
            CashData.WindowInfo.DisplayGridlines = False
        Finally
            ' Runs on every exit, including the early returns and exceptions, which are not caught
            ' here and propagate to the caller after this cleanup.
            Workbookset.EndUpdate()
            Workbookset.Calculate()
            Workbookset.Calculation = lCalculationState
        End Try
        ' The undo stack is reset after a completed refresh, since earlier undo entries no longer
        ' match the rebuilt sheet.
        If Not clUndo Is Nothing Then
            clUndo.InitUndoStack()
        End If
        ' False signals a completed refresh; True is returned only by the early exits for a
        ' damaged sheet or a failed column copy.
        Return False
    End Function

End Class
