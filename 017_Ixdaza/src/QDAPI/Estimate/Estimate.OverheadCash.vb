Imports System.Data
Imports System.Globalization
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "The sheet WBS of the overhead"

        ' With the option "WBS in the overhead", the overhead has a native sheet WBS listing the
        ' items of the BoQ (hex index, item number, description, quantity, cost, selling price) from
        ' row 11, so the formulas of the overhead may use them.

        ''' <summary>True when the overhead has a sheet WBS.</summary>
        Public ReadOnly Property WBSInOverhead As Boolean
            Get
                Return NativeSheetsOf(GetOverheadWorkbook(), "WBS").Count > 0
            End Get
        End Property

        ''' <summary>Adds the sheet WBS to the overhead and fills it.</summary>
        Public Sub CreateWBSSheetInOverhead()
            Dim workbook = GetOverheadWorkbook()
            If NativeSheetsOf(workbook, "WBS").Count > 0 Then Return
            Dim sheet = workbook.Worksheets.Add()
            sheet.Name = UniqueSheetName(workbook, "WBS")
            MarkNativeSheet(sheet, "WBS", "")
            sheet.Cells("A1").Value = "WBS"
            SetTexts(sheet, 5, 0, "Index", "Item", "Description", "Quantity", "Cost", "Selling price")
            LoadWBSSheet()
            SaveOverheadWorkbook()
        End Sub

        ''' <summary>Removes the sheet WBS from the overhead.</summary>
        Public Sub RemoveWBSSheetInOverhead()
            Dim workbook = GetOverheadWorkbook()
            For Each sheet In NativeSheetsOf(workbook, "WBS")
                If workbook.Worksheets.Count > 1 Then sheet.Delete()
            Next
            SaveOverheadWorkbook()
        End Sub

        ''' <summary>Writes the items of the BoQ into the sheet WBS of the overhead (when it has one).</summary>
        Public Sub LoadWBSSheet()
            Dim sheets = NativeSheetsOf(GetOverheadWorkbook(), "WBS")
            If sheets.Count = 0 Then Return
            Dim items = GetDataTable("SELECT BoQHexIndex, BoQLabel, BoQDescription, BoQInternalQuantity, BOQTotalPrice, BOQSPTotalAfterCoeffs FROM BoQ " &
                                     "WHERE ProgressStatementItBelongs = @Version AND BoQPosOnScreen >= 0 ORDER BY BoQPosOnScreen, BoQHexIndex", P("@Version", ProgressStatement))
            For Each sheet In sheets
                Dim wasProtected As Boolean = sheet.ProtectContents
                If wasProtected Then sheet.Unprotect("")
                Dim previous As Integer = ItemRowCount(sheet)
                If previous > 0 Then sheet.Cells(FirstItemRow, 0, FirstItemRow + previous + 1, 5).ClearContents()
                For Each r In Enumerable.Range(FirstItemRow, previous + 2)
                    If sheet.Cells(r, MarkerColumn).Text = TotalCoreEstimateMarker Then sheet.Cells(r, MarkerColumn).Value = Nothing
                Next
                Dim row As Integer = FirstItemRow
                For Each item As DataRow In items.Rows
                    sheet.Cells(row, 0).Value = "'" & CStr(item("BoQHexIndex"))
                    sheet.Cells(row, 1).Value = "'" & CStr(item("BoQLabel"))
                    sheet.Cells(row, 2).Value = "'" & CStr(item("BoQDescription"))
                    sheet.Cells(row, 3).Value = CDbl(item("BoQInternalQuantity"))
                    sheet.Cells(row, 4).Value = CDbl(item("BOQTotalPrice"))
                    sheet.Cells(row, 5).Value = CDbl(item("BOQSPTotalAfterCoeffs"))
                    row += 1
                Next
                sheet.Cells(row + 1, MarkerColumn).Value = TotalCoreEstimateMarker
                If wasProtected Then sheet.Protect("")
            Next
        End Sub

#End Region

