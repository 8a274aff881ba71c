' Keeps the field manager form's menu items and buttons in line with the current spreadsheet
' selection, sorts a sheet when a single header cell is clicked, and turns the OK and Cancel
' buttons into dialog results. RetrieveAndValidateFields compares the original fields with the
' edited ones and fills the shared DeletedFields, AddedFields and UpdatedFields collections, then
' validates every edited field. HandleDeletedFields, HandleChangedFields and HandleAddedFields
' read those collections, so they depend on RetrieveAndValidateFields having run first. Each one
' asks the user to confirm before it writes to fieldsRepository, and returns False if the user
' declines. Validation failures go through ShowValidationError, which selects the offending cell
' before it shows the message.
Imports LorsaTro.Data.Admin
Imports LorsaTro.Common
Imports QDAPI
Imports System.Runtime.InteropServices
Imports LorsaTroAPI
Imports LorsaTro.Common.LicenseVersion.QDV7Versions
Imports SpreadsheetGear
Imports Ixdaza.CommonApi


Partial Public Class WbsFieldManager
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every action starts disabled, and each block below only switches items on. State from the
    ''' previous selection therefore never carries over. Which items come back depends on the
    ''' version, on ActiveSheetIndex and on whether the selection is one cell or several.
    ''' </summary>
    Private Sub wbView_RangeSelectionChanged(sender As Object,
                                             e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles wbView.RangeSelectionChanged

        CopyToolStripMenuItem.Enabled = False
        PasteToolStripMenuItem.Enabled = False
        InsertBreakdownFieldToolStripMenuItem.Enabled = False
        InsertFreeFieldToolStripMenuItem.Enabled = False
        InsertFieldFromExpandedWBSToolStripMenuItem.Enabled = False
        InsertSpecialFieldToolStripMenuItem.Enabled = False
        DeleteRowsToolStripMenuItem.Enabled = False
        FormulaEditorToolStripMenuItem.Enabled = False
        MultilanguageEditorToolStripMenuItem.Enabled = False

        btnNew.Enabled = False
        btnDelete.Enabled = False

        Dim formulaRowCount As Integer = wbView.RangeSelection.Worksheet.UsedRange.RowCount - 3

        ' The New button depends only on the sheet and the version at this point, so on any sheet
        ' other than index 2 it is available even when the header row is selected.
        If ActiveSheetIndex <> 2 AndAlso qdvVersion >= ProfessionalV3_0 Then
            btnNew.Enabled = True
        End If

        ' -------------------------------

        If wbView.RangeSelection.CellCount = 1 Then

            ' A single cell filled with HideColor gets no cell actions at all; the empty branch
            ' leaves everything disabled.
            If wbView.RangeSelection.Interior.Color.ToArgb = HideColor.ToArgb Then

            Else
                ' Row 1 is the header row, so the editors only apply from row 2 down. The formula
                ' editor is further limited to the columns listed in FormulaCols.
                If wbView.RangeSelection.Row >= 2 AndAlso FormulaCols.Contains(wbView.RangeSelection.Column) Then
                    FormulaEditorToolStripMenuItem.Enabled = True
                End If

                If wbView.RangeSelection.Row >= 2 AndAlso (wbView.RangeSelection.Column = 3 Or wbView.RangeSelection.Column = 4) Then
                    MultilanguageEditorToolStripMenuItem.Enabled = True
                End If

                'Fields sorting
                If wbView.RangeSelection.Row = 1 AndAlso SheetRowsCounts(ActiveSheetIndex) > 0 Then
                    ' A single click on a header cell sorts the active sheet, but only when that
                    ' sheet has rows. The sorted result comes from editedFields and is reloaded
                    ' into the loader that matches ActiveSheetIndex.
                    Dim column = wbView.ActiveCell.Column

                    ' Column 15 never triggers a sort.
                    If column <> 15 Then

                        Dim sorted = SortFieldsByColumn(editedFields, column)
                        Select Case ActiveSheetIndex
                            Case 0
                                ReloadFreeFieldsSpreadsheet(sorted)
                            Case 1
                                ReloadBreakdownFieldsSpreadsheet(sorted)
                            Case 2
                                ReloadNativeFieldsSpreadsheet(sorted)
                        End Select

                        ' AdaptDisplayReference runs after whichever reload happened, including
                        ' when ActiveSheetIndex is outside 0 to 2 and nothing was reloaded.
                        AdaptDisplayReference()
                    End If

                End If

                ' --------------------------

                If wbView.RangeSelection.Row >= 2 AndAlso qdvVersion >= ProfessionalV3_0 Then
                    ' Sheet 0 gets every insert item plus delete and both buttons. Sheet 1 gets
                    ' breakdown insertion and New, with deletion decided per field. Sheet 2 gets
                    ' nothing from this block.
                    Select Case ActiveSheetIndex
                        Case 0
                            InsertFreeFieldToolStripMenuItem.Enabled = True
                            InsertFieldFromExpandedWBSToolStripMenuItem.Enabled = True
                            InsertSpecialFieldToolStripMenuItem.Enabled = True
                            DeleteRowsToolStripMenuItem.Enabled = True

                            btnNew.Enabled = True
                            btnDelete.Enabled = True
                        Case 1
                            InsertBreakdownFieldToolStripMenuItem.Enabled = True
                            btnNew.Enabled = True

                            Dim field = GetFieldAtRow(wbView.RangeSelection.Row)
                            ' A row with no field, or a link-to-field whose breakdown kind is
                            ' Undefined, cannot be deleted. For example, selecting an empty row on
                            ' sheet 1 leaves Delete disabled.
                            If field Is Nothing OrElse (field.Kind = WbsFieldKind.LinkToField AndAlso field.BreakdownInfo.Kind = WbsBreakdownFieldKind.Undefined) Then

                            Else
                                DeleteRowsToolStripMenuItem.Enabled = True
                                btnDelete.Enabled = True
                            End If
                    End Select
                End If
            End If

        Else
            ' A multi-cell selection only unlocks actions when it covers whole rows below the
            ' header.
            If wbView.RangeSelection.IsEntireRows And wbView.RangeSelection.Row > 1 And qdvVersion >= ProfessionalV3_0 Then
                Select Case ActiveSheetIndex
                    Case 0
                        InsertFreeFieldToolStripMenuItem.Enabled = True
                        InsertFieldFromExpandedWBSToolStripMenuItem.Enabled = True
                        InsertSpecialFieldToolStripMenuItem.Enabled = True
                        DeleteRowsToolStripMenuItem.Enabled = True
                        btnNew.Enabled = True
                        btnDelete.Enabled = True
                    Case 1
                        InsertBreakdownFieldToolStripMenuItem.Enabled = True
                        btnNew.Enabled = True

                        ' Delete turns on if at least one row in the walked span holds a deletable
                        ' field. For example, in rows 5 to 7 where only row 6 has a regular field,
                        ' Delete is enabled.
                        Dim deleteRowsEnabled = False
                        For i As Integer = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                            Dim field = GetFieldAtRow(i)

                            If field IsNot Nothing Then
                                If field.Kind <> WbsFieldKind.LinkToField OrElse field.BreakdownInfo.Kind <> WbsBreakdownFieldKind.Undefined Then
                                    deleteRowsEnabled = True
                                End If
                            End If
                        Next i

                        If deleteRowsEnabled Then
                            DeleteRowsToolStripMenuItem.Enabled = True
                            btnDelete.Enabled = True
                        End If
                End Select
            End If
        End If

        'Clipboard
        If CanCopy(wbView.RangeSelection) Then CopyToolStripMenuItem.Enabled = True
        ' CanPaste receives both the form's CopyRange and the current selection, so paste
        ' availability can depend on what was copied earlier.
        If CanPaste(CopyRange, wbView.RangeSelection) Then PasteToolStripMenuItem.Enabled = True

        'Converter checkbox handling
        ToolStripSeparator4.Visible = False
        DisplayInConverterToolStripMenuItem.Visible = False
        ' The converter item is reset to hidden and unchecked on every selection change. It only
        ' reappears if the selection covers at least one field.
        DisplayInConverterToolStripMenuItem.CheckState = CheckState.Unchecked

        ' The check state is built from every area. The first field found sets Checked. Any later
        ' field whose flag differs sets Indeterminate, which then sticks. For example, flags True,
        ' True, False end as Indeterminate.
        Dim firstFieldFound As Boolean = False
        For Each area As IRange In wbView.RangeSelection.Areas
            For i As Integer = area.Row To area.Row + area.RowCount - 1
                Dim field = GetFieldAtRow(i)

                If field IsNot Nothing Then
                    If Not firstFieldFound Then
                        firstFieldFound = True
                        DisplayInConverterToolStripMenuItem.Checked = FieldComment.GetShowByDefaultInConverterFlag(field.Comment)
                    Else
                        If DisplayInConverterToolStripMenuItem.CheckState <> CheckState.Indeterminate AndAlso
                           DisplayInConverterToolStripMenuItem.Checked <> FieldComment.GetShowByDefaultInConverterFlag(field.Comment) Then

                            DisplayInConverterToolStripMenuItem.CheckState = CheckState.Indeterminate
                        End If
                    End If
                End If
            Next
        Next

        If firstFieldFound Then
            ToolStripSeparator4.Visible = True
            DisplayInConverterToolStripMenuItem.Visible = True
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' The dialog only closes when ApplyChanges returns True. On False the form stays open and the
    ''' user's edits remain in place.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim success = ApplyChanges()

        If success Then
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Handles the changes concerning deleted fields to be applied when clicking the OK button
    ''' </summary>
    Private Function HandleDeletedFields() As Boolean
        ' The confirmation lists the mnemonics one per line. An ID that is missing from
        ' originalFields is left out of the message but is still passed to DeleteField below. Yes
        ' is the default button, and No aborts before anything is deleted.
        If DeletedFields.Count > 0 Then
            Dim msg = ""
            For Each numericID As Integer In DeletedFields
                Dim field As WbsField = Nothing
                If originalFields.TryGetValue(numericID, field) Then

                    Dim mnemonic = field.Mnemonic

                    ' The first mnemonic starts the message so the list has no leading line break.
                    If msg = "" Then
                        msg = mnemonic
                    Else
                        msg = msg & vbNewLine & mnemonic
                    End If
                End If
            Next

            If MsgBox(My.Resources.Fieldmanager_Msg_FieldsDelete & " " & msg & vbNewLine & vbNewLine & My.Resources.General_Continue, MsgBoxStyle.YesNo, My.Resources.General_Confirmation, MsgBoxResult.Yes) = MsgBoxResult.No Then
                Return False
            End If

            ' Deletion happens only after confirmation, with one repository call per numeric ID.
            For Each numericID As Integer In DeletedFields
                fieldsRepository.DeleteField(numericID)
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Handles the changes concerning updated fields (i.e. changes to existing fields) to be applied when clicking the OK button
    ''' </summary>
    Private Function HandleChangedFields() As Boolean
        ' Each entry in the message shows the mnemonic followed by its ID, for example "ABC
        ' (#12)".
        If UpdatedFields.Count > 0 Then
            Dim msg = ""
            For Each field As WbsField In UpdatedFields.Values
                Dim mnemonic = field.Mnemonic

                If msg = "" Then
                    msg = mnemonic
                Else
                    msg = msg & vbNewLine & mnemonic
                End If
                msg += String.Format(" (#{0})", field.NumericID.ToString())
            Next

            If MsgBox(My.Resources.Fieldmanager_Msg_FieldsChange & " " & msg & vbNewLine & vbNewLine & My.Resources.General_Continue, MsgBoxStyle.YesNo, My.Resources.General_Confirmation, MsgBoxResult.Yes) = MsgBoxResult.No Then
                Return False
            End If

            For Each field As WbsField In UpdatedFields.Values
                ' Link-to-fields with an Undefined breakdown kind appear in the confirmation but
                ' are never sent to UpdateField.
                If field.Kind <> WbsFieldKind.LinkToField OrElse field.BreakdownInfo.Kind <> WbsBreakdownFieldKind.Undefined Then
                    fieldsRepository.UpdateField(field, WbsFieldsRepository.WbsFieldUpdateMode.UpdateExistingField)
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' Handles the changes concerning added fields to be applied when clicking the OK button
    ''' </summary>
    Private Function HandleAddedFields() As Boolean
        ' Added fields are confirmed the same way as changed fields, with mnemonic and "(#ID)" per
        ' line, before anything reaches the repository.
        If AddedFields.Count > 0 Then
            Dim msg = ""
            For Each field As WbsField In AddedFields.Values
                Dim mnemonic = field.Mnemonic

                If msg = "" Then
                    msg = mnemonic
                Else
                    msg = msg & vbNewLine & mnemonic
                End If
                msg += String.Format(" (#{0})", field.NumericID.ToString())
            Next

            If MsgBox(My.Resources.Fieldmanager_Msg_FieldsAdd & " " & msg & vbNewLine & vbNewLine & My.Resources.General_Continue, MsgBoxStyle.YesNo, My.Resources.General_Confirmation, MsgBoxResult.Yes) = MsgBoxResult.No Then
                Return False
            End If

            ' Find the index to insert the fields into (not done when editing as index does not change then)
            Dim index As Integer = -1

            ' If fieldToNavigateAtLoad names a known original field, its ColumnPosition becomes
            ' the insert index; otherwise the index stays -1. Every added field gets this same
            ' index.
            Dim f = fieldToNavigateAtLoad
            If f > -1 Then
                Dim toNavigateField As WbsField = Nothing
                If originalFields.TryGetValue(f, toNavigateField) Then
                    index = toNavigateField.Formatting.ColumnPosition
                End If
            End If

            For Each field As WbsField In AddedFields.Values
                ' The same filter as for updates applies: link-to-fields with an Undefined
                ' breakdown kind are skipped and never added.
                If field.Kind <> WbsFieldKind.LinkToField OrElse field.BreakdownInfo.Kind <> WbsBreakdownFieldKind.Undefined Then
                    field.Formatting.ColumnPosition = index
                    fieldsRepository.AddField(field)
                End If
            Next
        End If

        Return True
    End Function

    ''' <summary>
    ''' An end row or end column of -1 collapses to the start, so (name, 5, 2) selects the single
    ''' cell at row 5, column 2. The sheet is selected first so that ActiveWorksheet refers to it
    ''' when the range is built.
    ''' </summary>
    Private Sub SetProperSelection(SheetName As String, row As Integer, col As Integer, Optional endrow As Integer = -1, Optional endcol As Integer = -1)
        If endrow = -1 Then endrow = row
        If endcol = -1 Then endcol = col
        wbView.ActiveWorkbook.Sheets(SheetName).Select()
        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(row, col, endrow, endcol)
    End Sub

    ''' <summary>
    ''' Retrieves the set of original and edited fields and validates them. If a validation fails, a message will be displayed
    ''' informing the user of the problem with who field
    ''' </summary>
    ''' <returns>True if all fields are valid, False if at least one is invalid</returns>
    ''' <remarks>Is only supposed to be called when clicking the "OK" button</remarks>
    Private Function RetrieveAndValidateFields() As Boolean

        ' ----------------------------------------

        ' Retrieve the set of original fields
        Dim originalFieldsByNumericID = New Dictionary(Of Integer, WbsField)
        ' Only fields the repository reports as available to admin are compared, so a field the
        ' user cannot manage can never show up as deleted. Link-to-fields are kept only when their
        ' breakdown kind is None. Because Dictionary.Add throws on a duplicate key, two fields
        ' sharing a NumericID raise an exception here.
        For Each field As WbsField In originalFields.Values
            ' Fields in the repository may be totally different from teh ones received by the converter
            ' for fields edited in the admin context
            ' -> If the current user is not allowed to manage a field, then we do not want f to make any modification to it.
            '    We don't want f to "delete" this field at the end.
            If fieldsRepository.IsFieldAvailableToAdmin(field) Then
                If field.Kind <> WbsFieldKind.LinkToField OrElse field.BreakdownInfo.Kind = WbsBreakdownFieldKind.None Then
                    originalFieldsByNumericID.Add(field.NumericID, field)
                End If
            End If
        Next

        ' Retrieve the set of edited fields
        Dim editedFieldsByNumericID = New Dictionary(Of Integer, WbsField)
        ' The edited side uses exactly the same filters as the original side, so both dictionaries
        ' cover comparable subsets.
        For Each field As WbsField In editedFields.Values
            ' Fields in the repository may be totally different from teh ones received by the converter
            ' for fields edited in the admin context
            ' -> If the current user is not allowed to manage a field, then we do not want f to make any modification to it.
            '    We don't want f to "delete" this field at the end.
            If fieldsRepository.IsFieldAvailableToAdmin(field) Then
                If field.Kind <> WbsFieldKind.LinkToField OrElse field.BreakdownInfo.Kind = WbsBreakdownFieldKind.None Then
                    editedFieldsByNumericID.Add(field.NumericID, field)
                End If
            End If
        Next

        ' ----------------------------------------

        ' Compute the set of deleted field numeric IDs
        DeletedFields = New List(Of Integer)
        ' Deleted means present in the originals but absent from the edits. For example, originals
        ' {1, 2} and edits {2, 3} give DeletedFields [1].
        For Each field As WbsField In originalFieldsByNumericID.Values
            If editedFieldsByNumericID.ContainsKey(field.NumericID) = False Then
                DeletedFields.Add(field.NumericID)
            End If
        Next

        ' Retrieve the set of added fields
        AddedFields = New Dictionary(Of Integer, WbsField)
        ' Added means present only in the edits; with the same example, AddedFields holds 3.
        For Each field As WbsField In editedFieldsByNumericID.Values
            If originalFieldsByNumericID.ContainsKey(field.NumericID) = False Then
                AddedFields.Add(field.NumericID, field)
            End If
        Next

        ' Retrieve the set of edited (changed) field
        UpdatedFields = New Dictionary(Of Integer, WbsField)
        For Each newField As WbsField In editedFieldsByNumericID.Values
            Dim oldField As WbsField = Nothing
            ' Updated means present on both sides with FieldDefinitionEquals returning False.
            ' Field 2 from the example is listed only if its definition changed.
            If originalFieldsByNumericID.TryGetValue(newField.NumericID, oldField) AndAlso newField.FieldDefinitionEquals(oldField) = False Then
                UpdatedFields.Add(newField.NumericID, newField)
            End If
        Next

        ' ----------------------------------------

        ' Check all edited fields
        For Each field As WbsField In editedFieldsByNumericID.Values
            ' Each field is validated against the whole edited set, so cross-field checks such as
            ' uniqueness see its peers. The first invalid field stops the loop, and only that one
            ' is reported. The three change sets above are already filled even when this returns
            ' False.
            Dim validationResult = fieldsRepository.Validator.Validate(field, editedFieldsByNumericID.Values)

            If validationResult.IsValid = False Then
                ShowValidationError(validationResult)
                Return False
            End If
        Next

        ' Check consistency of the repository if changes were saved
        Dim repositoryValidationResult = fieldsRepository.Validator.ValidateRepositoryConsistency(originalFields.Values, editedFields.Values)
        If repositoryValidationResult.IsValid = False Then
            ShowValidationError(repositoryValidationResult)
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Only the first error is reported. Its kind selects both a message and the column to navigate
    ''' to, where -1 means no particular column. A valid result returns Ok without any UI.
    ''' </summary>
    Private Function ShowValidationError(validationResult As WbsFieldValidator.ValidationResult) As MsgBoxResult
        Dim msg = ""
        Dim mstyle = MsgBoxStyle.Exclamation
        Dim msgTitle = My.Resources.General_Error
        Dim msgDefault = MsgBoxResult.Ok
        Dim navigationColumn = -1

        If validationResult.IsValid Then Return MsgBoxResult.Ok

        ' Get the first errors and data if existing
        Dim firstError As WbsFieldValidationError = validationResult.Errors.First()
        Dim firstErrorData As String = ""
        ' Data may be Nothing, in which case an empty string is substituted into the formatted
        ' messages.
        If firstError.Data IsNot Nothing Then firstErrorData = firstError.Data.ToString()

        ' Mnemonic errors point to column 2 and formula errors to columns 10 and 11. Breakdown
        ' errors point to column 15. Validity-period and progress errors point to 13, the scope to
        ' 14, the kind to 18 and numeric IDs to 19.
        Select Case firstError.Kind
            Case WbsFieldValidationErrorKind.MnemonicNull
                navigationColumn = 2
                msg = My.Resources.Fieldmanager_Msg_MnemonicBlanc

            Case WbsFieldValidationErrorKind.MnemonicContainsIllegalChars
                navigationColumn = 2
                msg = My.Resources.Fieldmanager_Msg_MnemonicNotAlphaNumeric

            Case WbsFieldValidationErrorKind.MnemonicStartsWithNonLetter
                navigationColumn = 2
                msg = My.Resources.Fieldmanager_Msg_MnemonicStartsWithNumber

            Case WbsFieldValidationErrorKind.MnemonicNotUnique
                navigationColumn = 2
                msg = My.Resources.Fieldmanager_Msg_MnemonicDouble

            Case WbsFieldValidationErrorKind.MnemonicRefersToMinutes
                navigationColumn = 2
                msg = My.Resources.WbsFieldmanager_Msg_MnemonicFromMinutesField

            Case WbsFieldValidationErrorKind.LorsatroScopeInvalid
                navigationColumn = 14
                msg = $"{My.Resources.Fieldmanager_Msg_WrongEntry}{vbNewLine}{vbNewLine}({firstError.Text})"

            Case WbsFieldValidationErrorKind.ValueValidityPeriodDescriptionInvalid
                navigationColumn = 13
                msg = $"{My.Resources.Fieldmanager_Msg_WrongEntry}{vbNewLine}{vbNewLine}({firstError.Text})"

            Case WbsFieldValidationErrorKind.ProgressFieldMissingField
                navigationColumn = 13
                msg = String.Format(My.Resources.WbsFieldmanager_Msg_ProgressFieldPointsToInvalidField, firstErrorData)

            Case WbsFieldValidationErrorKind.NumericIDInvalid, WbsFieldValidationErrorKind.NumericIDNotUnique
                navigationColumn = 19
                msg = $"{My.Resources.Fieldmanager_Msg_WrongEntry}{vbNewLine}{vbNewLine}({firstError.Text})"

            Case WbsFieldValidationErrorKind.InvalidFieldKind
                navigationColumn = 18
                msg = $"{My.Resources.Fieldmanager_Msg_WrongEntry}{vbNewLine}{vbNewLine}({firstError.Text})"

            Case WbsFieldValidationErrorKind.InvalidFieldDefaultValueValidityPeriod
                navigationColumn = 15
                msg = String.Format(My.Resources.WbsFieldmanager_Msg_BreakdownByFieldDoesntExist, firstErrorData)

            Case WbsFieldValidationErrorKind.InvalidFieldBreakdownByFieldMissing
                navigationColumn = 15
                msg = String.Format(My.Resources.WbsFieldmanager_Msg_BreakdownByFieldDoesntExist, firstErrorData)

            Case WbsFieldValidationErrorKind.InvalidFieldBreakdownDiscreteValueMissing
                navigationColumn = 15
                msg = My.Resources.WbsFieldmanager_Msg_BreakdownDiscreteValueMissing

            Case WbsFieldValidationErrorKind.InvalidFieldBreakdownDiscreteValueNotAllowed
                navigationColumn = 15
                msg = My.Resources.WbsFieldmanager_Msg_BreakdownDiscreteValueNotAllowed

            Case WbsFieldValidationErrorKind.InvalidFieldBreakdownDiscreteValueYN
                navigationColumn = 15
                msg = My.Resources.WbsFieldmanager_Msg_BreakdownInvalidDiscreteValue

            Case WbsFieldValidationErrorKind.InvalidFieldMainFieldDoesntExist
                navigationColumn = 15
                msg = String.Format(My.Resources.WbsFieldmanager_Msg_BreakdownMainFieldDoesntExist, firstErrorData)

            Case WbsFieldValidationErrorKind.InvalidFieldMainFieldKindNull
                navigationColumn = 15
                msg = My.Resources.WbsFieldmanager_Msg_BreakdownMainFieldNotDefined

            Case WbsFieldValidationErrorKind.InvalidFieldMultipleColumnsForNativeCurrency
                navigationColumn = 15
                msg = My.Resources.WbsFieldmanager_Msg_BreakdownMultipleColumnsNotAllowedForNativeCurrency

            Case WbsFieldValidationErrorKind.InvalidFieldNativeCurrencyForQuantityField
                navigationColumn = 15
                msg = My.Resources.WbsFieldmanager_Msg_BreakdownWithNativeCurrencyNotPossible

            Case WbsFieldValidationErrorKind.InvalidFormulaDependsOnNullField
                navigationColumn = 10
                msg = String.Format(My.Resources.WbsFieldmanager_Msg_FormulaContainsInvalidReference, firstErrorData)

            Case WbsFieldValidationErrorKind.InvalidFormulaDependsOnDeletedField
                navigationColumn = 10
                msg = String.Format(My.Resources.WbsFieldmanager_Msg_FormulaContainsInvalidReferenceToDeletedField, firstErrorData)

            Case WbsFieldValidationErrorKind.InvalidSpreadsheetFormulaDependsOnNullField
                navigationColumn = 11
                msg = String.Format(My.Resources.WbsFieldmanager_Msg_FormulaContainsInvalidReference, firstErrorData)

            Case WbsFieldValidationErrorKind.InvalidSpreadsheetFormulaDependsOnDeletedField
                navigationColumn = 11
                msg = String.Format(My.Resources.WbsFieldmanager_Msg_FormulaContainsInvalidReferenceToDeletedField, firstErrorData)

            Case WbsFieldValidationErrorKind.TooManyFields
                navigationColumn = -1
                msg = My.Resources.WbsFieldmanager_Msg_TooManyFields

            ' Unrecognised kinds fall back to the generic wrong-entry text followed by the
            ' validator's own text on the next line.
            Case Else
                navigationColumn = -1
                msg = $"{My.Resources.Fieldmanager_Msg_WrongEntry}{vbNewLine}{firstError.Text}"
        End Select

        ' Navigation runs before the message box, so the offending field is already selected while
        ' the user reads the message. It is called even when the column is -1.
        NavigateToField(firstError.FieldNumericID, navigationColumn)

        Return MsgBox(msg, mstyle, msgTitle, msgDefault)

    End Function

    ''' <summary>
    ''' After confirmation, rows from every selected area are collected and sorted, then deleted
    ''' from the bottom up. This way, if removing a row shifts the rows beneath it, the indexes
    ''' still waiting to be deleted stay valid.
    ''' </summary>
    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click

        'Proceed with deletion
        If MsgBox(My.Resources.Fieldmanager_Msg_RowDelete & " " & vbNewLine & vbNewLine & My.Resources.General_Continue, MsgBoxStyle.YesNo, My.Resources.General_Confirmation, Nothing) <> MsgBoxResult.Yes Then
            Exit Sub
        End If

        Dim rowList = New List(Of Integer)

        For Each area As IRange In wbView.RangeSelection.Areas
            For deleterowIDX As Integer = area.Row To area.Row + area.RowCount - 1
                rowList.Add(deleterowIDX)
            Next
        Next

        'Handle selection deletion
        rowList.Sort()

        ' Delete from bottom to top
        For i = rowList.Count - 1 To 0 Step -1
            DeleteFieldAtRow(rowList(i))
        Next
    End Sub

    ''' <summary>
    ''' Breakdown option buttons carry their field's numeric ID after a fixed name prefix, so a name
    ''' made of that prefix followed by 42 opens options for field 42. Integer.Parse throws if the
    ''' suffix is not an integer.
    ''' </summary>
    Private Sub wbView_ShapeAction(sender As Object, e As SpreadsheetGear.Windows.Forms.ShapeActionEventArgs) Handles wbView.ShapeAction
        If e.Shape.Name.StartsWith(BUTTON_NAME_PREFIX_BREAKDOWN_OPTIONS) Then
            Dim fieldNumericID = Integer.Parse(e.Shape.Name.Substring(BUTTON_NAME_PREFIX_BREAKDOWN_OPTIONS.Length))
            EditBreakdownOptions(fieldNumericID)
        End If
    End Sub

End Class
