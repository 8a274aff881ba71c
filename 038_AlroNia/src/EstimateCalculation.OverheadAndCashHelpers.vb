' Helpers for the estimate's overhead workbook, partly adjusting columns in the expanded sheet and
' partly maintaining its cash-flow sheet. InitOverhead must run first: it loads the workbook and
' workbook set and records the tab names of the sheets tagged SUMMARY, CURRENCIES and PLANNER in
' cell IV2. Other methods use those names; the planner name feeds the row count and the generated
' cash formulas. On the CASHDATA sheet, GetRowMnemonics finds the tagged section rows, which
' HideEmptyRows then uses to hide all-zero detail rows. FillBoxes rebuilds the sheet's form
' controls whenever their captions no longer match the current resource strings.
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports AlroNia.My.Resources
Imports System.Math
Imports QDAPI
Imports SpreadsheetGear.Advanced.Cells
Imports AlroNia.EstimateCalculation

Partial Public Class EstimateCalculation

    ''' <summary>
    ''' Scans the expanded sheet from column 26 and stops at the first column whose row 0 is blank,
    ''' or after column 255. Every column whose row-7 code is GroupSellingTotalPrice is passed to
    ''' AdaptWBSColumnInExpanded with an empty first argument.
    ''' </summary>
    Public Sub AdaptGroupSellingPriceFields()
        Dim columnIndex As Int32 = 26
        Dim ChCode As String
        Do
            If ExpandedWorksheet.Cells(0, columnIndex).Text = "" Then Exit Do
            ChCode = ExpandedWorksheet.Cells(7, columnIndex).Text
            If ChCode = "GroupSellingTotalPrice" Then
                AdaptWBSColumnInExpanded("", columnIndex, ChCode)
            End If
            columnIndex += 1
        Loop While columnIndex <= 255
    End Sub

    ''' <summary>
    ''' Unlike AdaptGroupSellingPriceFields, this method does not stop at a blank header. It checks
    ''' every column from 26 through 255 for any of the four internal-quantity, option or by-total
    ''' codes in row 7.
    ''' </summary>
    Public Sub AdaptInternalQuantityFields()
        Dim columnIndex As Int32 = 26
        Dim ChCode As String
        Do
            ChCode = ExpandedWorksheet.Cells(7, columnIndex).Text
            If ChCode = "WBS_InternalQuantity" OrElse ChCode = "WBS_InternalQuantityOptions" OrElse
                ChCode = "WBS_IsOption" OrElse ChCode = "WBS_ByTotal" Then
                AdaptWBSColumnInExpanded("", columnIndex, ChCode)
            End If
            columnIndex += 1
        Loop While columnIndex <= 255
    End Sub


    ''' <summary>
    ''' Copies grand totals from row 2 of the condensed values into read-only global variables. Each
    ''' global is written only when its cell holds a number, so a text or empty cell leaves any
    ''' earlier value of that global in place.
    ''' </summary>
    Private Sub StoreTotalsInGlobals()
        If CondensedValues(2, 5).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
            estimate.WriteGlobalVariable("SYS_TotalCost", Estimate.EGlobalVarType.Number, CondensedValues(2, 5).Number, Estimate.EGlobalVarAccess.ReadOnly, False, True, False, False)
        End If
        If CondensedValues(2, 8).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
            estimate.WriteGlobalVariable("SYS_TotalSellingPrice", Estimate.EGlobalVarType.Number, CondensedValues(2, 8).Number, Estimate.EGlobalVarAccess.ReadOnly, False, True, False, False)
        End If
        ' The after-COF-factors total (column 16) is removed in the non-IDIQ and standard IDIQ
        ' modes. It is written only in the two newer IDIQ modes, and other modes leave it
        ' untouched.
        Select Case estimate.IdiqMode
            Case Estimate.IdiqModeKind.NotPartOfIdiq, Estimate.IdiqModeKind.IdiqStandard
                estimate.DeleteGlobalVariable("SYS_TotalSellingPriceAfterCOFFactors")
            Case Estimate.IdiqModeKind.IdiqNew2017, Estimate.IdiqModeKind.IdiqNewPostn
                If CondensedValues(2, 16).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                    estimate.WriteGlobalVariable("SYS_TotalSellingPriceAfterCOFFactors", Estimate.EGlobalVarType.Number, CondensedValues(2, 16).Number, Estimate.EGlobalVarAccess.ReadOnly, False, True, False, False)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Initialise the indices of Summary and Currency worksheets
    ''' </summary>
    ''' <remarks>GetOverheadWorkbook should have been first called.</remarks>
    Public Sub InitOverhead()
        ' Loading the workbook and tab names must come before the handler is attached. The
        ' EstimateChanged subscription is made only when ReIndex is set.
        InitOverhead1()
        If ReIndex IsNot Nothing Then
            AddHandler estimate.EstimateChanged, AddressOf EstimateChanged
        End If
    End Sub


    ''' <summary>
    ''' Workbook must be assigned before StoreTabIndices, which reads its worksheets. The workbook
    ''' set is kept for the lock checks in FillBoxes.
    ''' </summary>
    Private Sub InitOverhead1()
        Workbook = estimate.GetOverheadWorkbook
        Workbookset = Workbook.WorkbookSet
        StoreTabIndices()
    End Sub

    ''' <summary>
    ''' When 'CURRENCIES' sheet is renamed from the UI, then the calculations may loose their associations with
    ''' the 'SUMMARY' sheet. It must be restored just in case.
    ''' </summary>
    Public Sub EstimateChanged(sender As Object, e As Estimate.EstimateChangedEventArgs)
        ' Only a currency-sheet rename triggers a reload. The tab names are then read again from
        ' the IV2 markers, which do not change when a sheet is renamed.
        Dim WhatChanged As Estimate.WhatIsChanged = e.ChangedPart
        If WhatChanged = Estimate.WhatIsChanged.RenameCurrencySheet Then
            InitOverhead1()
        End If
    End Sub

    '  Determine the name of some common worksheets
    Public Sub StoreTabIndices()
        ' Each sheet's role comes from the marker text in IV2, row 1 of column 255, rather than
        ' from its tab name. If no sheet carries a marker, the earlier stored name is kept. If
        ' several sheets share a marker, the last one in the sheet order wins.
        If Workbook IsNot Nothing Then
            For Each AWorksheet As IWorksheet In Workbook.Worksheets
                Select Case AWorksheet.Cells("IV2").Text
                    Case "SUMMARY"
                        TabNameSummary = AWorksheet.Name
                    Case "CURRENCIES"
                        TabNameCurrency = AWorksheet.Name
                    Case "PLANNER"
                        TabNamePlanner = AWorksheet.Name
                End Select
            Next AWorksheet
        End If
    End Sub

    ''' <summary>
    ''' Zeroes the cash values from column 18 to a last column, starting at row 12. The last row
    ''' comes from cell (2,0) and is at least 12. The last column comes from cell (1,8), falling
    ''' back to (1,0) when that is 0, and is at least 19.
    ''' </summary>
    Private Sub ClearAllCash(ByVal CashDataSheet As IWorksheet)
        Dim FirstRowWithCash As Int32 = 0
        Dim LastRowWithCash As Int32 = CashDataSheet.Cells(2, 0).Value
        If LastRowWithCash < 12 Then LastRowWithCash = 12
        Dim LastColumnIncl1 As Int32 = 19
        LastColumnIncl1 = CashDataSheet.Cells(1, 8).Value
        If LastColumnIncl1 = 0 Then LastColumnIncl1 = CashDataSheet.Cells(1, 0).Value
        If LastColumnIncl1 <= 19 Then LastColumnIncl1 = 19
        For FirstRowWithCash = 12 To LastRowWithCash
            CashDataSheet.Cells(FirstRowWithCash, 18, FirstRowWithCash, LastColumnIncl1).Value = 0
            ' Each cleared row also clears a second row shifted down by LastRowWithCash - 8. For
            ' example, with a last row of 20, rows 12–20 are cleared together with rows 24–32.
            CashDataSheet.Cells(FirstRowWithCash + (LastRowWithCash - 8), 18, FirstRowWithCash + (LastRowWithCash - 8), LastColumnIncl1).Value = 0
        Next FirstRowWithCash
    End Sub

    ''' <summary>
    ''' Does a linear search and returns the first shape whose name matches exactly, or Nothing when
    ''' none does.
    ''' </summary>
    Public Function GetControlShapeByName(ByVal Sheet As IWorksheet, ByVal ControlName As String) As IShape
        For Each shaperesult As IShape In Sheet.Shapes
            If shaperesult.Name = ControlName Then Return shaperesult
        Next shaperesult
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs only on sheets tagged CASHDATA in IV2. For each of the two controls, an existing one is
    ''' kept when its caption matches the current resource text. Otherwise the old one is deleted
    ''' and a new one is built, carrying over the user's selection or checked state.
    ''' </summary>
    Public Sub FillBoxes()
        For Each AWorksheet As IWorksheet In Workbook.Worksheets
            Select Case AWorksheet.Cells("IV2").Text
                Case "CASHDATA"
                    Dim DummyLock As Boolean
                    DummyLock = Workbookset.HasLock
                    With AWorksheet
                        DummyLock = Workbookset.HasLock
                        ' Initialise 'AddMonthBox'
                        Dim MonthsOfControlShape As IShape = GetControlShapeByName(AWorksheet, "AddMonthBox")
                        Dim Current_Month As Int32 = -100
                        Dim OptionCheckboxLocalized As Int32
                        If Not IsNothing(MonthsOfControlShape) Then
                            Dim MonthsOfControlFormat As IControlFormat = MonthsOfControlShape.ControlFormat
                            If Not IsNothing(MonthsOfControlFormat.List(0)) Then
                                ' A first item that differs from the current resource text means
                                ' the list is in another language. The selected index is saved
                                ' before the dropdown is deleted, so the choice survives the
                                ' rebuild.
                                If Not MonthsOfControlFormat.List(0) = Overhead_MSG_AddZeroMonthsaLatestExp Then
                                    Current_Month = MonthsOfControlFormat.ListIndex
                                    MonthsOfControlShape.Delete()
                                    MonthsOfControlShape = Nothing
                                End If
                            Else
                                MonthsOfControlShape.Delete()
                                MonthsOfControlShape = Nothing
                            End If
                        End If

                        If IsNothing(MonthsOfControlShape) Then
                            With .WindowInfo
                                Dim TopRow As Double = .RowToPoints(1)
                                Dim LeftColumn As Double = .ColumnToPoints(1)
                                ' The dropdown is placed 10 points to the right of column 1 at the
                                ' top of row 1, and is 180 by 16 points.
                                MonthsOfControlShape = AWorksheet.Shapes.AddFormControl(FormControlType.DropDown, LeftColumn + 10, TopRow, 180, 16)
                            End With

                            MonthsOfControlShape.Name = "AddMonthBox"
                            With MonthsOfControlShape.ControlFormat
                                .RemoveAllItems()
                                .AddItem(Overhead_MSG_AddZeroMonthsaLatestExp, 0)
                                .AddItem(Overhead_MSG_AddOneMonthsaLatestExp, 1)
                                ' Items 0 and 1 have their own texts. Items 2 to 24 use the
                                ' formatted n-months text, giving 25 entries whose index equals
                                ' the number of months.
                                For x As Int32 = 2 To 24
                                    .AddItem(String.Format(Overhead_MSG_AddnMonthsaLatestExp, Format(x, "0")), x)
                                Next x
                                ' The saved index is restored when there is one. A brand-new
                                ' dropdown defaults to index 2, that is, two months.
                                If Current_Month <> -100 Then .ListIndex = Current_Month Else .ListIndex = 2
                            End With
                        End If

                        ' Now 'OptionCheckBox'
                        MonthsOfControlShape = GetControlShapeByName(AWorksheet, "OptionCheckBox")
                        OptionCheckboxLocalized = -100
                        If Not IsNothing(MonthsOfControlShape) Then
                            Dim MonthsOfControlFormat As ITextFrame = MonthsOfControlShape.TextFrame
                            If Not IsNothing(MonthsOfControlFormat) Then
                                ' A caption that differs from the current resource text triggers a
                                ' rebuild, and the checkbox value is saved first. A shape without
                                ' a text frame is deleted with no value saved.
                                If Not MonthsOfControlFormat.Characters.Text = Overhead_MSS_IncludeOptionalArea Then
                                    OptionCheckboxLocalized = CInt(MonthsOfControlShape.ControlFormat.Value)
                                    MonthsOfControlShape.Delete()
                                    MonthsOfControlShape = Nothing
                                End If
                            Else
                                MonthsOfControlShape.Delete()
                                MonthsOfControlShape = Nothing
                            End If
                        End If

                        If IsNothing(MonthsOfControlShape) Then
                            With .WindowInfo
                                Dim TopRow As Double = .RowToPoints(1)
                                Dim LeftColumn As Double = .ColumnToPoints(2)
                                MonthsOfControlShape = AWorksheet.Shapes.AddFormControl(FormControlType.CheckBox, LeftColumn, TopRow, 180, 16)
                            End With
                            MonthsOfControlShape.Name = "OptionCheckBox"
                            MonthsOfControlShape.TextFrame.Characters.Text = Overhead_MSS_IncludeOptionalArea
                            If OptionCheckboxLocalized <> -100 Then MonthsOfControlShape.ControlFormat.Value = OptionCheckboxLocalized
                        End If
                    End With

            End Select
        Next AWorksheet
    End Sub

    ''' <summary>
    ''' Returns 0 when the estimate has no Gantt feature. Otherwise it counts the rows of the
    ''' planner sheet, which relies on StoreTabIndices having found a PLANNER tab.
    ''' </summary>
    Public Function GetNbRowsInPlannerDataSheet() As Integer
        If estimate.GanttFeature = Estimate.EGantt.None Then Return 0

        Dim plannerSheet As IWorksheet = Workbook.Worksheets(TabNamePlanner)
        Return estimate.GetNbOfRows(plannerSheet)
    End Function

    ''' <summary>
    ''' Fills NbRowsInPlanner cash rows from StartingRow, linking them one by one to planner rows
    ''' that start at A1 row 14. Arguments are joined with ListSeparator so the formulas suit the
    ''' workbook's locale.
    ''' </summary>
    Private Sub ImplementBasicFormulas(ByVal CashData As IWorksheet, ByVal StartingRow As Int32,
                                        ByVal NbRowsInPlanner As Integer, ByVal NbRows As Integer, ByVal HasTimeFrameFields As Boolean)
        Dim TargetRow As Int32 = 14

        For rowindex As Integer = StartingRow To StartingRow + (NbRowsInPlanner - 1)
            If HasTimeFrameFields Then
                ' With time-frame fields, the label gets the planner tab name and a dash in front
                ' of the planner's column-A text.
                CashData.Cells(rowindex, 1).Formula = String.Format("=""{0}""&"" - ""&'{0}'!A{1}", TabNamePlanner, TargetRow.ToString)
            Else
                CashData.Cells(rowindex, 1).Formula = String.Format("='{0}'!A{1}", TabNamePlanner, TargetRow.ToString)
            End If
            ' A zero in planner column B is shown as blank instead of 0.
            CashData.Cells(rowindex, 2).Formula =
                String.Format("=IF('{0}'!B{2}=0{1}""""{1}'{0}'!B{2})", TabNamePlanner, ListSeparator, TargetRow.ToString)
            CashData.Cells(rowindex, 3).Formula = String.Format("='{0}'!C{1}", TabNamePlanner, TargetRow.ToString)
            ' rowindex + 1 turns the zero-based row into the A1 row number, so E adds columns C
            ' and D of the same row. E stays blank when C is blank.
            CashData.Cells(rowindex, 4).Formula = String.Format("=IF(C{1}=""""{0}""""{0}D{1}+C{1})", ListSeparator,
                                                                   rowindex + 1.ToString)
            ' Each SUMIF adds the planner cells from C to IL whose row-11 header is "Cash". Column
            ' 5 reads the planner row itself.
            CashData.Cells(rowindex, 5).Formula =
                 String.Format("=SUMIF('{0}'!$C$11:$IL$11{1}""Cash""{1}'{0}'!$C{2}:$IL{2})", TabNamePlanner, ListSeparator, TargetRow.ToString)
            ' Planner blocks are NbRowsInPlanner rows long with a gap of 3 rows between them. With
            ' 10 planner rows and target row 14, column 6 reads row 27.
            CashData.Cells(rowindex, 6).Formula =
                 String.Format("=SUMIF('{0}'!$C$11:$IL$11{1}""Cash""{1}'{0}'!$C{2}:$IL{2})", TabNamePlanner, ListSeparator,
                              TargetRow + NbRowsInPlanner + 3.ToString)
            ' Column 7 reads the third block. In the same example it reads row 14 + 13 × 2 = 40.
            CashData.Cells(rowindex, 7).Formula =
                  String.Format("=SUMIF('{0}'!$C$11:$IL$11{1}""Cash""{1}'{0}'!$C{2}:$IL{2})", TabNamePlanner, ListSeparator, TargetRow + (NbRowsInPlanner + 3) * 2.ToString)
            CashData.Cells(rowindex, 18).Value = 0
            CashData.Cells(rowindex, 19).Value = 0
            TargetRow += 1
        Next rowindex
    End Sub

    ''' <summary>
    ''' Finds the rows of the cash sheet's sections by scanning column 8 from row 11 for tag texts.
    ''' CountFound tells the caller how many tags were seen. A repeated tag counts again and
    ''' overwrites the stored row.
    ''' </summary>
    Public Shared Function GetRowMnemonics(ByRef CashData As IWorksheet, ByRef CountFound As Int32) As CashMnemonics
        Dim Categories As CashMnemonics
        CountFound = 0
        For rowindex As Int32 = 11 To CashData.UsedRange.RowCount - 1
            If Not CashData.Cells(rowindex, 8).Text = "" Then
                Select Case CashData.Cells(rowindex, 8).Text
                    Case "Header_Liabilities"
                        Categories.Header_Liabilities = rowindex
                        CountFound += 1
                    Case "Total_Liabilities"
                        Categories.Total_Liabilities = rowindex
                        CountFound += 1
                    Case "Header_Outcome"
                        Categories.Header_Outcome = rowindex
                        CountFound += 1
                    Case "Total_Outcome"
                        Categories.Total_Outcome = rowindex
                        CountFound += 1
                    Case "Header_AdditionalOutcome"
                        Categories.Header_AdditionalOutcome = rowindex
                        CountFound += 1
                    Case "Total_AdditionalOutcome"
                        Categories.Total_AdditionalOutcome = rowindex
                        CountFound += 1
                    Case "Header_AdditionalLiability"
                        Categories.Header_AdditionalLiability = rowindex
                        CountFound += 1
                    Case "Total_AdditionalLiability"
                        Categories.Total_AdditionalLiability = rowindex
                        CountFound += 1
                    Case "Header_Invoicing"
                        Categories.Header_Invoicing = rowindex
                        CountFound += 1
                    Case "Total_Invoicing"
                        Categories.Total_Invoicing = rowindex
                        CountFound += 1
                    Case "Header_Income"
                        Categories.Header_Income = rowindex
                        CountFound += 1
                    Case "Total_Income"
                        Categories.Total_Income = rowindex
                        CountFound += 1
                    Case "Cumulative_Outcome"
                        Categories.Cumulative_Outcome = rowindex
                        CountFound += 1
                    Case "Cumulative_Income"
                        Categories.Cumulative_Income = rowindex
                        CountFound += 1
                    Case "Overall_CashFlow"
                        Categories.Overall_CashFlow = rowindex
                        CountFound += 1
                    Case "Interest"
                        Categories.Interest = rowindex
                        CountFound += 1
                    Case "Financial_Charges"
                        Categories.Financial_Charges = rowindex
                        CountFound += 1
                    Case "Invoicing_Minus_Liabilities"
                        Categories.Invoicing_Minus_Liabilities = rowindex
                        CountFound += 1
                    ' Income_Minus_Liabilities ends the scan, so tags below it are never read.
                    Case "Income_Minus_Liabilities"
                        Categories.Income_Minus_Liabilities = rowindex
                        CountFound += 1
                        Exit For
                End Select
            End If
        Next rowindex
        Return Categories
    End Function

    ''' <summary>
    ''' Hides detail rows between the header and total rows of the liabilities and outcome sections
    ''' when every value from column 18 to LastColumn is zero. The RowPositions argument must hold
    ''' positions found by GetRowMnemonics.
    ''' </summary>
    Private Sub HideEmptyRows(ByRef CashData As IWorksheet, ByVal LastColumn As Int32, Optional ByVal RowPositions As CashMnemonics = Nothing)
        ' Column 17 holds a HIDEROW marker per row. The cell in row 11 of that column is cleared
        ' first.
        CashData.Range(11, 17, 11, 17).ClearContents()

        For rowindex As Int32 = RowPositions.Header_Liabilities + 1 To RowPositions.Total_Liabilities - 1
            Dim HideRow As Boolean = True
            For columnindex As Int32 = 18 To LastColumn
                If CashData.Cells(rowindex, columnindex).Value <> 0 Then
                    HideRow = False
                    Exit For
                End If
            Next columnindex
            ' Rows with a non-zero value get an empty marker, but they are not unhidden here.
            If HideRow Then
                CashData.Range(rowindex, 0, rowindex, 0).EntireRow.Hidden = True
                CashData.Cells(rowindex, 17).Value = "HIDEROW"
            Else
                CashData.Cells(rowindex, 17).Value = ""
            End If
        Next rowindex

        For rowindex As Int32 = RowPositions.Header_Outcome + 1 To RowPositions.Total_Outcome - 1
            Dim HideRow As Boolean = True
            For columnindex As Int32 = 18 To LastColumn
                If CashData.Cells(rowindex, columnindex).Value <> 0 Then
                    HideRow = False
                    Exit For
                End If
            Next columnindex
            If HideRow Then
                CashData.Range(rowindex, 0, rowindex, 0).EntireRow.Hidden = True
                CashData.Cells(rowindex, 17).Value = "HIDEROW"
            Else
                CashData.Cells(rowindex, 17).Value = ""
            End If
        Next rowindex
    End Sub

    ''' <summary>
    ''' Applies the same zero test to every row from StartingResourceRow to the end of the used
    ''' range. A start of 0 or less means there are no resource rows, and nothing changes.
    ''' </summary>
    Private Sub HideEmptyRowsInResources(ByRef CashData As IWorksheet, ByVal LastColumn As Int32, ByVal StartingResourceRow As Int32)
        If StartingResourceRow > 0 Then
            For rowindex As Int32 = StartingResourceRow To CashData.UsedRange.RowCount - 1
                Dim HideRowsHere As Boolean = True
                For columnindex As Int32 = 18 To LastColumn
                    If CashData.Cells(rowindex, columnindex).Value <> 0 Then
                        HideRowsHere = False
                        Exit For
                    End If
                Next columnindex
                If HideRowsHere Then
                    CashData.Range(rowindex, 0, rowindex, 0).EntireRow.Hidden = True
                    CashData.Cells(rowindex, 17).Value = "HIDEROW"
                Else
                    ' Unlike HideEmptyRows, rows that have values are shown again explicitly, so
                    ' rows hidden on an earlier run become visible once they have values.
                    CashData.Range(rowindex, 0, rowindex, 0).EntireRow.Hidden = False
                    CashData.Cells(rowindex, 17).Value = ""
                End If
            Next rowindex
        End If
    End Sub


End Class
