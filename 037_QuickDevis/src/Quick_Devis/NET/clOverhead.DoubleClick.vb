' Turns double-clicks and property edits on estimate worksheets into the matching popup dialogs,
' then writes the user's choices back into the sheet. The sheet kind comes from the tag text in
' cell IV2, and the clicked address picks the editor. Each editor unprotects the worksheet, shows
' a modal dialog at the mouse cursor, and applies the result only on OK. Most single-value edits
' go through clGuiConnector.EndEdit inside a clUndo transaction that is rolled back if the edit
' throws. Column editors return True on OK so that EditProperties can re-run the return-column
' check afterwards.
Imports SpreadsheetGear
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports Microsoft.Office.Interop

Imports LorsaTro.Data

Namespace Quick_Devis.NET
Partial Public Class clOverhead

    ''' <summary>
    ''' Handles double-click in cell.
    ''' </summary>
    ''' <remarks>
    ''' This will popup controls as needed for certain Worksheet/Cell
    ''' combinations.
    ''' </remarks>
    Public Sub DoubleClick()

        ' Popups open only on header fields drawn with a double bottom border and a fill colour on
        ' their merge area; any other cell falls through to the planner check at the end.
        If wbView.ActiveCell.MergeArea.Borders(SpreadsheetGear.BordersIndex.EdgeBottom).LineStyle = LineStyle.Double And wbView.ActiveCell.MergeArea.Interior.ColorIndex <> SpreadsheetGear.XlColorIndex.xlColorIndexNone Then

            ' IV2 holds the sheet-kind tag, and each branch below compares against it, so a sheet
            ' whose tag differs from every listed value gets no popup.
            If wbView.ActiveWorksheet.Cells("IV2").Text = "CURRENCIES" Then
                If wbView.ActiveCell.Address = "$F$3" Then 'MachineCurrency
                    ' A merge-area border colour index of 2 marks the field as unlocked; failing
                    ' that, the column profile named "Defaults" must report the field as editable.
                    ' The same two-part test guards every editor below.
                    If wbView.ActiveCell.MergeArea.Borders.ColorIndex = 2 OrElse MelneRia.OverheadUtilities.GetColumnProfile(estimate, wbView.ActiveWorksheet, "Defaults").Editable Then
                        EnterDefaultCurrency(wbView.ActiveCell)
                    End If
                    ' Exit even when the field is locked, so a locked default cell never falls
                    ' through to the other checks.
                    Exit Sub
                End If

            ElseIf wbView.ActiveWorksheet.Cells("IV2").Text = "MATERIAL" OrElse wbView.ActiveWorksheet.Cells("IV2").Text = "WORKFORCE" OrElse wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEM" OrElse wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEW" Then
                ' AndAlso binds tighter than OrElse, so this reads as (E3 on MATERIAL, WORKFORCE
                ' or TIMEFRAMEW) or (J3 on TIMEFRAMEM). The monthly timeframe sheet keeps its
                ' header fields five columns further right than the weekly one.
                If wbView.ActiveCell.Address = "$E$3" AndAlso (wbView.ActiveWorksheet.Cells("IV2").Text = "MATERIAL" OrElse wbView.ActiveWorksheet.Cells("IV2").Text = "WORKFORCE" OrElse wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEW") OrElse wbView.ActiveCell.Address = "$J$3" AndAlso wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEM" Then 'code
                    If wbView.ActiveCell.MergeArea.Borders.ColorIndex = 2 OrElse MelneRia.OverheadUtilities.GetColumnProfile(estimate, wbView.ActiveWorksheet, "Defaults").Editable Then
                        EnterDefaultKind(wbView.ActiveCell)
                    End If
                    Exit Sub
                ElseIf wbView.ActiveCell.Address = "$J$1" AndAlso wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEM" OrElse wbView.ActiveCell.Address = "$E$1" AndAlso wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEW" Then 'StartDate
                    If wbView.ActiveCell.MergeArea.Borders.ColorIndex = 2 OrElse MelneRia.OverheadUtilities.GetColumnProfile(estimate, wbView.ActiveWorksheet, "StartDate").Editable Then
                        ' Date.MinValue and an empty string are passed as the initial arguments,
                        ' so the called editor is given no preset date.
                        EditStartDateOfTimeFrame(Date.MinValue, "")
                    End If
                    Exit Sub
                ElseIf wbView.ActiveCell.Address = "$J$2" AndAlso wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEM" OrElse wbView.ActiveCell.Address = "$E$2" AndAlso wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEW" Then
                    If wbView.ActiveCell.MergeArea.Borders.ColorIndex = 2 OrElse MelneRia.OverheadUtilities.GetColumnProfile(estimate, wbView.ActiveWorksheet, "NrOfPeriods").Editable Then
                        EditDurationOfTimeFrame(0, "") 'NrOfPeriods
                    End If
                    Exit Sub
                End If
            End If

            ' The unit of the list is I3 on the workforce sheet and H3 on the weekly timeframe
            ' sheet. The non-short-circuit And still binds tighter than OrElse, giving two
            ' address/tag pairs.
            If wbView.ActiveWorksheet.Cells("IV2").Text = "WORKFORCE" And wbView.ActiveCell.Address = "$I$3" OrElse wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEW" And wbView.ActiveCell.Address = "$H$3" Then 'UnitOfTheList 
                If wbView.ActiveCell.MergeArea.Borders.ColorIndex = 2 OrElse MelneRia.OverheadUtilities.GetColumnProfile(estimate, wbView.ActiveWorksheet, "UnitOfTheList").Editable Then
                    EnterUnitOfTheList(wbView.ActiveCell)
                End If
                Exit Sub
            ElseIf wbView.ActiveWorksheet.Cells("IV2").Text = "LIST BOX" And wbView.ActiveCell.Address = "$B$3" Then

                ' Unlike the other fields, the list-box field ignores the column profile and opens
                ' only when the cell's border colour marks it unlocked.
                If wbView.ActiveCell.MergeArea.Borders.ColorIndex <> 2 Then Exit Sub 'CellLocked
                Dim myfrmEnterMultipleField As New frmEnterMultipleField(estimate, wbView.ActiveCell, True, False, False, True, False, False, False, False, Nothing)

                If myfrmEnterMultipleField.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    ' Unlike the other editors in this class, this path calls InitUndoStack
                    ' instead of opening an undo transaction.
                    clUndo.InitUndoStack()
                    wbView.ActiveWorksheet.Unprotect()

                    ' Joins the chosen items into one comma-separated string. For items "A" and
                    ' "B" the loop builds "A,B,", and the trim that follows leaves "A,B".
                    Dim strValues As String = ""
                    For Each item As String In myfrmEnterMultipleField.fieldItems
                        strValues = String.Concat(strValues, item, ",")
                    Next
                    strValues = strValues.TrimEnd(","c)

                    ' The definition is stored across fixed cells: the multiple-columns flag in
                    ' A10, the field in B9, the item list in B10 and the displayed name in B3.
                    wbView.ActiveWorksheet.Cells("A10").Value = myfrmEnterMultipleField.MultipleCols
                    wbView.ActiveWorksheet.Cells("B9").Value = myfrmEnterMultipleField.Field
                    wbView.ActiveWorksheet.Cells("B10").Value = strValues
                    wbView.ActiveWorksheet.Cells("B3").Value = myfrmEnterMultipleField.ShownFieldName
                    wbView.ActiveWorksheet.Protect()
                    ' Flags the sheet as modified so that the change is noticed later.
                    SheetEdited = True
                End If
                myfrmEnterMultipleField.Dispose()
                Exit Sub
            End If
        End If

        ' PLANNER sheets skip the header test above. A double-click there edits the distribution
        ' curve, but only while editing and while the matching menu command is enabled.
        If wbView.ActiveWorksheet.Cells("IV2").Text = ("PLANNER") Then
            If CurrentlyEditing AndAlso frmEstimate.SetDistributionCurveToolStripMenuItem.Enabled Then

                RepartitionCurve()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Edits the properties of the active column, depending on its kind.
    ''' </summary>
    ''' <remarks>
    ''' This will popup controls as needed.
    ''' </remarks>
    Public Sub EditProperties()

        ' Unprotects the sheet for the whole dispatch and protects it again at the end. The called
        ' editors also unprotect and protect the sheet themselves.
        wbView.ActiveWorksheet.Unprotect()
        Dim ckind As QDAPI.Estimate.SortOfColumn
        ' Looks up the column kind of the active cell's column, and the Select Case picks the
        ' editor from that kind. UnknownColumn does nothing.
        ckind = estimate.GetColumnKind(wbView.ActiveWorksheet, wbView.ActiveCell.Column)

        Select Case ckind

            Case QDAPI.Estimate.SortOfColumn.SetOfFieldsColumn ' Output columns
                ' Output columns are edited from their merged header in row index 4. MergeArea(0,
                ' 0) takes the top-left cell of that merge.
                EnterSetOfField(wbView.ActiveWorksheet.Cells(4, wbView.RangeSelection.Column).MergeArea(0, 0))

            Case QDAPI.Estimate.SortOfColumn.FieldsColumn ' Breakdown columns

                EnterColumn(wbView.RangeSelection)

            Case QDAPI.Estimate.SortOfColumn.CostColumn, QDAPI.Estimate.SortOfColumn.ReturnColumn ' Cost columns
                If EnterCostColumn(wbView.ActiveCell) Then
                    ' Saves Initialized before CheckReturnColumns and restores it afterwards, so
                    ' that the check cannot leave the flag changed. The check runs only when the
                    ' dialog returned OK.
                    Dim sinit As Object = Initialized
                    estimate.CheckReturnColumns(wbView.ActiveWorksheet)
                    Initialized = sinit
                End If
            Case QDAPI.Estimate.SortOfColumn.SlaveColumn ' Slave columns
                If EnterSlaveColumn(wbView.ActiveCell) Then
                    Dim sinit As Object = Initialized
                    estimate.CheckReturnColumns(wbView.ActiveWorksheet)
                    Initialized = sinit
                End If
            Case QDAPI.Estimate.SortOfColumn.FreeColumn
                EnterFreeColumn(wbView.ActiveCell)

            Case QDAPI.Estimate.SortOfColumn.UnknownColumn
        End Select

        wbView.ActiveWorksheet.Protect()
    End Sub

    ''' <summary>
    ''' Process the popup controls for the default currency
    ''' in cell F3 of the currencies sheet.
    ''' </summary>
    ''' <param name="cell">The cell containing the default.</param>
    Private Sub EnterDefaultCurrency(ByVal cell As SpreadsheetGear.IRange)
        ' Every code path of this editor sits inside Try/Finally, so the worksheet is protected
        ' again even if the dialog or the edit throws.
        Dim ws As SpreadsheetGear.IWorksheet
        ws = cell.Worksheet

        ws.Unprotect()
        Try
            Dim nbOfRows As Integer = estimate.GetNbOfRows(ws)
            Dim listEntries As New List(Of String)

            ' Data rows start at row index 11 and span the number of rows that GetNbOfRows
            ' reports. For 3 rows, the loop visits indices 11 to 13.
            For row As Integer = 11 To 11 + nbOfRows - 1

                ' A row whose column B formula does not yet start with the lookup on $F$3 gets
                ' that formula installed. First its current value times the rate in IN3 is stored
                ' in column index 247, which is column IN. Then the formula is copied from the row
                ' just below the data.
                If Not ws.Cells(row, 2).Formula.StartsWith("=IF(ISNA(VLOOKUP($F$3") Then 'Not Overhead
                    Dim currencyRate As Double = ws.Cells("IN3").Value
                    ws.Cells(row, 247).Value = ws.Cells(row, 2).Value * currencyRate
                    ws.Cells(11 + nbOfRows, 2).Copy(ws.Cells(row, 2), SpreadsheetGear.PasteType.Formulas)
                End If
                ' Column A holds the currency names offered by the dialog. Every data row is
                ' listed, including the rows changed above.
                listEntries.Add(ws.Cells(row, 0).Text)
            Next
            Dim dlg As New frmCurrencyOfEstimate(listEntries, cell)

            dlg.Location = System.Windows.Forms.Cursor.Position
            Dim ok As DialogResult = dlg.ShowDialog()
            ' The value is read before Dispose. It is used only when the result is OK.
            Dim newcurrency As String = dlg.NewValue
            dlg.Dispose()

            If ok = System.Windows.Forms.DialogResult.OK Then
                ' The undo entry text is built from the new value, and the transaction covers only
                ' the EndEdit call.
                clUndo.BeginTransaction(String.Format(My.Resources.Undo_Entry, newcurrency), GetPositionInfo(Nothing))
                Try
                    clGuiConnector.EndEdit(cell, newcurrency, False)
                    clUndo.CommitTransaction()
                Catch ex As System.Exception
                    clUndo.RollBackTransaction()
                    MyError(ex)
                End Try
            End If
        Finally
            ws.Protect()
        End Try
    End Sub

    ''' <summary>
    ''' Process the popup controls for default settings
    ''' in cells E3 or J3 of a standard sheet.
    ''' </summary>
    ''' <param name="cell">The cell containing the default.</param>
    Private Sub EnterDefaultKind(ByVal cell As SpreadsheetGear.IRange)
        Dim ws As SpreadsheetGear.IWorksheet
        ws = cell.Worksheet

        ws.Unprotect()
        Try
            Dim nbOfRows As Integer = estimate.GetNbOfRows(ws)
            Dim listEntries As New List(Of String)

            ' Collects the names offered by the dialog from column A. Header rows are skipped, and
            ' so are blank names, except on the first data row (index 11), which is always listed.
            For row As Integer = 11 To 11 + nbOfRows - 1

                If Not estimate.RowIsAHeaderRow(ws, row) Then 'Not header?
                    If row = 11 OrElse ws.Cells(row, 0).Text <> "" Then
                        listEntries.Add(ws.Cells(row, 0).Text)
                    End If
                End If
            Next
            Dim dlg As New frmCurrencyOfEstimate(listEntries, cell)

            dlg.Location = System.Windows.Forms.Cursor.Position
            Dim ok As DialogResult = dlg.ShowDialog()
            Dim newkind As String = dlg.NewValue
            dlg.Dispose()

            If ok = System.Windows.Forms.DialogResult.OK Then
                clUndo.BeginTransaction(String.Format(My.Resources.Undo_Entry, newkind), GetPositionInfo(Nothing))
                Try
                    If IsNumeric(newkind) Then 'Accept null and numeric sortofamount
                        newkind = "'" & newkind
                    End If
                    clGuiConnector.EndEdit(cell, newkind, False)
                    clUndo.CommitTransaction()
                Catch ex As System.Exception
                    clUndo.RollBackTransaction()
                    MyError(ex)
                End Try
            End If
        Finally
            ws.Protect()
        End Try
    End Sub


    ''' <summary>
    ''' Lets the user pick a new workforce unit from WorkforceUnits for the list-unit cell. It then
    ''' rescales the row quantities from the old unit to the new one.
    ''' </summary>
    Private Sub EnterUnitOfTheList(ByVal cell As SpreadsheetGear.IRange)
        Dim ws As SpreadsheetGear.IWorksheet
        ws = cell.Worksheet

        ws.Unprotect()
        Try
            ' The old unit is read before the dialog opens, because the conversion below needs the
            ' value from before the change.
            Dim oldunit As String = cell.Text
            Dim dlg As New frmCurrencyOfEstimate(WorkforceUnits, cell)

            dlg.Location = System.Windows.Forms.Cursor.Position
            Dim ok As DialogResult = dlg.ShowDialog()
            Dim newunit As String = dlg.NewValue
            dlg.Dispose()

            If ok = System.Windows.Forms.DialogResult.OK Then
                clUndo.BeginTransaction(String.Format(My.Resources.Undo_Entry, newunit), GetPositionInfo(Nothing))
                Try

                    clUndo.UnitOfTheList(cell, newunit)
                    ' Quantities are rescaled inside the undo transaction, using the unit captured
                    ' before the dialog, so they are not rescaled when the unit change fails.
                    AdaptAllBasicUnits(ws, oldunit, newunit)
                    clUndo.CommitTransaction()
                Catch ex As System.Exception
                    clUndo.RollBackTransaction()
                    MyError(ex)
                End Try
            End If
        Finally
            ws.Protect()
        End Try
    End Sub

    ''' <summary>
    ''' Converts each data row's quantity in column index 3 using the hour factors in
    ''' WorkforceUnitInHour. Rows are matched by their unit text in column index 2.
    ''' </summary>
    Friend Sub AdaptAllBasicUnits(ByVal sheet As SpreadsheetGear.IWorksheet, ByVal oldvalue As String, ByVal newvalue As String)

        Dim lastrow As Integer = estimate.GetNbOfRows(sheet)
        ' IndexOf returns -1 for a unit that is not in WorkforceUnits. The check below then leaves
        ' the row untouched.
        Dim itemNew As Integer = Array.IndexOf(WorkforceUnits, newvalue)
        Dim itemOld As Integer = Array.IndexOf(WorkforceUnits, oldvalue)

        For row As Integer = 11 To 11 + lastrow - 1
            Dim qty As Double = sheet.Cells(row, 3).Value
            Dim iunit As Integer = Array.IndexOf(WorkforceUnits, sheet.Cells(row, 2).Text)
            If itemNew >= 0 And itemOld >= 0 And iunit >= 0 Then
                ' When both the row's unit and the new unit are worth at most one hour, the
                ' quantity becomes the ratio of their factors and the old quantity is ignored.
                ' Otherwise the quantity is scaled by old factor over new factor: with factors 8
                ' and 1, a quantity of 2 becomes 16.
                If WorkforceUnitInHour(iunit) <= 1 And WorkforceUnitInHour(itemNew) <= 1 Then
                    qty = WorkforceUnitInHour(iunit) / WorkforceUnitInHour(itemNew)
                Else
                    qty = qty * WorkforceUnitInHour(itemOld) / WorkforceUnitInHour(itemNew)
                End If
                ' Cells holding a formula keep that formula and are never overwritten by the
                ' computed quantity.
                If Not sheet.Cells(row, 3).HasFormula Then
                    sheet.Cells(row, 3).Value = qty
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Process the popup controls for column insertion or
    ''' removal of the "set" of sub-columns for output columns
    ''' in a standard sheet.
    ''' </summary>
    ''' <param name="cell">The merged header cell of the output column set.</param>
    Private Sub EnterSetOfField(ByVal cell As SpreadsheetGear.IRange)
        Dim ws As SpreadsheetGear.IWorksheet
        ws = cell.Worksheet
        Dim selected As Boolean = False
        Dim col As Integer
        ' Checks the header names in row index 7 across the merged set. A set that holds neither a
        ' _TotalCost nor a _TotalSellingPrice column is not edited through the dialog.
        For col = cell.MergeArea.Column To cell.MergeArea.Column + cell.MergeArea.ColumnCount - 1
            If ws.Cells(7, col).Text.EndsWith("_TotalCost") Then
                selected = True
            ElseIf ws.Cells(7, col).Text.EndsWith("_TotalSellingPrice") Then
                selected = True
            End If
        Next
        If selected = False Then

            ' Selects that whole set, deletes it and inserts a new set of fields. This path
            ' returns before the sheet is unprotected.
            cell.MergeArea.Select()
            DeleteSelectedFields(-1)
            InsertSetOfFields()
            Exit Sub
        End If

        ws.Unprotect()

        Dim selectedSheetName As String = ws.Cells("IV2").Text
        Dim isMaterial As Boolean
        ' These sheet tags mark material-type sets, which the dialog shows with negotiation,
        ' rebate and public-cost options instead of time options.
        Select Case selectedSheetName
            Case "MANUFACTURERS", "FAMILIES", "SUPPLIERS", "USER DEFINED FIELDS"
                isMaterial = True
            Case Else
                isMaterial = False
        End Select

        Dim dlg As New frmEnterSetOfField(estimate, cell, isMaterial)

        dlg.Location = System.Windows.Forms.Cursor.Position

        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            ' Walks right to left so that deleting a column does not shift the columns still to be
            ' visited. Each optional sub-column is removed when its checkbox is cleared.
            For col = cell.MergeArea.Column + cell.MergeArea.ColumnCount - 1 To cell.MergeArea.Column Step -1
                If ws.Cells(7, col).Text.EndsWith("_Coefficient") OrElse
                    ws.Cells(7, col).Text.EndsWith("_CoefficientPct") Then
                    ' Coefficient columns belong to the negotiation checkbox in material sets and
                    ' to the efficiency checkbox in other sets.
                    If (dlg.IsMaterialSetOfField AndAlso Not dlg.chkNegotiation.Checked) OrElse (Not dlg.IsMaterialSetOfField AndAlso Not dlg.chkEfficiency.Checked) Then

                        DeleteSelectedFields(col)
                    End If
                ElseIf ws.Cells(7, col).Text.EndsWith("_Rebate") Then
                    If Not dlg.chkRebate.Checked Then
                        DeleteSelectedFields(col)
                    End If

                ElseIf ws.Cells(7, col).Text.EndsWith("_PublicCost") Then
                    If Not dlg.chkPublicCost.Checked Then
                        DeleteSelectedFields(col)
                    End If

                ElseIf ws.Cells(7, col).Text.EndsWith("_CostAfterRebate") Then
                    If Not dlg.chkCostAfterRebate.Checked Then
                        DeleteSelectedFields(col)
                    End If

                ElseIf ws.Cells(7, col).Text.EndsWith("_GrossTime") Then
                    If Not dlg.chkGrossTime.Checked Then
                        DeleteSelectedFields(col)
                    End If

                ElseIf ws.Cells(7, col).Text.EndsWith("_TotalTime") Then
                    If Not dlg.chkTotalTime.Checked Then
                        DeleteSelectedFields(col)
                    End If
                End If
            Next

            ' A second right-to-left pass clears each checkbox whose column is still present.
            ' After this pass, only options that are checked but have no column yet remain checked
            ' for the insertion step.
            For col = cell.MergeArea.Column + cell.MergeArea.ColumnCount - 1 To cell.MergeArea.Column Step -1

                If ws.Cells(7, col).Text.EndsWith("_Coefficient") OrElse
                       ws.Cells(7, col).Text.EndsWith("_CoefficientPct") Then

                    If (dlg.IsMaterialSetOfField AndAlso Not dlg.chkNegotiation.Checked) OrElse (Not dlg.IsMaterialSetOfField AndAlso Not dlg.chkEfficiency.Checked) Then
                        DeleteSelectedFields(col)
                    Else
                        dlg.chkNegotiation.Checked = False
                        dlg.chkEfficiency.Checked = False
                    End If

                ElseIf ws.Cells(7, col).Text.EndsWith("_Rebate") Then
                    If Not dlg.chkRebate.Checked Then
                        DeleteSelectedFields(col)
                    Else
                        dlg.chkRebate.Checked = False
                    End If

                ElseIf ws.Cells(7, col).Text.EndsWith("_PublicCost") Then
                    If Not dlg.chkPublicCost.Checked Then
                        DeleteSelectedFields(col)
                    Else
                        dlg.chkPublicCost.Checked = False
                    End If

                ElseIf ws.Cells(7, col).Text.EndsWith("_CostAfterRebate") Then
                    If Not dlg.chkCostAfterRebate.Checked Then
                        DeleteSelectedFields(col)
                    Else
                        dlg.chkCostAfterRebate.Checked = False
                    End If

                ElseIf ws.Cells(7, col).Text.EndsWith("_GrossTime") Then
                    If Not dlg.chkGrossTime.Checked Then
                        DeleteSelectedFields(col)
                    Else
                        dlg.chkGrossTime.Checked = False
                    End If

                ElseIf ws.Cells(7, col).Text.EndsWith("_TotalTime") Then
                    If Not dlg.chkTotalTime.Checked Then
                        DeleteSelectedFields(col)
                    Else
                        dlg.chkTotalTime.Checked = False
                    End If
                End If
            Next

            ' Inserts one column for each option still checked. The name is built as the set name
            ' plus a suffix, and the display flags choose between the _CoefficientPct and
            ' _Coefficient suffixes.
            If dlg.IsMaterialSetOfField Then
                If dlg.chkNegotiation.Checked Then
                    InsertColumnswithbreakdown1(dlg.SetOfField & If(estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.PercentInOutput), "_CoefficientPct", "_Coefficient"), "", Nothing, False, False, True)
                End If
                If dlg.chkCostAfterRebate.Checked Then
                    InsertColumnswithbreakdown1(dlg.SetOfField & "_CostAfterRebate", "", Nothing, False, False, True)
                End If
                If dlg.chkRebate.Checked Then
                    InsertColumnswithbreakdown1(dlg.SetOfField & "_Rebate", "", Nothing, False, False, True)
                End If
                If dlg.chkPublicCost.Checked Then
                    InsertColumnswithbreakdown1(dlg.SetOfField & "_PublicCost", "", Nothing, False, False, True)
                End If
            Else
                ' For non-material sets, the time options are total time, efficiency coefficient
                ' and gross time.
                If dlg.chkTotalTime.Checked Then
                    InsertColumnswithbreakdown1(dlg.SetOfField & "_TotalTime", "", Nothing, False, False, True)
                End If
                If dlg.chkEfficiency.Checked Then
                    InsertColumnswithbreakdown1(dlg.SetOfField & If(estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.EfficiencyInPercent), "_CoefficientPct", "_Coefficient"), "", Nothing, False, False, True)
                End If
                If dlg.chkGrossTime.Checked Then
                    InsertColumnswithbreakdown1(dlg.SetOfField & "_GrossTime", "", Nothing, False, False, True)
                End If

            End If
        End If
        dlg.Dispose()
        ws.Protect()
    End Sub

    ''' <summary>
    ''' Process the popup controls for column insertion or removal
    ''' of breakdown columns in a standard sheet.
    ''' </summary>
    ''' <param name="cell">The selected range in the breakdown columns.</param>
    Private Sub EnterColumn(ByVal cell As SpreadsheetGear.IRange)
        Dim ws As SpreadsheetGear.IWorksheet
        ws = cell.Worksheet
        ws.Unprotect()

        Dim alloweditems As Boolean = False
        Select Case wbView.ActiveWorksheet.Cells("IV2").Text
            Case "FAMILIES", "MANUFACTURERS", "SUPPLIERS", "USER DEFINED FIELDS"
                alloweditems = False
        End Select


        ' Only columns to the right of the last non-removable column can be breakdown-edited. The
        ' selection is cut down to that span.
        Dim firstcol As Integer = QDAPI.Estimate.GetLastNonRemovableColumn(ws)
        Dim lastcol As Integer = QDAPI.Estimate.GetLastColumn(ws)
        Dim selection As SpreadsheetGear.IRange = wbView.RangeSelection.Intersect(ws.Cells(0, firstcol + 1, 0, lastcol).EntireColumn)

        ' If the selection lies wholly inside the fixed columns, the intersection is Nothing and
        ' no dialog is shown.
        If selection IsNot Nothing Then
            If selection.Address <> wbView.RangeSelection.Address Then
                wbView.RangeSelection = selection
            End If
            Dim dlg As New frmEnterMultipleField(estimate, cell, False, False, False, False, False, alloweditems, False, False, Nothing)


            ' Captures the definition the dialog starts with, so that it can be compared with the
            ' result once the dialog closes.
            Dim oldBreakdownfield As String = dlg.BreakdownField
            Dim oldField As String = dlg.Field
            Dim oldfieldItems As List(Of String) = dlg.fieldItems
            Dim oldMulticols As Boolean = dlg.MultipleCols

            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim definitionchanged As Boolean = False
                If oldBreakdownfield <> dlg.BreakdownField Then definitionchanged = True
                If oldField <> dlg.Field Then definitionchanged = True
                If oldfieldItems.Count <> dlg.fieldItems.Count Then definitionchanged = True
                If oldMulticols <> dlg.MultipleCols Then definitionchanged = True

                ' Items are compared one by one only when the counts match, so the index i is
                ' always valid in both lists.
                If definitionchanged = False Then
                    For i As Integer = 0 To oldfieldItems.Count - 1
                        If oldfieldItems(i) <> dlg.fieldItems(i) Then definitionchanged = True
                    Next i
                End If

                ' The breakdown columns are rebuilt only when something in the definition actually
                ' changed. Pressing OK with no edits leaves the sheet as it was.
                If definitionchanged = True Then
                    InsertColumnswithbreakdown1(dlg.BreakdownField, dlg.Field, dlg.fieldItems, dlg.MultipleCols, True, False)
                End If

            End If
            dlg.Dispose()
            ws.Protect()
        End If
    End Sub

    ''' <summary>
    ''' Process the popup controls for column insertion or
    ''' removal of the "set" of sub-columns for cost columns
    ''' in a standard sheet.
    ''' </summary>
    ''' <param name="cell">The active cell in the cost column.</param>
    Private Function EnterCostColumn(ByVal cell As SpreadsheetGear.IRange) As Boolean

        ' Returns True only when the dialog closes with OK. Any other result leaves the default
        ' False.
        EnterCostColumn = False
        Dim ws As SpreadsheetGear.IWorksheet
        ws = cell.Worksheet
        ws.Unprotect()
        Dim dlg As New frmEnterCostColumn(estimate, cell)

        dlg.Location = System.Windows.Forms.Cursor.Position

        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            EnterCostColumn = True
        End If

        dlg.Dispose()
        ws.Protect()
    End Function

    ''' <summary>
    ''' Process the popup controls for column insertion and settings
    ''' for Free columns in a standard sheet.
    ''' </summary>
    ''' <param name="cell">The active cell in the free column.</param>
    Private Function EnterFreeColumn(ByVal cell As SpreadsheetGear.IRange) As Boolean

        EnterFreeColumn = False
        Dim ws As SpreadsheetGear.IWorksheet
        ws = cell.Worksheet
        ws.Unprotect()
        Dim dlg As New frmEnterFreeColumn(estimate, cell)

        dlg.Location = System.Windows.Forms.Cursor.Position

        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            EnterFreeColumn = True
            ' Accepting the dialog also flags the outline and formulas for a later check.
            MustCheckOutlineAndFormulas = True
        End If

        dlg.Dispose()
        ws.Protect()
    End Function

    ''' <summary>
    ''' Process the popup controls for control of Slave columns
    ''' in a standard sheet.
    ''' </summary>
    ''' <param name="cell">The active cell in the slave column.</param>
    Private Function EnterSlaveColumn(ByVal cell As SpreadsheetGear.IRange) As Boolean

        ' The slave-list dialog also gets the worksheet. A True result makes EditProperties re-run
        ' the return-column check.
        EnterSlaveColumn = False
        Dim ws As SpreadsheetGear.IWorksheet
        ws = cell.Worksheet
        ws.Unprotect()
        Dim dlg As New frmEnterSlaveList(estimate, ws, cell)

        dlg.Location = System.Windows.Forms.Cursor.Position

        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            EnterSlaveColumn = True
        End If

        dlg.Dispose()
        ws.Protect()
    End Function


End Class
End Namespace