#Region "Time frames and cash flow"

        Private _EsClReadCurves As clReadCurves

        ''' <summary>The repartition curves of the estimate (read when first asked).</summary>
        Public ReadOnly Property EsClReadCurves As clReadCurves
            Get
                If _EsClReadCurves Is Nothing Then _EsClReadCurves = New clReadCurves()
                Return _EsClReadCurves
            End Get
        End Property

        ''' <summary>
        ''' The time frames of the overhead (the TIMEFRAMEM and TIMEFRAMEW sheets: their set, start date,
        ''' number of periods and the rows of their kinds), and the number of their rows paid later
        ''' (NrOfRowsWithPayment). TimeFrames is Nothing when the overhead has none.
        ''' </summary>
        Public Sub GetNbRowsInTimeFrameSheets(Workbook As IWorkbook, ByRef NrOfRowsWithPayment As Integer, ByRef TimeFrames As TimeFramesKinds())
            NrOfRowsWithPayment = 0
            TimeFrames = Nothing
            If Workbook Is Nothing Then Return
            Dim sheets = NativeSheetsOf(Workbook, "TIMEFRAMEM").Concat(NativeSheetsOf(Workbook, "TIMEFRAMEW")).ToList()
            If sheets.Count = 0 Then Return
            Dim result As New List(Of TimeFramesKinds)
            For Each sheet In sheets
                Dim info = GetSetOfFieldInfo(SheetSetOfFieldsOf(sheet))
                Dim count = ItemRowCount(sheet)
                Dim hasCashFlow As Boolean = False
                Dim shift As Integer = 0
                Dim cashColumn As Integer = If(SheetKindOf(sheet) = "TIMEFRAMEM", 3, 8)
                For r As Integer = FirstItemRow To FirstItemRow + count - 1
                    If sheet.Cells(r, cashColumn).Text.Trim() <> "" AndAlso sheet.Cells(r, cashColumn).Text.Trim() <> "0" Then
                        hasCashFlow = True
                        NrOfRowsWithPayment += 1
                        shift = Math.Max(shift, CInt(CellNumber(sheet, r, cashColumn + 1)))
                    End If
                Next
                ' While TimeFramesKinds is an enum the frames cannot be described and the overhead is
                ' taken as having none.
                If GetType(TimeFramesKinds).IsEnum Then Continue For
                Dim frame As Object = Activator.CreateInstance(GetType(TimeFramesKinds))
                frame.TimeFrameID = SheetSetOfFieldsOf(sheet)
                frame.StartDate = info.StartDate
                frame.NrOfPeriods = CInt(info.Periods)
                frame.SortOfPeriod = info.MainPeriod
                frame.HasCashFlow = hasCashFlow
                frame.ShiftPaymentInDays = shift
                frame.MustListTimeResources = SheetKindOf(sheet) = "TIMEFRAMEW"
                ' The rows of the amounts per period (zero-based; written by LoadTimeFrameFields): the
                ' core estimate on the total row, then the overhead, then the optional area.
                frame.RowPositionInSourceSheet = FirstItemRow + count + 1
                frame.RowPositionInSourceSheetForOverhead = FirstItemRow + count + 2
                frame.RowPositionInSourceSheetForOptionalArea = FirstItemRow + count + 3
                frame.StartColumnForCosts = Common.GetColumnAsLetters(GetLastNonRemovableColumn(sheet) + 1)
                frame.EndColumnForCosts = Common.GetColumnAsLetters(GetLastNonRemovableColumn(sheet) + Math.Max(1, CInt(info.Periods)))
                result.Add(CType(frame, TimeFramesKinds))
            Next
            TimeFrames = If(result.Count = 0, Nothing, result.ToArray())
        End Sub

        ''' <summary>
        ''' Writes the amounts of the time frames per period into the cash data: one row per time frame
        ''' from StartRow, its periods from StartColumn (the values per period of its planner rows).
        ''' </summary>
        Public Sub FillCashFlowForTimeFrames(CashData As IWorksheet, TimeFrames As TimeFramesKinds(), StartRow As Integer, StartColumn As Integer, NbOfMonths As Integer,
                                             DateMin As Date, AddonsToDisplay As Boolean, RowOfTotals As Integer, ForOptionalArea As Boolean)
            If CashData Is Nothing OrElse TimeFrames Is Nothing Then Return
            Dim row As Integer = StartRow
            For Each frame As Object In TimeFrames
                Dim setOfFields As String = CStr(frame.TimeFrameID)
                CashData.Cells(row, 1).Value = setOfFields
                For Each value In TimeFramePeriodTotals(setOfFields, ForOptionalArea)
                    If NbOfMonths > 0 AndAlso value.Key >= NbOfMonths Then Continue For
                    CashData.Cells(row, StartColumn + value.Key).Value = value.Value
                Next
                row += 1
            Next
        End Sub

        ''' <summary>
        ''' The amounts per period (zero-based position) of the planner set SetOfFields: its planner
        ''' detail values times the quantities of the BoQ, of the optional area or of the core estimate.
        ''' </summary>
        Friend Function TimeFramePeriodTotals(SetOfFields As String, ForOptionalArea As Boolean) As SortedDictionary(Of Integer, Double)
            Dim result As New SortedDictionary(Of Integer, Double)
            For Each value As DataRow In GetDataTable("SELECT p.Position, SUM(p.Value * b.BoQInternalQuantity) AS Total FROM DataMinutesPLDetail p INNER JOIN Minutes m ON m.RowID = p.IDInMinutes " &
                                                      "INNER JOIN BoQ b ON b.BoQLinkedToParent = m.TaskIndex AND b.ProgressStatementItBelongs = m.ProgressStatementItBelongs " &
                                                      "WHERE m.ProgressStatementItBelongs = @Version AND p.SetOfFields = @Set AND b.BoQIsAMinute <> 0 AND (b.BoQIsAnOption <> 0) = @Optional GROUP BY p.Position",
                                                      P("@Version", ProgressStatement), P("@Set", SetOfFields), P("@Optional", If(ForOptionalArea, 1, 0))).Rows
                result(CInt(value("Position"))) = If(value("Total") Is DBNull.Value, 0.0, CDbl(value("Total")))
            Next
            Return result
        End Function

        ''' <summary>Makes the sheet of a time frame follow its set of fields (start date, number of periods).</summary>
        Public Sub AdaptTimeFrameSheet(SetOfFields As String, SheetName As String, Info As SetOfFieldInfo)
            Dim sheet = SheetOfSetOfFields(GetOverheadWorkbook(), SetOfFields)
            If sheet Is Nothing OrElse Info Is Nothing Then Return
            Dim wasProtected As Boolean = sheet.ProtectContents
            If wasProtected Then sheet.Unprotect("")
            Dim column As Integer = If(SheetKindOf(sheet) = "TIMEFRAMEM", 9, 4)
            sheet.Cells(0, column).Value = Info.StartDate
            sheet.Cells(1, column).Value = CDbl(Info.Periods)
            If SheetName <> "" Then ChangeOverheadSheetName(sheet, SheetName)
            If wasProtected Then sheet.Protect("")
            MustRefreshTimeFrameDetails = True
        End Sub

#End Region

    End Class

End Namespace
