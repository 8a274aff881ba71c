' Builds the column headers, header mnemonics, cell-format dialog and cell locking for the WBS
' report on the expanded worksheet. For each column from 26 on, the header code reads the mnemonic
' in row 7, an index or second mnemonic in row 8 and fallback text in row 9. It resolves that
' mnemonic through the VarColsMinutes definition map and writes a parent title plus a sub-title,
' or rewrites the mnemonic itself. FormatCells relies on GetValidRange, which clips the selection
' to the row areas recorded in clPageBreak.Rows. UnlockFreeFieldsForRow uses the row type stored
' in DetailedValues to decide which user columns of one row become editable.
Imports System.Data.SQLite
Imports MelneRia.FormatCells
Imports SpreadsheetGear
Imports QDAPI
Imports QDAPI.Common
Imports MelneRia
Namespace Quick_Devis.NET
Partial Public Class clReportsWBS : Inherits clReports : Implements IEditColumns

    Friend Overrides Sub NativeColumnTitles(Multilang As Boolean, RepaintReport As Boolean, SelectionOnly As Boolean, Optional MaxCol1 As Integer = 0, Optional ExpWorksheet As IWorksheet = Nothing)
        ' A MaxCol1 of 0 means the report's own last column, MaxCol.
        If MaxCol1 = 0 Then MaxCol1 = MaxCol
        ' The definition map is built once and then reused; AdaptMnemonicsInHeaders reads the same
        ' map without loading it.
        If VarColsMinutes Is Nothing Then VarColsMinutes = estimate.GetColumnDefinitionMap(CType(0, QDAPI.Estimate.View), True, "")
        ' Header cells are unmerged before titles are rewritten and merged again after
        ' recalculation at the end of the method.
        UnMergeHeaderTitles(MaxCol1)
        If ExpWorksheet Is Nothing Then ExpWorksheet = ExpandedWorksheet
        ' Caches the header text table of each set of fields, so a set shared by many period
        ' columns is fetched once per call.
        Dim SetNames As New Dictionary(Of String, String(,))
        For col = 26 To MaxCol1
            Dim ParentName As String = ""
            Dim ColName As String = ""
            Dim IsPlanned As Boolean = False
            ' With SelectionOnly, a column is retitled only if it lies inside the selection of
            ' ExpandedWorksheet, even when another worksheet was passed. For example, a selection
            ' starting at column 30 that is 3 columns wide covers columns 30 to 32.
            If Not SelectionOnly OrElse (col >= ExpandedWorksheet.WindowInfo.RangeSelection.Column AndAlso col < ExpandedWorksheet.WindowInfo.RangeSelection.Column + ExpandedWorksheet.WindowInfo.RangeSelection.ColumnCount) Then
                Dim variable As String = ExpWorksheet.Cells(7, col).Text
                ' The extension loses every "$" and has "_" turned into "-", so a returned "$2_1"
                ' would become "2-1". A non-empty extension reshapes the titles after the Select
                ' below.
                Dim Extension As String = estimate.GetExtension(variable).Replace("$", "").Replace("_", "-")
                variable = estimate.GetFieldMnemonic(variable)
                ' Row 8 can hold a second mnemonic, optionally ending in "#", that turns the
                ' column into an overhead column of another column.
                Dim variableWithIndex As String = estimate.GetFieldMnemonic(ExpWorksheet.Cells(8, col).Text)
                ' Fixed WBS mnemonics get translated titles directly. An empty mnemonic skips the
                ' column and leaves its header untouched.
                Select Case variable
                    Case "WBS_Item"
                        ParentName = TranslateFormula("=[BoQXLS_Item]", Multilang)
                    Case "WBS_Description"
                        ParentName = TranslateFormula("=[BoQXLS_Description]", Multilang)
                    Case "WBS_Unit"
                        ParentName = TranslateFormula("=[BoQXLS_Unit]", Multilang)
                    Case "WBS_Quantity"
                        ParentName = TranslateFormula("=[BoQXLS_Quantity]", Multilang)
                    Case "WBS_CostPerUnit"
                        ParentName = TranslateFormula("=[BoQXLS_Cost]", Multilang)
                        ColName = TranslateFormula("=[BoQXLS_PerUnit]", Multilang)
                    Case "WBS_CostTotal"
                        ParentName = TranslateFormula("=[BoQXLS_Cost]", Multilang)
                        ColName = TranslateFormula("=[BoQXLS_Total]", Multilang)
                    Case "WBS_Incidence"
                        ParentName = TranslateFormula("=[BoQXLS_Incidence]", Multilang)
                    Case "WBS_SellingPriceBeforeCoeffPerUnit"
                        ParentName = TranslateFormula("=[BoQXLS_SellingPriceBeforeCoeff]", Multilang)
                        ColName = TranslateFormula("=[BoQXLS_PerUnit]", Multilang)
                    Case "WBS_SellingPriceBeforeCoeffTotal"
                        ParentName = TranslateFormula("=[BoQXLS_SellingPriceBeforeCoeff]", Multilang)
                        ColName = TranslateFormula("=[BoQXLS_Total]", Multilang)
                    Case "_TopDownHours"
                        ParentName = TranslateFormula("=[BoQXLS_TopDown]", Multilang)
                        ColName = TranslateFormula("=[BoQXLS_TopDownHours]", Multilang)
                    Case "_TopDownCostOfLabor"
                        ParentName = TranslateFormula("=[BoQXLS_TopDown]", Multilang)
                        ColName = TranslateFormula("=[BoQXLS_TopDownCostOfLabor]", Multilang)
                    Case "_TopDownCostOfNonLabor"
                        ParentName = TranslateFormula("=[BoQXLS_TopDown]", Multilang)
                        ColName = TranslateFormula("=[BoQXLS_TopDownCostOfNonLabor]", Multilang)
                    Case "_TopDownTotalCost"
                        ParentName = TranslateFormula("=[BoQXLS_TopDown]", Multilang)
                        ColName = TranslateFormula("=[BoQXLS_TopDownTotalCost]", Multilang)
                    Case "_Owner"
                        ParentName = TranslateFormula("=[BoQXLS_Owner]", Multilang)
                    Case "_MergeId"
                        ParentName = TranslateFormula("=[BoQXLS_MergeID]", Multilang)
                    Case "_MergingDate"
                        ParentName = TranslateFormula("=[BoQXLS_MergingDate]", Multilang)
                    Case "_SourceFile"
                        ParentName = TranslateFormula("=[BoQXLS_SourceFile]", Multilang)
                    Case "_Document"
                        ParentName = TranslateFormula("=[BoQXLS_Document]", Multilang)
                    Case "_Workbook"
                        ParentName = TranslateFormula("=[BoQXLS_Workbook]", Multilang)
                    Case "_HasWBSVariables"
                        ParentName = TranslateFormula("=[BoQXLS_HasWBSVariables]", Multilang)
                    Case "_VariablesWorkbook"
                        ParentName = TranslateFormula("=[BoQXLS_VariablesWorkbook]", Multilang)
                    Case ""
                        Continue For
                    Case Else
                        Dim SpecialVariable As String = ""
                        ' Description and unit columns in another language keep the usual title
                        ' and add the language, in parentheses, on a new line.
                        Select Case frmSpecialColumn.GetSpecialColumnType(variable, SpecialVariable)
                            Case frmSpecialColumn.SpecialColumnType.DescriptionLanguage
                                ParentName = TranslateFormula("=[BoQXLS_Description] & " & Chr(34) & vbCrLf & "(" & SpecialVariable & ")" & Chr(34), Multilang)
                            Case frmSpecialColumn.SpecialColumnType.UnitLanguage
                                ParentName = TranslateFormula("=[BoQXLS_Unit] & " & Chr(34) & vbCrLf & "(" & SpecialVariable & ")" & Chr(34), Multilang)
                            Case Else
                                Dim ColDef As New ColumnDefiner
                                ' The mnemonic is looked up as is first; a name starting with "_"
                                ' is then tried with a "WBS" prefix, so "_X" is found as "WBS_X".
                                ' If neither key exists, ColumnId stays empty and no title is set.
                                If VarColsMinutes.ContainsKey(variable) Then
                                    ColDef = VarColsMinutes.Item(variable)
                                ElseIf variable.StartsWith("_") AndAlso VarColsMinutes.ContainsKey("WBS" & variable) Then
                                    ColDef = VarColsMinutes.Item("WBS" & variable)
                                End If
                                If ColDef.ColumnId <> "" Then
                                    ' The row-8 mnemonic is used only when, with any trailing "#"
                                    ' trimmed, it names a known column; otherwise the column is
                                    ' titled from its own definition.
                                    If variableWithIndex = "" OrElse Not VarColsMinutes.ContainsKey(variableWithIndex.TrimEnd("#"c)) Then
                                        ' Minutes reports and columns whose definition has
                                        ' FromWhichTable = 17 get a two-level title. Other report
                                        ' types get a single-line name.
                                        If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes OrElse ColDef.FromWhichTable = 17 Then
                                            If ColDef.FromWhichTable = 17 Then
                                                IsPlanned = True
                                                If Not SetNames.ContainsKey(ColDef.SetOfFields) Then
                                                    ' The set's text table is fetched with a
                                                    ' show-in-header value of 3. Column 0 of each row
                                                    ' supplies a name part and column 1 the sub-title.
                                                    Dim SetOfValues(,) As String = SetPlannerCols.GetTextValuesForRow(estimate.GetSetOfFieldInfo(ColDef.SetOfFields), CType(3, QDAPI.Common.EShowInHeader))
                                                    SetNames.Add(ColDef.SetOfFields, SetOfValues)
                                                End If
                                                ' A numeric row 8 selects row r of the set's table.
                                                ' If r is past the table's upper bound, both titles
                                                ' stay empty, but IsPlanned still causes the header
                                                ' to be written.
                                                If IsNumeric(ExpWorksheet.Cells(8, col).Value) Then
                                                    Dim r As Integer = CInt(ExpWorksheet.Cells(8, col).Value)
                                                    If r <= UBound(SetNames(ColDef.SetOfFields), 1) Then
                                                        ParentName = ColDef.SetOfFieldNameL(ReportSettings.ReportLanguage) & vbCrLf & ColDef.ShownFieldNameL(ReportSettings.ReportLanguage) & " " & SetNames(ColDef.SetOfFields)(r, 0)
                                                        ColName = SetNames(ColDef.SetOfFields)(r, 1)
                                                    End If
                                                End If
                                            Else
                                                If Multilang Then
                                                    ParentName = ColDef.ParentNameMultiLang
                                                    ColName = ColDef.ShownFieldNameMultilang(True)
                                                Else
                                                    ParentName = ColDef.ParentNameL(ReportSettings.ReportLanguage)
                                                    ColName = ColDef.ShownFieldNameLCur(ReportSettings.ReportLanguage, True, True)
                                                End If
                                            End If
                                        ElseIf ColDef.ColumnId = "GroupSellingTotalPrice" Then
                                            ' The grouped selling total borrows the shown name of
                                            ' LineSellingTotalPrice and appends the Grouped
                                            ' resource text.
                                            ParentName = VarColsMinutes.Item("LineSellingTotalPrice").ShownNameNoSlash(ReportSettings.ReportLanguage, False, False) & " " & My.Resources.Resources.Grouped
                                        Else
                                            If Multilang Then
                                                ' In multilingual mode the title is a formula,
                                                ' starting with "=", that the sheet evaluates in the
                                                ' report language.
                                                ParentName = "=" & ColDef.ShownNameAsMultiLangFormula("SYS_LANG_REPORT", True)
                                            Else
                                                ParentName = ColDef.ShownNameNoSlash(ReportSettings.ReportLanguage, True, True)
                                            End If
                                        End If
                                    Else
                                        If VarColsMinutes.ContainsKey(variableWithIndex.TrimEnd("#"c)) Then
                                            Dim RowDefiner As ColumnDefiner = VarColsMinutes.Item(variableWithIndex.TrimEnd("#"c))
                                            ' A trailing "#" on the row-8 mnemonic adds the
                                            ' expressed-in-currency wording after the overhead
                                            ' text.
                                            If variableWithIndex.EndsWith("#") Then
                                                If Multilang Then
                                                    ParentName = "=" & ColDef.ShownNameAsMultiLangFormula("SYS_LANG_REPORT", True) & "&" & Chr(34) & " " & Chr(34) & "&" & MelneRia.Utility.GetMultiLanguageString("Overhead_For", "SYS_LANG_REPORT", False) & "&" & Chr(34) & " " & Chr(34) & "&" & RowDefiner.ShownNameAsMultiLangFormula("SYS_LANG_REPORT", False) & "&" & Chr(34) & " " & Chr(34) & "&" & MelneRia.Utility.GetMultiLanguageString("ExpressedInCurrency", "SYS_LANG_REPORT", False)
                                                Else
                                                    ParentName = ColDef.ShownNameNoSlash(ReportSettings.ReportLanguage, True, True) & " " & My.Resources.Resources.Overhead_For & " " & RowDefiner.ShownNameNoSlash(ReportSettings.ReportLanguage, False, False) & " " & My.Resources.Resources.ExpressedInCurrency
                                                End If
                                            Else
                                                If Multilang Then
                                                    ParentName = "=" & ColDef.ShownNameAsMultiLangFormula("SYS_LANG_REPORT", True) & "&" & Chr(34) & " " & Chr(34) & "&" & MelneRia.Utility.GetMultiLanguageString("Overhead_For", "SYS_LANG_REPORT", False) & "&" & Chr(34) & " " & Chr(34) & "&" & RowDefiner.ShownNameAsMultiLangFormula("SYS_LANG_REPORT", False)
                                                Else
                                                    ParentName = ColDef.ShownNameNoSlash(ReportSettings.ReportLanguage, True, True) & " " & My.Resources.Resources.Overhead_For & " " & RowDefiner.ShownNameNoSlash(ReportSettings.ReportLanguage, False, False)
                                                End If
                                            End If
                                        End If
                                        ' Overhead columns take their sub-title unchanged from the
                                        ' text already in row 9.
                                        ColName = ExpWorksheet.Cells(9, col).Text
                                    End If
                                End If
                        End Select
                End Select
                ' For a column with an extension, the title derived above becomes the sub-title.
                ' The parent becomes the estimate label when the extension is "1", and otherwise a
                ' progress label followed by the extension and GetVersionID of it.
                If Extension <> "" Then
                    ColName = ParentName
                    If Extension = "1" Then
                        ParentName = TranslateFormula("=[BoQXLS_Estimate]", Multilang)
                    Else
                        ParentName = TranslateFormula("=[BoQXLS_Progress] & " & Chr(34) & Extension & Chr(34) & " & " & "GetVersionID(" & Extension & ")", Multilang)
                    End If
                End If
                ' Columns from table 17 are written even with empty titles. Other columns with no
                ' title keep their current header.
                If ParentName <> "" OrElse ColName <> "" OrElse IsPlanned Then
                    WriteHeaderTitles(col, ParentName, ColName, MaxCol1)
                End If
            End If
        Next
        ' Recalculation evaluates the formula titles written above, then the header cells unmerged
        ' at the start are merged again up to MaxCol1.
        wbView.ActiveWorkbookSet.Calculate() : MergeHeaderTitles(MaxCol1)
        ' A repaint saves the profile and refills the report, so the new titles take effect in the
        ' displayed report.
        If RepaintReport Then
            SaveProfile("")
            ReFill("", True, False)
        End If
    End Sub

    ''' <summary>
    ''' Writes each column's resolved ColumnId back as its mnemonic through WriteMnemonic. Columns
    ''' with an extension, or whose mnemonic is absent from VarColsMinutes, are left unchanged.
    ''' </summary>
    Friend Overrides Sub AdaptMnemonicsInHeaders()
        Dim SetNames As New Dictionary(Of String, String(,))   ' For setoffields columns
        For col = 26 To MaxCol
            Dim variable As String = ExpandedWorksheet.Cells(7, col).Text
            Dim Extension As String = estimate.GetExtension(variable).Replace("$", "").Replace("_", "-")
            If Extension = "" Then
                Dim ColDef As New ColumnDefiner
                If VarColsMinutes.ContainsKey(variable) Then
                    ColDef = VarColsMinutes.Item(variable)
                ElseIf variable.StartsWith("_") AndAlso VarColsMinutes.ContainsKey("WBS" & variable) Then
                    ColDef = VarColsMinutes.Item("WBS" & variable)
                End If
                If ColDef.ColumnId <> "" Then
                    variable = ColDef.ColumnId
                    ' For table-17 columns the mnemonic becomes period-specific. For example,
                    ' ColumnId "S_TotalCostPeriods" with SetOfFields "S" and table entry "P3" in
                    ' column 2 of row r gives "Cost_P3". A row 8 that is not numeric keeps the
                    ' plain ColumnId.
                    If ColDef.FromWhichTable = 17 Then
                        If Not SetNames.ContainsKey(ColDef.SetOfFields) Then
                            Dim SetOfValues(,) As String = SetPlannerCols.GetTextValuesForRow(estimate.GetSetOfFieldInfo(ColDef.SetOfFields), CType(3, QDAPI.Common.EShowInHeader))
                            SetNames.Add(ColDef.SetOfFields, SetOfValues)
                        End If
                        If IsNumeric(ExpandedWorksheet.Cells(8, col).Value) Then
                            Dim r As Integer = CInt(ExpandedWorksheet.Cells(8, col).Value)
                            If r <= UBound(SetNames(ColDef.SetOfFields), 1) Then
                                Dim setoffieldname As String = ColDef.ColumnId
                                If setoffieldname = ColDef.SetOfFields & "_InputPerUnitPeriods" Then
                                    variable = "Input_" & SetNames(ColDef.SetOfFields)(r, 2)
                                ElseIf setoffieldname = ColDef.SetOfFields & "_RateOrFactorPeriods" Then
                                    variable = "Rate_" & SetNames(ColDef.SetOfFields)(r, 2)
                                ElseIf setoffieldname = ColDef.SetOfFields & "_TotalTimePeriods" Then
                                    variable = "Time_" & SetNames(ColDef.SetOfFields)(r, 2)
                                ElseIf setoffieldname = ColDef.SetOfFields & "_TotalCostPeriods" Then
                                    variable = "Cost_" & SetNames(ColDef.SetOfFields)(r, 2)
                                End If
                            Else
                                ' An index past the end of the set's table writes "=NA()" as the
                                ' mnemonic.
                                variable = "=NA()"
                            End If
                        End If
                    ElseIf ExpandedWorksheet.Cells(0, col).Text = "Field" AndAlso ExpandedWorksheet.Cells(8, col).Text <> "" Then
                        Continue For
                    End If
                    WriteMnemonic(col, variable, 0)
                End If
            End If
        Next
    End Sub

    Friend Overrides Sub FormatCells(category As CategoryFlags)
        ' The static value remembers the dialog's last chosen category across calls, starting at
        ' 1; a non-zero argument replaces it.
        Static cs As CategoryFlags = CType(1, CategoryFlags)
        If category <> 0 Then cs = category
        ' Formatting applies only to the report areas from GetValidRange; no overlap with the
        ' selection means no dialog.
        Dim Range As IRange = GetValidRange(ValidRangeType.AllExceptFreeArea, Nothing)
        If Range Is Nothing Then Return
        Dim rctype As Context = GetContext(False)
        Dim fmtcl As ucFormatCellsAlignment.FormatDefinedFlags = CType(16, ucFormatCellsAlignment.FormatDefinedFlags)
        Dim cat As CategoryFlags
        ' The cell context decides which categories the dialog offers. Context 30 also moves the
        ' preselected category to 4 unless it is 2.
        Select Case rctype
            Case CType(37, Context)
                cat = CType(63, CategoryFlags)
            Case CType(32, Context), CType(33, Context), CType(34, Context), CType(35, Context)
                cat = CType(23, CategoryFlags)
            Case CType(30, Context)
                cat = CType(6, CategoryFlags)
                If cs <> CType(2, CategoryFlags) Then
                    cs = CType(4, CategoryFlags)
                End If
            Case CType(31, Context)
                cat = CType(23, CategoryFlags)
            Case Else
                ' Any other context is formattable only when Header is non-zero, and then
                ' alignment categories are not disabled.
                If Header = 0 Then Return
                cat = CType(63, CategoryFlags)
                fmtcl = CType(0, ucFormatCellsAlignment.FormatDefinedFlags)
        End Select
        Dim dlg As New FormatCellsDialog(Range, cat, cs)
        dlg.DisabledAlignmentCategory = fmtcl
        If dlg.ShowDialog = DialogResult.OK Then
            cs = dlg.SelectedCategory
            ' The sheet is unprotected only while the change is applied, and Finally protects it
            ' again even when formatting throws.
            Try
                Unprotect()
                ' Totals are reformatted and the report repaginated only when the special format
                ' call reports that it changed something.
                If commandLauncher.ExcelFormatCellsSpecial(Range, dlg.OutputFields) Then
                    FormatAllTotalRows()
                    Repaginate(False, 0)
                End If
                AdaptRibbon()
            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try
        End If
        ' The dialog is disposed whether it was confirmed or cancelled.
        dlg.Dispose()
        dlg = Nothing
    End Sub

    ''' <summary>
    ''' Starts from the given range or the current selection. When the cursor is on report rows
    ''' ("R") and the context is not 37, it clips the range to the row areas of the requested kind.
    ''' The result is always clipped to the used range.
    ''' </summary>
    Friend Overrides Function GetValidRange(Rangetype As clReports.ValidRangeType, Optional Range As IRange = Nothing) As IRange
        If Range Is Nothing Then Range = wbView.RangeSelection
        If frmEstimate Is Nothing Then Return Nothing
        Dim RowWhereIAm As String = frmEstimate.WhereAmI(False, False)
        If RowWhereIAm = "R" Then
            Dim rng As IRange = Nothing
            If GetContext(False) <> CType(37, Context) Then
                Dim Rows As clPageBreak.clRows = clPageBreak.Rows
                Select Case Rangetype
                    Case ValidRangeType.All
                        ' All runs from FirstRowInExpanded to the last used row. When
                        ' CurrentRowInexpanded is set (not -1), it stops at the row just before
                        ' it.
                        Dim EndRow As Integer = ExpandedWorksheet.UsedRange.RowCount - 1
                        If FillVarsBase.CurrentRowInexpanded <> -1 Then EndRow = FillVarsBase.CurrentRowInexpanded - 1
                        rng = ExpandedWorksheet.Range(FirstRowInExpanded, 0, EndRow, 0).EntireRow
                    ' Example: StartNormalArea 10, EndTotalHeader 50, StartOptionalArea 60 and
                    ' EndOptionalArea 0 give rows 10 to 50 plus 60 through the last used row. An
                    ' optional area with a start but no end runs to the bottom.
                    Case ValidRangeType.AllExceptFreeArea
                        If Rows.EndTotalHeader > 0 Then
                            rng = ExpandedWorksheet.Range(Rows.StartNormalArea, 0, Rows.EndTotalHeader, 0).EntireRow
                            If Rows.EndOptionalArea > 0 Then
                                rng = rng.Union(ExpandedWorksheet.Range(Rows.StartOptionalArea, 0, Rows.EndOptionalArea, 0).EntireRow)
                            ElseIf Rows.StartOptionalArea > 0 Then
                                rng = rng.Union(ExpandedWorksheet.Range(Rows.StartOptionalArea, 0, ExpandedWorksheet.UsedRange.RowCount - 1, 0).EntireRow)
                            End If
                        ElseIf Rows.StartNormalArea > 0 Then
                            rng = ExpandedWorksheet.Range(Rows.StartNormalArea, 0, ExpandedWorksheet.UsedRange.RowCount - 1, 0).EntireRow
                        Else
                            ' With no normal area recorded there is nothing valid to return.
                            Return Nothing
                        End If
                    ' Same construction as above, but the normal part ends at EndNormalArea
                    ' instead of the end of the total header.
                    Case ValidRangeType.NormalRowsAndSubTotals
                        If Rows.EndNormalArea > 0 Then
                            rng = ExpandedWorksheet.Range(Rows.StartNormalArea, 0, Rows.EndNormalArea, 0).EntireRow
                            If Rows.EndOptionalArea > 0 Then
                                rng = rng.Union(ExpandedWorksheet.Range(Rows.StartOptionalArea, 0, Rows.EndOptionalArea, 0).EntireRow)
                            ElseIf Rows.StartOptionalArea > 0 Then
                                rng = rng.Union(ExpandedWorksheet.Range(Rows.StartOptionalArea, 0, ExpandedWorksheet.UsedRange.RowCount - 1, 0).EntireRow)
                            End If
                        ElseIf Rows.StartNormalArea > 0 Then
                            rng = ExpandedWorksheet.Range(Rows.StartNormalArea, 0, ExpandedWorksheet.UsedRange.RowCount - 1, 0).EntireRow
                        Else
                            Return Nothing
                        End If
                End Select
                Rows = Nothing
                ' Only the part of the selection inside the valid rows is kept; with no overlap
                ' the result can be Nothing, which the check below and FormatCells handle.
                Range = Range.Intersect(rng)
            End If
        End If
        If Range IsNot Nothing Then Range = Range.Intersect(Range.Worksheet.UsedRange)
        Return Range
    End Function

    Private Sub UnlockFreeFieldsForRow(Row As Integer)
        Dim CurrentRowType As Rowtype = Rowtype.Header
        ' The row type is stored as a number in column 15 of DetailedValues. A row without it
        ' counts as Header, which matches no case below, so nothing is unlocked.
        If DetailedValues(Row, 15) IsNot Nothing Then CurrentRowType = CType(CInt(DetailedValues(Row, 15).Number), Rowtype)
        Dim EndOptionalArea As Integer = clPageBreak.Rows.EndNormalArea
        ' Despite its name, this holds the end of the normal area. When that end is 0, it is
        ' raised to 10000000 so every row counts as lying before it.
        If EndOptionalArea = 0 Then EndOptionalArea = 10000000
        ' Scans at most to column 1000, stopping after the first column whose row-0 marker is
        ' empty.
        For col1 = 26 To 1000
            Dim Test As Boolean = False
            Select Case CurrentRowType
                Case Rowtype.MinuteFirstRow
                    Test = True
                    ' Minute first rows are unlockable by default. Unless the report is WBS or CoC
                    ' without detailed rows, a row in the normal area, or any row when option
                    ' details are reported, is limited to columns whose formula text mentions
                    ' "Branches".
                    If Not (ReportSettings.ReportTypeIsWBSOrCoC And Not ReportSettings.MustReportDetailedrows) Then
                        If Row < EndOptionalArea OrElse ReportSettings.ReportDetailsOfOptions Then
                            If Not FillVars.UserColsWithFormula.ContainsKey(col1) OrElse Not FillVars.UserColsWithFormula.Item(col1).Contains("Branches") Then Test = False
                        End If
                    End If
                Case Rowtype.BranchOtherRow, Rowtype.MinuteOtherRow
                    ' Other branch and minute rows open only columns whose formula text mentions
                    ' "ExtraRows"; first branch rows open only those mentioning "Branches".
                    If FillVars.UserColsWithFormula.ContainsKey(col1) AndAlso FillVars.UserColsWithFormula.Item(col1).Contains("ExtraRows") Then Test = True
                Case Rowtype.BranchFirstRow, Rowtype.BranchFirstRowCollapsed
                    If FillVars.UserColsWithFormula.ContainsKey(col1) AndAlso FillVars.UserColsWithFormula.Item(col1).Contains("Branches") Then Test = True
                Case Rowtype.DetailRow, Rowtype.DetailTotalRow
                    Test = True
                Case Rowtype.TotalRow, Rowtype.GrandTotalRow
                Case Rowtype.SpacingRow
            End Select
            ' A cell is unlocked only in "User" columns whose row 8 has no "C" and whose row-7
            ' mnemonic does not start with "_".
            If Test AndAlso ExpandedWorksheet.Cells(0, col1).Text = "User" AndAlso Not ExpandedWorksheet.Cells(8, col1).Text.Contains("C") AndAlso Not ExpandedWorksheet.Cells(7, col1).Text.StartsWith("_") Then ExpandedWorksheet.Cells(Row, col1).Locked = False
            If ExpandedWorksheet.Cells(0, col1).Text = "" Then Exit For
        Next
    End Sub
End Class
End Namespace
