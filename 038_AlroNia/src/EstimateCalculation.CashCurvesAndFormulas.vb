' Rebuilds the cash side of an estimate workbook and keeps the cash charts pointed at the right
' data. RefreshCash runs in two passes over the worksheets. The first loads planner and time-frame
' sheets. The second clears and rebuilds each sheet tagged "CASHDATA" in IV2. It then calls
' RefreshAllCashCurves, which hands each "CashCurve" chart to RefreshThatCurve to rewrite its
' series ranges. SpreadDataOnCash adds an amount into the monthly columns of one cash row.
' PushCashFormulas sets the formulas, locking and colouring of one row for its spreading mode.
Imports System.Collections.Generic
Imports LorsaTro.Common
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports LorsaTro.WorkbookView
Imports LorsaTro.Common.CommonUtility
Imports System.Linq
Imports LorsaTro.ManagementBridge
Imports Ixdaza.CommonApi
Imports LorsaTroAPI
Imports MelneRia
Imports Ixdaza.Gantt

Partial Public Class EstimateCalculation


    ''' <summary>
    ''' Rewrites the series ranges of every chart whose shape name starts with "CashCurve" on sheets
    ''' that QDAPI treats as user sheets. NbRowsInPlanner is passed through because the older cash
    ''' sheet layout places its total rows by planner size.
    ''' </summary>
    Public Shared Sub RefreshAllCashCurves(workbook As IWorkbook, NbRowsInPlanner As Integer)

        For Each ws As IWorksheet In workbook.Worksheets
            If QDAPI.Estimate.IsUserSheet(ws) Then
                For Each Curve As Shapes.IShape In ws.Shapes
                    If Left(Curve.Name, 9) = "CashCurve" Then
                        ' Passing Nothing as the source sheet makes RefreshThatCurve find the
                        ' source sheet from the existing "Outcome" series formula.
                        EstimateCalculation.RefreshThatCurve(Curve, ws, Nothing, NbRowsInPlanner)
                    End If
                Next

            End If
        Next
    End Sub


    ''' <summary>
    ''' Matches chart series by name and points each one at a row of a cash data sheet. That row
    ''' comes from the mnemonic rows or, on older layouts, from a fixed offset. Categories always
    ''' use row 10 from column S to the sheet's last used month column. If no valid source is found,
    ''' a message is shown and the chart is left unchanged.
    ''' </summary>
    Public Shared Sub RefreshThatCurve(ByRef Curve As Shapes.IShape, ByRef SheetWithCurve As IWorksheet, SourceSheetProvided As IWorksheet, NbRowsInPlanner As Integer)

        Dim MonthlyCashSerie As Charts.ISeries = Nothing
        Dim MonthlyCashSerieOutcome As Charts.ISeries = Nothing
        Dim MonthlyCashSerieOverall As Charts.ISeries = Nothing
        Dim MonthlyCashSerieLiabilities As Charts.ISeries = Nothing
        Dim MonthlyCashSerieIncomeAfterTax As Charts.ISeries = Nothing
        Dim CurrentSerie As Charts.ISeries = Nothing
        Dim chart As Charts.IChart = Curve.Chart

        Dim SourceSheetName As String = ""

        Dim SourceSheet As IWorksheet = Nothing

        ' Without a given source sheet, the only place to learn it from is the sheet prefix in the
        ' "Outcome" series' Values reference.
        If IsNothing(SourceSheetProvided) Then
            'Check that the source sheet exists
            For i As Integer = 0 To chart.SeriesCollection.Count - 1

                CurrentSerie = chart.SeriesCollection(i)

                ' Any series whose name is not one of the four listed ends up as the overall
                ' series. If several such series exist, the last one seen wins.
                Select Case CurrentSerie.Name
                    Case "Outcome"
                        MonthlyCashSerie = CurrentSerie
                        Dim st As String
                        st = MonthlyCashSerie.Values
                        Dim pos As Integer
                        pos = InStr(st, "!")
                        If pos > 0 Then
                            ' For a reference like ='Cash A'!$S$68:$AD$68, the text before "!" is
                            ' trimmed. Quotes, "=" and the "[Overhead]" tag are then removed,
                            ' leaving Cash A.
                            SourceSheetName = Left(st, pos - 1).Trim
                            SourceSheetName = SourceSheetName.Replace("'", "")
                            SourceSheetName = SourceSheetName.Replace("=", "")
                            SourceSheetName = SourceSheetName.Replace("[Overhead]", "")
                        End If
                    Case "Income"
                        MonthlyCashSerieOutcome = CurrentSerie
                    Case "Invoicing-Liabilities"
                        MonthlyCashSerieLiabilities = CurrentSerie
                    Case "Income-Liabilities"
                        MonthlyCashSerieIncomeAfterTax = CurrentSerie
                    Case Else
                        MonthlyCashSerieOverall = CurrentSerie
                End Select
            Next

            If SourceSheetName = "" Then
                QDAPI.Common.MyMsgBoxForAPI(String.Format("A cash curve being in sheet {0} as no data source!", SheetWithCurve.Name), vbExclamation, "Cannot Refresh Curve")
                Exit Sub
            End If

            For Each WS As IWorksheet In SheetWithCurve.Workbook.Worksheets
                ' The name comparison ignores case. The sheet must also carry the "CASHDATA"
                ' marker in IV2, so a sheet with a matching name but no marker is reported as not
                ' found.
                If WS.Cells("IV2").Text = "CASHDATA" AndAlso WS.Name.ToLower = SourceSheetName.ToLower Then
                    SourceSheet = WS
                    Exit For
                End If
            Next

            If IsNothing(SourceSheet) Then
                QDAPI.Common.MyMsgBoxForAPI(String.Format("The sheet: {0} referenced by a cash curve being in sheet {1} is not found in the workbook! Please remove the curve.", SourceSheetName, SheetWithCurve.Name), vbExclamation, "Cannot Refresh Curve")
                Exit Sub
            End If

        Else
            'Check that the series exists
            For i As Integer = 0 To chart.SeriesCollection.Count - 1
                CurrentSerie = chart.SeriesCollection(i)

                Select Case CurrentSerie.Name
                    Case "Outcome"
                        MonthlyCashSerie = CurrentSerie
                    Case "Income"
                        MonthlyCashSerieOutcome = CurrentSerie
                    Case "Invoicing-Liabilities"
                        MonthlyCashSerieLiabilities = CurrentSerie
                    Case "Income-Liabilities"
                        MonthlyCashSerieIncomeAfterTax = CurrentSerie
                    Case Else
                        MonthlyCashSerieOverall = CurrentSerie
                End Select
            Next

            ' When the caller supplies the sheet, series are only classified. Nothing is read from
            ' their current formulas.
            SourceSheet = SourceSheetProvided
            SourceSheetName = SourceSheetProvided.Name
        End If
        ' Cells are zero-based here, so (1, 8) is I2. If I2 holds 0, A2 is used instead. When both
        ' are 0, the method ends silently without touching any series.
        Dim ColumnNumber As Integer = SourceSheet.Cells(1, 8).Value
        If ColumnNumber = 0 Then
            ColumnNumber = SourceSheet.Cells(1, 0).Value
        End If

        If ColumnNumber <> 0 Then
            Dim ColumnLetter As String = GetSpreadsheetLetters(ColumnNumber)
            Dim OldVersionForChartDetails As Boolean = False
            Dim ReferenceRowForChartDetails As Integer

            ' GetRowMnemonics reports a reference row. 0 marks the older fixed layout, 19 marks
            ' the mnemonic layout, and any other value means the sheet cannot be trusted.
            Dim CashMnemonics As CashMnemonics = GetRowMnemonics(SourceSheet, ReferenceRowForChartDetails)
            If ReferenceRowForChartDetails = 0 Then
                OldVersionForChartDetails = True
            ElseIf ReferenceRowForChartDetails <> 19 Then
                QDAPI.Common.MyMsgBoxForAPI(String.Format("The sheet: {0} appears to be damaged!", SourceSheet.Name), vbCritical, "Cannot Refresh Curve")
                Exit Sub
            End If

            ' Older layout totals sit below the planner block. With NbRowsInPlanner = 10 this
            ' gives 12 + 20 + 36 = 68, so the outcome row is 68, income 70, overall 72,
            ' invoicing-liabilities 77 and income-liabilities 78.
            Dim TotalRow As Integer = 12 + NbRowsInPlanner * 2 + 36

            Dim DataForDetailsSource As Boolean = False

            If Not IsNothing(MonthlyCashSerie) Then
                If OldVersionForChartDetails Then
                    ' Column S (index 18) is the first monthly column, matching the column where
                    ' SpreadDataOnCash starts.
                    MonthlyCashSerie.Values = "'" & SourceSheetName & "'!$S$" & Format(TotalRow, "0") & ":$" & ColumnLetter & "$" & Format(TotalRow, "0")
                Else
                    MonthlyCashSerie.Values = "'" & SourceSheetName & "'!$S$" & Format(CashMnemonics.Cumulative_Outcome + 1, "0") & ":$" & ColumnLetter & "$" & Format(CashMnemonics.Cumulative_Outcome + 1, "0")
                End If
                MonthlyCashSerie.XValues = "'" & SourceSheetName & "'!$S$10:$" & ColumnLetter & "$10"
                ' The flag makes only the first series present, in the order Outcome, Income,
                ' overall, liabilities, receive the category range. The Outcome series always sets
                ' it when present.
                DataForDetailsSource = True
            End If

            If Not IsNothing(MonthlyCashSerieOutcome) Then
                If OldVersionForChartDetails Then
                    MonthlyCashSerieOutcome.Values = "'" & SourceSheetName & "'!$S$" & Format(TotalRow + 2, "0") & ":" & ColumnLetter & "$" & Format(TotalRow + 2, "0")
                Else
                    MonthlyCashSerieOutcome.Values = "'" & SourceSheetName & "'!$S$" & Format(CashMnemonics.Cumulative_Income + 1, "0") & ":" & ColumnLetter & "$" & Format(CashMnemonics.Cumulative_Income + 1, "0")
                End If
                If Not DataForDetailsSource Then
                    MonthlyCashSerieOutcome.XValues = "'" & SourceSheetName & "'!$S$10:$" & ColumnLetter & "$10"
                    DataForDetailsSource = True
                End If
            End If

            If Not IsNothing(MonthlyCashSerieOverall) Then
                If OldVersionForChartDetails Then
                    MonthlyCashSerieOverall.Values = "'" & SourceSheetName & "'!$S$" & Format(TotalRow + 4, "0") & ":" & ColumnLetter & "$" & Format(TotalRow + 4, "0")
                Else
                    MonthlyCashSerieOverall.Values = "'" & SourceSheetName & "'!$S$" & Format(CashMnemonics.Overall_CashFlow + 1, "0") & ":" & ColumnLetter & "$" & Format(CashMnemonics.Overall_CashFlow + 1, "0")
                End If
                If Not DataForDetailsSource Then
                    MonthlyCashSerieOverall.XValues = "'" & SourceSheetName & "'!$S$10:$" & ColumnLetter & "$10"
                    DataForDetailsSource = True
                End If
            End If

            If Not IsNothing(MonthlyCashSerieLiabilities) Then
                If OldVersionForChartDetails Then
                    MonthlyCashSerieLiabilities.Values = "'" & SourceSheetName & "'!$S$" & Format(TotalRow + 9, "0") & ":" & ColumnLetter & "$" & Format(TotalRow + 9, "0")
                Else
                    MonthlyCashSerieLiabilities.Values = "'" & SourceSheetName & "'!$S$" & Format(CashMnemonics.Invoicing_Minus_Liabilities + 1, "0") & ":" & ColumnLetter & "$" & Format(CashMnemonics.Invoicing_Minus_Liabilities + 1, "0")
                End If
                If Not DataForDetailsSource Then
                    MonthlyCashSerieLiabilities.XValues = "'" & SourceSheetName & "'!$S$10:$" & ColumnLetter & "$10"
                    DataForDetailsSource = True
                End If
            End If

            If Not IsNothing(MonthlyCashSerieIncomeAfterTax) Then
                If OldVersionForChartDetails Then
                    MonthlyCashSerieIncomeAfterTax.Values = "'" & SourceSheetName & "'!$S$" & Format(TotalRow + 10, "0") & ":" & ColumnLetter & "$" & Format(TotalRow + 10, "0")
                Else
                    MonthlyCashSerieIncomeAfterTax.Values = "'" & SourceSheetName & "'!$S$" & Format(CashMnemonics.Income_Minus_Liabilities + 1, "0") & ":" & ColumnLetter & "$" & Format(CashMnemonics.Income_Minus_Liabilities + 1, "0")
                End If
                If Not DataForDetailsSource Then
                    MonthlyCashSerieIncomeAfterTax.XValues = "'" & SourceSheetName & "'!$S$10:$" & ColumnLetter & "$10"
                    DataForDetailsSource = True
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Spreads AmountToSpread over consecutive monthly columns of one row, adding to what is
    ''' already there. It first works out how many calendar months the period touches and how much
    ''' of the first and last month is covered. It then gets per-month values from FillPeriods and
    ''' writes them from the column whose year/month matches the start. Any rounding gap is put on
    ''' the last column written.
    ''' </summary>
    Private Sub SpreadDataOnCash(CashData As IWorksheet, StartingDate As DateTime, Row As Integer, NumberOfDays As Double, LastColumn As Integer, AmountToSpread As Double, ShiftInDays As Integer, CurveMnemonic As String, EndOfMonth As Boolean)

        ' Out-of-range shifts are reported and then treated as no shift, so spreading still goes
        ' ahead.
        If ShiftInDays < 0 Or ShiftInDays > 365 Then
            QDAPI.Common.MyMsgBoxForAPI(My.Resources.Resources.ShiftInDaysMustBeInRange, vbExclamation, My.Resources.Resources.ShiftInDaysIsWrong)
            ShiftInDays = 0
        End If

        Dim NewStartingDate As DateTime = StartingDate
        ' In end-of-month mode the day shift is not applied here. It is turned into whole months
        ' further down instead.
        If Not EndOfMonth Then NewStartingDate = StartingDate.AddDays(ShiftInDays)
        Dim NbDaysFirstMonth As Integer = System.DateTime.DaysInMonth(NewStartingDate.Year, NewStartingDate.Month)
        ' The start day counts as used. For a start of 21 March, 31 - 21 + 1 = 11 days, so the
        ' factor is 11/31. Since the start day is at least 1, this factor never drops to 0.
        Dim NbDaysToUseInFirstMonth As Double = NbDaysFirstMonth - NewStartingDate.Day + 1
        Dim FirstMonthFactor As Double = 1
        If NbDaysFirstMonth > 0 Then
            FirstMonthFactor = NbDaysToUseInFirstMonth / NbDaysFirstMonth
            If FirstMonthFactor < 0 Or FirstMonthFactor > 1 Then FirstMonthFactor = 1
        End If

        Dim EndingDate As DateTime = NewStartingDate.AddDays(NumberOfDays)
        Dim NbDaysLastMonth As Integer = System.DateTime.DaysInMonth(EndingDate.Year, EndingDate.Month)
        Dim NbDaysToUseInLastMonth As Double = 0
        ' An end exactly at midnight does not use that day. For an end of 11 May 00:00 that is 10
        ' days, giving 10/31. An end of 1 June 00:00 gives 0, which removes June from the month
        ' count below.
        If EndingDate.Hour = 0 And EndingDate.Minute = 0 And EndingDate.Second = 0 Then
            NbDaysToUseInLastMonth = EndingDate.Day - 1
        Else
            NbDaysToUseInLastMonth = EndingDate.Day
        End If
        Dim LastMonthFactor As Double = 1
        If NbDaysLastMonth > 0 Then
            LastMonthFactor = NbDaysToUseInLastMonth / NbDaysLastMonth
            If LastMonthFactor < 0 Or LastMonthFactor > 1 Then LastMonthFactor = 1
        End If

        Dim NbMonths As Integer = 0

        ' Counts calendar months touched, including both ends. For example, March to May of the
        ' same year is 3, and November to February of the next year is 2 - 11 + 1 + 12 = 4.
        If NewStartingDate.Year = EndingDate.Year Then
            NbMonths = EndingDate.Month - NewStartingDate.Month + 1
        Else
            NbMonths = EndingDate.Month - NewStartingDate.Month + 1 + (EndingDate.Year - NewStartingDate.Year) * 12
        End If

        If FirstMonthFactor = 0 Then NbMonths -= 1
        If LastMonthFactor = 0 Then NbMonths -= 1

        ' The count is kept at 1 or more, so even a zero-length period gets one value.
        If NbMonths <= 1 Then NbMonths = 1

        ' A period inside a single month gets the whole amount in that month, so partial-month
        ' weighting is dropped.
        If NbMonths = 1 Then
            LastMonthFactor = 1
            FirstMonthFactor = 1
        End If

        If FirstMonthFactor = 0 Then FirstMonthFactor = 1
        If LastMonthFactor = 0 Then LastMonthFactor = 1

        Dim DataRead As Boolean = False
        ' FillPeriods is asked for NbMonths values shaped by CurveMnemonic, with the first and
        ' last values weighted by the two factors. The total read back from the values can differ
        ' from AmountToSpread, and that gap is handled after the loop.
        Dim Values() As Double = estimate.EsClReadCurves.FillPeriods(estimate, AmountToSpread, CurveMnemonic, NbMonths, FirstMonthFactor, LastMonthFactor, DataRead, PeakCurveUnit.EndOfMonth)

        Dim Year As Integer = 0
        Dim Month As Integer = 0
        Dim SumOfValues As Double = 0
        Dim LastColumnFilled As Integer = 18

        Dim ColumnCounter As Integer = 0
        Dim MissedColumn As Boolean = False

        If EndOfMonth Then
            ' Each started block of 30 shift days, plus one, pushes the start a whole month later.
            ' A shift of 0 moves it 1 month, and a shift of 45 moves it Truncate(1.5) + 1 = 2
            ' months.
            Dim DayDelayed As Integer = Math.Truncate(ShiftInDays / 30) + 1
            NewStartingDate = NewStartingDate.AddMonths(DayDelayed)
        End If

        Year = NewStartingDate.Year
        Month = NewStartingDate.Month

        ' Zero-based rows 4 and 5 of the cash sheet hold each column's year and month. Columns are
        ' scanned from S until one matches the start.
        For Column As Integer = 18 To LastColumn
            ' After the first match the flag stays set. Later columns are then filled in order
            ' without checking their dates, so monthly columns are assumed to be contiguous.
            If Not MissedColumn Then
                If CashData.Cells(4, Column).Value = Year AndAlso CashData.Cells(5, Column).Value = Month Then
                    CashData.Cells(Row, Column).Value += Values(ColumnCounter)
                    SumOfValues += Values(ColumnCounter)
                    LastColumnFilled = Column
                    ColumnCounter += 1
                    MissedColumn = True
                End If
            Else
                CashData.Cells(Row, Column).Value += Values(ColumnCounter)
                LastColumnFilled = Column
                SumOfValues += Values(ColumnCounter)
                ColumnCounter += 1
            End If
            ' Writing stops when the values run out, or at LastColumn if the row has fewer month
            ' columns than values.
            If ColumnCounter > Values.Length - 1 Then Exit For
        Next

        ' Any unwritten or rounded remainder is added to the last column written. If no column
        ' matched, LastColumnFilled is still 18, so the whole amount lands in column S.
        If SumOfValues <> AmountToSpread Then CashData.Cells(Row, LastColumnFilled).Value += AmountToSpread - SumOfValues

    End Sub

    ''' <summary>
    ''' Recomputes all cash data inside a single workbook-set update bracket, with the optional
    ''' Refresh callback switched on before and off after. The Finally block closes both brackets
    ''' even when a step throws.
    ''' </summary>
    Public Sub RefreshCash()
        If Refresh IsNot Nothing Then Refresh(True)
        Workbookset.BeginUpdate()
        Try
            Dim CashComputed As Boolean = False
            estimate.CalculatePlDetailFields()
            ' Pass 1 loads planner and time-frame sheets. Pass 2 builds cash sheets. This order
            ' means cash data is built only after that loading is done.
            For i As Integer = 1 To 2
                For Each WS As IWorksheet In Workbook.Worksheets
                    Select Case WS.Cells("IV2").Text
                        Case "CASHDATA"
                            ' Continue For here skips to the next worksheet of the inner loop, not
                            ' to the next pass.
                            If i <> 2 Then
                                Continue For
                            End If
                            WS.Unprotect("")
                            Try
                                ClearAllCash(WS)
                                ' If CreateOrFillCash reports failure, the sheet is left cleared
                                ' and not counted as computed. The Finally block still re-protects
                                ' it.
                                If Not CreateOrFillCash(WS) Then Continue For
                                CashComputed = True

                            Finally
                                WS.Protect("")
                            End Try
                        Case "PLANNER"
                            If i <> 1 Then Continue For
                            ' Planner sheets are loaded only when the "TaskInGantt" column has a
                            ' formula. Both LoadOverheadSheet calls share one dictionary, so the
                            ' second call sees what the first collected.
                            If varcols.ContainsKey("TaskInGantt") Then
                                If varcols("TaskInGantt").Formula = "" Then Continue For
                                Dim gan As New Dictionary(Of String, List(Of String))
                                estimate.LoadOverheadSheet(WS, False, gan)
                                estimate.LoadOverheadSheet(WS, True, gan)
                            End If
                        Case "TIMEFRAMEM", "TIMEFRAMEW"
                            If i = 1 Then
                                ' Time-frame sheets marked "TEMPLATE" in IV3 are skipped.
                                If WS.Cells("IV3").Text <> "TEMPLATE" Then
                                    estimate.LoadTimeFrameFields(WS, True)
                                End If
                            End If
                    End Select
                Next

            Next

            ' If no cash sheet was computed, the three refresh-pending flags on the estimate are
            ' cleared here.
            If Not CashComputed Then
                estimate.MustReFreshPlannerSheet = False
                estimate.MustReFreshCashDataSheets = False
                estimate.MustRefreshTimeFrameDetails = False
            End If

            ' Charts are rebound last so their ranges match the rows just rebuilt.
            RefreshAllCashCurves(Workbook, GetNbRowsInPlannerDataSheet)

        Finally
            Workbookset.EndUpdate()
            If Refresh IsNot Nothing Then Refresh(False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up one cash row for its spreading mode by writing formulas and choosing which cells are
    ''' editable. Zero-based columns used here are F (5) amount, G (6) start, H (7) length, I (8)
    ''' mode tag, J (9), K (10) and S (18) onwards for months. A1 references use TheRowID + 1.
    ''' ForAChange and ForOldVersionConversion are ByRef, so the caller sees the forced values.
    ''' </summary>
    Public Sub PushCashFormulas(ByRef TheSheet As IWorksheet, TheRowID As Integer, LastColumn As Integer, Mode As String, ByRef ForAChange As Boolean, ByRef ForOldVersionConversion As Boolean, GrayPaymentPeriod As Boolean)

        ' Converting an older row always ends in MANUAL mode, except for SUMMARY rows, and never
        ' freezes existing values.
        If ForOldVersionConversion And Mode <> "SUMMARY" Then
            ForAChange = False
            Mode = "MANUAL"
        End If
        If Mode = "SUMMARY" Then ForAChange = False
        Dim LastColumnAsLetter As String = QDAPI.Common.GetColumnAsLetters(LastColumn)
        ' AUTOMATIC: the user edits amount, start, length and payment inputs, and the month cells
        ' are computed by one array formula.
        If Mode = "AUTOMATIC" Then
            If ForAChange Then
                ' Pasting G:H as values onto themselves turns their current formulas into fixed
                ' numbers. Non-numeric results are then set to 0 so the spreading formula gets
                ' numbers.
                TheSheet.Cells(TheRowID, 6, TheRowID, 7).Copy(TheSheet.Cells(TheRowID, 6, TheRowID, 7), PasteType.Values, PasteOperation.None, False, False)
                If Not IsNumeric(TheSheet.Cells(TheRowID, 6).Value) Then TheSheet.Cells(TheRowID, 6).Value = 0
                If Not IsNumeric(TheSheet.Cells(TheRowID, 7).Value) Then TheSheet.Cells(TheRowID, 7).Value = 0
            End If

            With TheSheet.Cells(TheRowID, 18, TheRowID, LastColumn)
                .Interior.ColorIndex = -2
                .Locked = True
            End With
            With TheSheet.Cells(TheRowID, 6, TheRowID, 7)
                .Interior.ColorIndex = 34
                .Locked = False
            End With
            With TheSheet.Cells(TheRowID, 5)
                .Interior.ColorIndex = 34
            End With
            With TheSheet.Cells(TheRowID, 9, TheRowID, 9)
                .Interior.ColorIndex = 34
                .Locked = False
            End With

            With TheSheet.Cells(TheRowID, 10, TheRowID, 10)

                ' Column K is editable unless GrayPaymentPeriod is set, in which case it is locked
                ' and coloured 14.
                .Interior.ColorIndex = If(GrayPaymentPeriod, 14, 34)
                .Locked = GrayPaymentPeriod
            End With

            With TheSheet.Cells(TheRowID, 5)
                .Locked = False
            End With

            ' The array formula covers S to LastColumn, so its size argument counts those columns.
            ' LastColumn = 29 gives 29 - 18 + 1 = 12. ListSeparator builds the argument list with
            ' the workbook's separator.
            TheSheet.Cells(TheRowID, 18, TheRowID, LastColumn).FormulaArray = String.Format("=SpreadCashOnrow(F{0}" & ListSeparator & "G{0}" & ListSeparator & "H{0}" & ListSeparator & "J{0}" & ListSeparator & "{1})", TheRowID + 1.ToString, LastColumn - 18 + 1.ToString)

            TheSheet.Cells(TheRowID, 8).Value = "AUTOMATIC"
        ElseIf Mode = "AIDED" Then
            If ForAChange Then
                ' Leaving AUTOMATIC freezes the computed months as values. Leaving MANUAL or
                ' FORMULA freezes the SUM in F, so switching modes does not lose the current
                ' figures.
                If TheSheet.Cells(TheRowID, 8).Value = "AUTOMATIC" Then
                    TheSheet.Cells(TheRowID, 18, TheRowID, LastColumn).Copy(TheSheet.Cells(TheRowID, 18, TheRowID, LastColumn), PasteType.Values, PasteOperation.None, False, False)
                ElseIf TheSheet.Cells(TheRowID, 8).Value = "MANUAL" Or TheSheet.Cells(TheRowID, 8).Value = "FORMULA" Then
                    TheSheet.Cells(TheRowID, 5).Copy(TheSheet.Cells(TheRowID, 5), PasteType.Values, PasteOperation.None, False, False)
                End If
            End If
            With TheSheet.Cells(TheRowID, 19, TheRowID, LastColumn)
                .Interior.ColorIndex = 34
                .Locked = False
            End With

            ' This locks G through S, including S, which gets the balancing formula below.
            With TheSheet.Cells(TheRowID, 6, TheRowID, 18)
                .Interior.ColorIndex = -2
                .Locked = True
            End With

            With TheSheet.Cells(TheRowID, 5)
                .Interior.ColorIndex = 34
                .Locked = False
            End With
            With TheSheet.Cells(TheRowID, 9, TheRowID, 9)
                .Interior.ColorIndex = 14
                .ClearContents()
                .Locked = True
            End With
            With TheSheet.Cells(TheRowID, 10, TheRowID, 10)
                .Interior.ColorIndex = If(GrayPaymentPeriod, 14, 34)
                .Locked = GrayPaymentPeriod
            End With

            ' G shows the row-3 header of the first month whose absolute value exceeds 1% of the
            ' absolute value of F. DecimalSeparator builds "0.01" for the workbook's locale. A
            ' blank is shown when no month qualifies.
            TheSheet.Cells(TheRowID, 6).Formula = String.Format("=IFERROR(INDEX($S$3:${1}$3{2}{2}MATCH(TRUE{2}INDEX(ABS($S{0}:${1}{0})>ABS(F{0}*0{3}01){2}1{2}0){2}0)){2}"""")", TheRowID + 1.ToString, LastColumnAsLetter, ListSeparator, DecimalSeparator)
            ' MATCH on a huge number finds the position of the last numeric month cell. H is that
            ' position minus G plus one, or blank on error.
            TheSheet.Cells(TheRowID, 7).Formula = String.Format("=IFERROR(MATCH(9{3}9999999999999E+307{2}$S{0}:${1}{0})-G{0}+1{2}"""")", TheRowID + 1.ToString, LastColumnAsLetter, ListSeparator, DecimalSeparator)
            ' Column S becomes F minus the sum of T onward. For example, F = 1000 and T:last = 700
            ' gives 300 in S.
            TheSheet.Cells(TheRowID, 18).Formula = String.Format("=F{0}-SUM(T{0}:{1}{0})", TheRowID + 1.ToString, LastColumnAsLetter)

            TheSheet.Cells(TheRowID, 8).Value = "AIDED"

        Else
            ' Other modes, such as MANUAL, FORMULA and SUMMARY, derive F, G and H from the month
            ' cells instead of the reverse.
            If ForAChange Then
                ' Freezes the previous mode's computed cells before they are overwritten: all
                ' months from AUTOMATIC, or only the balancing S cell from AIDED.
                If TheSheet.Cells(TheRowID, 8).Value = "AUTOMATIC" Then
                    TheSheet.Cells(TheRowID, 18, TheRowID, LastColumn).Copy(TheSheet.Cells(TheRowID, 18, TheRowID, LastColumn), PasteType.Values, PasteOperation.None, False, False)
                ElseIf TheSheet.Cells(TheRowID, 8).Value = "AIDED" Then
                    TheSheet.Cells(TheRowID, 18).Copy(TheSheet.Cells(TheRowID, 18), PasteType.Values, PasteOperation.None, False, False)
                End If
                TheSheet.Cells(TheRowID, 5).Value = 0
            End If
            With TheSheet.Cells(TheRowID, 18, TheRowID, LastColumn)
                ' Month cells are editable only for MANUAL and FORMULA. Any other mode, such as
                ' SUMMARY, locks them.
                .Interior.ColorIndex = If(Mode = "MANUAL" Or Mode = "FORMULA", 34, -2)
                .Locked = If(Mode = "MANUAL" Or Mode = "FORMULA", False, True)
            End With
            With TheSheet.Cells(TheRowID, 5, TheRowID, 7)
                .Interior.ColorIndex = -2
                .Locked = True
            End With
            With TheSheet.Cells(TheRowID, 9, TheRowID, 9)
                .Interior.ColorIndex = 14
                .ClearContents()
                .Locked = True
            End With

            With TheSheet.Cells(TheRowID, 10, TheRowID, 10)
                ' Column K is editable only in MANUAL or FORMULA mode and only when
                ' GrayPaymentPeriod is off.
                .Interior.ColorIndex = If((Mode = "MANUAL" Or Mode = "FORMULA") And Not GrayPaymentPeriod, 34, 14)
                .Locked = If((Mode = "MANUAL" Or Mode = "FORMULA") And Not GrayPaymentPeriod, False, True)
            End With

            ' F totals the months from S to the last column. Any value written to F above is
            ' replaced here.
            TheSheet.Cells(TheRowID, 5).Formula = String.Format("=SUM($S{0}:${1}{0})", TheRowID + 1.ToString, LastColumnAsLetter)
            ' G shows the row-3 header of the first nonzero month, or blank when all months are
            ' zero.
            TheSheet.Cells(TheRowID, 6).Formula = String.Format("=IFERROR(INDEX($S$3:${1}$3{2}{2}MATCH(TRUE{2}INDEX($S{0}:${1}{0}<>0{2}1{2}0){2}0)){2}"""")", TheRowID + 1.ToString, LastColumnAsLetter, ListSeparator)
            TheSheet.Cells(TheRowID, 7).Formula = String.Format("=IFERROR(MATCH(9{3}9999999999999E+307{2}$S{0}:${1}{0})-G{0}+1{2}"""")", TheRowID + 1.ToString, LastColumnAsLetter, ListSeparator, DecimalSeparator)

            If Mode = "FORMULA" Then
                TheSheet.Cells(TheRowID, 19, TheRowID, LastColumn).Interior.ColorIndex = -2
                TheSheet.Cells(TheRowID, 19, TheRowID, LastColumn).Locked = True
                ' In FORMULA mode, only S is edited by hand. Its formula is copied across T to the
                ' last column, with relative references shifting per column, and those cells are
                ' locked.
                TheSheet.Cells(TheRowID, 18, TheRowID, 18).Copy(TheSheet.Cells(TheRowID, 19, TheRowID, LastColumn), PasteType.Formulas, PasteOperation.None, False, False)

            End If
            TheSheet.Cells(TheRowID, 8).Value = Mode
        End If

        ' Every mode ends by refreshing the date formulas through PushFormulasForDatesIn234, using
        ' the last column letter.
        PushFormulasForDatesIn234(TheSheet, TheRowID, LastColumnAsLetter)


    End Sub

End Class
