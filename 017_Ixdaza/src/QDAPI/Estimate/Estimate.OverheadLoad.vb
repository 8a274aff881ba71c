Imports System.Data
Imports System.Globalization
Imports SpreadsheetGear

Namespace QDAPI

    Partial Public Class Estimate

#Region "The overhead and the calculation: kinds read from the sheets, totals written into them"

        ''' <summary>
        ''' Reads the kinds of the MATERIAL and WORKFORCE sheets and the currencies of the sheet
        ''' CURRENCIES into the tables Material, Workforce and Currency (what the calculation uses).
        ''' The formulas of the sheets are calculated first.
        ''' </summary>
        Friend Sub LoadKindsFromOverhead(workbook As IWorkbook)
            If workbook Is Nothing Then Return
            EnsureKindColumns()
            workbook.WorkbookSet.CalculateFull()
            Dim owned = BeginOwnTransaction()
            Try
                ' The currency of the estimate (CURRENCIES!F3) and the rates.
                Dim currencySheet = NativeSheetsOf(workbook, "CURRENCIES").LastOrDefault()
                If currencySheet IsNot Nothing Then
                    Dim master As String = currencySheet.Cells(2, 5).Text.Trim()
                    If master <> "" AndAlso master <> GetInformationText("CurrencyOfEstimate") Then SetInformation("CurrencyOfEstimate", 0, master, False, True)
                    ExecSql("DELETE FROM Currency")
                    For r As Integer = FirstItemRow To FirstItemRow + ItemRowCount(currencySheet) - 1
                        Dim id As String = currencySheet.Cells(r, 0).Text.Trim()
                        If id = "" Then Continue For
                        Dim rate As Double = CellNumber(currencySheet, r, 2)
                        ExecSql("INSERT OR REPLACE INTO Currency (CurrencyID, CurrencyRate) VALUES (@ID, @Rate)", P("@ID", id), P("@Rate", If(rate = 0, 1, rate)))
                    Next
                End If
                EnsureBaseCurrencies()
                Dim rates = LoadCurrencyRates()
                ' The overhead of the SUMMARY (row 17) is charged onto the kinds, so the WBS totals reach its
                ' row 19: the costs by C19 / C15, the selling prices by F19 / F15.
                Dim summary = NativeSheetsOf(workbook, "SUMMARY").FirstOrDefault()
                Dim costCharge As Double = If(summary Is Nothing OrElse CellNumber(summary, 14, 2) = 0, 1, CellNumber(summary, 18, 2) / CellNumber(summary, 14, 2))
                Dim sellingCharge As Double = If(summary Is Nothing OrElse CellNumber(summary, 14, 5) = 0, 1, CellNumber(summary, 18, 5) / CellNumber(summary, 14, 5))
                ExecSql("DELETE FROM Material")
                For Each sheet In NativeSheetsOf(workbook, "MATERIAL")
                    Dim setOfFields = SheetSetOfFieldsOf(sheet)
                    For r As Integer = FirstItemRow To FirstItemRow + ItemRowCount(sheet) - 1
                        Dim kind As String = sheet.Cells(r, 0).Text.Trim()
                        ' The first item row is the kind of the rows without kind.
                        If kind = "" AndAlso r <> FirstItemRow Then Continue For
                        Dim costFactor As Double = (1 - CellNumber(sheet, r, 3)) * (1 - CellNumber(sheet, r, 5))
                        Dim sellingFactor As Double = 1 + CellNumber(sheet, r, 8)
                        Dim netCost As Double = CellNumber(sheet, r, 6)
                        If netCost <> 0 Then sellingFactor = CellNumber(sheet, r, 10) / netCost
                        ExecSql("INSERT INTO Material (SetOfFields, MaterialKindID, FullNameMT, CostFactorMT, SellingFactorMT) VALUES (@Set, @Kind, @Name, @Cost, @Selling)",
                                P("@Set", setOfFields), P("@Kind", kind), P("@Name", sheet.Cells(r, 1).Text), P("@Cost", costFactor * costCharge), P("@Selling", sellingFactor * sellingCharge / costCharge))
                    Next
                Next
                ExecSql("DELETE FROM Workforce")
                For Each sheet In NativeSheetsOf(workbook, "WORKFORCE")
                    Dim setOfFields = SheetSetOfFieldsOf(sheet)
                    For r As Integer = FirstItemRow To FirstItemRow + ItemRowCount(sheet) - 1
                        Dim kind As String = sheet.Cells(r, 0).Text.Trim()
                        ' The first item row is the kind of the rows without kind.
                        If kind = "" AndAlso r <> FirstItemRow Then Continue For
                        Dim currency As String = sheet.Cells(r, 5).Text.Trim()
                        Dim rate As Double = CellNumber(sheet, r, 4)
                        Dim currencyRate As Double = 1
                        If Not rates.TryGetValue(currency, currencyRate) Then currencyRate = 1
                        Dim hours As Double = CellNumber(sheet, r, 3)
                        Dim efficiency As Double = CellNumber(sheet, r, 9)
                        Dim sellingFactor As Double = 1 + CellNumber(sheet, r, 15)
                        Dim netCost As Double = CellNumber(sheet, r, 13)
                        If netCost <> 0 Then sellingFactor = CellNumber(sheet, r, 18) / netCost
                        ExecSql("INSERT INTO Workforce (SetOfFields, TimeKindID, FullNameWF, TimeUnit, TimePerBasicUnit, CurrencyWF, RateWF, EfficiencyWF, SellingFactorWF) " &
                                "VALUES (@Set, @Kind, @Name, @Unit, @Hours, @Currency, @Rate, @Efficiency, @Selling)",
                                P("@Set", setOfFields), P("@Kind", kind), P("@Name", sheet.Cells(r, 1).Text), P("@Unit", sheet.Cells(r, 2).Text),
                                P("@Hours", If(hours = 0, 1, hours)), P("@Currency", currency), P("@Rate", rate * currencyRate * costCharge),
                                P("@Efficiency", If(efficiency = 0, 1, efficiency)), P("@Selling", sellingFactor * sellingCharge / costCharge))
                        ' The rate of its currency, for the formulas of the sheet.
                        If CellNumber(sheet, r, CurrencyRateHelperColumn) <> currencyRate Then
                            Dim wasProtected As Boolean = sheet.ProtectContents
                            If wasProtected Then sheet.Unprotect("")
                            sheet.Cells(r, CurrencyRateHelperColumn).Value = currencyRate
                            If wasProtected Then sheet.Protect("")
                        End If
                    Next
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
        End Sub

        ''' <summary>The selling factors of the kinds now in the tables (to tell whether the overhead changed them).</summary>
        Private Function SellingFactorsSignature() As String
            EnsureKindColumns()
            Dim parts As New List(Of String)
            For Each row As DataRow In GetDataTable("SELECT SetOfFields, MaterialKindID, CostFactorMT, SellingFactorMT FROM Material ORDER BY SetOfFields, MaterialKindID").Rows
                parts.Add(String.Join("|", row.ItemArray.Select(Function(o) Convert.ToString(o, CultureInfo.InvariantCulture))))
            Next
            For Each row As DataRow In GetDataTable("SELECT SetOfFields, TimeKindID, RateWF, EfficiencyWF, SellingFactorWF FROM Workforce ORDER BY SetOfFields, TimeKindID").Rows
                parts.Add(String.Join("|", row.ItemArray.Select(Function(o) Convert.ToString(o, CultureInfo.InvariantCulture))))
            Next
            Return String.Join(";", parts)
        End Function

        ''' <summary>
        ''' Checks an overhead workbook and, when it is right, makes it the overhead of the estimate:
        ''' it is written into the estimate and its kinds and currencies are read. Returns 0 when
        ''' stored, 1 when stored with warnings, 2 when refused (ErrorData tells where).
        ''' </summary>
        Public Function OverheadVerifyAndStore(Workbook As IWorkbook, Optional ByRef ErrorData As OverheadErrorData = Nothing, Optional SkipConsistencyCheck As Boolean = False,
                                               Optional KeepSize As Boolean = False) As Integer
            If Workbook Is Nothing Then Return 2
            Dim result As Integer = 0
            If Not SkipConsistencyCheck Then
                For Each sheet As IWorksheet In Workbook.Worksheets
                    Dim kind = SheetKindOf(sheet)
                    If kind <> "MATERIAL" AndAlso kind <> "WORKFORCE" AndAlso kind <> "CURRENCIES" Then Continue For
                    Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    For r As Integer = FirstItemRow To FirstItemRow + ItemRowCount(sheet) - 1
                        Dim id As String = sheet.Cells(r, 0).Text.Trim()
                        If id = "" Then Continue For
                        ' Each kind (currency) once; rates and factors numbers.
                        Dim wrongColumn As Integer = -1
                        If Not seen.Add(id) Then wrongColumn = 0
                        If kind = "WORKFORCE" AndAlso wrongColumn < 0 Then
                            For Each c In {3, 4, 9}
                                If sheet.Cells(r, c).Text <> "" AndAlso Not IsNumericText(sheet.Cells(r, c).Text) AndAlso Not TypeOf sheet.Cells(r, c).Value Is Double Then wrongColumn = c
                            Next
                        End If
                        If wrongColumn >= 0 Then
                            If ErrorData IsNot Nothing Then
                                ErrorData.ErrNumber = If(wrongColumn = 0, OverheadErrorNumber.DuplicateItem, OverheadErrorNumber.ErrorNonNumeric)
                                ErrorData.sheet = sheet.Name
                                ErrorData.row = r
                                ErrorData.col = wrongColumn
                            End If
                            Return 2
                        End If
                    Next
                Next
            End If
            For Each sheet In NativeSheetsOf(Workbook, "MATERIAL").Concat(NativeSheetsOf(Workbook, "WORKFORCE")).Concat(NativeSheetsOf(Workbook, "CURRENCIES"))
                ApplyNativeSheetFormulas(sheet)
            Next
            _OverheadWorkbooks(ProgressStatement) = Workbook
            Dim before = SellingFactorsSignature()
            LoadKindsFromOverhead(Workbook)
            If SellingFactorsSignature() <> before Then SetMightNeedRecalc()
            SaveOverheadWorkbook()
            MustReloadOverheadCosts = True
            Return result
        End Function

        ''' <summary>True when the overhead holds errors (a formula of a native sheet gives an error).</summary>
        Public Function OverheadHasErrors() As Boolean
            Dim workbook = GetOverheadWorkbook()
            For Each sheet As IWorksheet In workbook.Worksheets
                If SheetKindOf(sheet) = "" Then Continue For
                Dim count = ItemRowCount(sheet)
                For r As Integer = FirstItemRow To FirstItemRow + count + 1
                    For c As Integer = 0 To 20
                        If sheet.Cells(r, c).Text.StartsWith("#") AndAlso sheet.Cells(r, c).HasFormula Then Return True
                    Next
                Next
            Next
            Return False
        End Function

        ''' <summary>Checks the names of the overhead referring to areas (a name whose range no longer exists is removed).</summary>
        Public Sub OverheadVerifyReferencedAreas(Optional Silent As Boolean = False)
            Dim workbook = GetOverheadWorkbook()
            For i As Integer = workbook.Names.Count - 1 To 0 Step -1
                Dim name = workbook.Names(i)
                If name.RefersTo IsNot Nothing AndAlso name.RefersTo.Contains("#REF!") Then name.Delete()
            Next
        End Sub

        ''' <summary>Checks the sheet SUMMARY (its mode of calculation O3 is a number from 1 to 4).</summary>
        Public Sub OverheadVerifySummary(Sheet As IWorksheet)
            If Sheet Is Nothing Then Return
            Dim mode = CellNumber(Sheet, 2, 14)
            If mode < 1 OrElse mode > 4 Then Sheet.Cells(2, 14).Value = 3
        End Sub

        ''' <summary>
        ''' Writes the totals of the estimate into the overhead sheets (the public costs of the
        ''' materials, the times of the workforces, the amounts per currency, the summary), calculates
        ''' the sheets and reads back the factors; with Selling, when the selling factors changed,
        ''' CalculateBoQ tells that the BoQ must be calculated again.
        ''' </summary>
        Public Sub OverheadLoad(Selling As Boolean, Optional Forced As Boolean = False, Optional WaitBar As Object = Nothing)
            Dim workbook = GetOverheadWorkbook()
            If Not Selling Then
                WriteTotalsIntoOverhead(workbook)
                MustReloadOverheadCosts = False
            Else
                workbook.WorkbookSet.CalculateFull()
                Dim before = SellingFactorsSignature()
                LoadKindsFromOverhead(workbook)
                CalculateBoQ = SellingFactorsSignature() <> before
                If CalculateBoQ Then
                    ' Every row takes the new factors.
                    ExecSql("UPDATE Minutes SET SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
                End If
                MustReloadOverheadSelling = False
            End If
            MustReFreshCashDataSheets = True
            StoreOverheadWorkbookSilently()
        End Sub

        ''' <summary>The totals of the kinds of a set in the estimate (quantity of the items included, options left out).</summary>
        Private Function KindTotals(table As String, kindColumn As String, amount As String, setOfFields As String) As Dictionary(Of String, Double)
            Dim result As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In GetDataTable("SELECT d." & kindColumn & " AS Kind, SUM(" & amount & " * m.Quantity * b.BoQInternalQuantity) AS Total FROM " & table & " d " &
                                                    "INNER JOIN Minutes m ON m.RowID = d.IDInMinutes INNER JOIN BoQ b ON b.BoQLinkedToParent = m.TaskIndex AND b.ProgressStatementItBelongs = m.ProgressStatementItBelongs " &
                                                    "WHERE m.ProgressStatementItBelongs = @Version AND m.LineNumber > 0 AND b.BoQIsAMinute <> 0 AND b.BoQIsAnOption = 0 AND d.SetOfFields = @Set GROUP BY d." & kindColumn,
                                                    P("@Version", ProgressStatement), P("@Set", setOfFields)).Rows
                result(CStr(row("Kind"))) = If(row("Total") Is DBNull.Value, 0, CDbl(row("Total")))
            Next
            Return result
        End Function

        Private Sub WriteTotalsIntoOverhead(workbook As IWorkbook)
            Dim rates = LoadCurrencyRates()
            For Each sheet In NativeSheetsOf(workbook, "MATERIAL")
                Dim totals = KindTotals("DataMinutesMT", "MaterialKindID", "d.CostPerUnitMT * d.CoefficientMT * COALESCE((SELECT c.CurrencyRate FROM Currency c WHERE c.CurrencyID = d.CurrencyMT), 1)",
                                        SheetSetOfFieldsOf(sheet))
                WriteKindColumn(sheet, 2, totals)
            Next
            For Each sheet In NativeSheetsOf(workbook, "WORKFORCE")
                Dim totals = KindTotals("DataMinutesWF", "TimeKindID", "d.TimePerUnit * d.CoefficientWF", SheetSetOfFieldsOf(sheet))
                WriteKindColumn(sheet, 7, totals)
            Next
            For Each sheet In NativeSheetsOf(workbook, "CURRENCIES")
                ' The amounts of the material in each currency.
                Dim totals As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
                For Each row As DataRow In GetDataTable("SELECT d.CurrencyMT AS Currency, SUM(d.CostPerUnitMT * d.CoefficientMT * m.Quantity * b.BoQInternalQuantity) AS Total FROM DataMinutesMT d " &
                                                        "INNER JOIN Minutes m ON m.RowID = d.IDInMinutes INNER JOIN BoQ b ON b.BoQLinkedToParent = m.TaskIndex AND b.ProgressStatementItBelongs = m.ProgressStatementItBelongs " &
                                                        "WHERE m.ProgressStatementItBelongs = @Version AND m.LineNumber > 0 AND b.BoQIsAMinute <> 0 AND b.BoQIsAnOption = 0 GROUP BY d.CurrencyMT",
                                                        P("@Version", ProgressStatement)).Rows
                    totals(CStr(row("Currency"))) = If(row("Total") Is DBNull.Value, 0, CDbl(row("Total")))
                Next
                WriteKindColumn(sheet, 4, totals)
            Next
            workbook.WorkbookSet.CalculateFull()
            ' The summary: costs and selling prices of the materials and workforces.
            For Each summary In NativeSheetsOf(workbook, "SUMMARY")
                Dim materialCost As Double = 0, materialSelling As Double = 0, workforceCost As Double = 0, workforceSelling As Double = 0
                For Each sheet In NativeSheetsOf(workbook, "MATERIAL")
                    Dim totalRow = FirstItemRow + ItemRowCount(sheet) + 1
                    materialCost += CellNumber(sheet, totalRow, 6)
                    materialSelling += CellNumber(sheet, totalRow, 10)
                Next
                For Each sheet In NativeSheetsOf(workbook, "WORKFORCE")
                    Dim totalRow = FirstItemRow + ItemRowCount(sheet) + 1
                    workforceCost += CellNumber(sheet, totalRow, 13)
                    workforceSelling += CellNumber(sheet, totalRow, 18)
                Next
                Dim wasProtected As Boolean = summary.ProtectContents
                If wasProtected Then summary.Unprotect("")
                summary.Cells("C12").Value = materialCost
                summary.Cells("C13").Value = workforceCost
                summary.Cells("F12").Value = materialSelling
                summary.Cells("F13").Value = workforceSelling
                SetSummaryTotalFormulas(summary)
                If wasProtected Then summary.Protect("")
            Next
            workbook.WorkbookSet.CalculateFull()
        End Sub

        ''' <summary>Writes a total per item (by the item of column A) into a column of a native sheet; items without total get 0.</summary>
        Private Shared Sub WriteKindColumn(sheet As IWorksheet, column As Integer, totals As Dictionary(Of String, Double))
            Dim wasProtected As Boolean = sheet.ProtectContents
            If wasProtected Then sheet.Unprotect("")
            For r As Integer = FirstItemRow To FirstItemRow + ItemRowCount(sheet) - 1
                Dim kind As String = sheet.Cells(r, 0).Text.Trim()
                Dim total As Double = 0
                ' A parent of nested kinds sums its children (ImplementFormulasForNestedOutlines).
                If sheet.Cells(r, column).HasFormula Then Continue For
                ' The first item row without kind is the kind of the rows without kind (LoadKindsFromOverhead).
                If kind <> "" OrElse r = FirstItemRow Then totals.TryGetValue(kind, total)
                sheet.Cells(r, column).Value = total
            Next
            If wasProtected Then sheet.Protect("")
        End Sub

        ''' <summary>Reads the overhead of the estimate again (after it was replaced in the file) and its kinds.</summary>
        Public Sub OpenAndReadOverheadSheets(Optional ReadKinds As Boolean = True, Optional Version As Integer = -1)
            _OverheadWorkbooks.Remove(If(Version < 0, ProgressStatement, Version))
            Dim workbook = GetOverheadWorkbook(Version)
            If ReadKinds Then LoadKindsFromOverhead(workbook)
        End Sub

        ''' <summary>Writes the totals of the estimate into one sheet of the overhead (costs, or with Selling the factors are read back).</summary>
        Public Sub LoadOverheadSheet(Sheet As IWorksheet, Selling As Boolean, Optional Gantt As Object = Nothing)
            If Sheet Is Nothing Then Return
            If Selling Then
                LoadKindsFromOverhead(Sheet.Workbook)
            Else
                WriteTotalsIntoOverhead(Sheet.Workbook)
            End If
        End Sub

        ''' <summary>Writes the totals of the time frames (planner sets) into a TIMEFRAMEM/TIMEFRAMEW sheet: the cost of each kind (column C).</summary>
        Public Sub LoadTimeFrameFields(Sheet As IWorksheet, Optional AlsoDetails As Boolean = True)
            If Sheet Is Nothing Then Return
            Dim totals As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In GetDataTable("SELECT d.PlannerKindID AS Kind, SUM(d.TotalCostPL * b.BoQInternalQuantity) AS Total FROM DataMinutesPL d INNER JOIN Minutes m ON m.RowID = d.IDInMinutes " &
                                                    "INNER JOIN BoQ b ON b.BoQLinkedToParent = m.TaskIndex AND b.ProgressStatementItBelongs = m.ProgressStatementItBelongs " &
                                                    "WHERE m.ProgressStatementItBelongs = @Version AND d.SetOfFields = @Set AND b.BoQIsAnOption = 0 GROUP BY d.PlannerKindID",
                                                    P("@Version", ProgressStatement), P("@Set", SheetSetOfFieldsOf(Sheet))).Rows
                totals(CStr(row("Kind"))) = If(row("Total") Is DBNull.Value, 0, CDbl(row("Total")))
            Next
            WriteKindColumn(Sheet, 2, totals)
            If AlsoDetails Then WriteTimeFramePeriods(Sheet)
        End Sub

        ''' <summary>
        ''' Writes the amounts per period of a time frame sheet after its items: the core estimate on
        ''' the total row, the overhead on the next one (left to the user's formulas), the optional
        ''' area on the one after (the rows GetNbRowsInTimeFrameSheets gives to the cash flow).
        ''' </summary>
        Private Sub WriteTimeFramePeriods(Sheet As IWorksheet)
            Dim info = GetSetOfFieldInfo(SheetSetOfFieldsOf(Sheet))
            Dim periods As Integer = If(info Is Nothing, 0, CInt(info.Periods))
            If periods <= 0 Then Return
            Dim wasProtected As Boolean = Sheet.ProtectContents
            If wasProtected Then Sheet.Unprotect("")
            Dim totalRow As Integer = FirstItemRow + ItemRowCount(Sheet) + 1
            Dim firstColumn As Integer = GetLastNonRemovableColumn(Sheet) + 1
            Dim core = TimeFramePeriodTotals(SheetSetOfFieldsOf(Sheet), False)
            Dim optional_ = TimeFramePeriodTotals(SheetSetOfFieldsOf(Sheet), True)
            For position As Integer = 0 To periods - 1
                Dim value As Double = 0
                Sheet.Cells(totalRow, firstColumn + position).Value = If(core.TryGetValue(position, value), value, 0.0)
                If Sheet.Cells(totalRow + 1, firstColumn + position).Formula = "" Then Sheet.Cells(totalRow + 1, firstColumn + position).Value = 0.0
                Sheet.Cells(totalRow + 2, firstColumn + position).Value = If(optional_.TryGetValue(position, value), value, 0.0)
            Next
            If wasProtected Then Sheet.Protect("")
        End Sub

#End Region

    End Class

End Namespace
