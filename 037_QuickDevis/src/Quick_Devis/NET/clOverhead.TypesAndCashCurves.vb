' Builds cash-flow charts from cash data worksheets and changes how rows are spread over time
' through repartition curves. InsertCashCurve gets the sheets tagged "CASHDATA" in cell IV2 from
' GetListOfCashDataSheets and lets the user pick one. It reloads costs when any estimate flag
' calls for it, then calls InsertNewCashCurve, which adds a floating chart and passes it to
' RefreshThatCurve. AutoManualSpreading, RemoveRepartitionCurve and RepartitionCurve act on the
' current selection. On a cash data sheet they write column 9 or push formulas between an
' unprotect and a protect with an empty password; on other sheets the curve mnemonic is kept as a
' cell comment.
Imports System.Drawing.Point
Imports System.Runtime.InteropServices
Imports CommonRes = My.Resources.Resources
Imports AlroNia
Imports Quick_Devis.NET
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Charts


Namespace Quick_Devis.NET
Partial Public Class clOverhead


    Public Structure PaintFactorColumns
        Public MySheet As IWorksheet
        Public StartRow As Integer
        Public EndRow As Integer
    End Structure
    ''' <summary>
    ''' Zero-based column indices for the workforce layout: Id is 0 and RepartitionOfcosts is 14,
    ''' then SellingCoefficientWF jumps to 16, so index 15 has no member.
    ''' </summary>
    Private Enum ColsWorkforce
        Id
        Name
        TimeUnit
        TimePerBasicUnit
        WorkforceRate
        CurrencyWF
        TimeRate
        GrossTimeUnit
        GrossTimeHour
        Efficiency
        NetTimeUnit
        NetTimeHour
        RepartitionOfTime
        NetCostUSD
        RepartitionOfcosts
        SellingCoefficientWF = 16
    End Enum

    ''' <summary>
    ''' Zero-based column indices for the material layout, from ID at 0 to NetCost at 6.
    ''' </summary>
    Private Enum ColsMaterial
        ID
        Name
        PublicCost
        Rebate
        CostAfterRebate
        Negotiation
        NetCost
    End Enum

    Private Enum ECheckfreeze
        Both
        RowsOnly
        ColsOnly
    End Enum


    ''' <summary>
    ''' Adds one chart to the active worksheet for the given cash data sheet; the three base series
    ''' are always created, and the two liability series only when IncludeLiabilitiesCurves is True.
    ''' </summary>
    Private Sub InsertNewCashCurve(ByVal CashData As IWorksheet, Optional ByVal IncludeLiabilitiesCurves As Boolean = False)

        ' PlannerMode becomes True only when the Gantt feature is Disabled, so the planner sheet
        ' check below runs only when Gantt is enabled in some form.
        Dim PlannerMode As Boolean = 0
        If estimate.GanttFeature = QDAPI.Estimate.EGantt.Disabled Then PlannerMode = True

        Dim msgA As String = CommonRes.YouMustEnablePlannerFeatures
        Dim titleA As String = CommonRes.CannotFindRequestedSheet

        If IsNothing(CashData) Then
            MsgBox(CommonRes.NoCashDataSheet & vbCrLf & msgA, MsgBoxStyle.Exclamation, titleA)
            Exit Sub
        End If

        ' A missing planner sheet is detected by the worksheet lookup by name yielding Nothing.
        If Not PlannerMode AndAlso IsNothing(wbView.ActiveWorkbook.Worksheets(TabNamePlanner)) Then
            MsgBox(CommonRes.NoPlannerSheet & vbCrLf & msgA, MsgBoxStyle.Exclamation, titleA)
            Exit Sub
        End If

        Dim NbRows As Integer = 0

        AlroNia.EstimateCalculation.GetRowMnemonics(CashData, NbRows)

        Dim ShapeCashFlow As Shapes.IShape = Nothing
        Dim NbMonth As Integer = 0
        ' Cells are zero-based, so this reads row 1, column 8; an empty cell converts to 0 and the
        ' read falls back to column 0 of the same row.
        NbMonth = CInt(CashData.Cells(1, 8).Value)

        If NbMonth = 0 Then NbMonth = CInt(CashData.Cells(1, 0).Value)
        Dim OutcomeSerie As SpreadsheetGear.Charts.ISeries = Nothing
        Dim IncomeSerie As SpreadsheetGear.Charts.ISeries = Nothing
        Dim OutcomeInvoicingLiabSerie As SpreadsheetGear.Charts.ISeries = Nothing
        Dim IncomeInvoicingLiabSerie As SpreadsheetGear.Charts.ISeries = Nothing
        Dim CashFlowSerie As SpreadsheetGear.Charts.ISeries = Nothing

        Dim PDebut As New System.Drawing.Point(100, 100)
        ' The chart is anchored at the cell under view point (100,100), converted to points so
        ' AddChart gets worksheet coordinates.
        Dim RangeDebut As IRange = wbView.LocationToRange(PDebut)
        Dim ShapesInfo As IWorksheetWindowInfo = wbView.ActiveWorksheet.WindowInfo

        Dim Y As Double = ShapesInfo.RowToPoints(RangeDebut.Row)
        Dim X As Double = ShapesInfo.ColumnToPoints(RangeDebut.Column)

        ' Width 1000 and height 400, in points.
        ShapeCashFlow = wbView.ActiveWorksheet.Shapes.AddChart(X, Y, 1000, 400)

        ShapeCashFlow.Placement = Placement.FreeFloating
        ' The GUID suffix gives every inserted chart a distinct shape name, so several cash curves
        ' can sit on one sheet.
        Dim Id As String = Guid.NewGuid.ToString
        ShapeCashFlow.Name = "CashCurve_" & Id
        Dim MyChart As SpreadsheetGear.Charts.IChart = ShapeCashFlow.Chart
        MyChart.HasTitle = True
        MyChart.Legend.Position = LegendPosition.Bottom
        MyChart.ChartTitle.Text = CommonRes.OVHXLS_CashFlow

        ' None of the series get source ranges in this method; they are created empty and styled
        ' only.
        OutcomeSerie = MyChart.SeriesCollection.Add
        OutcomeSerie.ChartType = ChartType.StockOpen
        OutcomeSerie.Name = "Outcome"
        OutcomeSerie.AxisGroup = AxisGroup.Primary
        OutcomeSerie.Smooth = True

        IncomeSerie = MyChart.SeriesCollection.Add
        IncomeSerie.ChartType = ChartType.StockOpen
        IncomeSerie.Name = "Income"
        IncomeSerie.AxisGroup = AxisGroup.Primary
        IncomeSerie.Smooth = False

        CashFlowSerie = MyChart.SeriesCollection.Add
        CashFlowSerie.ChartType = ChartType.Line
        CashFlowSerie.Name = "Cash"
        ' Cash goes on the secondary axis so its scale does not follow the outcome and income
        ' amounts; both value axes are titled below.
        CashFlowSerie.AxisGroup = AxisGroup.Secondary
        CashFlowSerie.Smooth = False
        CashFlowSerie.HasLeaderLines = True

        ' The liability series exist only with this flag; the formatting block below tests the
        ' same flag because these variables stay Nothing otherwise.
        If IncludeLiabilitiesCurves Then
            OutcomeInvoicingLiabSerie = MyChart.SeriesCollection.Add
            OutcomeInvoicingLiabSerie.ChartType = ChartType.StockOpen
            OutcomeInvoicingLiabSerie.Name = "Invoicing-Liabilities"
            OutcomeInvoicingLiabSerie.AxisGroup = AxisGroup.Primary
            OutcomeInvoicingLiabSerie.Smooth = True

            IncomeInvoicingLiabSerie = MyChart.SeriesCollection.Add
            IncomeInvoicingLiabSerie.ChartType = ChartType.StockOpen
            IncomeInvoicingLiabSerie.Name = "Income-Liabilities"
            IncomeInvoicingLiabSerie.AxisGroup = AxisGroup.Primary
            IncomeInvoicingLiabSerie.Smooth = True
        End If

        Dim formatOC As SpreadsheetGear.Charts.IChartFormat = OutcomeSerie.Format
        formatOC.Line.DashStyle = LineDashStyle.Solid
        formatOC.Line.Weight = 4
        formatOC.Line.ForeColor.RGB = Colors.Black
        formatOC.Line.Visible = True
        formatOC.Line.Transparency = 0.5

        Dim formatIC As SpreadsheetGear.Charts.IChartFormat = IncomeSerie.Format
        formatIC.Line.DashStyle = LineDashStyle.Solid
        formatIC.Line.Weight = 4
        formatIC.Line.ForeColor.RGB = Colors.DarkGreen
        formatIC.Line.Visible = True
        formatIC.Line.Transparency = 0.3

        ' Format the cash series with a thin red line
        Dim format As SpreadsheetGear.Charts.IChartFormat = CashFlowSerie.Format
        format.Line.DashStyle = LineDashStyle.Solid
        format.Line.Weight = 0.75
        format.Line.ForeColor.RGB = Colors.Red
        format.Line.Visible = True

        ' Gradient fill is applied to the cash series on top of its thin red line.
        format.Fill.PresetGradient(GradientStyle.Horizontal1, PresetGradientType.LateSunset)

        If IncludeLiabilitiesCurves Then
            Dim formatOCI As SpreadsheetGear.Charts.IChartFormat = OutcomeInvoicingLiabSerie.Format
            formatOCI.Line.DashStyle = LineDashStyle.Solid
            formatOCI.Line.Weight = 1
            formatOCI.Line.ForeColor.RGB = Colors.Blue
            formatOCI.Line.Visible = True

            Dim formatICI As SpreadsheetGear.Charts.IChartFormat = IncomeInvoicingLiabSerie.Format
            formatICI.Line.DashStyle = LineDashStyle.Solid
            formatICI.Line.Weight = 1
            formatICI.Line.ForeColor.RGB = Colors.Brown
            formatICI.Line.Visible = True

        End If

        MyChart.Legend.Font.Size = 14
        MyChart.Legend.Format.Line.Visible = True

        MyChart.Axes(AxisType.Value, AxisGroup.Primary).HasTitle = True
        MyChart.Axes(AxisType.Value, AxisGroup.Primary).AxisTitle.Text = CommonRes.OVHXLS_OutcomeIncome

        MyChart.Axes(AxisType.Value, AxisGroup.Secondary).HasTitle = True
        MyChart.Axes(AxisType.Value, AxisGroup.Secondary).AxisTitle.Text = CommonRes.OVHXLS_Cash

        MyChart.Axes(AxisType.Category, AxisGroup.Primary).HasTitle = True
        MyChart.Axes(AxisType.Category, AxisGroup.Primary).AxisTitle.Text = CommonRes.OVHXLS_Months

        ' Takes the row count of the planner data sheet from the estimate calculator as the last
        ' argument.
        AlroNia.EstimateCalculation.RefreshThatCurve(ShapeCashFlow, wbView.ActiveWorksheet, CashData, Me.frmEstimate.EstimateCalc.GetNbRowsInPlannerDataSheet)

    End Sub

    ''' <summary>
    ''' Returns the names of the worksheets whose IV2 text is exactly "CASHDATA", in workbook order,
    ''' or Nothing rather than an empty array when there are none; callers test IsNothing. For
    ''' example, with three sheets of which the second and third are tagged, it returns those two
    ''' names.
    ''' </summary>
    Private Function GetListOfCashDataSheets() As String()
        Dim ArrayOfMnemonics As String() = Nothing

        For Each SheetItem As IWorksheet In wbView.ActiveWorkbook.Worksheets
            Dim CellId As String = "IV2"
            If SheetItem.Cells(CellId).Text = "CASHDATA" Then
                If IsNothing(ArrayOfMnemonics) Then
                    ReDim ArrayOfMnemonics(0)
                    ArrayOfMnemonics(0) = SheetItem.Name
                Else
                    ' Grows the array by one slot per match and keeps earlier names.
                    ReDim Preserve ArrayOfMnemonics(UBound(ArrayOfMnemonics) + 1)
                    ArrayOfMnemonics(UBound(ArrayOfMnemonics)) = SheetItem.Name
                End If
            End If
        Next

        Return ArrayOfMnemonics
    End Function

    ''' <summary>
    ''' Entry point for inserting a cash curve: shows a message and stops when no cash data sheet
    ''' exists, otherwise asks which sheet to use and whether to include liabilities.
    ''' </summary>
    Public Sub InsertCashCurve()
        Dim rtnCashDataSheetName As String

        rtnCashDataSheetName = ""

        Dim ArrayOfMnemonics As String() = GetListOfCashDataSheets()

        If Not IsNothing(ArrayOfMnemonics) Then

            Dim frm As New SelectCashDataSheet
            frm.ReturnedName = ""
            frm.FillList(ArrayOfMnemonics)
            frm.ShowDialog()
            If Not IsNothing(frm) Then
                ' An empty ReturnedName after the dialog means no sheet was chosen, so the form is
                ' disposed and nothing is inserted.
                Select Case frm.ReturnedName
                    Case "" : frm.Dispose() : Exit Sub
                    Case Else : rtnCashDataSheetName = frm.ReturnedName
                End Select
                frm.Dispose()
            End If
        Else
            MsgBox(CommonRes.MustHaveCashData, MsgBoxStyle.Exclamation, CommonRes.NoCashDataSheet)
            Exit Sub
        End If

        If Not rtnCashDataSheetName = "" Then
            Dim MyCashDataSheet As IWorksheet = wbView.ActiveWorkbook.Worksheets(rtnCashDataSheetName)

            ' When costs, overhead, cash sheets or time frame details are flagged stale, data is
            ' reloaded and cash refreshed first, so the chart is built on current values.
            If estimate.GetMustRecalcCosts OrElse estimate.MustReloadOverheadCosts OrElse estimate.MustReloadOverheadSelling OrElse estimate.MustReFreshCashDataSheets OrElse estimate.MustRefreshTimeFrameDetails Then
                LoadData(False)
                Me.frmEstimate.EstimateCalc.RefreshCash()
            End If
            ' Yes inserts the chart with the liability curves, No without them, and Cancel inserts
            ' nothing.
            Dim IncludeAnswer As MsgBoxResult = MsgBox(CommonRes.DoYouWishToIncludeCurvesFor, MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, CommonRes.IncludeLiabilities, MsgBoxResult.Yes)

            If IncludeAnswer = MsgBoxResult.Yes Then
                InsertNewCashCurve(MyCashDataSheet, True)
            ElseIf IncludeAnswer = MsgBoxResult.No Then
                InsertNewCashCurve(MyCashDataSheet)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Rewrites cash formulas for the selected rows, with Mode passed through unchanged to
    ''' PushCashFormulas.
    ''' </summary>
    Public Sub AutoManualSpreading(ByVal Mode As String)

        Dim TheRange As IRange = wbView.RangeSelection

        If IsNothing(TheRange) Then Exit Sub

        Dim wsCashData As IWorksheet = wbView.ActiveWorksheet

        Dim FromRow As Integer = TheRange.Row
        Dim ToRow As Integer = TheRange.Row + TheRange.RowCount - 1

        Dim Modify As Boolean = 0

        Dim NbColsInCashSheet As Integer = 0

        Dim FullyDrawnCurve As Boolean = 0


        Dim RowsMnemo As AlroNia.EstimateCalculation.CashMnemonics

        RowsMnemo = AlroNia.EstimateCalculation.GetRowMnemonics(wsCashData, NbColsInCashSheet)

        ' Only a sheet for which GetRowMnemonics reports 19 columns is handled; any other sheet is
        ' left unchanged.
        If NbColsInCashSheet <> 19 Then Exit Sub

        ' Each test accepts a selection lying strictly between a section's header and total rows;
        ' the additional outcome and income sections also exclude the first row after the header.
        ' For example, with Header_Income 10 and Total_Income 20, rows 12 to 19 are accepted and
        ' FullyDrawnCurve is set.
        If FromRow > RowsMnemo.Header_AdditionalLiability And ToRow < RowsMnemo.Total_AdditionalLiability Then Modify = True

        If FromRow > RowsMnemo.Header_AdditionalOutcome + 1 And ToRow < RowsMnemo.Total_AdditionalOutcome Then
            FullyDrawnCurve = True
            Modify = True
        End If
        If FromRow > RowsMnemo.Header_Income + 1 And ToRow < RowsMnemo.Total_Income Then
            FullyDrawnCurve = True
            Modify = True
        End If

        If FromRow > RowsMnemo.Header_Invoicing And ToRow < RowsMnemo.Total_Invoicing Then
            Modify = True
        End If

        If Modify Then
            ' Finally guarantees EndUpdate and reprotection even when a formula push throws.
            wsCashData.Unprotect("")
            wbView.BeginUpdate()
            Try
                ' The last cash column is computed once and reused for every row.
                Dim ctInCashSheet As Integer = GetLastColumnInCash

                For rw As Integer = FromRow To ToRow

                    Me.frmEstimate.EstimateCalc.PushCashFormulas(wsCashData, rw, ctInCashSheet, Mode, True, False, FullyDrawnCurve)
                Next
            Finally
                wbView.EndUpdate()
                wsCashData.Protect("")
            End Try
            ' The undo stack is reset after the direct sheet edits, and the ribbon is refreshed
            ' afterwards.
            clUndo.InitUndoStack()
            AdaptRibbon()
        End If

    End Sub

    ''' <summary>
    ''' Removes curve assignments from the selection: comments on ordinary sheets, and column 9
    ''' values on a cash data sheet.
    ''' </summary>
    Public Overloads Sub RemoveRepartitionCurve()
        Dim cellText As String

        Dim OnCashDataSheet As Boolean = False

        ' On a cash data sheet, any locked column 9 cell in the selection aborts the whole call
        ' before AdaptRibbon; errors during this check are ignored.
        If wbView.ActiveWorksheet.Cells("IV2").Text = "CASHDATA" Then
            OnCashDataSheet = True
            Try
                For h As Integer = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                    If wbView.ActiveWorksheet.Cells(h, 9).Locked Then Exit Sub
                Next
            Catch
            End Try
        End If

        If Not OnCashDataSheet Then
            Try
                wbView.RangeSelection.ClearComments()
            Catch : End Try

            OverHeadChanged()
        Else
            Dim MyRange As IRange = Nothing

            MyRange = wbView.RangeSelection

            Dim FromRow As Integer = MyRange.Row
            Dim ToRow As Integer = MyRange.Row + MyRange.RowCount - 1

            clUndo.InitUndoStack()

            wbView.ActiveWorksheet.Unprotect("")
            Try
                ' loop into the selection
                For i As Integer = FromRow To ToRow

                    ' retrieve the text in the cell of the range
                    cellText = wbView.ActiveWorksheet.Range(i, 8).Text

                    ' Only rows marked "AUTOMATIC" in column 8 lose their curve name; other rows
                    ' are left as they are.
                    If cellText = "AUTOMATIC" Then
                        wbView.ActiveWorksheet.Cells(i, 9).Value = ""
                        wbView.ActiveWorksheet.Range(i, 9).EntireRow.AutoFit()
                    End If
                Next i
            Finally
                wbView.ActiveWorksheet.Protect("")
            End Try
        End If

        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' Lets the user pick a repartition curve for the selection and stores it as column 9 text on a
    ''' cash data sheet or as a hidden comment elsewhere.
    ''' </summary>
    Public Sub RepartitionCurve()

        Dim frmRepartitionCurve As New howto_net_draw_curve.RepartitionCurves(estimate)

        Dim OnCashDataSheet As Boolean = False
        Dim NameCurve As String
        Dim InitialNameCurve As String


        If wbView.ActiveWorksheet.Cells("IV2").Text = "CASHDATA" Then
            ' The preselected curve is the active row's column 9 text, uppercased and trimmed.
            NameCurve = wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, 9).Text
            frmRepartitionCurve.MnemonicOfSelectedCurve = NameCurve.ToUpper.Trim
            OnCashDataSheet = True
        Else
            ' Off a cash data sheet, the preselection is the active cell's comment converted with
            ' ToString, or empty when it has none.
            frmRepartitionCurve.MnemonicOfSelectedCurve = If(wbView.ActiveCell.Comment Is Nothing, "", wbView.ActiveCell.Comment.ToString)
        End If

        If OnCashDataSheet Then
            Try
                For h As Integer = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                    If wbView.ActiveWorksheet.Cells(h, 9).Locked Then Exit Sub
                Next
            Catch
            End Try
        End If

        InitialNameCurve = frmRepartitionCurve.MnemonicOfSelectedCurve

        frmRepartitionCurve.ShowDialog()
        ' Curves are ensured loaded right after the dialog, before the selection is updated and
        ' the curve lists are refilled.
        estimate.EsClReadCurves.EnsureRepartitionCurvesAreLoaded(estimate)

        ' Nothing is written unless the chosen mnemonic differs from the normalized one that was
        ' preselected.
        If Not frmRepartitionCurve.MnemonicOfSelectedCurve = InitialNameCurve Then

            If Not OnCashDataSheet Then

                ' Off a cash data sheet, the cash data sheets are flagged for refresh and the old
                ' comment shapes are deleted; an empty choice therefore removes the assignment.
                estimate.MustReFreshCashDataSheets = True

                For Each rw As IRange In wbView.RangeSelection
                    If Not rw.Comment Is Nothing AndAlso Not rw.Comment.Shape Is Nothing Then
                        rw.Comment.Shape.Delete()
                    End If
                Next
            End If

            If Not frmRepartitionCurve.MnemonicOfSelectedCurve = "" Then
                If Not OnCashDataSheet Then
                    For Each rw As IRange In wbView.RangeSelection
                        rw.AddComment(frmRepartitionCurve.MnemonicOfSelectedCurve)
                        ' Zero width and height hide the comment while keeping the mnemonic in it
                        ' for later reads.
                        rw.Comment.Shape.Width = 0
                        rw.Comment.Shape.Height = 0
                    Next
                Else

                    Dim NewCurve As String = frmRepartitionCurve.MnemonicOfSelectedCurve
                    ' A leading backslash is stripped and the rest trimmed, so "\ABC" is stored as
                    ' "ABC"; the appended space keeps Left working on a short string.
                    If Left(NewCurve & " ", 1) = "\" Then NewCurve = Mid(NewCurve, 2).Trim


                    Dim MyRange As IRange = Nothing

                    MyRange = wbView.RangeSelection

                    Dim FromRow As Integer = MyRange.Row
                    Dim ToRow As Integer = MyRange.Row + MyRange.RowCount - 1

                    clUndo.InitUndoStack()

                    wbView.ActiveWorksheet.Unprotect("")
                    Try
                        ' loop into the selection
                        For i As Integer = FromRow To ToRow
                            wbView.ActiveWorksheet.Cells(i, 9).Value = NewCurve

                            ' Autofits each edited row so the new curve name shows.
                            wbView.ActiveWorksheet.Range(i, 0).EntireRow.AutoFit()
                        Next i
                    Finally
                        wbView.ActiveWorksheet.Protect("")
                    End Try
                End If
            End If

            Call OverHeadChanged()
        End If

        ' The flag is held True only while the curve lists are refilled and is reset in Finally
        ' even if a refill fails.
        BlockWriteSelectedCurve = True

        Try
            Me.FillComboBoxSelectCurve()

            Me.frmEstimate.FillSelectCurve(MyListCurve, "")

            Call Me.ResetLastNameCurve()

            AdaptRibbon()

            frmRepartitionCurve.Dispose()

        Finally
            BlockWriteSelectedCurve = False
        End Try

    End Sub

End Class
End Namespace
