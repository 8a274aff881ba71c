' Handles the breakdown-options dialog for a field row, applies every pending field edit to the
' estimate, and runs the context-menu commands that insert fields or change selected rows. Field
' rows are found by scanning the NumericID column, and editedFields maps NumericID to the field
' being edited. EditBreakdownOptions rewrites the master row and rebuilds its grouped child rows
' from that map. ApplyChanges validates, writes deletions, changes and additions inside one
' estimate transaction, propagates renamed mnemonics, and rebuilds editedFields from the
' repository. btnApply then clears sheets 0 to 2 and reloads the form so the sheets show the
' stored state.
Imports Elegant.Ui
Imports QDAPI
Imports QDAPI.Common
Imports Ixdaza.CommonApi
Imports SpreadsheetGear.Windows

Partial Public Class WbsFieldManager
    Inherits Form

    ''' <summary>
    ''' Opens the breakdown dialog for one field, then resynchronises the sheet. It rewrites the
    ''' master row, rebuilds the child rows one outline level below it, re-registers those children
    ''' in editedFields, restores the selection and checks the field-count limit.
    ''' </summary>
    Private Sub EditBreakdownOptions(ByVal numericId As Integer)
        'Ensure current field values are read from the spreadsheet before accessing to dialog
        Dim currentRow As Integer = FindFieldRowInSheet(numericId, ActiveSheet)
        ' Pushes the row's cell values into the field object first, so the dialog starts from what
        ' the user typed rather than from stale field data.
        If currentRow <> -1 Then
            UpdateFieldFromRow(currentRow)
        End If

        Dim optionsDlg As WbsFieldBreakdownOptionsDlg = New WbsFieldBreakdownOptionsDlg(estimate, readOnlyMode)
        Dim originField As WbsField = editedFields(numericId)
        ' The master, by-field and discrete values are captured before the dialog, so they can be
        ' compared with what originField holds once the dialog closes.
        Dim originalMaster As String = originField.BreakdownInfo.MasterBreakdown.BreakdownMainField
        Dim originalBreakdownBy As String = originField.BreakdownInfo.MasterBreakdown.BreakdownByField
        Dim originValues As IList(Of String) = originField.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.Select(Function(fld) fld.BreakdownInfo.DiscreteValue.Value).ToList()

        optionsDlg.BreakdownInfo = originField.BreakdownInfo
        If optionsDlg.ShowDialog(Me) = DialogResult.OK Then
            ' The row is looked up again by NumericID; if it is not found, nothing is written back
            ' even though the dialog returned OK.
            currentRow = FindFieldRowInSheet(originField.NumericID, ActiveSheet)
            If currentRow <> -1 Then
                Dim newMaster = originField.BreakdownInfo.MasterBreakdown.BreakdownMainField
                Dim newBreakdownBy = originField.BreakdownInfo.MasterBreakdown.BreakdownByField
                ' Both comparisons ignore case, so changing the master from "Lot" to "LOT" does
                ' not count as a change and leaves the name, subheader and mnemonic alone.
                Dim breakdownHasChanged = (Not originalMaster.Equals(newMaster, StringComparison.OrdinalIgnoreCase)) OrElse (Not originalBreakdownBy.Equals(newBreakdownBy, StringComparison.OrdinalIgnoreCase))
                If breakdownHasChanged Then
                    'Reset name and subheader
                    fieldsRepository.SetFieldDefaultAllowedContexts(originField)
                    fieldsRepository.SetFieldDefaultNameAndSubheader(originField, editedFields.Values, True)

                    ' The mnemonic is regenerated only when the master field itself changed and
                    ' the mnemonic still has the default form, e.g. "Field_42" for NumericID 42;
                    ' custom mnemonics are kept.
                    If Not originalMaster.Equals(newMaster, StringComparison.OrdinalIgnoreCase) Then
                        'Else simply change mnemonic if not customized
                        If originField.Mnemonic = "Field_" & originField.NumericID.ToString() Then
                            Dim newMnemonic As String = fieldsRepository.Validator.GenerateUniqueMnemonic(originField, editedFields.Values)
                            ' Assigns only when the generated mnemonic differs ignoring
                            ' current-culture case, so a case-only difference leaves the existing
                            ' spelling.
                            If newMnemonic.Equals(originField.Mnemonic, StringComparison.CurrentCultureIgnoreCase) = False Then
                                originField.Mnemonic = newMnemonic
                            End If
                        End If
                    End If
                Else
                    'Check if values of the discrete field breakdown expressions have changed. If yes, 
                    'then let the subheader as it is (assume it has been edited intentionnaly) else 
                    'we update it in order to let the user see the change.
                    Dim newValues As IList(Of String) = originField.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.Select(Function(fld) fld.BreakdownInfo.DiscreteValue.Value).ToList()
                    ' The order of values is ignored, so reordering the same discrete values keeps
                    ' the subheader; adding or removing one rebuilds it from
                    ' GetDiscreteValuesAsString.
                    Dim equals As Boolean = ListsHaveSameItems(originValues, newValues)
                    If equals = False Then
                        originField.SubHeader = originField.BreakdownInfo.MasterBreakdown.GetDiscreteValuesAsString()
                    End If
                End If
                'Refill row with master field info
                FillRowForField(currentRow, originField)

                'Set discrete values mnemonics
                For Each fld In originField.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues
                    ' Only children with an empty mnemonic get a generated one; mnemonics already
                    ' set are kept.
                    If String.IsNullOrEmpty(fld.Mnemonic) Then
                        fld.Mnemonic = fieldsRepository.Validator.GenerateUniqueMnemonic(fld, editedFields.Values)
                    End If
                Next


                'Remove the breakdown rows below the master row (if any)
                Dim rowlevel As Integer = ActiveSheet.Cells(currentRow, Cols.FirstColumn).EntireRow.OutlineLevel
                ' The scan starts just below the master row. It removes rows exactly one outline
                ' level deeper and stops at the first row that is not. r is not incremented after
                ' DeleteRow, because the loop then examines whichever row is now at r; each
                ' removed row's field is also dropped from editedFields.
                Dim r As Integer = currentRow + 1
                While r <= SheetRowsCounts(ActiveSheetIndex) + 2
                    If ActiveSheet.Cells(r, Cols.FirstColumn).EntireRow.OutlineLevel <> rowlevel + 1 Then
                        Exit While
                    End If
                    Dim f As WbsField = GetFieldAtRow(r)
                    If f IsNot Nothing Then
                        editedFields.Remove(f.NumericID)
                    End If
                    DeleteRow(r)
                End While

                ' New child rows are inserted at r, where the deletion scan stopped, so they sit
                ' directly under the master. A field that is no longer a multicolumn master ends
                ' up with no children.
                If originField.IsMulticolumnBreakdownMasterField Then
                    Dim firstBreakdownRow As Integer = r
                    'Add breakdown lines (breakdown masterfield and breakdown 'byfield fields), 
                    'the master being at line currentRow. 
                    For Each breakdownField As WbsField In originField.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.OrderBy(Function(fld) fld.BreakdownInfo.DiscreteValue.Value)
                        CreateNewRow(r)
                        FillRowForField(r, breakdownField)
                        r += 1
                        ' Re-adds each child to editedFields, which the deletion loop above had
                        ' emptied of children.
                        editedFields(breakdownField.NumericID) = breakdownField
                    Next
                    Dim lastBreakdownRow As Integer = r - 1
                    ' Grouping needs at least one row. SummaryRow.Above makes the master row the
                    ' visible summary of the collapsed group.
                    If lastBreakdownRow >= firstBreakdownRow Then
                        ActiveSheet.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
                        ActiveSheet.Cells(firstBreakdownRow, Cols.FirstColumn, lastBreakdownRow, Cols.FirstColumn).EntireRow.Group()
                    End If
                End If

                ' Both are rerun after the row set changed so cell locking and drop-down lists
                ' match the rebuilt rows.
                DisableIrrelevantCells(-1, -1)
                AdaptDynamicValidationLists(-1, -1)

                'Go back to the field that was modified
                NavigateToField(numericId, ActiveSheet, Cols.BreakdownOptions)

                'Display error message if trying to create a breakdownfield that exceeds allowed fields count
                Dim check As WbsFieldValidator.ValidationResult = fieldsRepository.Validator.ValidateFieldsCount(editedFields.Values)
                ' The count check runs after the rows are already added; on failure it only shows
                ' the error and keeps the new rows.
                If check.IsValid = False Then
                    ShowValidationError(check)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear scan of rows 2 to SheetRowsCounts + 2, comparing the trimmed cell text with the ID as
    ''' text. For ID 7 a cell showing " 7 " matches; -1 means the field has no row on that sheet.
    ''' </summary>
    Private Function FindFieldRowInSheet(ByVal numericID As Integer, ByVal sheet As SpreadsheetGear.IWorksheet) As Integer
        Dim numericIDText As String = numericID.ToString()
        For r As Integer = 2 To SheetRowsCounts(sheet.Index) + 2
            If sheet.Cells(r, Cols.NumericID).Text.Trim() = numericIDText Then
                Return r
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Compares counts first, then checks that each item of list1 occurs in list2, so order is
    ''' ignored. Repeats are not counted: {"A","A","B"} and {"A","B","B"} both have 3 items and give
    ''' True.
    ''' </summary>
    Private Shared Function ListsHaveSameItems(ByVal list1 As IList(Of String), ByVal list2 As IList(Of String)) As Boolean
        If list1.Count <> list2.Count Then
            Return False
        End If
        For Each i In list1
            If list2.Contains(i) = False Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Selects the given sheet and the field's cell in the given column; a negative column selects
    ''' the whole row instead. Returns False without changing the selection when the field has no
    ''' row on that sheet.
    ''' </summary>
    Private Function NavigateToField(ByVal fieldNumericID As Integer, ByVal sheet As SpreadsheetGear.IWorksheet, ByVal column As Integer) As Boolean
        Dim row As Integer = FindFieldRowInSheet(fieldNumericID, sheet)
        If row <> -1 Then
            sheet.Select()
            If column < 0 Then
                wbView.RangeSelection = wbView.ActiveWorksheet.Cells(row, Cols.FirstColumn).EntireRow
            Else
                wbView.RangeSelection = wbView.ActiveWorksheet.Cells(row, column)
            End If
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Tries sheets 0, 1 and 2 in that order and stops at the first sheet holding the field, which
    ''' becomes the selected sheet.
    ''' </summary>
    Private Function NavigateToField(ByVal fieldNumericID As Integer, ByVal column As Integer) As Boolean
        For i As Integer = 0 To 2
            If NavigateToField(fieldNumericID, wbView.ActiveWorkbook.Worksheets(i), column) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Deletes the data rows from row 2 to SheetRowsCounts + 1 on each non-empty sheet, clears the
    ''' counts, and reruns the form's Load handler to refill everything.
    ''' </summary>
    Private Sub ReloadAllSpreadsheets()
        For index As Integer = 0 To 2
            If SheetRowsCounts(index) > 0 Then
                wbView.ActiveWorkbook.Worksheets(index).Cells(2, Cols.FirstColumn, SheetRowsCounts(index) + 1, Cols.FirstColumn).EntireRow.Delete(SpreadsheetGear.DeleteShiftDirection.Up)
            End If
        Next

        SheetRowsCounts.Clear()

        ' The active sheet index is captured before the reload so the user is returned to the same
        ' sheet afterwards.
        Dim currentSheetIndex As Integer = wbView.ActiveWorksheet.Index

        wbView.DisplayReference = Nothing
        WbsFieldManager_Load(Nothing, Nothing)

        wbView.ActiveWorkbook.Sheets(currentSheetIndex).Select()
    End Sub

    ''' <summary>
    ''' The sheets are reloaded only when ApplyChanges succeeded; on failure the user's unsaved
    ''' edits stay on screen.
    ''' </summary>
    Friend Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        If ApplyChanges() Then
            ReloadAllSpreadsheets()
        End If
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click

        Dim exportFileName As String = ""

        ' When ExcelVersion is 11 the workbook is saved as .xls in Excel8 format, otherwise as
        ' .xlsx. The temp file is then opened through Process.Start, which uses the shell's file
        ' association.
        If Elegant.Ui.MainForm.ExcelVersion = 11 Then
            exportFileName = qdvApi.GetQdvTempFileName("xls", "QDVtemp_", True)
            wbView.ActiveWorkbook.SaveAs(exportFileName, SpreadsheetGear.FileFormat.Excel8)
        Else
            exportFileName = qdvApi.GetQdvTempFileName("xlsx", "QDVtemp_", True)
            wbView.ActiveWorkbook.SaveAs(exportFileName, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        End If
        System.Diagnostics.Process.Start(exportFileName)

    End Sub

    ''' <summary>
    ''' Returns False without opening a transaction when validation fails. Otherwise deletions,
    ''' changes and additions run in that order, and a failure in any of them rolls back the whole
    ''' transaction.
    ''' </summary>
    Private Function ApplyChanges() As Boolean
        If RetrieveAndValidateFields() = False Then
            Return False
        End If

        Try
            'Since this function can be called by a submanager, we make sure all changes are wrapped in a single transaction
            'Note : Since we use embedded WbsFieldsManagers and the top field is an Estimate field, we may have an opened transaction
            'even if we are the first one to initiate a call to the parent estimate. So always wrap modifications in a new transaction.
            estimate.BeginTransaction("WbsFieldManager1", True)

            'Handle changes : add, delete, modify
            If Not HandleDeletedFields() Then
                estimate.RollbackTransaction(True)
                Return False
            End If

            If Not HandleChangedFields() Then
                estimate.RollbackTransaction(True)
                Return False
            End If

            If Not HandleAddedFields() Then
                estimate.RollbackTransaction(True)
                Return False
            End If

            'Fields structure may have been changed : update widths and positions
            Dim defaultWidth As Integer = -1
            ' defaultWidth stays -1 unless fieldToNavigateAtLoad names a field present in
            ' originalFields, in which case that field's ColumnPosition is passed to
            ' AdaptFieldsPositions.
            If fieldToNavigateAtLoad > -1 Then
                Dim newFld As WbsField = Nothing
                If originalFields.TryGetValue(fieldToNavigateAtLoad, newFld) Then
                    defaultWidth = newFld.Formatting.ColumnPosition
                End If
            End If

            fieldsRepository.AdaptFieldsPositions(defaultWidth)

            'Make a list of fields to update.
            Dim fieldsThatBreakdownExpressionChanged As New Dictionary(Of Integer, WbsField)
            ' Collects every updated field plus, for breakdown masters, each of their
            ' discrete-value children. ContainsKey prevents a child that was itself updated from
            ' being added twice.
            For Each fld In UpdatedFields.Values
                fieldsThatBreakdownExpressionChanged.Add(fld.NumericID, fld)
                If fld.Kind = WbsFieldKind.BreakdownField AndAlso fld.BreakdownInfo.MasterBreakdown IsNot Nothing Then
                    For Each discreteValField In fld.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues
                        If Not fieldsThatBreakdownExpressionChanged.ContainsKey(discreteValField.NumericID) Then
                            fieldsThatBreakdownExpressionChanged.Add(discreteValField.NumericID, discreteValField)
                        End If
                    Next
                End If
            Next

            'Update field mnemonics in all fields formula
            'Get mnemonics that changed
            Dim mnemonicsChanged As New Dictionary(Of String, String)
            ' Builds an old-to-new mnemonic map only for free, breakdown and expanded-WBS fields
            ' that already existed and whose mnemonic changed beyond letter case, e.g. "Lot" to
            ' "Zone". Two fields with the same old mnemonic would make Add throw, and the Catch
            ' below then rolls everything back.
            For Each fld In fieldsThatBreakdownExpressionChanged.Values()
                Select Case fld.Kind
                    Case WbsFieldKind.FreeField, WbsFieldKind.BreakdownField, WbsFieldKind.FromExpandedWbs
                        If originalFields.ContainsKey(fld.NumericID) Then
                            Dim oldMnemonic As String = originalFields(fld.NumericID).Mnemonic
                            If oldMnemonic.Equals(fld.Mnemonic, StringComparison.OrdinalIgnoreCase) = False Then
                                mnemonicsChanged.Add(oldMnemonic, fld.Mnemonic)
                            End If
                        End If
                End Select
            Next


            ' Applies the old-to-new mnemonic map through UpdateWithChangedMnemonics after the
            ' field changes are written, then repaints the WBS.
            fieldsRepository.UpdateWithChangedMnemonics(mnemonicsChanged, "", False)

            fieldsRepository.RepaintWbsWithChanges()


            'Update local edited fields copy
            editedFields = New Dictionary(Of Integer, WbsField)
            ' editedFields is rebuilt from the repository so later edits are compared against the
            ' stored state, not against the previous edit session.
            For Each fld In fieldsRepository.GetAllFields()
                editedFields.Add(fld.NumericID, fld)
            Next

            fieldsRepository.Reload()
            CreateValidationList()

            'Of course only commit if no parent transaction is opened.
            estimate.CommitTransaction(True, False)

            Return True

        Catch ex As Exception
            ' Any exception after BeginTransaction undoes all writes, is reported through
            ' Utility.MyError, and makes the caller skip the reload.
            estimate.RollbackTransaction(True)
            Utility.MyError(ex, True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Each insert command creates a field of one kind and selects the column the user is expected
    ''' to fill first: the name for breakdown fields, the mnemonic for free fields, and the progress
    ''' field for expanded-WBS fields.
    ''' </summary>
    Private Sub InsertBreakdownFieldToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertBreakdownFieldToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.BreakdownField)
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub InsertFreeFieldToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertFreeFieldToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.FreeField)
        NavigateToField(fld.NumericID, Cols.Mnemonic)
    End Sub

    Private Sub InsertFieldFromExpandedWBSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertFieldFromExpandedWBSToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.FromExpandedWbs)
        NavigateToField(fld.NumericID, Cols.ProgressField)
    End Sub

    Private Sub OwnerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OwnerToolStripMenuItem.Click
        ' Special fields are created from a fixed mnemonic string; every such command then selects
        ' the name column of the new row.
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_Owner")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub MergeIdToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MergeIdToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_MergeId")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub MergingDateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MergingDateToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_MergingDate")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub SourceFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SourceFileToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_SourceFile")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub TaskInGanttToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TaskInGanttToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "TaskInGantt")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub DurationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DurationToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "Gantt_Duration")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub StartDateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StartDateToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "Gantt_StartDate")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub EndDateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EndDateToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "Gantt_EndDate")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub TimeLaborToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TimeLaborToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_TopDownHours")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub CostLaborToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CostLaborToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_TopDownCostOfLabor")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub CostMaterialToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CostMaterialToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_TopDownCostOfNonLabor")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub TotalCostTopDownToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TotalCostTopDownToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_TopDownTotalCost")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub LanguagesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LanguagesToolStripMenuItem.Click

        ' The special-column dialog is placed at the sender control's location, or at the form's
        ' when the sender is not a Control. A field is created only when the dialog returns OK,
        ' using the mnemonic it returns.
        Dim c As System.Windows.Forms.Control = TryCast(sender, System.Windows.Forms.Control)
        If c Is Nothing Then
            c = Me
        End If
        Dim loc As Point = c.Location
        Dim frm As frmSpecialColumn = New frmSpecialColumn(loc, True)

        frm.Mnemonic = ""

        If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, frm.Mnemonic)
            NavigateToField(fld.NumericID, Cols.ShownName)
        End If
    End Sub

    Private Sub DocumentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DocumentToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_Document")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub WorkbookToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WorkbookToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_Workbook")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub WBSVariablesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WBSVariablesToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_HasWBSVariables")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub WBSVariablesWorkbooksToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WBSVariablesWorkbooksToolStripMenuItem.Click
        Dim fld As WbsField = CreateNewField(WbsFieldKind.SpecialField, "_VariablesWorkbook")
        NavigateToField(fld.NumericID, Cols.ShownName)
    End Sub

    Private Sub SetNativeNameToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetNativeNameToolStripMenuItem.Click
        ' Visits every row of every area, so a multi-area selection resets each selected field
        ' row.
        For Each area As SpreadsheetGear.IRange In wbView.RangeSelection.Areas
            For r As Integer = area.Row To area.Row + area.RowCount - 1
                SetNativeNameAtRow(r)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Rows without a field are skipped. Otherwise the default name and subheader are reapplied and
    ''' the row is redrawn from the field.
    ''' </summary>
    Private Sub SetNativeNameAtRow(row As Integer)
        Dim fld As WbsField = GetFieldAtRow(row)
        If fld Is Nothing Then
            Exit Sub
        End If
        fieldsRepository.SetFieldDefaultNameAndSubheader(fld, editedFields.Values, True)
        FillRowForField(row, fld)
    End Sub

    Private Sub DisplayInConverterToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DisplayInConverterToolStripMenuItem.Click
        ' Sets the show-in-converter flag in each selected field's comment to the menu item's
        ' checked state and redraws the row. An exception stops the loop silently, leaving rows
        ' already handled updated.
        Try
            For Each area As SpreadsheetGear.IRange In wbView.RangeSelection.Areas
                For r As Integer = area.Row To area.Row + area.RowCount - 1
                    Dim fld As WbsField = GetFieldAtRow(r)
                    If fld Is Nothing Then
                        Continue For
                    End If
                    fld.Comment = FieldComment.SetShowByDefaultInConverterFlag(fld.Comment, DisplayInConverterToolStripMenuItem.Checked)
                    FillRowForField(r, fld)
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MyWorkbookView_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles Me.HelpRequested
        ' Each of sheet indexes 0 to 2 calls GetHelp with the same empty arguments, and the event
        ' is marked handled whatever the index.
        Select Case ActiveSheetIndex
            Case 0
                clHelp.GetHelp(Me, "", "")
            Case 1
                clHelp.GetHelp(Me, "", "")
            Case 2
                clHelp.GetHelp(Me, "", "")
        End Select
        hlpevent.Handled = True

    End Sub

    ''' <summary>
    ''' Zero-based column indexes of the field sheets. FirstColumn carries outline levels and row
    ''' groups, and NumericID is the key FindFieldRowInSheet searches. LastVisibleColumn shares 19
    ''' with AllowEntry, and LastColumn shares 21 with SubHeaderFull.
    ''' </summary>
    Private Enum Cols As Integer
        FirstColumn = 0
        NumericID = 1
        Mnemonic = 2
        ShownName = 3
        SubHeader = 4
        Comment = 5
        FieldType = 6
        HasFormula = 7
        ReturnValueToQuantityOfEstimate = 8
        ReturnValueToQuantityOfProgress = 9
        Formula = 10
        ConditionalFormula = 11
        ShowInTotals = 12
        ProgressField = 13
        ProgressLevel = 14
        BreakdownOptions = 15
        VisibleInEstimate = 16
        VisibleInProgress = 17
        Allowed = 18
        AllowEntry = 19
        LastVisibleColumn = 19
        ShownNameFull = 20
        SubHeaderFull = 21
        LastColumn = 21
        ReservedForSystem = 22
    End Enum

End Class
