' Row-level editing commands for the minutes sheet: pasting and removing whole minutes, setting
' font and colour marks on rows, handling the Delete key and the general insert and delete
' commands, and changing background colours. The row commands follow one sequence. CheckSelection
' classifies the selection, ExpandSelection widens it to complete minutes, and the user confirms
' when BoQ references are affected. The edit then runs inside a clUndo transaction that is rolled
' back on any exception. Before rows are deleted or pasted, WriteRowInfoBegin records the rows
' from GetLastAffectedLineInSet so undo can restore them, and the shared QuantityChanged flag is
' reset so a set-quantity warning can be shown after commit.
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports Elegant.Ui
Imports QDAPI

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns

    ''' <summary>
    ''' Pastes the buffered rows at the selected minutes. If more than one column is selected, the
    ''' selection is treated as rows to replace: they are deleted first, then the buffer is pasted
    ''' at Row1. With a single column, the buffer is pasted at Row1 without deleting anything. Full
    ''' is passed unchanged to PasteFromBufferToDetail.
    ''' </summary>
    Friend Sub PasteRows(Full As Boolean)

        ' Cleared on entry, so it is already False even when the method exits early on a rejected
        ' selection.
        Me.frmEstimate.MoveRowsOnPaste = False

        Dim TabCode As String = ""
        Dim Row1 As Integer
        Dim RowCount As Integer
        Dim LastRowInSet As Integer
        Dim RowdifLast As Integer
        Dim Rowdif As Integer
        Try

            'check the type of the selection
            Select Case CheckSelection(TabCode, Row1, RowCount, True, 0)
                Case TypeOfSelection.Wrong
                    MsgBox(My.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Exit Sub
                Case TypeOfSelection.FromBasePartial
                    MsgBox(My.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Exit Sub

            End Select

            'expand the selection to complete minutes
            ExpandSelection(TabCode, Row1, RowCount, Nothing)

            ' The BoQ question is only asked in replace mode, because only then are the selected
            ' rows deleted. Answering No changes nothing, because no transaction has been started
            ' yet.
            If estimate.UsedInBoQReferences(TabCode, Row1, RowCount) _
            AndAlso wbView.RangeSelection.ColumnCount > 1 Then
                If MsgBox(String.Format(My.Resources.SelectionHasReferencesToBoq, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If

            ' Started only after every check and confirmation, so the early exits above never
            ' leave a transaction open.
            Me.clUndo.BeginTransaction(My.Resources.ContextMenu_PasteRows, GetPositionInfo(), False)

            'calculate the lastrow in the selection
            LastRowInSet = GetLastAffectedLineInSet(CheckMode.PasteRows, TabCode, Row1, RowCount)
            QuantityChanged = False
            ' In replace mode, undo records the rows after the block that is about to be deleted;
            ' in insert mode it records from Row1 on. Example: Row1=10, RowCount=3,
            ' LastRowInSet=15 records rows 13..15 (count 3) when replacing and rows 10..15 (count
            ' 6) when inserting. If LastRowInSet is before that start, nothing is recorded.
            If wbView.RangeSelection.ColumnCount > 1 Then
                If LastRowInSet >= (Row1 + RowCount) Then
                    Me.clUndo.WriteRowInfoBegin(TabCode, Row1 + RowCount, LastRowInSet - (Row1 + RowCount) + 1, False, False)
                End If
            Else
                If LastRowInSet >= Row1 Then
                    Me.clUndo.WriteRowInfoBegin(TabCode, Row1, LastRowInSet - Row1 + 1, False, False)
                End If
            End If

            ' RowdifLast is the net change in row count: -RowCount for a deleted block plus the
            ' Rowdif reported by the paste. Deleting 3 rows and pasting 5 gives +2, and
            ' AdaptStoredLastLineNr shifts the stored last line by that amount.
            RowdifLast = 0
            If wbView.RangeSelection.ColumnCount > 1 Then
                Me.clUndo.DeleteRowsFromDetail(TabCode, Row1, RowCount, True)
                RowdifLast = -RowCount
            End If

            'paste the new values for this minutes, starting at row1 
            Dim Unexpectedvars As String = Me.clUndo.PasteFromBufferToDetail(TabCode, Row1, 0, False, Full, Rowdif, estimate.DatabaseOfEstimate)
            RowdifLast = RowdifLast + Rowdif
            AdaptStoredLastLineNr(RowdifLast)

            Me.clUndo.CommitTransaction(Nothing)

            RepaintView(False)
            ' The Hat tree view is only redrawn when that view is the active one.
            If ActualViewType = ViewType.Hat Then
                Me.frmEstimate.RepaintTreeView4()
            End If

            If Unexpectedvars <> "" Then ShowMissedMessage(Unexpectedvars)
            ' QuantityChanged was reset to False before the edit, so the warning covers only this
            ' paste. It is shown only when the MinutesQuantityCalculus option is on.
            If Me.QuantityChanged Then
                If estimate.EditingOptions.GetFlag(clEditingOptions.FL.MinutesQuantityCalculus) Then
                    MsgBox(My.Resources.YouHaveChangedASetQuantities, MsgBoxStyle.Exclamation, My.Resources.General_Warning)

                End If
            End If

        Catch ex As Exception
            Me.clUndo.RollBackTransaction()
            MyError(ex, True)
        End Try

        ' Runs after a successful commit and also after a rollback, but not on the early Exit Sub
        ' paths.
        Me.frmEstimate.ComputeAllIfNeeded()

    End Sub

    ''' <summary>
    ''' Deletes the selected minutes, widened to complete minutes, as one undoable step named
    ''' TransactionName. Cut only chooses the wording of the BoQ question. Unlike PasteRows, the
    ''' question is asked whatever the number of selected columns.
    ''' </summary>
    Friend Sub RemoveRows(TransactionName As String, Optional Cut As Boolean = False)

        Dim TabCode As String = ""
        Dim Row1 As Integer
        Dim RowCount As Integer
        Try


            'check the type of the selection
            Select Case CheckSelection(TabCode, Row1, RowCount, False, 0)
                Case TypeOfSelection.Wrong
                    MsgBox(My.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Exit Sub
                Case TypeOfSelection.FromBasePartial
                    MsgBox(My.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Exit Sub

            End Select

            'expand the selection to complete minutes
            ExpandSelection(TabCode, Row1, RowCount, Nothing)

            If estimate.UsedInBoQReferences(TabCode, Row1, RowCount) Then
                If Cut Then
                    If MsgBox(String.Format(My.Resources.SelectionHasReferencesToBoqForCut, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                Else
                    If MsgBox(String.Format(My.Resources.SelectionHasReferencesToBoq, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If
            End If

            Me.clUndo.BeginTransaction(TransactionName, GetPositionInfo(), False)

            'calculate the lastrow in the selection
            Dim LastRowInSet As Object = GetLastAffectedLineInSet(CheckMode.RemoveRows, TabCode, Row1, RowCount)
            QuantityChanged = False
            ' Records the rows after the deleted block up to the last affected line. For example,
            ' Row1=10, RowCount=3, LastRowInSet=15 records rows 13..15.
            If LastRowInSet >= Row1 + RowCount Then
                Me.clUndo.WriteRowInfoBegin(TabCode, Row1 + RowCount, LastRowInSet - (Row1 + RowCount) + 1, False, False)
            End If

            Me.clUndo.DeleteRowsFromDetail(TabCode, Row1, RowCount, True)
            ' Every deleted row moves the stored last line number up by one.
            AdaptStoredLastLineNr(-RowCount)

            Me.clUndo.CommitTransaction(Nothing)

            RepaintView(False)
            If ActualViewType = ViewType.Hat Then
                Me.frmEstimate.RepaintTreeView4()
            End If

            ' Here the same flag produces the message about merged sets, again only when
            ' MinutesQuantityCalculus is on.
            If Me.QuantityChanged Then
                If estimate.EditingOptions.GetFlag(clEditingOptions.FL.MinutesQuantityCalculus) Then
                    MsgBox(My.Resources.YouHaveMergedTwoSets, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                End If
            End If

        Catch ex As Exception
            Me.clUndo.RollBackTransaction()
            MyError(ex, True)
        End Try
        Me.frmEstimate.ComputeAllIfNeeded()
    End Sub


    ''' <summary>
    ''' Applies one formatting action, named by tag, to the selected minutes rows. Bold, Italic,
    ''' Strikeout and Underline become 1 or 0 from checked, and colour tags choose a ColorMarking.
    ''' Attributes the tag does not name stay at -1. Nothing happens when whole columns are
    ''' selected.
    ''' </summary>
    Friend Sub Font(tag As String, checked As Boolean)

        'zet de celfont tag
        Dim TabCode As String = ""
        Dim Row1 As Integer
        Dim RowCount As Integer


        If Not wsheet.WindowInfo.RangeSelection.IsEntireColumns Then

            Dim FontBold As Integer = -1
            Dim FontItalic As Integer = -1
            Dim FontUnderline As Integer = -1
            Dim FontStriked As Integer = -1
            Dim FontColor As QDAPI.Estimate.ColorMarking = -1
            Dim TypeOfSelect As TypeOfSelection

            ' Only a Wrong selection is rejected here; rows from the base are not refused, unlike
            ' in PasteRows and RemoveRows.
            TypeOfSelect = CheckSelection(TabCode, Row1, RowCount, False, 0)
            If TypeOfSelect = TypeOfSelection.Wrong Then
                MsgBox(My.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Exit Sub
            End If
            Try

                ' The Finally block protects the sheet again on every path out of this Try,
                ' including the Exit Sub statements inside it.
                Me.frmEstimate.UnprotectBOQ()
                Dim tmpRow1 As Integer = wsheet.WindowInfo.RangeSelection.Row
                Select Case tag
                    Case "Bold"
                        FontBold = IIf(checked, 1, 0)
                    Case "Italic"
                        FontItalic = IIf(checked, 1, 0)
                    Case "Strikeout"
                        FontStriked = IIf(checked, 1, 0)
                    Case "Underline"
                        FontUnderline = IIf(checked, 1, 0)
                    Case "White"
                        FontColor = QDAPI.Estimate.ColorMarking.White
                    Case "Yellow"
                        FontColor = QDAPI.Estimate.ColorMarking.Yellow
                    Case "Green"
                        FontColor = QDAPI.Estimate.ColorMarking.Green
                    Case "Blue"
                        FontColor = QDAPI.Estimate.ColorMarking.Blue
                    Case "Orange"
                        FontColor = QDAPI.Estimate.ColorMarking.Orange
                    Case "Pink"
                        FontColor = QDAPI.Estimate.ColorMarking.Pink
                    Case "Purple"
                        FontColor = QDAPI.Estimate.ColorMarking.Purple
                    Case "Red"
                        FontColor = QDAPI.Estimate.ColorMarking.Red
                End Select

                ' Style changes, as opposed to colours, are dropped without a message when the
                ' profile forbids formatting of the minutes Description column.
                If (FontBold <> -1 Or FontItalic <> -1 Or FontUnderline <> -1 Or FontStriked <> -1) AndAlso Me.frmEstimate.clUserProfile.GetColumnProfile("M", "Description", "", "").Formatting = False Then Exit Sub


                Dim strvar = ""

                ' When LineColor is computed by a formula, a colour can only be stored through its
                ' replacement column; without one the user is warned and nothing changes. Without
                ' a formula strvar stays empty, and the colour goes through SetAttributesOnRow
                ' instead.
                If FontColor <> -1 Then
                    If Me.VarColsMinutes("LineColor").Formula <> "" Then
                        If Me.VarColsMinutes("LineColor").ReplacementColumnId = "" Then
                            MsgBox(My.Resources.TheLineColorIsCalculatedByFormula, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                            Exit Sub
                        Else
                            strvar = Me.VarColsMinutes("LineColor").ReplacementColumnId
                        End If
                    End If

                End If
                Dim p As Integer
                For p = tmpRow1 To tmpRow1 + RowCount - 1
                    Dim group As Integer = wsheet.Cells(p, ColIsGrouped).Value
                    Dim NextGroup As Integer = 0
                    Select Case group
                        Case 0
                            NextGroup = 0
                        Case 1
                            NextGroup = 2
                        Case 2
                            NextGroup = 1
                    End Select

                    If NextGroup > 0 Then
                        Select Case tag
                            Case "White"
                            Case "Yellow"
                            Case "Green"
                            Case "Blue"
                            Case "Orange"
                            Case "Pink"
                            Case "Purple"
                            Case "Red"
                        End Select

                    End If
                Next


                ' WriteRowInfoBegin and WriteRowInfoEnd bracket the change over the same rows,
                ' Row1 to Row1+RowCount-1, so the transaction holds their state before and after.
                Me.clUndo.BeginTransaction(String.Format(My.Resources.Undo_Font, TranslateTags(tag)), GetPositionInfo(), True)
                'Show in the transactionindo the fixed columns
                Me.clUndo.WriteRowInfoBegin(TabCode, Row1, RowCount, False, False)
                Dim columnwasfixed As Boolean = False
                ' The colour value is written row by row into the replacement column. WriteRowInfo
                ' can set columnwasfixed, and that forces a full repaint below.
                If strvar <> "" Then
                    Dim columnvalues2 As New Dictionary(Of String, Object)
                    columnvalues2.Add(strvar, FontColor)

                    For p = Row1 To Row1 + RowCount - 1
                        Me.clUndo.WriteRowInfo(columnvalues2, TabCode, p, True, False, columnwasfixed, True)

                    Next
                Else
                    ' One call covers the whole row range. Attributes the tag did not choose are
                    ' passed as -1.
                    estimate.SetAttributesOnRow(TabCode, Row1, Row1 + RowCount - 1, FontBold, FontItalic, FontUnderline, FontStriked, FontColor)
                End If
                Me.clUndo.WriteRowInfoEnd(TabCode, Row1, RowCount)
                Me.clUndo.CommitTransaction(Nothing)
                ' White, or a change to a fixed column, repaints the whole view. Otherwise only
                ' the selected sheet rows are refreshed, one at a time, through AdaptChangedRow.
                If tag = "White" Or columnwasfixed Then
                    RepaintView(False)
                Else
                    For p = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                        Dim lineNr As Integer = GetLineNr(p)
                        If lineNr <> 100000 Then
                            AdaptChangedRow(TabCode, lineNr, p, False)
                            If TabCode = "YYYYYYYYYYYYYYYYYYYYYYYY" Then AdaptHostingRows(TabCode, lineNr, 1)
                        End If
                    Next
                End If


            Catch ex As Exception
                Me.clUndo.RollBackTransaction()
                MyError(ex, True)
            Finally
                Me.frmEstimate.ProtectBOQ()
            End Try
        End If


    End Sub

    ''' <summary>
    ''' Handler for the Delete key. When the DeleteRows command is enabled, it removes whole
    ''' selected minutes rows. Otherwise, in the header, with editing enabled and the profile's
    ''' Model flag set, a cell showing "x" in the EmbeddedExcel column deletes the row workbook. It
    ''' always returns True.
    ''' </summary>
    Friend Function DeleteButton() As Boolean

        Dim RngType As TypeOfRange = RangeType(Nothing)

        If ApplicationCommands.DeleteRows.Enabled Then
            If RngType = TypeOfRange.RowsInMinutes Then
                'delete rows
                RemoveRows(My.Resources.ContextMenu_RemoveRows, False)

            End If

            'delete cell content on header
        ElseIf RngType = TypeOfRange.CellInHeader AndAlso
                Me.frmEstimate.EditEnabled AndAlso Me.frmEstimate.clUserProfile.Model Then
            If wbView.ActiveCell.Text = "x" Then
                If VarInfoOnPosition(wbView.ActiveCell.Column).ColumnID = "EmbeddedExcel" Then
                    DeleteInRowWorkbook()
                End If
            End If
        End If
        Return True

    End Function

    ''' <summary>
    ''' Clears cells or removes rows. It returns False only when a shape is selected, leaving that
    ''' case to the caller. When cut is True, the selected range is first copied with the
    ''' SpreadsheetGear copy command, so the clipboard holds it before it is cleared.
    ''' </summary>
    Friend Function delete(cut As Boolean) As Boolean

        If wbView.ShapeSelection Is Nothing Then
            Select Case RangeType(Nothing)
                Case TypeOfRange.CellInMinutes, TypeOfRange.CellInTotal,
                    TypeOfRange.CellInEndOfSheet


                    If cut = True Then
                        Dim CC As SpreadsheetGear.Commands.CommandRange.Copy
                        CC = New SpreadsheetGear.Commands.CommandRange.Copy(wbView.RangeSelection)
                        wbView.ActiveCommandManager.Execute(CC)
                    End If

                    ' Cells are cleared by pasting a one-value clipboard object through PasteCell,
                    ' so clearing uses the same undoable path as a paste. Only the active cell's
                    ' column is checked: a date column gets the date built from a fixed Julian
                    ' day, while other columns get empty text.
                    Dim clipData As New DataObject
                    If VarColsMinutes(VarInfoOnPosition(wbView.ActiveCell.Column).ColumnID).FieldFormat = Ixdaza.CommonApi.FieldFormat.DateField Then
                        clipData.SetData(DataFormats.Text, QDAPI.Common.DateTimeFromJulianDay(2415020.5, 0).ToString)
                    Else
                        clipData.SetData(DataFormats.Text, "")
                    End If
                    PasteCell(clipData, String.Format(My.Resources.Undo_Delete, ""), True)

                Case TypeOfRange.RowsInMinutes
                    If cut = True Then
                        Dim CC As SpreadsheetGear.Commands.CommandRange.Copy
                        CC = New SpreadsheetGear.Commands.CommandRange.Copy(wbView.RangeSelection)
                        wbView.ActiveCommandManager.Execute(CC)
                    End If
                    RemoveRows(My.Resources.ContextMenu_RemoveRows, cut)

            End Select
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Cell or row selections insert before the selection. For column selections, if insertion is
    ''' allowed, a dialog of insertable columns opens at the mouse position. The dialog is shown
    ''' only when its list is non-empty and is disposed either way. Any other range shows a warning.
    ''' </summary>
    Friend Sub InsertGeneral()

        Select Case RangeType(Nothing)
            Case TypeOfRange.CellInMinutes, TypeOfRange.CellsForCopyDown,
                    TypeOfRange.RowsInMinutes
                InsertBefore()
            Case TypeOfRange.Columns
                If WbkViewColumns.CheckIsColumnsInsertAllowed(wbView.RangeSelection) Then
                    'Make dialog to select which column should be inserted
                    Dim clIC As New frmInsertColumns(Me, frmInsertColumns.InsertType.Columns, estimate)
                    If clIC.ListByName.Count > 0 Then
                        clIC.Location = Cursor.Position
                        clIC.ShowDialog()
                    End If
                    clIC.Dispose()
                End If
            Case Else
                MsgBox(My.Resources.Minutes_Msg_NoInsertPossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
        End Select

    End Sub

    ''' <summary>
    ''' Cell-level selections also remove whole rows, because RemoveRows widens them to complete
    ''' minutes. Column selections remove columns.
    ''' </summary>
    Friend Sub DeleteGeneral()

        Select Case RangeType(Nothing)
            Case TypeOfRange.CellInMinutes, TypeOfRange.CellsForCopyDown,
                    TypeOfRange.RowsInMinutes
                'delete rows
                RemoveRows(My.Resources.ContextMenu_RemoveRows, False)

            Case TypeOfRange.Columns
                ColumnsRemove(False)
            Case Else
                MsgBox(My.Resources.Minutes_Msg_NoDeletePossible, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
        End Select

    End Sub

    ''' <summary>
    ''' Merges the profiles of every mapped column in every selection area. It starts from the
    ''' defaults and turns a permission off as soon as any column forbids it, so a flag stays True
    ''' only if all those columns allow it. Columns missing from VarInfoOnPosition are ignored; if
    ''' none are mapped, the SetDefault values are returned.
    ''' </summary>
    Private Function GetColumnProfile() As QDAPI.UserProfile.Profile
        Dim result As New QDAPI.UserProfile.Profile
        result.SetDefault()
        For Each rng As IRange In wbView.RangeSelection.Areas
            For i As Integer = rng.Column To rng.Column + rng.ColumnCount - 1
                If VarInfoOnPosition.ContainsKey(i) Then
                    Dim clP As QDAPI.UserProfile.Profile = Me.frmEstimate.clUserProfile.GetColumnProfile("M", VarInfoOnPosition(i).ColumnID, "", "")
                    If clP.Editable = False Then result.Editable = False
                    If clP.Visible = False Then result.Visible = False
                    If clP.RowHandling = False Then result.RowHandling = False
                    If clP.Formatting = False Then result.Formatting = False
                End If
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' For column selections, when formatting is allowed on all selected columns, it sets BackColor
    ''' on each mapped column definition and saves it to the estimate; Color.Empty becomes White.
    ''' For header, total or end-of-sheet selections, it stores the colour as MinutesTaskColor and
    ''' applies it to the minutes tab pages. Both paths run in one unnamed undo transaction, and the
    ''' view is repainted afterwards even after an error.
    ''' </summary>
    Friend Sub ColumnBackground(newColor As Color)

        Me.frmEstimate.UnprotectBOQ()
        Try
            Select Case RangeType(Nothing)
                Case TypeOfRange.Columns
                    If GetColumnProfile.Formatting = True Then
                        Me.clUndo.BeginTransaction("", Nothing, False)
                        For Each rng As IRange In wbView.RangeSelection.Areas
                            For i As Integer = rng.Column To rng.Column + rng.ColumnCount - 1
                                If VarInfoOnPosition.ContainsKey(i) Then
                                Dim clCD As QDAPI.ColumnDefiner = VarColsMinutes(VarInfoOnPosition(i).ColumnID)
                                clCD.BackColor = If(newColor = Color.Empty, Color.White, newColor)
                                estimate.SetColumnDefinition(QDAPI.Estimate.View.View_Minutes, clCD, False, True, "", True)
                                End If
                            Next
                        Next
                        Me.clUndo.CommitTransaction(Nothing)
                    End If
                Case TypeOfRange.CellInHeader, TypeOfRange.CellInTotal, TypeOfRange.CellInEndOfSheet,
                        TypeOfRange.RowsInHeader, TypeOfRange.RowInTotal, TypeOfRange.RowInEndOfSheet
                    If Me.frmEstimate.clUserProfile.GetTabProfile("M", False).Formatting = True Then
                        Me.clUndo.BeginTransaction("", Nothing, False)
                        ' Stored as an ARGB integer in both the field and the estimate
                        ' information. Unlike the column branch, Color.Empty is not replaced by
                        ' White here.
                        MinutesTaskColor = newColor.ToArgb
                        estimate.SetInformation("MinutesTaskColor", MinutesTaskColor, "", True, True)
                        Me.frmEstimate.TabPage3.BackColor = newColor
                        Me.frmEstimate.TabPage9.BackColor = newColor
                        Me.frmEstimate.TabPage10.BackColor = newColor
                        Me.frmEstimate.TabRightMinutes.BackColor = newColor
                        Me.frmEstimate.TabRightHat.BackColor = newColor
                        Me.clUndo.CommitTransaction(Nothing)
                    End If
            End Select
        Catch ex As Exception
            Me.clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            Me.frmEstimate.ProtectBOQ()
        End Try
        RepaintView(True, Nothing)
    End Sub


End Class
End Namespace
