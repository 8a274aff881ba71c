' Moves, deletes and inspects field columns of the expanded worksheet, and writes the resulting
' layout back to the WBS field repository. ColumnsRight and ColumnsLeft share one flow: they check
' the selection with IsValidSourceRangeForColumnMove and scan for a target with
' CanMoveColumnsToPosition, which keeps the subcolumns of a multicolumn breakdown field together.
' They then run insert, cut, paste and delete commands through the view's command manager, record
' an undo step, rebuild the column tables and headers, and call SaveAllColumnsFormatting so each
' stored column position matches the sheet. The State flag blocks re-entrant moves. Each sheet
' edit runs between UnprotectBOQ/BeginUpdate and a Finally that calls ProtectBOQ/EndUpdate. Other
' routines record which field ids stay shown when the sheet is collapsed, and resolve the selected
' columns to a field for editing.
Imports SpreadsheetGear
Imports MelneRia
Imports Ixdaza.CommonApi

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

#Region "Declarations"

#End Region

    ''' <summary>
    ''' Headers are unmerged before the delete, and the column tables and headers are rebuilt
    ''' afterwards, so indexes reflect the shifted columns; Finally re-protects and ends the update
    ''' even when the delete fails.
    ''' </summary>
    Private Sub DeleteFieldColumnsInExpanded(ByVal col As Integer)
        Try
            Dim columns As IRange = ExpandedWorksheet.Cells(0, col).EntireColumn

            wbView.BeginUpdate()
            frmEstimate.UnprotectBOQ()

            UnMergeHeader()

            columns.Delete()

            FillColumnTables()
            FillColumnHeaders()

        Catch ex As Exception
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
            wbView.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Moves a single-area block one step right, past the next column that qualifies as a target.
    ''' It inserts empty columns at the target, cuts the source into them, and then deletes the
    ''' emptied originals.
    ''' </summary>
    Friend Sub ColumnsRight(ByVal range As SpreadsheetGear.IRange, ByVal NoUndoHandling As Boolean)
        If range.AreaCount > 1 Then
            MsgBox(My.Resources.Resources.Minutes_Msg_MoveColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            Exit Sub
        End If

        ' N is the block width; it stays 1 for a single column, whose range is left as given.
        Dim N As Object = 1

        ' A single column always passes this check, so failing it means a multi-column block that
        ' is neither one row-10 merge area nor one whole multicolumn group.
        If Not IsValidSourceRangeForColumnMove(range) Then
            If range.ColumnCount > 1 Then
                MsgBox(My.Resources.Resources.Minutes_Msg_MoveColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Exit Sub
            End If
        Else
            N = range.ColumnCount
            range = range.EntireColumn
        End If

        Dim col As Integer

        Dim source As IRange = range

        ' Starting at Column+N+1 puts the insertion point after the adjacent column Column+N.
        ' Targets that are hidden or that would split a multicolumn group are skipped, so the
        ' block can jump further.
        For col = (range.Column + N + 1) To MaxCol + 1
            If CanMoveColumnsToPosition(source, col) Then Exit For
        Next

        ' When no target qualifies, the For loop ends with col = MaxCol+2.
        If col > MaxCol + 1 Then Exit Sub

        If State <> ClassState.Idle Then Exit Sub

        State = ClassState.Busy

        Try
            frmEstimate.UnprotectBOQ()

            wbView.BeginUpdate()

            GetPositionInfo()

            UnMergeHeader()

            ' The empty columns are inserted to the right of the source, so the source indexes are
            ' still correct for the cut.
            Dim cmdInsert As MyInsertCommand = New MyInsertCommand(ExpandedWorksheet.Range(0, col, 0, col + N - 1).EntireColumn)

            ' A failed command exits at once; Finally still rebuilds, re-protects and resets
            ' State, but the re-selection and formatting save after the Try are skipped.
            If Not wbView.ActiveCommandManager.Execute(cmdInsert) Then
                Exit Sub
            End If

            Dim cmdCut As MyCutCommand = New MyCutCommand(range)

            If Not wbView.ActiveCommandManager.Execute(cmdCut) Then
                Exit Sub
            End If

            Dim cmdPaste As MyPasteCommand = New MyPasteCommand(ExpandedWorksheet.Range(0, col, 0, col + N - 1).EntireColumn)

            If Not wbView.ActiveCommandManager.Execute(cmdPaste) Then
                Exit Sub
            End If

            ' Deleting the originals shifts everything left by N. Example: source 30-31 and col 33
            ' give a paste at 33-34; deleting 30-31 leaves the block at 31-32 and moves the old
            ' column 32 to 30.
            Dim cmdDelete As MyDeleteCommand = New MyDeleteCommand(ExpandedWorksheet.Range(0, range.Column, 0, range.Column + N - 1).EntireColumn)

            If Not wbView.ActiveCommandManager.Execute(cmdDelete) Then
                Exit Sub
            End If

            Dim destination As IRange = ExpandedWorksheet.Range(0, col - N, 0, col - 1).EntireColumn

            ' The undo step stores the pre-move source and the final destination; if recording
            ' fails, only the transaction is rolled back, not the move itself.
            If Not NoUndoHandling Then
                clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_MoveColumnRight, Nothing, False)
                Try
                    clUndo.ColumnsRight(source, destination)
                    clUndo.CommitTransaction(Nothing)
                Catch ex As Exception
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                End Try
            End If

        Catch ex As Exception
            MyError(ex, True)
        Finally

            '"Ré-indexe" la colonne BoQ
            FillColumnTables()
            FillColumnHeaders()

            wbView.EndUpdate()
            frmEstimate.ProtectBOQ()

            State = ClassState.Idle
        End Try

        ' Processes pending window messages before the selection is changed.
        Application.DoEvents()

        ' Selects the moved block as entire columns, with the active cell in row 11 of its first
        ' column.
        Dim row As Integer = 11
        Dim opos As IRange = ExpandedWorksheet.Cells(row, col - N)
        Dim sp = ExpandedWorksheet.Cells(row, col - N, row, col - 1).EntireColumn
        wbView.ActiveWorksheetWindowInfo.SetSelection(sp, opos, 0)

        ' Saves formatting for all columns so that the field positions stored in the repository
        ' follow the move.
        SaveAllColumnsFormatting()
    End Sub

    ''' <summary>
    ''' Returns a master only when the column's field is derived from another field and that master
    ''' is a multicolumn breakdown master; any other case returns Nothing.
    ''' </summary>
    Private Function GetMasterMulticolumnFieldForColumn(ByVal col As Integer) As QDAPI.WbsField
        Dim fld = GetFieldBelongingToColumnInExpanded(col)
        If Not fld Is Nothing AndAlso fld.Kind = WbsFieldKind.FieldBasedOnOtherField Then
            Dim masterField = fld.BreakdownInfo.GetMasterField
            If masterField.IsMulticolumnBreakdownMasterField Then
                Return masterField
            End If
        End If
        Return Nothing
    End Function

    Private Function IsSubcolumnOfMulticolumnField(ByVal col As Integer) As Boolean
        Return (Not GetMasterMulticolumnFieldForColumn(col) Is Nothing)
    End Function

    ''' <summary>
    ''' The group starts at the master's column and spans one column per discrete breakdown value,
    ''' e.g. master at 40 with 3 values gives 40-42. Returns Nothing if the lookup gives a negative
    ''' column.
    ''' </summary>
    Private Function GetWholeMulticolumnFieldRange(ByVal col As Integer) As SpreadsheetGear.IRange
        Dim fld = GetMasterMulticolumnFieldForColumn(col)
        If Not fld Is Nothing Then
            Dim c = GetColumnForFieldInExpanded(fld.NumericID, fld, True)
            If c >= 0 Then
                Return ExpandedWorksheet.Cells(0, c, 0, c + fld.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.Count - 1).EntireColumn
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Decides whether inserting the moved block at targetColumn is allowed. A target whose column
    ''' is hidden is always refused.
    ''' </summary>
    Private Function CanMoveColumnsToPosition(ByVal sourceRange As SpreadsheetGear.IRange, ByVal targetColumn As Integer) As Boolean
        If ExpandedWorksheet.Range(10, targetColumn).EntireColumn.Hidden Then Return False
        Dim sourceMulticolumnField = If(sourceRange.ColumnCount = 1, GetMasterMulticolumnFieldForColumn(sourceRange.Column), Nothing)
        If Not sourceMulticolumnField Is Nothing Then
            Dim mcfRange = GetWholeMulticolumnFieldRange(sourceRange.Column)

            ' A lone subcolumn may only be inserted from the group's first column up to the column
            ' just after its last, e.g. 40 to 43 for group 40-42, so it never leaves its group.
            If targetColumn < mcfRange.Column OrElse targetColumn > mcfRange.Column + mcfRange.ColumnCount Then
                Return False
            Else
                Return True
            End If
        Else
            ' For other sources, a target strictly inside a group would split it. Example: a plain
            ' column at 39 moving right tries 41 and 42, which are refused, and lands at 43, after
            ' the whole group.
            Dim mcfRange = GetWholeMulticolumnFieldRange(targetColumn)
            If Not mcfRange Is Nothing AndAlso targetColumn > mcfRange.Column AndAlso targetColumn <= mcfRange.Column + mcfRange.ColumnCount Then
                Return False
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' A whole selected group or merge area counts as one block. A partial multi-column selection
    ''' returns False.
    ''' </summary>
    Private Function IsValidSourceRangeForColumnMove(ByVal sourceRange As SpreadsheetGear.IRange) As Boolean
        Dim result = False
        If sourceRange.ColumnCount > 1 Then
            If ExpandedWorksheet.Range(10, sourceRange.Column).MergeArea.Column = sourceRange.Column And ExpandedWorksheet.Range(10, sourceRange.Column).MergeArea.ColumnCount = sourceRange.ColumnCount Then
                result = True
            ElseIf IsSubcolumnOfMulticolumnField(sourceRange.Column) Then
                Dim mcfRange = GetWholeMulticolumnFieldRange(sourceRange.Column)
                If Not mcfRange Is Nothing AndAlso sourceRange.Column = mcfRange.Column AndAlso sourceRange.ColumnCount = mcfRange.ColumnCount Then result = True
            End If
        Else
            result = True
        End If
        Return result
    End Function

    ''' <summary>
    ''' Mirror of ColumnsRight. Here the insertion lands left of the source, so the cut and delete
    ''' ranges are offset by N.
    ''' </summary>
    Friend Sub ColumnsLeft(ByVal range As SpreadsheetGear.IRange, ByVal NoUndoHandling As Boolean)
        If range.AreaCount > 1 Then
            MsgBox(My.Resources.Resources.Minutes_Msg_MoveColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            Exit Sub
        End If

        Dim N As Object = 1

        If Not IsValidSourceRangeForColumnMove(range) Then
            If range.ColumnCount > 1 Then
                MsgBox(My.Resources.Resources.Minutes_Msg_MoveColumnsOnSingleColumn, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Exit Sub
            End If
        Else
            N = range.ColumnCount
            range = range.EntireColumn
        End If

        Dim col As Integer
        Dim source As IRange = range

        ' Scans leftwards from the adjacent column; 26 is the lowest allowed target, and an
        ' exhausted loop leaves col = 25.
        For col = (range.Column - 1) To 26 Step -1
            If CanMoveColumnsToPosition(source, col) Then Exit For
        Next

        If col < 26 Then Exit Sub
        If State <> ClassState.Idle Then Exit Sub

        State = ClassState.Busy

        Try
            frmEstimate.UnprotectBOQ()

            wbView.BeginUpdate()

            GetPositionInfo()

            UnMergeHeader()

            Dim cmdInsert As MyInsertCommand = New MyInsertCommand(ExpandedWorksheet.Range(0, col, 0, col + N - 1).EntireColumn)

            If Not wbView.ActiveCommandManager.Execute(cmdInsert) Then
                Exit Sub
            End If

            ' The insert at col shifted the source right by N. Example: source 30-31 and col 29
            ' leave the source at 32-33, which is cut, pasted into 29-30 and then deleted.
            Dim cmdCut As MyCutCommand = New MyCutCommand(ExpandedWorksheet.Range(0, range.Column + N, 0, range.Column + 2 * N - 1).EntireColumn)

            If Not wbView.ActiveCommandManager.Execute(cmdCut) Then
                Exit Sub
            End If

            Dim cmdPaste As MyPasteCommand = New MyPasteCommand(ExpandedWorksheet.Range(0, col, 0, col + N - 1).EntireColumn)

            If Not wbView.ActiveCommandManager.Execute(cmdPaste) Then
                Exit Sub
            End If

            ' The later delete happens to the right of col, so the destination indexes need no
            ' adjustment.
            Dim destination As IRange = ExpandedWorksheet.Range(0, col, 0, col + N - 1).EntireColumn

            Dim cmdDelete As MyDeleteCommand = New MyDeleteCommand(ExpandedWorksheet.Range(0, range.Column + N, 0, range.Column + 2 * N - 1).EntireColumn)

            If Not wbView.ActiveCommandManager.Execute(cmdDelete) Then
                Exit Sub
            End If

            If Not NoUndoHandling Then
                clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_MoveColumnLeft, Nothing, False)
                Try
                    clUndo.ColumnsLeft(source, destination)
                    clUndo.CommitTransaction(Nothing)
                Catch ex As Exception
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                End Try
            End If

        Catch ex As Exception
            MyError(ex, True)
        Finally

            '"Ré-indexe" la colonne BoQ
            FillColumnTables()
            FillColumnHeaders()

            wbView.EndUpdate()

            frmEstimate.ProtectBOQ()

            State = ClassState.Idle
        End Try

        Application.DoEvents()

        ' Re-selects the block at its new place, with the active cell in row 11.
        Dim row As Integer = 11
        Dim opos As IRange = ExpandedWorksheet.Cells(row, col)
        Dim sp = ExpandedWorksheet.Cells(row, col, row, col + N - 1).EntireColumn
        wbView.ActiveWorksheetWindowInfo.SetSelection(sp, opos, 0)

        SaveAllColumnsFormatting()
    End Sub

    ''' <summary>
    ''' The first pass saves the formatting of every column from 26 to MaxCol. The second aligns
    ''' each multicolumn master with its leftmost subcolumn.
    ''' </summary>
    Friend Sub SaveAllColumnsFormatting()
        For col = 26 To MaxCol
            SaveColumnFormatting(col)
        Next

        ' ToList builds a separate list, so fields are updated while iterating that list rather
        ' than the repository call's result.
        For Each fld In WbsFieldsRepository.GetFields().ToList

            If Not (fld.IsMulticolumnBreakdownMasterField) Then Continue For

            ' The master's position becomes the lowest position among its breakdown subfields; it
            ' is written only when that value is at least 26 and differs from the stored one.
            Dim colMin = fld.BreakdownInfo.MasterBreakdown.BreakdownByDiscreteValues.Min(Function(bd) bd.Formatting.ColumnPosition)

            If colMin >= 26 AndAlso fld.Formatting.ColumnPosition <> colMin Then
                fld.Formatting.ColumnPosition = colMin
                WbsFieldsRepository.UpdateField(fld, QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.Normal)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Uses the current selection when no range is given, and saves every column of every area.
    ''' </summary>
    Friend Sub SaveSelectedColumnsFormatting(Optional range As IRange = Nothing)
        If range Is Nothing Then range = wbView.RangeSelection
        For Each area As IRange In range.Areas
            Dim c1 = area.Column
            Dim c2 = area.Column + area.ColumnCount - 1
            For col = c1 To c2
                SaveColumnFormatting(col)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Columns that map to no repository field are skipped; otherwise the field reads its
    ''' formatting from the sheet column and is updated.
    ''' </summary>
    Friend Sub SaveColumnFormatting(ByVal col As Integer)
        Dim nId = GetColumnNumericIdInExpanded(col)
        Dim fld = WbsFieldsRepository.GetField(nId)

        If Not fld Is Nothing Then
            QDAPI.WbsFieldsRepository.ReadWbsFieldFormattingFromExpandedWorksheet(ExpandedWorksheet, col, fld)
            WbsFieldsRepository.UpdateField(fld, QDAPI.WbsFieldsRepository.WbsFieldUpdateMode.Normal)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the comma-separated list of field numeric ids in BoQShowColsWhenCollapsed from the
    ''' selection's visibility.
    ''' </summary>
    Friend Sub ShowColumnWhenCollapsed()
        Dim visibleColumns As New List(Of Integer)
        Dim filledColumns As New List(Of Integer)

        For Each col As IRange In wbView.RangeSelection.Columns
            Dim colIndex = col.Column

            If Not col.Hidden Then visibleColumns.Add(colIndex)

            ' Takes each selected column's row-10 merge area, so all columns of a merged header
            ' are processed together.
            Dim masterCell = ExpandedWorksheet.Cells(10, colIndex).MergeArea()
            For i = masterCell.Column To masterCell.Column + masterCell.ColumnCount - 1
                If Not filledColumns.Contains(i) Then filledColumns.Add(i)
            Next
        Next

        Dim prevExcludedCols() As String = frmEstimate.BoQShowColsWhenCollapsed.Split(CChar(","))

        Dim excludedCols As New List(Of Integer)

        ' Entries that are not numeric are dropped when the stored list is parsed.
        For Each strCol As String In prevExcludedCols
            If IsNumeric(strCol) Then
                excludedCols.Add(CInt(strCol))
            End If
        Next

        ' A field id read from row 1 is added only when its column was itself selected and not
        ' hidden; merge-area columns outside the selection count as not visible and have their ids
        ' removed.
        For Each columnIndex As Integer In filledColumns
            Dim fieldNumericId As Integer = CInt(ExpandedWorksheet.Cells(1, columnIndex).Value)
            If visibleColumns.Contains(columnIndex) Then
                If Not excludedCols.Contains(fieldNumericId) Then excludedCols.Add(fieldNumericId)
            Else
                If excludedCols.Contains(fieldNumericId) Then excludedCols.Remove(fieldNumericId)
            End If
        Next

        Dim colList As String = ""

        For Each fieldNumericId As Integer In excludedCols
            colList &= fieldNumericId.ToString & ","
        Next

        ' Removes the trailing comma left by the loop above.
        colList = colList.TrimEnd(CChar(","))

        frmEstimate.BoQShowColsWhenCollapsed = colList
        ' The new list is stored both on the estimate form and in the estimate's information.
        estimate.SetInformation("BoQShowColsWhenCollapsed", 0, colList, True, True)
    End Sub

    ''' <summary>
    ''' Warns and stops when no single field is resolved. If the properties dialog returns Yes, it
    ''' opens the field manager positioned on that field's numeric id.
    ''' </summary>
    Friend Sub EditColumnProperties()
        Dim fld = GetActiveFieldInExpanded()
        If fld Is Nothing Then
            MsgBox(My.Resources.Resources.NotConsistentColumns, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            Exit Sub
        End If

        Dim propsForm = New WbsFieldPropertiesForm(fld, estimate)
        If propsForm.ShowDialog = DialogResult.Yes Then
            Dim fieldManager As MelneRia.WbsFieldManager = New MelneRia.WbsFieldManager(estimate.MyAPI, WbsFieldsRepository, estimate)
            fieldManager.ShowDialog(False, fld.NumericID)
        End If
    End Sub

    Private Function GetFieldBelongingToColumnInExpanded(ByVal col As Integer) As QDAPI.WbsField
        Dim numericId As Integer = GetColumnNumericIdInExpanded(col)
        Return WbsFieldsRepository.GetField(numericId)
    End Function

    ''' <summary>
    ''' A multi-column selection is accepted only when every pair of adjacent columns has the same
    ''' text in rows 7 and 8; otherwise it returns Nothing.
    ''' </summary>
    Public Function GetActiveFieldInExpanded() As QDAPI.WbsField
        Dim selectionIsNotConsistent = False

        If wbView.RangeSelection.ColumnCount > 1 Then
            For i = wbView.RangeSelection.Column + 1 To wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1
                If ExpandedWorksheet.Cells(7, i).Text <> ExpandedWorksheet.Cells(7, i - 1).Text Then selectionIsNotConsistent = True
                If ExpandedWorksheet.Cells(8, i).Text <> ExpandedWorksheet.Cells(8, i - 1).Text Then selectionIsNotConsistent = True
            Next
        End If

        If selectionIsNotConsistent Then
            Return Nothing
        End If

        Dim fld = GetFieldBelongingToColumnInExpanded(wbView.RangeSelection.Column)

        ' A derived field is replaced by its master, so editing a subcolumn targets the owning
        ' field.
        If Not fld Is Nothing AndAlso fld.Kind = Ixdaza.CommonApi.WbsFieldKind.FieldBasedOnOtherField Then fld = fld.BreakdownInfo.GetMasterField()

        Return fld
    End Function

End Class

End Namespace
