' Builds and refreshes the three worksheets of the WBS field editor and adds new fields to them.
' LoadSpreadsheets runs from the Load handler. It fills editedFields and originalFields from the
' repository, sets the per-column validation lists, then redraws sheet 2 (native fields), sheet 1
' (breakdown fields) and sheet 0 (free fields), each sorted by mnemonic. Each sheet has two header
' rows, data rows from row 2 whose count is kept in SheetRowsCounts, and a last row that
' CreateNewRow copies into each inserted row. Grid writes run with ignoreRangeChangedEvent set and
' then restored, and row operations act on ActiveSheet, so a sheet must be selected before it is
' filled.
Imports System.Collections.Generic
Imports Elegant.Ui
Imports MyWorkbookView = MelneRia.MyWorkbookView
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports QD = LorsaTro.Data
Imports System.Security.Permissions
Imports Ixdaza.CommonApi

Partial Public Class WbsFieldManager
    Inherits System.Windows.Forms.Form

#Region "Insert Fields"

    ''' <summary>
    ''' On the free-fields sheet (index 0) the button opens a menu of insert choices. On the
    ''' breakdown sheet (index 1) it adds a breakdown field at once and moves to its column 3. Any
    ''' other sheet index does nothing.
    ''' </summary>
    Private Sub btnNew_Click(sender As System.Object, e As System.EventArgs) Handles btnNew.Click
        Select Case Me.ActiveSheetIndex
            Case 0
                ' A ToolStripItem belongs to one ToolStrip at a time, so adding the three items to
                ' btnNewContextMenu takes them out of ContextMenuStrip1. This snapshot of its
                ' items lets the Closed handler give them back.
                Dim arr(Me.ContextMenuStrip1.Items.Count - 1) As ToolStripItem
                Me.ContextMenuStrip1.Items.CopyTo(arr, 0)

                If Me.btnNewContextMenu Is Nothing Then
                    Me.btnNewContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
                End If

                Me.InsertFreeFieldToolStripMenuItem.Visible = True
                Me.InsertFreeFieldToolStripMenuItem.Enabled = True
                Me.btnNewContextMenu.Items.Add(Me.InsertFreeFieldToolStripMenuItem)

                Me.InsertFieldFromExpandedWBSToolStripMenuItem.Visible = True
                Me.InsertFieldFromExpandedWBSToolStripMenuItem.Enabled = True
                Me.btnNewContextMenu.Items.Add(Me.InsertFieldFromExpandedWBSToolStripMenuItem)

                Me.InsertSpecialFieldToolStripMenuItem.Visible = True
                Me.InsertSpecialFieldToolStripMenuItem.Enabled = True
                Me.btnNewContextMenu.Items.Add(Me.InsertSpecialFieldToolStripMenuItem)

                ' The handler variable is declared first so the lambda can refer to itself and
                ' detach after one run. Without that, each click would stack another handler that
                ' re-adds the items on every later close.
                Dim closedHandler As ToolStripDropDownClosedEventHandler = Nothing
                closedHandler = New ToolStripDropDownClosedEventHandler(
                        Sub(s, evt)
                            Me.ContextMenuStrip1.Items.AddRange(arr)
                            RemoveHandler Me.btnNewContextMenu.Closed, closedHandler
                        End Sub)
                AddHandler Me.btnNewContextMenu.Closed, closedHandler

                ' Opens the menu at the right edge of the button, aligned with its top.
                Me.btnNewContextMenu.Show(Me.btnNew, Me.btnNew.Width, 0)
            Case 1
                ' Breakdown fields skip the menu. CreateNewField returns either the new field or,
                ' if the count check fails, the currently edited field, and that one is navigated
                ' to.
                Dim fld As QDAPI.WbsField = CreateNewField(WbsFieldKind.BreakdownKind)

                Me.NavigateToField(fld.NumericID, 3)
        End Select

    End Sub

    Private Function CreateNewField(ByVal fieldKind As WbsFieldKind) As QDAPI.WbsField
        Return CreateNewField(fieldKind, Nothing)
    End Function

    ''' <summary>
    ''' Inserts a row at the selection, creates the field through the repository, registers it in
    ''' editedFields and writes it into the row. The result is not always new: an existing unnamed
    ''' free field, or ActiveEditedField after a failed count check, is returned instead and no row
    ''' is added.
    ''' </summary>
    Private Function CreateNewField(ByVal fieldKind As WbsFieldKind, ByVal mnemonic As String) As QDAPI.WbsField
        If fieldKind = WbsFieldKind.Free Then
            ' check if there is already an empty free field (without a name), if yes don't create a new one: use the existing one
            Dim emptyFreeField As QDAPI.WbsField = (From f In Me.editedFields.Values
                                                    Where f.Kind = WbsFieldKind.Free AndAlso String.IsNullOrEmpty(f.SimpleName)
                                                    Select f).FirstOrDefault
            ' Only free fields are reused this way. The first one with an empty SimpleName is
            ' shown and returned, so repeated clicks do not pile up blank free rows.
            If emptyFreeField IsNot Nothing Then
                Me.NavigateToField(emptyFreeField.NumericID, 3)
                Return emptyFreeField
            End If
        End If

        ' check the number of fields
        Dim validationFieldsCount As QDAPI.WbsFieldValidator.ValidationResult = Me.fieldsRepository.Validator.ValidateFieldsCount(Me.editedFields.Values)
        ' The validator sees editedFields before the new field is added, so it decides whether one
        ' more field is allowed.
        If Not validationFieldsCount.IsValid Then
            Me.ShowValidationError(validationFieldsCount)
            Return Me.ActiveEditedField
        End If

        ' Rows 0 and 1 are headers, so an insert never goes above row 2. lastRow is the last data
        ' row: with 3 data rows (2 to 4), lastRow = 3 + 2 - 1 = 4. Selecting row 4 inserts at row
        ' 5 (an append), while selecting row 3 inserts at row 3 and pushes the old row 3 down.
        Dim row As Integer = Math.Max(2, Me.wbView.RangeSelection.Row)
        Dim lastRow = Me.SheetRowsCounts(Me.ActiveSheetIndex) + 2 - 1
        If row = lastRow Then
            row += 1
            Me.CreateNewRow(row)
        Else
            Me.CreateNewRow(row)
        End If

        ' A given mnemonic is passed to CreateFieldInstance. Only a null or empty one is replaced
        ' by a generated unique one, and that happens after Add, so the set the validator checks
        ' already holds the new field.
        Dim fld As QDAPI.WbsField = Me.fieldsRepository.CreateFieldInstance(fieldKind, mnemonic)
        Me.editedFields.Add(fld.NumericID, fld)
        If String.IsNullOrEmpty(mnemonic) Then
            fld.Mnemonic = Me.fieldsRepository.Validator.GenerateUniqueMnemonic(fld, Me.editedFields.Values)
        End If

        ' Default name and subheader are set before FillRowForField so the new row shows them.
        Me.fieldsRepository.SetFieldDefaultNameAndSubheader(fld, Me.editedFields.Values, True)

        Me.FillRowForField(row, fld)

        Me.DisableIrrelevantCells(-1, -1)

        Return fld
    End Function

    ''' <summary>
    ''' Inserts a full row at the given index on the active sheet and fills columns 0 to 21 from the
    ''' row just below the data rows. After the insert and the count increment, that row sits at
    ''' SheetRowsCounts + 2. Example: with data rows 2 and 3 the source was row 4; inserting at row
    ''' 3 pushes it to row 5, and the count becomes 3, giving 3 + 2 = 5.
    ''' </summary>
    Private Sub CreateNewRow(ByVal row As Integer)
        Me.ActiveSheet.Cells(row, 0).EntireRow.Insert()
        Me.SheetRowsCounts(Me.ActiveSheetIndex) += 1
        Dim RowToCopy As IRange = Me.ActiveSheet.Cells(Me.SheetRowsCounts(Me.ActiveSheetIndex) + 2, 0, Me.SheetRowsCounts(Me.ActiveSheetIndex) + 2, 21)
        Dim rngToDelete = Me.ActiveSheet.Cells(row, 0, row, 21)
        RowToCopy.Copy(rngToDelete, PasteType.All, PasteOperation.None, False, False)
        ' ClearOutline drops any grouping level the copied row carried, so a new row does not join
        ' a breakdown group; ReloadBreakdownFieldsSpreadsheet does its own grouping afterwards.
        rngToDelete.EntireRow.ClearOutline()
        Me.ActiveSheet.Cells(row, 2).Select()
        Me.ActiveSheet.Cells(row, 2).EntireRow.Select()

        Me.AdaptDisplayReference()
        Me.wbView.Focus()
    End Sub

    ''' <summary>
    ''' Re-applies frozen panes, wrapping, row heights and hiding to the sheets after rows change.
    ''' Below the QDV30Enterprise level only sheet 2 is adjusted; from that level on, all three are.
    ''' </summary>
    Private Sub AdaptDisplayReference()
        Dim sheetsIndexes As New List(Of Integer)
        If Me.qdvVersion < LorsaTro.Common.LicenseVersion.QDV7Versions.QDV30Enterprise Then
            sheetsIndexes.Add(2)
        Else
            sheetsIndexes.Add(0)
            sheetsIndexes.Add(1)
            sheetsIndexes.Add(2)
        End If

        For Each shtIdx In sheetsIndexes
            Dim sht = Me.wbView.ActiveWorkbook.Worksheets(shtIdx)

            ' Three columns are always frozen, and the two header rows only when the sheet has
            ' data. The second branch tests ActiveSheet's SplitRows rather than sht's, so the
            ' active sheet's state decides for every non-empty sheet in the loop.
            If Me.SheetRowsCounts(shtIdx) = 0 Then
                ' always set freezing if no row
                sht.WindowInfo.ScrollColumn = 0
                sht.WindowInfo.SplitColumns = 3
                sht.WindowInfo.ScrollRow = 0
                sht.WindowInfo.SplitRows = 0
                sht.WindowInfo.FreezePanes = True
            ElseIf Me.SheetRowsCounts(shtIdx) > 0 And Me.ActiveSheet.WindowInfo.SplitRows = 0 Then
                ' restore freezing only if active sheet has no freezing
                sht.WindowInfo.ScrollColumn = 0
                sht.WindowInfo.SplitColumns = 3
                sht.WindowInfo.ScrollRow = 0
                sht.WindowInfo.SplitRows = 2
                sht.WindowInfo.FreezePanes = True
            End If

            sht.Cells("E:E").WrapText = True
            ' Row heights are autofitted from the first data row; a sheet holding only header rows
            ' is skipped.
            If sht.UsedRange.RowCount > 2 Then
                sht.Cells(2, 0, Me.wbView.ActiveWorkbook.Worksheets(shtIdx).UsedRange.RowCount - 1, 0).EntireRow.AutoFit()
            End If

            ' hide useless "empty" cells
            sht.Cells(sht.UsedRange.RowCount - 1, 0, Me.wbView.ActiveWorkbookSet.MaxRows - 1, 0).EntireRow.Hidden = True
            ' With the line above, everything past the used area is hidden: rows from index
            ' UsedRange.RowCount - 1 to the workbook's last row, and columns from
            ' UsedRange.ColumnCount to the last column. When the used range starts at row 0, that
            ' first hidden row is the row CreateNewRow copies from.
            sht.Cells(0, sht.UsedRange.ColumnCount, 0, Me.wbView.ActiveWorkbookSet.MaxColumns - 1).EntireColumn.Hidden = True

        Next


    End Sub
#End Region

    ''' <summary>
    ''' Builds the grid's dropdown lists, keyed by column index. Keys 13, 14, 18 and 19 are the
    ''' columns SortFieldsByColumn maps to ProgressField, ProgressStatement, DisplayContext and
    ''' EditContext. The whole list is rebuilt and handed to wbView at the end, so it must run after
    ''' editedFields is filled.
    ''' </summary>
    Private Sub CreateValidationList()
        Me.ValidationList = New SortedList(Of Integer, MyWorkbookView.ValidationListInfo)

        ' Validation list for field content as formula (telling which other fields with quantity of realisation can be used in the formula)
        Dim lstVals As New List(Of String)
        For Each fld In Me.fieldsRepository.Validator.GetValidProgressFields(Me.editedFields.Values)
            lstVals.Add(fld.Mnemonic)
        Next
        ' After Sort the empty entry comes first, giving a blank choice at the top. The list holds
        ' only the fields the validator returns as valid progress fields at the time of the call.
        lstVals.Add("")
        lstVals.Sort()
        Dim vali = New MyWorkbookView.ValidationListInfo
        vali.ListKind = MyWorkbookView.ValidationListKind.List
        vali.ValuesDelimiter = ""
        vali.ValidValues = lstVals
        Me.ValidationList.Add(13, vali)

        lstVals = New List(Of String)
        lstVals.Add("")
        lstVals.Add("Estimate")
        ' Column 14 offers a blank, Estimate, then -1 down to -20 in that order; this list is not
        ' sorted.
        For i = -1 To -20 Step -1
            lstVals.Add(i.ToString())
        Next
        vali = New MyWorkbookView.ValidationListInfo
        vali.ListKind = MyWorkbookView.ValidationListKind.List
        vali.ValuesDelimiter = ""
        vali.ValidValues = lstVals
        Me.ValidationList.Add(14, vali)

        lstVals = New List(Of String)
        lstVals.Add(My.Resources.WbsFieldManager_AllowedBranches)
        lstVals.Add(My.Resources.WbsFieldManager_AllowedMinutes)
        lstVals.Add(My.Resources.WbsFieldManager_AllowedTotals)
        lstVals.Add(My.Resources.WbsFieldManager_AllowedSharedEstimates)
        vali = New MyWorkbookView.ValidationListInfo
        ' Multiselect cells store the chosen items joined by the delimiter, so two picks A and B
        ' become "A + B".
        vali.ListKind = MyWorkbookView.ValidationListKind.MultiselectList
        vali.ValuesDelimiter = " + "
        vali.ValidValues = lstVals
        Me.ValidationList.Add(18, vali)

        ' Column 19 gets its own list instance with the same four entries as column 18.
        lstVals = New List(Of String)
        lstVals.Add(My.Resources.WbsFieldManager_AllowedBranches)
        lstVals.Add(My.Resources.WbsFieldManager_AllowedMinutes)
        lstVals.Add(My.Resources.WbsFieldManager_AllowedTotals)
        lstVals.Add(My.Resources.WbsFieldManager_AllowedSharedEstimates)
        vali = New MyWorkbookView.ValidationListInfo
        vali.ListKind = MyWorkbookView.ValidationListKind.MultiselectList
        vali.ValuesDelimiter = " + "
        vali.ValidValues = lstVals
        Me.ValidationList.Add(19, vali)

        Me.wbView.ValidationList = Me.ValidationList
    End Sub

    ''' <summary>
    ''' Order matters: menus are trimmed, the sheets are built, the read-only lock is applied to the
    ''' built sheets, and only then does navigation run. A fieldToNavigateAtLoad of -1 or less skips
    ''' navigation. Any exception is reported through Utility.MyError instead of escaping the
    ''' handler.
    ''' </summary>
    Private Sub WbsFieldManager_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            Me.hideMenusForLowerEditions()

            Me.LoadSpreadsheets()

            If Me.readOnlyMode Then
                ' this dialog can be in read only mode
                Me.MakeDialogReadOnly()
            End If

            If Me.fieldToNavigateAtLoad > -1 Then
                Me.NavigateToField(Me.fieldToNavigateAtLoad, -1)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Below the QDV40Ultimate license level the two WBS variables menu items are hidden; at or
    ''' above it their visibility is left unchanged.
    ''' </summary>
    Private Sub hideMenusForLowerEditions()
        If LorsaTro.Common.LicenseVersion.WhichVersion() < LorsaTro.Common.LicenseVersion.QDV7Versions.QDV40Ultimate Then
            Me.WBSVariablesToolStripMenuItem.Visible = False
            Me.WBSVariablesWorkbooksToolStripMenuItem.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Turns off every edit path: the buttons, the context menu and the view's edit commands, then
    ''' sets a behavior with editing off. It then locks and protects the used range of all three
    ''' sheets, so the sheets must already be loaded, as the Load handler ensures. MinRowForScrollUp
    ''' = 2 matches the two header rows.
    ''' </summary>
    Private Sub MakeDialogReadOnly()
        Me.btnOK.Enabled = False
        Me.btnApply.Visible = False
        Me.btnDelete.Visible = False
        Me.btnExport.Visible = False
        Me.btnNew.Visible = False
        Me.ContextMenuStrip1.Enabled = False
        Me.wbView.EditEnabled = False
        Me.wbView.AllowEditCommands = False
        Dim behavior = New MyWorkbookView.ViewBehavior
        behavior.AllowEditing = False
        behavior.OwnEdit = True
        behavior.MinRowForScrollUp = 2
        Me.wbView.SetBehavior(behavior)
        Me.wbView.ActiveWorkbook.Worksheets(0).UsedRange.Locked = True
        Me.wbView.ActiveWorkbook.Worksheets(1).UsedRange.Locked = True
        Me.wbView.ActiveWorkbook.Worksheets(2).UsedRange.Locked = True
        Me.wbView.ActiveWorkbook.Worksheets(0).Protect("")
        Me.wbView.ActiveWorkbook.Worksheets(1).Protect("")
        Me.wbView.ActiveWorkbook.Worksheets(2).Protect("")
    End Sub

    Private Sub LoadSpreadsheets()
        ' Setting ignoreRangeChangedEvent keeps grid writes from firing range-changed handling.
        ' Restoring the saved value in Finally keeps the caller's setting even if loading throws,
        ' so the nested Reload methods leave it as they found it.
        Dim saveIgnoreRangeChangedEvent As Boolean = Me.ignoreRangeChangedEvent
        Me.ignoreRangeChangedEvent = True

        Try
            Me.Localize()

            Me.estimate.WbsFieldsRepository.Reload()
            ' Both dictionaries are keyed by NumericID and each is filled after a fresh Reload.
            ' Dictionary.Add throws on a duplicate ID, and that exception reaches the Catch in the
            ' Load handler.
            Me.editedFields = New Dictionary(Of Integer, QDAPI.WbsField)
            For Each fld In Me.estimate.WbsFieldsRepository.GetAllFields()
                Me.editedFields.Add(fld.NumericID, fld)
            Next
            Me.estimate.WbsFieldsRepository.Reload()
            Me.originalFields = New Dictionary(Of Integer, QDAPI.WbsField)
            For Each fld In Me.estimate.WbsFieldsRepository.GetAllFields()
                Me.originalFields.Add(fld.NumericID, fld)
            Next

            Me.CreateValidationList()

            Me.CreateDefaultRow(2, True, -1)

            ' Fields are sorted once, by column 2 (mnemonic). The query is deferred, so each
            ' Reload method below enumerates it again over editedFields.
            Dim sortedFields As IOrderedEnumerable(Of QDAPI.WbsField) = WbsFieldManager.SortFieldsByColumn(Me.editedFields, 2)

            ' Each Reload method selects its own sheet, so sheet 0 (free fields) is left active
            ' after the third call.
            Me.ReloadNativeFieldsSpreadsheet(sortedFields)

            Me.ReloadBreakdownFieldsSpreadsheet(sortedFields)

            Me.ReloadFreeFieldsSpreadsheet(sortedFields)

            ' set wrapping on column E (field description) on the displayed worksheets
            Me.AdaptDisplayReference()
        Finally
            Me.ignoreRangeChangedEvent = saveIgnoreRangeChangedEvent
        End Try

    End Sub

    ''' <summary>
    ''' Clears sheet 0 down to its header rows and last row. It then appends one row for each free,
    ''' shared-estimate or shared-progress-estimate field that IsFieldAvailableToAdmin accepts, in
    ''' the sorted order.
    ''' </summary>
    Private Sub ReloadFreeFieldsSpreadsheet(ByVal sortedFields As IOrderedEnumerable(Of QDAPI.WbsField))
        Dim saveIgnoreRangeChangedEvent As Boolean = Me.ignoreRangeChangedEvent
        Me.ignoreRangeChangedEvent = True

        Try
            Me.wbView.DisplayReference = Nothing
            ' The sheet must be selected first, because DeleteNonHeaderRows, CreateNewRow and the
            ' SheetRowsCounts writes all act on ActiveSheet or ActiveSheetIndex.
            Me.wbView.ActiveWorkbook.Sheets(0).Select()
            Me.DeleteNonHeaderRows(0)

            Me.HideColumnsForFreeFields()

            Dim RowIdx As Integer = 2 ' start row has header

            For Each fld In sortedFields
                Select Case fld.Kind
                    Case WbsFieldKind.Free, WbsFieldKind.ForSharedEstimateKind, WbsFieldKind.ForSharedProgressEstimateKind
                        ' fill FreeValues worksheet
                        If Me.fieldsRepository.IsFieldAvailableToAdmin(fld) Then
                            Me.CreateNewRow(RowIdx)
                            Me.FillRowForField(RowIdx, fld)

                            RowIdx += 1
                        End If
                End Select
            Next

            ' CreateNewRow already counts each row, but this assignment sets the final value.
            ' Example: writing 3 rows leaves RowIdx at 5, so the count is 3.
            Me.SheetRowsCounts(Me.ActiveSheetIndex) = RowIdx - 2

            Me.DisableIrrelevantCells(-1, -1)

            Me.AdaptDynamicValidationLists(-1, -1)

        Finally
            Me.ignoreRangeChangedEvent = saveIgnoreRangeChangedEvent
        End Try
    End Sub

    ''' <summary>
    ''' Fills sheet 1 with breakdown fields available to admin whose BreakdownInfo.Kind is not Free.
    ''' A multicolumn master field is followed by one row per discrete-value field of its master
    ''' breakdown, ordered by DiscreteValue.Value, and those rows are grouped under it.
    ''' </summary>
    Private Sub ReloadBreakdownFieldsSpreadsheet(ByVal sortedFields As IOrderedEnumerable(Of QDAPI.WbsField))
        Dim saveIgnoreRangeChangedEvent As Boolean = Me.ignoreRangeChangedEvent
        Me.ignoreRangeChangedEvent = True

        Try
            Me.wbView.DisplayReference = Nothing
            Me.wbView.ActiveWorkbook.Sheets(1).Select()
            Me.DeleteNonHeaderRows(1)

            Me.HideColumnsForBreakdownFields()

            Dim RowIdx As Integer = 2 ' start row has header

            For Each fld In sortedFields
                If fld.Kind = WbsFieldKind.BreakdownKind AndAlso Me.fieldsRepository.IsFieldAvailableToAdmin(fld) AndAlso fld.BreakdownInfo.Kind <> WbsBreakdownFieldKind.Free Then
                    Me.CreateNewRow(RowIdx)
                    Me.FillRowForField(RowIdx, fld)
                    RowIdx += 1

                    If fld.IsMulticolumnBreakdownMasterField Then
                        ' Example: a master written at row 2 leaves RowIdx at 3. Three
                        ' discrete-value fields then fill rows 3 to 5, which become one outline
                        ' group with the master row above as summary. With no discrete values,
                        ' bottom is 2, below top 3, and no group is made.
                        Dim groupTopRowIdx = RowIdx
                        Dim allDiscreteValues = From f In fld.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues
                                                Order By f.BreakdownInfo.DiscreteValue.Value
                        For Each discreteValuesFld In allDiscreteValues
                            Me.CreateNewRow(RowIdx)
                            Me.FillRowForField(RowIdx, discreteValuesFld)
                            RowIdx += 1
                        Next

                        Dim groupBottomRowIdx = RowIdx - 1
                        If groupBottomRowIdx >= groupTopRowIdx Then
                            Me.ActiveSheet.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
                            Me.ActiveSheet.Cells(groupTopRowIdx, 0, groupBottomRowIdx, 0).EntireRow.Group()
                        End If
                    End If
                End If

            Next
            ' Collapses every group to level 1 once all rows exist, so only master rows show until
            ' a group is expanded.
            Me.ActiveSheet.Outline.ShowLevels(1, 0)

            Me.SheetRowsCounts(Me.ActiveSheetIndex) = RowIdx - 2

            Me.DisableIrrelevantCells(-1, -1)

            ' if in edition for exemple, another item is/was selected, then adapt the content of the combos that behave in a dynamic way
            Me.AdaptDynamicValidationLists(-1, -1)
        Finally
            Me.ignoreRangeChangedEvent = saveIgnoreRangeChangedEvent
        End Try
    End Sub

    ''' <summary>
    ''' Fills sheet 2 with WbsKind fields available to admin whose NumericID is also a key of
    ''' defaultFields; other native fields get no row.
    ''' </summary>
    Private Sub ReloadNativeFieldsSpreadsheet(ByVal sortedFields As IOrderedEnumerable(Of QDAPI.WbsField))
        Dim saveIgnoreRangeChangedEvent As Boolean = Me.ignoreRangeChangedEvent
        Me.ignoreRangeChangedEvent = True

        Try
            Me.wbView.DisplayReference = Nothing
            Me.wbView.ActiveWorkbook.Sheets(2).Select()
            Me.DeleteNonHeaderRows(2)

            Me.HideColumnsForNativeFields()

            Dim RowIdx As Integer = 2 ' start row has header

            For Each fld In sortedFields
                If fld.Kind = WbsFieldKind.WbsKind AndAlso Me.fieldsRepository.IsFieldAvailableToAdmin(fld) Then

                    ' select only the native fields that are among the default fields
                    If Me.defaultFields.ContainsKey(fld.NumericID) Then
                        ' fill NativeFields worksheet
                        Me.CreateNewRow(RowIdx)
                        Me.FillRowForField(RowIdx, fld)
                        RowIdx += 1
                    End If
                End If

            Next

            Me.SheetRowsCounts(Me.ActiveSheetIndex) = RowIdx - 2

            Me.DisableIrrelevantCells(-1, -1)

            ' if in edition for exemple, another item is/was selected, then adapt the content of the combos that behave in a dynamic way
            Me.AdaptDynamicValidationLists(-1, -1)
        Finally
            Me.ignoreRangeChangedEvent = saveIgnoreRangeChangedEvent
        End Try
    End Sub

    ''' <summary>
    ''' Maps a grid column index to the field property used as sort key. Columns without a case (0,
    ''' 15 and above 19) fall back to the mnemonic, like column 2. The key is typed Object, so
    ''' values are compared boxed through the default comparer. Order By keeps fields with equal
    ''' keys in the order Fields.Values yields them.
    ''' </summary>
    Private Shared Function SortFieldsByColumn(ByVal Fields As Dictionary(Of Integer, QDAPI.WbsField), ByVal column As Integer) As IOrderedEnumerable(Of QDAPI.WbsField)
        Dim sortKey As Func(Of QDAPI.WbsField, Object) = Nothing
        Select Case column
            Case 1
                sortKey = Function(fld) fld.NumericID
            Case 2
                sortKey = Function(fld) fld.Mnemonic
            Case 3
                sortKey = Function(fld) fld.FieldName
            Case 4
                sortKey = Function(fld) fld.SubHeader
            Case 7
                sortKey = Function(fld) fld.HasFormula
            Case 8
                sortKey = Function(fld) fld.ReturnValueToQuantityOfEstimate
            Case 9
                sortKey = Function(fld) fld.ReturnValueToQuantityOfProgress
            Case 10
                sortKey = Function(fld) fld.Formula
            Case 11
                sortKey = Function(fld) fld.ConditionalFormula
            Case 12
                sortKey = Function(fld) fld.ShowInTotals
            Case 13
                sortKey = Function(fld) fld.ProgressField
            Case 14
                sortKey = Function(fld) fld.ProgressStatement
            Case 16
                sortKey = Function(fld) fld.VisibleInEstimate
            Case 17
                sortKey = Function(fld) fld.VisibleInProgress
            Case 18
                sortKey = Function(fld) fld.DisplayContext
            Case 19
                sortKey = Function(fld) fld.EditContext
            Case 5
                sortKey = Function(fld) fld.Comment
            Case 6
                sortKey = Function(fld) fld.DataType
            Case Else ' is the same as case 2
                sortKey = Function(fld) fld.Mnemonic
        End Select

        Return (From fld In Fields.Values Order By sortKey(fld))
    End Function

    ''' <summary>
    ''' Deletes every used row of the given sheet except the two header rows and the last used row,
    ''' which CreateNewRow copies from. The Nothing check covers the case where no row is left to
    ''' delete. The count reset targets ActiveSheetIndex, not sheetIndex, so callers select the
    ''' sheet first.
    ''' </summary>
    Private Sub DeleteNonHeaderRows(ByVal sheetIndex As Integer)
        Dim sht = Me.wbView.ActiveWorkbook.Worksheets(sheetIndex)
        Dim rossed As IRange = sht.Cells(0, 0, 1, 0).EntireRow
        Dim rngToDelete As IRange = sht.UsedRange.Subtract(rossed)
        Dim rngLast As IRange = sht.Cells(sht.UsedRange.Row + sht.UsedRange.RowCount - 1, 0).EntireRow
        rngToDelete = rngToDelete.Subtract(rngLast)
        If rngToDelete IsNot Nothing Then
            rngToDelete.EntireRow.Delete()
        End If
        Me.SheetRowsCounts(Me.ActiveSheetIndex) = 0
    End Sub

    Private Sub HideColumnsForNativeFields()
    End Sub

    Private Sub HideColumnsForBreakdownFields()
    End Sub

    Private Sub HideColumnsForFreeFields()
    End Sub

End Class
