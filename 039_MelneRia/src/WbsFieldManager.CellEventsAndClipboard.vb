' Edits one WbsField per grid row, starting at row 2, and keeps the grid and the fields in step.
' Each row is matched to its field by the numeric ID in column 1, which is looked up in
' editedFields. RangeChanged pushes edited cells into the field through UpdateFieldFromRow, then
' re-locks cells for disabled properties and refreshes the validation lists for that row. Paste,
' delete and the two editor dialogs finish with the same per-row refresh. Columns 20 and 21 hold
' the multilanguage strings behind the visible texts in columns 3 and 4, and they are copied or
' cleared together with them.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Advanced.Cells
Imports QDAPI
Imports Ixdaza.CommonApi

Partial Public Class WbsFieldManager
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' With both defaults (-1), works on the active sheet and every data row from 2 to
    ''' SheetRowsCounts+1. For example, a count of 3 covers rows 2, 3 and 4. Passing a row limits
    ''' the pass to that one row and also refills its drop-downs.
    ''' </summary>
    Private Sub DisableIrrelevantCells(Optional Sheetidx As Integer = -1, Optional rowInSheet As Integer = -1)
        If Sheetidx = -1 Then
            Sheetidx = ActiveSheetIndex
        End If
        Dim swb As IWorksheet = wbView.ActiveWorkbook.Worksheets(Sheetidx)
        Dim firstRow As Integer
        Dim lastRow As Integer
        ' An empty sheet exits here, before any row is touched and before any drop-down is filled.
        If SheetRowsCounts(Sheetidx) = 0 Then Exit Sub
        If rowInSheet = -1 Then
            firstRow = 2
            lastRow = SheetRowsCounts(Sheetidx) + 1
        Else
            firstRow = rowInSheet
            lastRow = rowInSheet
            FillValidationDropDowns(Sheetidx, rowInSheet)
        End If
        For Row As Integer = firstRow To lastRow
            ' Resets the row to the colour of cell (0,0) and unlocks it, so locks left by an
            ' earlier state are cleared before the selective locking below.
            ActiveSheet.Cells(Row, 0).EntireRow.Interior.Color = ActiveSheet.Cells(0, 0).Interior.Color
            ActiveSheet.Cells(Row, 0).EntireRow.Locked = False
            ' Columns 10, 11 and 15 are locked before the field lookup, so they stay locked even
            ' on rows with no matching field.
            swb.Cells(Row, 10).Locked = True
            swb.Cells(Row, 11).Locked = True
            swb.Cells(Row, 15).Locked = True
            ' A row whose ID is not in editedFields keeps the unlocked state set above, apart from
            ' those three columns.
            Dim field As QDAPI.WbsField = GetFieldAtRow(Row)
            If field Is Nothing Then
                Continue For
            End If
            ' Column 1 holds the numeric ID that GetFieldAtRow reads, so it is always locked for a
            ' known field.
            LockCell(Row, 1)
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.ImportFormatted) Then
                LockCell(Row, 2)
            End If
            ' Columns 3 and 4 each stand for a pair of properties and are locked when either one
            ' of the pair is disabled.
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.SubtotalOn) OrElse field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.SubtotalOff) Then
                LockCell(Row, 3)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.ShowOnDataRow) OrElse field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.HideOnDataRow) Then
                LockCell(Row, 4)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.LinkToCalculationSheet) Then
                LockCell(Row, 5)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.LinkToOrderListing) Then
                LockCell(Row, 6)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.SubtotalOnCommon) Then
                LockCell(Row, 7)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.SubtotalOffCommon) Then
                LockCell(Row, 8)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.ImportToFinalBill) Then
                LockCell(Row, 9)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.SubtotalOnCalculationSheet) Then
                LockCell(Row, 10)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.AllowOnlyNumericValues) Then
                LockCell(Row, 11)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.ShowOnDisplaySheet) Then
                LockCell(Row, 12)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.LockFieldInSubsheets) Then
                LockCell(Row, 13)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.LockFieldInMulticolumnBreakdown) Then
                LockCell(Row, 14)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.InputMask) Then
                LockCell(Row, 16)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.UseForProgressCalculation) Then
                LockCell(Row, 17)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.ShowInSubsheets) Then
                LockCell(Row, 18)
            End If
            If field.IsPropertyDisabled(QDAPI.WbsField.WbsFieldProperty.ShowInReports) Then
                LockCell(Row, 19)
            End If
        Next
        ' Column letters B:C are indices 1 and 2, the ID and the name shown in the formula editor
        ' fallback.
        swb.Range("B:C").EntireColumn.AutoFit()

    End Sub

    ''' <summary>
    ''' Clears cells only when the selection starts at row 2 or lower and has one defined colour
    ''' that is not HideColor. Every selected column must be in the list below, or nothing is
    ''' cleared. For example, columns 3 to 5 pass, but 3 to 6 stops at column 6.
    ''' </summary>
    Private Sub wbView_MyDelete(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles wbView.MyDelete
        If Not (wbView.RangeSelection.Row >= 2 And wbView.RangeSelection.Interior.ColorDefined And Not wbView.RangeSelection.Interior.Color.ToArgb = HideColor.ToArgb) Then Exit Sub

        For c As Integer = wbView.RangeSelection.Column To (wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1)
            Select Case c
                Case 2
                Case 3
                Case 4
                Case 5
                Case 10
                Case 11
                Case 13
                Case 14
                Case Else
                    Exit Sub
            End Select
        Next

        ' The whole selection is cleared in one assignment, only after every column has passed the
        ' check.
        wbView.RangeSelection.Value = ""

        ' Clearing column 3 or 4 also clears column 20 or 21 over the same rows, so no stored
        ' translation is left behind.
        For c As Integer = wbView.RangeSelection.Column To (wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1)
            Select Case c
                Case 3
                    wbView.ActiveWorksheet.Cells(wbView.RangeSelection.Row, 20, wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1, 20).Value = ""
                Case 4
                    wbView.ActiveWorksheet.Cells(wbView.RangeSelection.Row, 21, wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1, 21).Value = ""
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Opens the formula editor with the cell's current formula. This happens only on data rows
    ''' that are not hidden and in FormulaCols, and never in read-only mode.
    ''' </summary>
    Private Sub wbView_MyDoubleClick(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles wbView.MyDoubleClick
        If readOnlyMode Then Exit Sub

        If wbView.RangeSelection.Row >= 2 And Not wbView.RangeSelection.Interior.Color.ToArgb = HideColor.ToArgb AndAlso FormulaCols.Contains(wbView.RangeSelection.Column) Then
            EditFormula(False)
        End If
    End Sub

    ''' <summary>
    ''' Writes the text typed by the user into the active cell.
    ''' </summary>
    Private Sub wbView_MyEndEdit(sender As MyWorkbookView, e As MyWorkbookView.myEventParams) Handles wbView.MyEndEdit
        Dim oldValue As Object = wbView.ActiveCell.Value

        wbView.ActiveCell.Value = e.entry
    End Sub

    ''' <summary>
    ''' Typing "=" opens the editor with a fresh formula (ClearOldFormula True), under the same
    ''' guards as double-click.
    ''' </summary>
    Private Sub wbView_MyKeyPress(sender As MyWorkbookView, e As KeyPressEventArgs) Handles wbView.MyKeyPress
        If CStr(e.KeyChar) = "=" Then
            If readOnlyMode Then Exit Sub
            If wbView.RangeSelection.Row >= 2 And Not wbView.RangeSelection.Interior.Color.ToArgb = HideColor.ToArgb AndAlso FormulaCols.Contains(wbView.RangeSelection.Column) Then
                EditFormula(True)
            End If
        End If

    End Sub


    ''' <summary>
    ''' The flag is set before any cell is written and reset in Finally, so writes made by this
    ''' handler do not re-enter it. An exception therefore cannot leave later events suppressed.
    ''' Whole rows, whole columns and changes starting in header rows 0-1 are ignored.
    ''' </summary>
    Private Sub wbView_RangeChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs) Handles wbView.RangeChanged

        If Not ignoreRangeChangedEvent Then
            ignoreRangeChangedEvent = True
            Try
                Dim rc As IRange = e.Range
                If Not rc.IsEntireColumns AndAlso Not rc.IsEntireRows AndAlso rc.Row >= 2 Then
                    ' Repainting is held for the whole loop, and Finally makes sure EndUpdate runs
                    ' even if a row update throws.
                    wbView.BeginUpdate()
                    Try
                    For curRow As Integer = rc.Row To rc.Row + rc.RowCount - 1
                        ' The old progress settings are read before UpdateFieldFromRow overwrites
                        ' them, because they are the only record of whether the edit changed them.
                        Dim OldProgressField As String = ""
                        Dim OldProgressFieldStatement As Integer
                        Dim field As QDAPI.WbsField = GetFieldAtRow(curRow)
                        If field IsNot Nothing Then
                            OldProgressField = field.ProgressField
                            OldProgressFieldStatement = field.ProgressStatement
                        End If
                        UpdateFieldFromRow(curRow)
                        If field IsNot Nothing AndAlso field.Kind = WbsFieldKind.ProgressCalculation Then
                            ' A change to either the progress field or the statement regenerates
                            ' the default name and subheader, and the row is rewritten to show
                            ' them.
                            If OldProgressField <> field.ProgressField OrElse OldProgressFieldStatement <> field.ProgressStatement Then
                                fieldsRepository.SetFieldDefaultNameAndSubheader(field, editedFields.Values, True)
                                FillRowForField(curRow, field)
                            End If
                            ' Only a change of the progress field itself, not of the statement,
                            ' copies the column width and the three formatting blocks from the
                            ' field it references.
                            If Not OldProgressField = field.ProgressField Then
                                Dim refField As QDAPI.WbsField = fieldsRepository.GetReferencedFieldOfProgressField(field, editedFields.Values)
                                If refField IsNot Nothing Then
                                    field.Formatting.ColumnWidth = refField.Formatting.ColumnWidth
                                    refField.Formatting.DataFormatting.CopyTo(field.Formatting.DataFormatting)
                                    refField.Formatting.Header1Formatting.CopyTo(field.Formatting.Header1Formatting)
                                    refField.Formatting.Header2Formatting.CopyTo(field.Formatting.Header2Formatting)
                                End If

                            End If
                        End If
                        ' Runs for every changed row, including rows with no field, so locks and
                        ' lists follow the new values.
                        DisableIrrelevantCells(rc.Worksheet.Index, curRow)
                        AdaptDynamicValidationLists(rc.Worksheet.Index, curRow)
                    Next
                    Finally
                    wbView.EndUpdate()
                    End Try
                End If
            Finally
                ignoreRangeChangedEvent = False
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Only the range reference is kept, and nothing goes to the system clipboard. Paste reads this
    ''' range later, so its content is whatever the cells hold at paste time.
    ''' </summary>
    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem.Click
        CopyRange = wbView.RangeSelection
    End Sub

    ''' <summary>
    ''' A paste needs an earlier Copy; with no CopyRange, CanCopy gets Nothing and the paste is
    ''' refused. For example, source C5:E9 and destination C10 become C10:E14 after the resize.
    ''' </summary>
    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem.Click
        Dim source As IRange = CopyRange
        Dim destination As IRange = wbView.RangeSelection
        If CanPaste(source, destination) Then
            ' A single destination row receives the whole source, so the range covers all pasted rows.
            If destination.RowCount = 1 Then destination = destination.Resize(source.RowCount, destination.ColumnCount)
            ' PasteType.Formulas moves formulas and values only, so the destination keeps its own
            ' formatting and locks until the refresh below.
            source.Copy(destination, PasteType.Formulas, PasteOperation.None, False, False)
            'unterm überkopierten Inhalte ggf den Inhalt von #Perscalc de-/aktivieren
            If 3 >= source.Column And 3 <= (source.Column + source.ColumnCount - 1) Then
                ' The test holds when the source columns include column 3. Its multilanguage
                ' column 20 is then copied for the same row span.
                Dim sourceR As IRange = source.Worksheet.Cells(source.Row, 20, source.Row + source.RowCount - 1, 20)
                Dim DestR As IRange = destination.Worksheet.Cells(destination.Row, 20, destination.Row + destination.RowCount - 1, 20)
                sourceR.Copy(DestR, PasteType.Formulas, PasteOperation.None, False, False)
            End If
            If 4 >= source.Column And 4 <= (source.Column + source.ColumnCount - 1) Then
                ' The same applies to column 4, whose multilanguage text lives in column 21.
                Dim sourceR As IRange = source.Worksheet.Cells(source.Row, 21, source.Row + source.RowCount - 1, 21)
                Dim DestR As IRange = destination.Worksheet.Cells(destination.Row, 21, destination.Row + destination.RowCount - 1, 21)
                sourceR.Copy(DestR, PasteType.Formulas, PasteOperation.None, False, False)
            End If

            ' Every pasted row gets its locks and validation lists rebuilt, because the pasted
            ' values may enable or disable properties.
            For curRow As Integer = destination.Row To destination.Row + destination.RowCount - 1
                DisableIrrelevantCells(destination.Worksheet.Index, curRow)
                AdaptDynamicValidationLists(destination.Worksheet.Index, curRow)
            Next
        End If
    End Sub


    ''' <summary>
    ''' A range qualifies when it has one area, is not whole columns and starts at row 2 or lower.
    ''' It must also be uniformly unlocked, or start in a formula column. LockedDefined is false
    ''' when the cells differ in lock state. For example, a range covering locked column 1 and
    ''' unlocked column 2 fails unless column 1 is in FormulaCols.
    ''' </summary>
    Private Function CanCopy(range As SpreadsheetGear.IRange) As Boolean
        Dim result As Boolean = False
        If Not range Is Nothing Then
            If range.AreaCount = 1 Then
                If Not range.IsEntireColumns Then
                    If range.Row >= 2 Then
                        If (range.LockedDefined AndAlso Not range.Locked) OrElse FormulaCols.Contains(range.Column) Then
                            result = True
                        End If
                    End If
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' The destination must pass the same checks as the source, and both must start in the same
    ''' column with the same column count. The row counts may differ, and a single-row destination
    ''' is resized by the paste. For example, source C5:E7 to C10 is allowed, but to D10 it is
    ''' refused.
    ''' </summary>
    Private Function CanPaste(ByVal srcRange As SpreadsheetGear.IRange, ByVal destRange As SpreadsheetGear.IRange) As Boolean
        If Not CanCopy(srcRange) Then Return False

        Dim result As Boolean = False
        If Not destRange Is Nothing Then
            If destRange.AreaCount = 1 Then
                If Not destRange.IsEntireColumns Then
                    If destRange.Row >= 2 Then
                        If (destRange.LockedDefined AndAlso Not destRange.Locked) OrElse FormulaCols.Contains(destRange.Column) Then
                            If (srcRange.Column = destRange.Column) AndAlso (srcRange.ColumnCount = destRange.ColumnCount) Then
                                result = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' The last data row is SheetRowsCounts+1, so any row index past it is ignored. After a delete,
    ''' the rows below move up, and the count and display references are updated to match.
    ''' </summary>
    Private Sub DeleteRow(ByVal row As Integer)
        If row >= (SheetRowsCounts(ActiveSheetIndex) + 2) Then Exit Sub

        'Zeile löschen
        ActiveSheet.Cells(row, 0).EntireRow.Delete()
        SheetRowsCounts(ActiveSheetIndex) -= 1
        AdaptDisplayReference()
    End Sub

    ''' <summary>
    ''' A multicolumn breakdown field is left in place. A master field takes with it the rows
    ''' directly below it that are exactly one outline level deeper. The field is then dropped from
    ''' editedFields. When no field is found at the row, nothing happens.
    ''' </summary>
    Private Function DeleteFieldAtRow(row As Integer) As Boolean
        Dim field As QDAPI.WbsField = GetFieldAtRow(row)
        If field IsNot Nothing Then
            If field.Kind = WbsFieldKind.Breakdown AndAlso field.BreakdownInfo.Kind = WbsBreakdownFieldKind.MultiColumn Then
                'Multicolumn-Breakdown-Feld kann nur gelöscht werden, wenn kein anderes breakdown-Feld darunter ist.
            Else
                If field.IsMulticolumnBreakdownMasterField Then
                    Dim outline As Integer = ActiveSheet.Cells(row, 0).EntireRow.OutlineLevel
                    Dim Zeile As Integer = row + 1
                    ' Zeile is never increased, because each DeleteRow moves the next row up into
                    ' the same index. The loop ends at the first row not one level deeper, or past
                    ' the data rows.
                    While Zeile <= SheetRowsCounts(ActiveSheetIndex) + 2
                        Dim outlineThere As Integer = ActiveSheet.Cells(Zeile, 0).EntireRow.OutlineLevel
                        If outlineThere <> outline + 1 Then Exit While 'nur Zeilen eine Stufe tiefer gehören auch in die Master-breakdownfeld-Gruppe
                        DeleteRow(Zeile)
                    End While
                    DeleteRow(row)
                Else
                    'einfach ein Feld entfernen
                    DeleteRow(row)
                End If

                ' The field is removed only after its rows are gone, so GetFieldAtRow no longer
                ' resolves it.
                editedFields.Remove(field.NumericID)
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads column 1 of the active sheet as an integer ID. Text that is not a number, or an ID
    ''' missing from editedFields, gives Nothing, which is how header and empty rows are skipped.
    ''' </summary>
    Private Function GetFieldAtRow(row As Integer) As QDAPI.WbsField
        Dim fieldNumericID As Integer = -1
        If Integer.TryParse(ActiveSheet.Cells(row, 1).Text, fieldNumericID) Then
            Dim field As QDAPI.WbsField = Nothing
            If editedFields.TryGetValue(fieldNumericID, field) Then
                Return field
            End If
        End If
        Return Nothing
    End Function

    Private Sub DeleteRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteRowsToolStripMenuItem.Click
        btnDelete_Click(sender, e)
    End Sub


    ''' <summary>
    ''' Column 11 is the formula info cell. The editor gets the mnemonic of each field visible to
    ''' the admin, excluding multicolumn master fields. When two fields share a mnemonic, the first
    ''' one keeps its display name.
    ''' </summary>
    Private Sub EditFormula(ClearOldFormula As Boolean)
        Try
            Dim isFormulaInfoCell As Boolean = (wbView.ActiveCell.Column = 11)

            Dim availableFields As List(Of String) = New List(Of String)
            Dim availableFieldNames As Dictionary(Of String, String) = New Dictionary(Of String, String)
            For Each field As QDAPI.WbsField In editedFields.Values
                If fieldsRepository.IsFieldAvailableToAdmin(field) AndAlso Not field.IsMulticolumnBreakdownMasterField Then
                    Dim fieldName As String = EvaluateLocalizedFormula(field.FieldName)
                    ' For example, name "Cost" with subheader "Unit/Total" becomes "Cost \
                    ' Unit\Total" after the slash replacement.
                    If Not String.IsNullOrEmpty(field.SubHeader) Then fieldName &= " \ " & EvaluateLocalizedFormula(field.SubHeader)
                    fieldName = fieldName.Replace("/", "\")
                    Dim mnemonic As String = field.GetMnemonicForFormulas
                    If Not availableFields.Contains(mnemonic) Then
                        availableFields.Add(mnemonic)
                        availableFieldNames.Add(mnemonic, fieldName)
                    End If
                End If
            Next

            Dim FormEditor As New frmFormulaEditor(isFormulaInfoCell, False)
            'aktive Formel anzeigen
            FormEditor.Formula = QDAPI.Common.FormatFormulaToCurrentCulture(wbView.ActiveCell.Text)
            ' An empty cell, or a call from the "=" key, starts a new formula. The info cell is
            ' seeded with a reference to its own field, and any other cell with "=" alone.
            If FormEditor.Formula = "" Or ClearOldFormula Then

                If isFormulaInfoCell Then
                    Dim ShortLabel As String
                    ' When no field is active, the text in column 2 of the same row is used as the
                    ' label.
                    If ActiveEditedField IsNot Nothing Then
                        ShortLabel = ActiveEditedField.GetMnemonicForFormulas
                    Else
                        ShortLabel = wbView.ActiveCell.Worksheet.Cells(wbView.ActiveCell.Row, 2).Text
                    End If
                    FormEditor.Formula = "=[" & ShortLabel & "]"
                Else
                    FormEditor.Formula = "="
                End If
            End If
            FormEditor.AvailableFields = availableFields
            FormEditor.AvailableFieldNames = availableFieldNames
            ' On OK, a bare "=" clears the cell. Any other formula is stored in US format and
            ' written only when it differs from the cell's text, so unchanged cells are not
            ' rewritten.
            If FormEditor.ShowDialog = DialogResult.OK Then
                If FormEditor.Formula = "=" Then
                    If Convert.ToString(wbView.ActiveCell.Value) <> "" Then
                        wbView.ActiveCell.Value = ""
                    End If
                Else
                    If wbView.ActiveCell.Text <> QDAPI.Common.FormatFormulaToUS(FormEditor.Formula) Then
                        wbView.ActiveCell.Value = QDAPI.Common.FormatFormulaToUS(FormEditor.Formula)
                    End If
                End If
            End If
            FormEditor.Dispose()

        Catch ex As Exception
            ' Any failure in building the lists or in the dialog is reported through
            ' Utility.MyError and leaves the cell unchanged.
            Utility.MyError(ex, True)

        End Try
    End Sub

    ''' <summary>
    ''' Text starting with "=" is evaluated by writing it into scratch cell (0,22) of the active
    ''' sheet and reading back the displayed text. Any other text, or an evaluation that throws, is
    ''' returned as given. The scratch cell keeps the last formula evaluated.
    ''' </summary>
    Private Function EvaluateLocalizedFormula(formula As String) As String
        Dim result As String = formula
        Try
            'Versuche, die Feldbezeichnungen aufzulösen.
            'und zwischen englisch, deutsch oder landessprache zu übersetzen
            'z.B. %1 = %2,5
            If formula.StartsWith("=") Then
                Dim tempCell As IRange = ActiveSheet.Cells(0, 22)
                tempCell.Formula = formula
                result = tempCell.Text
            End If
        Catch ex As Exception

        End Try

        Return result
    End Function


    Private Sub FormulaEditorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FormulaEditorToolStripMenuItem.Click
        EditFormula(False)
    End Sub

    ''' <summary>
    ''' Column 3 is paired with column 20 and column 4 with column 21. The visible text is merged
    ''' into the stored multilanguage string for the interface language, then edited in a dialog
    ''' titled with the column 2 text. The full string goes to the paired column, and the visible
    ''' cell shows its localized value.
    ''' </summary>
    Private Sub MultilanguageEditorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MultilanguageEditorToolStripMenuItem.Click
        Select Case wbView.ActiveCell.Column
            Case 3
                Dim oldValueEN As IValue = ActiveSheetValues(wbView.ActiveCell.Row, 20)
                Dim newMultiLanguageValue As String = LocaliseUserSettingsAPI.WriteLocalizedStringToMultiLanguage(wbView.ActiveCell.Text, ActiveSheetValues(wbView.ActiveCell.Row, 20).Text, qdvApi.CommonSettings.UserInterfaceLanguageCode, True)
                newMultiLanguageValue = LocaliseUserSettings.EditMultiLanguageString(newMultiLanguageValue, String.Format("{0} " & My.Resources.Resources.MultiLanguage_For & " [{1}]", My.Resources.Resources.Fieldmanager_TitlesShownFieldName, ActiveSheetValues(wbView.ActiveCell.Row, 2).Text), qdvApi.CommonSettings.UserInterfaceLanguageCode)
                ' The dialog returns "\CANCELED\" on cancel, and nothing is written then.
                If newMultiLanguageValue = "\CANCELED\" Then Exit Sub
                ActiveSheetValues.SetText(wbView.ActiveCell.Row, 20, newMultiLanguageValue)
                wbView.ActiveCell.Value = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(newMultiLanguageValue, qdvApi.CommonSettings.UserInterfaceLanguageCode, False)
            Case 4
                Dim newMultiLanguageValue As String = LocaliseUserSettingsAPI.WriteLocalizedStringToMultiLanguage(wbView.ActiveCell.Text, ActiveSheetValues(wbView.ActiveCell.Row, 21).Text, qdvApi.CommonSettings.UserInterfaceLanguageCode, True)
                newMultiLanguageValue = LocaliseUserSettings.EditMultiLanguageString(newMultiLanguageValue, String.Format("{0} " & My.Resources.Resources.MultiLanguage_For & " [{1}]", My.Resources.Resources.Fieldmanager_TitlesParentName, ActiveSheetValues(wbView.ActiveCell.Row, 2).Text), qdvApi.CommonSettings.UserInterfaceLanguageCode)
                If newMultiLanguageValue = "\CANCELED\" Then Exit Sub
                ActiveSheetValues.SetText(wbView.ActiveCell.Row, 21, newMultiLanguageValue)
                wbView.ActiveCell.Value = LocaliseUserSettingsAPI.GetLocalizedStringFromMultiLanguage(newMultiLanguageValue, qdvApi.CommonSettings.UserInterfaceLanguageCode, False)
            ' Any other active column does nothing.
            Case Else
        End Select
    End Sub
End Class
