' Supports the column-editing actions of the WBS report sheet: inserting special columns, deciding
' whether a deletion may go ahead, formatting total rows, editing column properties, and choosing
' context menus. The first rows of ExpandedWorksheet act as per-column metadata that these methods
' write and read back. Row 0 holds the column kind ("Expanded", "User" or "Condensed"), row 7 the
' column ID, row 8 flags such as "C", and row 9 a price-type tag. The row type of each data row is
' read from column 15 of DetailedValues. Sheet protection is lifted around the rebuilds in
' ColumnProperties and restored afterwards, and FillColumnTables is rerun after the metadata
' changes.
Imports SpreadsheetGear
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements IEditColumns

    ''' <summary>
    ''' Unlocks, row by row, the cells of one column that a user may type into, based on each row's
    ''' type and on what the column's formula entry allows. Its caller has already locked the whole
    ''' column.
    ''' </summary>
    Private Sub UnlockFreeFieldsForColumn(ByVal Col As Integer)
        Dim LastRowFilled As Integer
        ' When CurrentRowInexpanded is not -1, the row before it is the last filled row. Otherwise
        ' the last row of the used range is taken.
        If FillVarsBase.CurrentRowInexpanded <> -1 Then LastRowFilled = FillVarsBase.CurrentRowInexpanded - 1 Else LastRowFilled = ExpandedWorksheet.UsedRange.RowCount - 1
        Dim StartOptionalArea As Integer = clPageBreak.Rows.StartOptionalArea
        ' Zero means there is no optional area, so the huge value makes every row count as lying
        ' before it.
        If StartOptionalArea = 0 Then StartOptionalArea = 10000000
        For RowInexpanded = HeaderRow1 To LastRowFilled
            ' A row with no type in DetailedValues stays Header, which matches no Case below, so
            ' its cell stays locked.
            Dim currentRowType As Rowtype = Rowtype.Header
            If DetailedValues(RowInexpanded, 15) IsNot Nothing Then currentRowType = CInt(DetailedValues(RowInexpanded, 15).Number)
            Select Case currentRowType
                Case Rowtype.TotalRow, Rowtype.GrandTotalRow, Rowtype.SpacingRow   'we should not lock on these rows.
                Case Rowtype.MinuteOtherRow, Rowtype.BranchOtherRow
                    ' Extra rows are unlocked only if the column's formula entry names
                    ' "ExtraRows".
                    If FillVars.UserColsWithFormula.ContainsKey(Col) AndAlso FillVars.UserColsWithFormula(Col).Contains("ExtraRows") Then
                        ExpandedWorksheet.Cells(RowInexpanded, Col).Locked = False
                    End If
                ' Branch first rows, both expanded and collapsed, are unlocked only for columns
                ' whose formula entry names "Branches".
                Case Rowtype.BranchFirstRow
                    If FillVars.UserColsWithFormula.ContainsKey(Col) AndAlso FillVars.UserColsWithFormula(Col).Contains("Branches") Then
                        ExpandedWorksheet.Cells(RowInexpanded, Col).Locked = False

                    End If
                ' Minute rows skip non-Branches columns only when the report is not an aggregated
                ' WBS/CoC report and the row lies before the optional area (or option details are
                ' reported). For an aggregated WBS/CoC report, or an option row without details,
                ' the minute cell is unlocked for any column.
                Case Rowtype.MinuteFirstRow
                    'If minute Is aggregated, let Then only appear if all 
                    'items are minute values (so not added especially
                    'for options). In the case of options, user can not add values in
                    'minute columns in options
                    If Not (ReportSettings.ReportTypeIsWBSOrCoC And Not ReportSettings.MustReportDetailedrows) AndAlso (RowInexpanded < StartOptionalArea OrElse ReportSettings.ReportDetailsOfOptions) Then
                        ' Only show value in the minute row for the 'Branches' formula columns.
                        If Not (FillVars.UserColsWithFormula.ContainsKey(Col) AndAlso FillVars.UserColsWithFormula(Col).Contains("Branches")) Then
                            Continue For
                        End If
                    End If
                    ExpandedWorksheet.Cells(RowInexpanded, Col).Locked = False
                ' Detail rows and detail total rows are always editable, whatever the column's
                ' formula entry says.
                Case Rowtype.DetailRow, Rowtype.DetailTotalRow
                    ExpandedWorksheet.Cells(RowInexpanded, Col).Locked = False
                Case Rowtype.BranchFirstRowCollapsed
                    If FillVars.UserColsWithFormula.ContainsKey(Col) AndAlso FillVars.UserColsWithFormula(Col).Contains("Branches") Then
                        ExpandedWorksheet.Cells(RowInexpanded, Col).Locked = False
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Only acts when the inserted range lies on ExpandedWorksheet; an insertion on any other sheet
    ''' changes nothing here.
    ''' </summary>
    Friend Overrides Sub InsertColumnsSpecial(ByVal InsertedRange As SpreadsheetGear.IRange, ByVal ColumnID As String)
        'This sub adds the minimal formatting to prevent XL from giving errors. 
        'On return to the Window of the Project-Explorer, the whole formatting is reapplied to the drawing-window
        If InsertedRange.Worksheet Is ExpandedWorksheet Then
            ' Everything is locked first, so that for free columns UnlockFreeFieldsForColumn only
            ' has to open the editable cells.
            InsertedRange.EntireColumn.Locked = True
            Dim FieldMnemo As String = estimate.GetFieldMnemonic(ColumnID)

            ' A field with an extension marks the new columns "Expanded" in row 0; every other
            ' field marks them "User".
            If estimate.GetExtension(ColumnID) <> "" Then
                ExpandedWorksheet.Cells(0,
                                                             InsertedRange.Column,
                                                             0,
                                                             InsertedRange.Column + InsertedRange.ColumnCount - 1).Value = "Expanded"
            Else
                ExpandedWorksheet.Cells(0,
                                                             InsertedRange.Column,
                                                             0,
                                                             InsertedRange.Column + InsertedRange.ColumnCount - 1).Value = "User"
            End If
            ' The column tables are refreshed here and again at the end, after the header rows and
            ' formats have been written.
            FillColumnTables()
            For Col = InsertedRange.Column To InsertedRange.Column + InsertedRange.ColumnCount - 1
                ' A non-empty ID goes into row 7, where DeleteColumnsAllowed and ColumnProperties
                ' read it back. An empty ID means a free column, which gets its editable cells
                ' unlocked.
                If ColumnID <> "" Then
                    ExpandedWorksheet.Cells(7, Col).Value = ColumnID
                Else
                    UnlockFreeFieldsForColumn(Col)
                    ExpandedWorksheet.Cells(7, Col).Value = ""
                End If
                'Empty cells in the row with table-names to fool excel that no table is set.
                ExpandedWorksheet.Cells(2, Col).Value = ""
                ExpandedWorksheet.Cells(3, Col).Value = "Nothing"
                ExpandedWorksheet.Cells(4, Col).Value = ""

                ' Listed system IDs get the "BMT" tag in row 9. The Gantt IDs also get "C" in row
                ' 8, which is what lets ColumnProperties open the breakdown dialog for them.
                Select Case ColumnID
                    Case "_Owner", "_MergeId", "_MergingDate", "_SourceFile", "_Document", "_Workbook", "_HasWBSVariables", "_VariablesWorkbook"
                        ExpandedWorksheet.Cells(9, Col).Value = "BMT"
                    Case "_TopDownHours", "_TopDownCostOfLabor", "_TopDownCostOfNonLabor", "_TopDownTotalCost"
                        ExpandedWorksheet.Cells(9, Col).Value = "BMT"
                    Case "TaskInGantt", "Gantt_Duration", "Gantt_StartDate", "Gantt_EndDate"
                        ExpandedWorksheet.Cells(9, Col).Value = "BMT"
                        ExpandedWorksheet.Cells(8, Col).Value = "C"
                End Select
            Next
            'align dates to the right
            If ColumnID = "_MergingDate" Then
                ExpandedWorksheet.Cells(
                    0,
                    InsertedRange.Column, 0, InsertedRange.Column + InsertedRange.ColumnCount - 1).EntireColumn.ColumnWidth = 18
                ExpandedWorksheet.Cells(
                    0,
                    InsertedRange.Column, 0, InsertedRange.Column + InsertedRange.ColumnCount - 1).EntireColumn.NumberFormat = "dd/MM/yyyy hh:mm:ss"
                ExpandedWorksheet.Cells(
                    0,
                    InsertedRange.Column, 0, InsertedRange.Column + InsertedRange.ColumnCount - 1).EntireColumn.HorizontalAlignment = SpreadsheetGear.HAlign.Right
            Else
                ' Only the first inserted column's width is checked, but the width of 10 is then
                ' applied to all inserted columns.
                If ExpandedWorksheet.Cells(0, InsertedRange.Column).ColumnWidth < 10 Then ExpandedWorksheet.Cells(
                    0,
                    InsertedRange.Column, 0, InsertedRange.Column + InsertedRange.ColumnCount - 1).EntireColumn.ColumnWidth = 10
                ExpandedWorksheet.Cells(
                    0,
                    InsertedRange.Column, 0, InsertedRange.Column + InsertedRange.ColumnCount - 1).EntireColumn.NumberFormat = "General"
                ExpandedWorksheet.Cells(
                    0,
                    InsertedRange.Column, 0, InsertedRange.Column + InsertedRange.ColumnCount - 1).EntireColumn.HorizontalAlignment = SpreadsheetGear.HAlign.General
            End If

            ' Runs after the General alignment above, so these four IDs end up right-aligned.
            If ColumnID = "_Document" OrElse ColumnID = "_Workbook" OrElse ColumnID = "_HasWBSVariables" OrElse ColumnID = "_VariablesWorkbook" Then
                ExpandedWorksheet.Cells(
                    0,
                    InsertedRange.Column, 0, InsertedRange.Column + InsertedRange.ColumnCount - 1).EntireColumn.HorizontalAlignment = SpreadsheetGear.HAlign.Right
            End If
            ' "Description".ToUpper gives an uppercase prefix, and StartsWith is case-sensitive
            ' here, so only IDs written in uppercase match.
            If ColumnID.StartsWith("Description".ToUpper & "_") Then
                ' Formatting is taken from VarColsMinutes by field mnemonic when present.
                ' Otherwise the formats of the existing description column are copied, if one
                ' exists (ColumnDesc >= 0).
                If VarColsMinutes.ContainsKey(FieldMnemo) Then 'Note: Description fields in the flipped worksheet do not exist.
                    FormatColumn(ExpandedWorksheet, InsertedRange.Column, VarColsMinutes(FieldMnemo))
                ElseIf ColumnDesc >= 0 Then
                    Try
                        ' The formats are pasted onto the column of the current selection. Any
                        ' copy failure is swallowed.
                        ExpandedWorksheet.Cells(0, ColumnDesc).EntireColumn.Copy(
                            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column).EntireColumn, PasteType.Formats, PasteOperation.None, False, False)
                    Catch ex As Exception
                        'nothing
                    End Try
                End If
            ElseIf ColumnID.StartsWith("Unit".ToUpper & "_") Then
                ' Same fallback as for descriptions, using the existing unit column when
                ' ColumnUnit >= 0.
                If VarColsMinutes.ContainsKey(FieldMnemo) Then 'Note: Excel fields in the flipped worksheet do not exist.
                    FormatColumn(ExpandedWorksheet, InsertedRange.Column, VarColsMinutes(FieldMnemo))
                ElseIf ColumnUnit >= 0 Then
                    Try
                        ExpandedWorksheet.Cells(0, ColumnUnit).EntireColumn.Copy(
                            ExpandedWorksheet.Cells(0, wbView.RangeSelection.Column).EntireColumn, PasteType.Formats, PasteOperation.None, False, False)
                    Catch ex As Exception
                        'nothing
                    End Try
                End If
            Else
                ' Gantt columns are looked up in VarColsMinutes by the column ID itself rather
                ' than by the mnemonic.
                Select Case ColumnID
                    Case "TaskInGantt", "Gantt_Duration", "Gantt_StartDate", "Gantt_EndDate"
                        If VarColsMinutes.ContainsKey(ColumnID) Then FormatColumn(ExpandedWorksheet, InsertedRange.Column, VarColsMinutes(ColumnID))
                End Select
            End If
            ' The ribbon is adapted before the final table refresh.
            AdaptRibbon()
            FillColumnTables()
        End If
    End Sub
    ''' <summary>
    ''' Checks every area and every column of the selection. Any column whose row 7 holds
    ''' "WBS_Quantity" blocks the deletion, so that column can never be removed.
    ''' </summary>
    Friend Overrides Function DeleteColumnsAllowed() As Boolean
        Dim InsertedRange As IRange
        For Each InsertedRange In wbView.RangeSelection
            For Col = InsertedRange.Column To InsertedRange.Column + InsertedRange.ColumnCount - 1
                ' Reads the active worksheet rather than ExpandedWorksheet.
                If wbView.ActiveWorksheet.Cells(7, Col).Text = "WBS_Quantity" Then
                    Return False
                End If
            Next
        Next
        Return True
    End Function
    ''' <summary>
    ''' Applies total-row formatting by row type across the filled rows, after a full recalculation
    ''' of the workbook set.
    ''' </summary>
    Friend Overrides Sub FormatAllTotalRows()
        wbView.ActiveWorkbookSet.Calculate()

        Dim LastRowFilled As Integer
        ' Same last-row rule as in UnlockFreeFieldsForColumn.
        If FillVarsBase.CurrentRowInexpanded <> -1 Then LastRowFilled = FillVarsBase.CurrentRowInexpanded - 1 Else LastRowFilled = ExpandedWorksheet.UsedRange.RowCount - 1

        For RowInexpanded = HeaderRow1 To LastRowFilled
            ' Rows without a type entry in DetailedValues are left unformatted.
            If DetailedValues(RowInexpanded, 15) IsNot Nothing Then

                Select Case CInt(DetailedValues(RowInexpanded, 15).Number)
                    Case Rowtype.DetailTotalRow, Rowtype.BranchTotalRow
                        FormatRow(RowInexpanded, 12, Nothing, True, False, False)
                    Case Rowtype.BranchTotalFirstRowCollapsed
                        FormatRow(RowInexpanded, 12, Nothing, True, False, False)
                        ' Italic on and bold off are set after FormatRow, so they override
                        ' whatever FormatRow applied to the row.
                        ExpandedWorksheet.Cells(RowInexpanded, 0).EntireRow.Font.Italic = True
                        ExpandedWorksheet.Cells(RowInexpanded, 0).EntireRow.Font.Bold = False
                    ' Differs from the branch case only in the last FormatRow argument.
                    Case Rowtype.BranchMinuteTotalFirstRowCollapsed
                        FormatRow(RowInexpanded, 12, Nothing, True, False, True)
                        ExpandedWorksheet.Cells(RowInexpanded, 0).EntireRow.Font.Italic = True
                        ExpandedWorksheet.Cells(RowInexpanded, 0).EntireRow.Font.Bold = False
                    ' Unlike the other collapsed totals, this row keeps the font FormatRow gives
                    ' it.
                    Case Rowtype.MinuteTotalFirstRowCollapsed
                        FormatRow(RowInexpanded, 13, Nothing, True, False, False)
                    Case Rowtype.GroupTotalFirstRowCollapsed
                        FormatRow(RowInexpanded, 13, Nothing, True, False, False)
                        ExpandedWorksheet.Cells(RowInexpanded, 0).EntireRow.Font.Italic = True
                        ExpandedWorksheet.Cells(RowInexpanded, 0).EntireRow.Font.Bold = False
                    Case Rowtype.AddonGroupTotalFirstRowCollapsed
                        FormatRow(RowInexpanded, 13, Nothing, True, False, False)
                        ExpandedWorksheet.Cells(RowInexpanded, 0).EntireRow.Font.Italic = True
                        ExpandedWorksheet.Cells(RowInexpanded, 0).EntireRow.Font.Bold = False
                    Case Rowtype.FooterMinuteTotalRowCollapsed
                        FormatRow(RowInexpanded, 13, Nothing, True, False, True)
                    Case Rowtype.BranchFirstRow
                        FormatRow(RowInexpanded, 14, Nothing, True, False, False)

                End Select
            End If
        Next
        ' The total header block is formatted only when it starts after row 0 and spans at least
        ' two rows; with start 5 and end 5 nothing is done.
        If clPageBreak.Rows.StartTotalHeader > 0 AndAlso clPageBreak.Rows.EndTotalHeader > clPageBreak.Rows.StartTotalHeader Then
            For r = clPageBreak.Rows.StartTotalHeader To clPageBreak.Rows.EndTotalHeader
                FormatRow(r, 14, Nothing, True, False, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Opens the properties dialog that matches the context of the selected column and, when the
    ''' dialog changes something in an estimate, rebuilds the columns.
    ''' </summary>
    Friend Overrides Sub ColumnProperties()
        Dim ReferenceColumn As Integer
        Dim Selection As IRange
        Dim InEstimate As Boolean
        ' In the ReportProfile workbook the selection is mapped 26 columns to the right on
        ' ExpandedWorksheet. For example, selecting column 2 uses column 28. Dialog results are
        ' then not applied.
        If wbView.ActiveWorkbook.Name = "ReportProfile" Then
            ReferenceColumn = wbView.RangeSelection.Column + 26
            Selection = ExpandedWorksheet.Cells(0, ReferenceColumn, 0, ReferenceColumn + wbView.RangeSelection.ColumnCount - 1)
            InEstimate = False
        Else
            ReferenceColumn = wbView.RangeSelection.Column
            Selection = wbView.RangeSelection
            InEstimate = True
        End If
        Dim NotConsistent As Boolean = False
        Dim ColContext As QDAPI.Common.Context
        ' Adjacent columns are compared pairwise on their row 7 ID and row 8 flags. Equal
        ' neighbours make all selected columns equal, and any mismatch aborts with a warning.
        If Selection.ColumnCount > 1 Then
            For Col = Selection.Column + 1 To Selection.Column + Selection.ColumnCount - 1
                If ExpandedWorksheet.Cells(7, Col).Text <> ExpandedWorksheet.Cells(7, Col - 1).Text Then
                    NotConsistent = True
                End If
                If ExpandedWorksheet.Cells(8, Col).Text <> ExpandedWorksheet.Cells(8, Col - 1).Text Then
                    NotConsistent = True
                End If
            Next
        End If
        If NotConsistent Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.NotConsistentColumns, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            Return
        End If
        ColContext = GetContextOfCol(ExpandedWorksheet, ReferenceColumn, False)
        ' AndAlso binds tighter than OrElse. A Breakdown column therefore always qualifies, while
        ' a user column qualifies only when its row 8 contains "C".
        If ColContext = QDAPI.Common.Context.Breakdown OrElse ColContext = QDAPI.Common.Context.UserColumn AndAlso ExpandedWorksheet.Cells(8, ReferenceColumn).Text.Contains("C") Then
            Try
                wbView.BeginUpdate()
                Dim DetailedRows As Boolean = ReportSettings.MustReportDetailedrows
                Dim OriginalSelection As IRange = wbView.RangeSelection
                Dim frm As New frmEnterMultipleField(estimate, Selection, False, DetailedRows, DetailedRows, False, True, False, Not InEstimate, True, AllowedFieldsInWBS)
                ' The dialog state is captured before it is shown, so that afterwards only real
                ' changes trigger a rebuild.
                Dim OldBreakdownField As String = frm.BreakdownField
                Dim OldField As String = frm.Field
                Dim OldFieldItems As List(Of String) = frm.fieldItems
                Dim OldMultipleCols As Boolean = frm.MultipleCols
                Dim OldShownFieldName As String = frm.ShownFieldName
                Dim OldUseUnitFieldInstead As Boolean = frm.UseUnitFieldInstead
                Dim OldTakeWBSQuantityIntoAccount As Boolean = frm.TakeWBSQuantityIntoAccount
                Dim OldCumulateInCoCReports As Boolean = frm.CumulateInCoCReports
                Dim OldFlags As String = frm.Flags
                Dim DialogAnswer As DialogResult = frm.ShowDialog()
                If InEstimate AndAlso DialogAnswer = DialogResult.OK Then
                    Dim Changed As Boolean = False
                    Dim TitlesChanged As Boolean = False
                    ' Changes to the breakdown field, the field or the item count also alter the
                    ' column titles. The remaining properties only force a rebuild.
                    If OldBreakdownField <> frm.BreakdownField Then
                        Changed = True
                        TitlesChanged = True
                    End If
                    If OldField <> frm.Field Then
                        Changed = True
                        TitlesChanged = True
                    End If
                    If OldFieldItems.Count <> frm.fieldItems.Count Then
                        Changed = True
                        TitlesChanged = True
                    End If
                    If OldMultipleCols <> frm.MultipleCols Then
                        Changed = True
                    End If
                    If OldShownFieldName <> frm.ShownFieldName Then
                        Changed = True
                    End If
                    If OldUseUnitFieldInstead <> frm.UseUnitFieldInstead Then
                        Changed = True
                    End If
                    If OldTakeWBSQuantityIntoAccount <> frm.TakeWBSQuantityIntoAccount Then
                        Changed = True
                    End If
                    If OldCumulateInCoCReports <> frm.CumulateInCoCReports Then
                        Changed = True
                    End If
                    If OldFlags <> frm.Flags Then
                        Changed = True
                    End If
                    ' The item-by-item comparison runs only when nothing else differs. In that
                    ' case the counts are equal, so frm.fieldItems(Index) stays in range.
                    If Not Changed Then
                        For Index = 0 To OldFieldItems.Count - 1
                            If OldFieldItems(Index) <> frm.fieldItems(Index) Then
                                Changed = True
                                TitlesChanged = True
                            End If
                        Next
                    End If
                    If Changed Then
                        ' The columns are rebuilt from the dialog values before the sheet is
                        ' unprotected and the column tables are refreshed.
                        InsertColumnswithbreakdown1(frm.BreakdownField, frm.Field, frm.fieldItems, frm.MultipleCols, frm.ShownFieldName, frm.UseUnitFieldInstead, frm.TakeWBSQuantityIntoAccount, frm.CumulateInCoCReports, -1, True, 0, frm.Flags)
                        Unprotect()
                        FillColumnTables()
                        ' The selection is set to one column per field item from the original
                        ' start column. For example, start column 5 with 3 items selects columns 5
                        ' to 7.
                        If frm.fieldItems.Count > 0 Then
                            wbView.RangeSelection = ExpandedWorksheet.Cells(0, OriginalSelection.Column, 0, OriginalSelection.Column + frm.fieldItems.Count - 1).EntireColumn
                        Else
                            wbView.RangeSelection = ExpandedWorksheet.Cells(0, OriginalSelection.Column).EntireColumn
                        End If
                        If TitlesChanged Then
                            NativeColumnTitles(False, False, True, 0, Nothing)
                        End If
                        Protect()
                        ' The data is reloaded after protection is restored: minute user columns
                        ' when detailed rows are reported, otherwise a profile save and refill.
                        If ReportSettings.MustReportDetailedrows Then
                            FillUserColsInMinutes()
                        Else
                            LoadUserColsInBoQ(True)
                        End If
                    End If
                End If
                frm.Dispose()
            Catch ex As Exception
                MdlCommonQDV.MyError(ex, True)
            Finally
                ' EndUpdate sits in Finally so that it always pairs with BeginUpdate, even when an
                ' error is reported.
                wbView.EndUpdate()
            End Try
            Return
        End If
        ' Any other user column opens the user-columns dialog on the first selected cell, with the
        ' sheet unprotected while it is open.
        If ColContext = QDAPI.Common.Context.UserColumn Then
            Dim TableName As String = ExpandedWorksheet.Cells(2, ReferenceColumn).Text
            Dim FieldName As String = ExpandedWorksheet.Cells(3, ReferenceColumn).Text
            Dim TypeOfPrices As String = ExpandedWorksheet.Cells(9, ReferenceColumn).Text
            Unprotect()
            Dim frmUserColumns As New frmBoQUserColumns(Me.frmEstimate, Selection.Cells(0, 0), False, True, Not InEstimate)
            Dim UserColumnsAnswer As DialogResult = frmUserColumns.ShowDialog()
            frmUserColumns.Dispose()
            If UserColumnsAnswer = DialogResult.OK Then
                ' Outside an estimate an OK answer changes nothing here.
                If InEstimate Then
                    SaveProfile("")
                    ReFill("", True, False)
                End If
            End If
            Protect()
            Return
        End If
        ' Columns that come from the expanded WBS only show a message naming their row 7 ID.
        If ColContext = QDAPI.Common.Context.ExpandedDescription OrElse ColContext = QDAPI.Common.Context.ExpandedField OrElse ColContext = QDAPI.Common.Context.ExpandedUnit Then
            MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.ThisColumnReferstoExpandedWBS, ExpandedWorksheet.Cells(7, ReferenceColumn).Text), MsgBoxStyle.Information, My.Resources.Resources.General_Information, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Attaches a context menu that depends on what kind of range is selected.
    ''' </summary>
    Private Sub AdaptContextMenus()
        'attach custom context menu to specific types of ranges
        If Me.frmEstimate IsNot Nothing Then
            Select Case RangeType()
                Case clReports.TypeOfRange.Columns
                    wbView.ContextMenuStrip = Me.frmEstimate.ContextMenuBoqHeaders
                    ' The item for inserting from the expanded WBS is shown only when the main
                    ' form version is 30 or higher.
                    Me.frmEstimate.InsertColumnFromExpandedWBSToolStripMenuItem.Visible = If(estimate.MyAPI.Mainform.Version >= 30, True, False)
                    frmEstimate.InsertSpecialColumnToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.PropertiesToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.InsertColumnsToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.InsertFreeColumnsToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.InsertColumnFromExpandedWBSToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.RemoveColumnsToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.ColumnWidthToolStripMenuItem1.Enabled = frmEstimate.EditEnabled
                    frmEstimate.FormatCellsToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.FormatCells.Enabled
                    frmEstimate.MoveColumnsLeftToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.MoveColumnsRightToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.HideColumnsToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.UnhideColumnsToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.NativeColumnTitlesToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.ToolStripSeparator63.Visible = False
                    frmEstimate.ImportAllColumnValuesFromColumnToolStripMenuItem.Visible = False
                    frmEstimate.NativeColumnTitlesmultilanguageToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1.Visible = False
                    frmEstimate.RemoveValuesAtBranchesToolStripMenuItem.Visible = False
                    frmEstimate.ToolStripSeparator99.Visible = False
                    frmEstimate.TruePlanningToolStripMenuItem.Visible = False

                ' A header-sheet range leaves the current context menu in place.
                Case clReports.TypeOfRange.HeaderSheet
                Case clReports.TypeOfRange.Sheet
                    wbView.ContextMenuStrip = Nothing
                Case clReports.TypeOfRange.MultipleCells, clReports.TypeOfRange.CellInBoQ
                    MyContextMenuMain.AttachContextMenu()
                Case clReports.TypeOfRange.CellInSpacingRow
                    MyContextMenuMain.AttachContextMenu()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Saves the profile under an empty name, then refills the report. The SellingToo argument is
    ''' not read.
    ''' </summary>
    Friend Sub LoadUserColsInBoQ(ByVal SellingToo As Boolean)
        SaveProfile("")
        ReFill("", True, False)
    End Sub
    ''' <summary>
    ''' Tells whether a single-area selection includes a condensed column of the requested category.
    ''' </summary>
    Private Function SelectionContainsColumns(ByVal typeofColumns As TypeOfCols) As Boolean
        ' A multi-area selection always returns False.
        If wbView.RangeSelection.AreaCount = 1 Then
            For Col = wbView.RangeSelection.Column To wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1
                If ExpandedWorksheet.Cells(0, Col).Text = "Condensed" Then
                    ' Only condensed columns with an entry in CondensedRefs count. The first match
                    ' returns True; for example, a reference of 7 matches all three categories.
                    If CondensedRefs.ContainsKey(Col) Then
                        Select Case typeofColumns
                            Case TypeOfCols.SellingPriceColumns
                                Select Case CondensedRefs.Item(Col)
                                    Case 7, 8, 15, 16, 18, 19
                                        Return True
                                End Select
                            Case TypeOfCols.SystemColoredBackground
                                Select Case CondensedRefs.Item(Col)
                                    Case 4 To 8
                                        Return True
                                End Select
                            Case TypeOfCols.SystemColoredForeground
                                Select Case CondensedRefs.Item(Col)
                                    Case 6 To 8
                                        Return True
                                End Select
                        End Select

                    End If
                End If
            Next
        End If
        Return False
    End Function


End Class
End Namespace
