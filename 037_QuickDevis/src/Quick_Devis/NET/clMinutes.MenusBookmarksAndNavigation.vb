' Keeps the estimate form's menus in step with the minutes sheet, records bookmarks for the active
' minutes cell, and handles arrow and End keys on the minutes grid. AdaptContextMenus picks one of
' two context menus from the selection type and copies each item's Enabled state from the matching
' ribbon command, then shows or hides the comment and document items. AddBookmark reads task, line
' and column identity for the active cell, checks it and hands it to the bookmark list form. The
' Arrow functions return True when they have moved the selection themselves and False to leave the
' key to the caller.
Imports SpreadsheetGear
Imports MelneRia
Imports Qdv.WorkbookView
Imports QDAPI
Imports Qdv.Commands
Imports QDV
Imports Ixdaza.CommonApi
Imports SpreadsheetGear.Advanced.Cells
Imports Elegant.Ui
Imports LorsaTro

Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns

#Region "    Variables of Form"


#End Region


#Region "Adapt WorkbookView items to minutes"


    Private Sub AdaptContextMenus()
        ' A selected shape gets no context menu at all, and the method returns before any item is
        ' touched, so all items keep the state left by the previous call.
        If wbView.ShapeSelection IsNot Nothing Then
            wbView.ContextMenuStrip = Nothing
            Exit Sub
        End If
        ' The selection type is computed once and reused by both Select blocks and by the comment
        ' and document section below.
        Dim SelRangeType As TypeOfRange = RangeType(Nothing)
        ' When WhereAmI reports "C1", the WBS, Gantt and condensed items are hidden; otherwise
        ' they follow the estimate's feature settings.
        Select Case frmEstimate.WhereAmI(True, False)
            Case Is = "C1"
                frmEstimate.WBSToolStripMenuItem.Visible = False
                frmEstimate.GanttToolStripMenuItem.Visible = False
                frmEstimate.CondensedToolStripMenuItem.Visible = False
            Case Else
                frmEstimate.WBSToolStripMenuItem.Visible = estimate.WBSFeature
                frmEstimate.GanttToolStripMenuItem.Visible = estimate.GanttFeature <> QDAPI.Estimate.EGantt.None
                frmEstimate.CondensedToolStripMenuItem.Visible = True
        End Select
        ' Document items start hidden and disabled on every call. Only the single-cell and
        ' copy-down branches further down turn them back on, so every other selection ends with
        ' them off.
        frmEstimate.DocumentHandlingToolStripMenuItem.Visible = False
        frmEstimate.ToolStripSeparatorDocuments.Visible = False
        frmEstimate.ImportDocumentToolStripMenuItem.Enabled = False
        frmEstimate.ExportDocumentToolStripMenuItem.Enabled = False
        frmEstimate.OpenDocumentToolStripMenuItem.Enabled = False
        frmEstimate.DeleteDocumentsToolStripMenuItem.Enabled = False

        If frmEstimate.MatchingEstimate.DatabaseOfEstimate Then
            frmEstimate.MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem.Visible = True
        Else
            frmEstimate.MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem.Visible = False
        End If
        Select Case SelRangeType
            ' Whole columns or a cell in the top data area get the header menu. Each item copies
            ' the Enabled state of its ribbon command, so the menu and the ribbon always agree.
            Case TypeOfRange.Columns, TypeOfRange.CellInTOPData
                wbView.ContextMenuStrip = frmEstimate.ContextMenuMinuteHeaders
                frmEstimate.InsertColumnToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.AddColumns.Enabled
                frmEstimate.InsertSetOfFieldsToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.AddSetOfFields.Enabled
                frmEstimate.RemoveColumnToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.DeleteSelectedColumns.Enabled
                frmEstimate.CutColumnToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.CutSelectedColumns.Enabled
                frmEstimate.PasteColumnsToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.PasteColumn.Enabled
                frmEstimate.MoveColumnLeftToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.MoveSelectedColumnLeft.Enabled
                frmEstimate.MoveColumnRightToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.MoveSelectedColumnRight.Enabled
                frmEstimate.FieldManagerToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.FieldsManager.Enabled
                frmEstimate.DefaultColumnsToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.DefaultLayout.Enabled
                frmEstimate.DefaultColumnTitlesToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.DefaultColumnTitles.Enabled
                frmEstimate.SaveColumnLayoutToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.SaveColumnLayout.Enabled
                frmEstimate.LoadColumnLayoutToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.LoadColumnLayout.Enabled
                frmEstimate.ResetColumnLayoutForUsersToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.ResetColumnLayout.Enabled
                ' Width, cell format and properties need whole columns. A CellInTOPData selection
                ' leaves them disabled even when the ribbon command is enabled.
                frmEstimate.ColumnWidthToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.ColumnWidth.Enabled AndAlso SelRangeType = TypeOfRange.Columns
                frmEstimate.FormatCellsToolStripMenuItem1.Enabled = Elegant.Ui.ApplicationCommands.FormatCells.Enabled AndAlso SelRangeType = TypeOfRange.Columns
                frmEstimate.PropertiesToolStripMenuItem2.Enabled = SelRangeType = TypeOfRange.Columns
                frmEstimate.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem.Enabled = True
            Case Else
                ' Every other selection type gets the rows menu, again mirroring the ribbon
                ' commands item by item.
                wbView.ContextMenuStrip = frmEstimate.ContextMenuMinutes
                frmEstimate.cmCutRows.Enabled = Elegant.Ui.ApplicationCommands.CutRows.Enabled
                frmEstimate.cmCopyRows.Enabled = Elegant.Ui.ApplicationCommands.CopyRows.Enabled
                frmEstimate.cmPasteRows.Enabled = Elegant.Ui.ApplicationCommands.PasteRows.Enabled
                frmEstimate.cmInsertRows.Enabled = Elegant.Ui.ApplicationCommands.InsertRowAfter.Enabled
                frmEstimate.cmRemoveRows.Enabled = Elegant.Ui.ApplicationCommands.DeleteRows.Enabled
                frmEstimate.cmInsertBefore.Enabled = Elegant.Ui.ApplicationCommands.InsertRowBefore.Enabled
                frmEstimate.cmSelectAll.Enabled = Elegant.Ui.ApplicationCommands.SelectAll.Enabled
                frmEstimate.cmSearch.Enabled = Elegant.Ui.ApplicationCommands.Find.Enabled
                frmEstimate.cmCopyCell.Enabled = Elegant.Ui.ApplicationCommands.CopyCells.Enabled
                frmEstimate.cmPasteCell.Enabled = Elegant.Ui.ApplicationCommands.PasteCells.Enabled
                frmEstimate.cmCopyFirstRow.Enabled = Elegant.Ui.ApplicationCommands.InsertFirstRow.Enabled
                frmEstimate.ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.InsertReferenceUsingAPrefix.Enabled
                frmEstimate.InsertReferenceToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.InsertReference.Enabled
                frmEstimate.UpdateRowsToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.UpdateRows.Enabled
                frmEstimate.InsertReferenceFromEstimateToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.InsertReferenceFromEstimate.Enabled
                frmEstimate.RecordAriclesInDatabaseToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.RecordArticles.Enabled
                frmEstimate.UpdateArticlesInDatataToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.UpdateArticles.Enabled
                frmEstimate.RecordAGroupToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.RecordSet.Enabled
                frmEstimate.FindCurrentRowInDatabaseToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.OpenSourceOfRow.Enabled
                ' Copy down needs both the paste-cells command and a selection classified as
                ' CellsForCopyDown.
                frmEstimate.cmCopyDown.Enabled = Elegant.Ui.ApplicationCommands.PasteCells.Enabled AndAlso SelRangeType = TypeOfRange.CellsForCopyDown
                ' Copying to the whole estimate is offered only for a single minutes cell or for
                ' minutes rows, and only while inserting references is allowed.
                frmEstimate.CopyToWholeEstimateToolStripMenuItem.Enabled = (SelRangeType = TypeOfRange.CellInMinutes OrElse SelRangeType = TypeOfRange.RowsInMinutes) AndAlso Elegant.Ui.ApplicationCommands.InsertReference.Enabled
                ' Reads the fill colour of column 0 across the selected rows. Orange there marks a
                ' title row, on which grouping and set-level changes are refused.
                Dim IsOnTitleRow As Boolean = wbView.RangeSelection.EntireRow.Intersect(wsheet.Cells(0, 0).EntireColumn).Interior.Color = Colors.Orange
                ' The four grouping and level items need both a non-title row and the RowsAllowed
                ' flag of the "M" tab profile.
                frmEstimate.GroupRowsToolStripMenuItem.Enabled = Not IsOnTitleRow AndAlso frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed
                frmEstimate.UngroupRowsToolStripMenuItem.Enabled = Not IsOnTitleRow AndAlso frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed
                frmEstimate.CreateASetOrIncreaseLevelToolStripMenuItem.Enabled = Not IsOnTitleRow AndAlso frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed
                frmEstimate.RemoveASetOrDecreaseLevelToolStripMenuItem.Enabled = Not IsOnTitleRow AndAlso frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed
                ' Disconnect depends only on RowsAllowed, not on the title-row test.
                frmEstimate.DisconnectFromDatabaseOfEstimateToolStripMenuItem.Enabled = frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed
                ' When editing is off or the profile is not Model, and the OneTaskAtAtTime flag is
                ' set, and the current task is loaded with a minutes workbook, the row-structure
                ' items are switched off. This overrides whatever the profile checks above
                ' allowed.
                If Not frmEstimate.EditEnabled OrElse Not frmEstimate.clUserProfile.Model Then
                    If estimate.EditingOptions.GetFlag(clEditingOptions.FL.OneTaskAtAtTime) _
                    AndAlso TasksLoaded.ContainsKey(ActualTaskIndex) _
                    AndAlso TasksLoaded(ActualTaskIndex).HasMinutesWbook Then
                        'Do not allow row moves.
                        frmEstimate.GroupRowsToolStripMenuItem.Enabled = False
                        frmEstimate.UngroupRowsToolStripMenuItem.Enabled = False
                        frmEstimate.CreateASetOrIncreaseLevelToolStripMenuItem.Enabled = False
                        frmEstimate.RemoveASetOrDecreaseLevelToolStripMenuItem.Enabled = False
                        frmEstimate.DisconnectFromDatabaseOfEstimateToolStripMenuItem.Enabled = False
                    End If
                End If
                ' Visibility follows the estimate's database setting on its own, so the item can
                ' be enabled above yet still hidden here.
                frmEstimate.DisconnectFromDatabaseOfEstimateToolStripMenuItem.Visible = estimate.DatabaseOfEstimate
                ' Go to column is offered only when exactly one row is selected.
                frmEstimate.GoToColumnToolStripMenuItem.Enabled = wbView.RangeSelection.RowCount = 1
        End Select
        'Adapt possible subitems. We assume that they have already been filled in ShowCellContextMenu() of frmEstimate
        If SelRangeType = TypeOfRange.CellInMinutes OrElse SelRangeType = TypeOfRange.CellsForCopyDown Then
            ' Maps the active cell's column through VarInfoOnPosition to a ColumnID and looks up
            ' its column definer, which decides the comment and document items below.
            Dim FieldD As QDAPI.ColumnDefiner = VarColsMinutes.Item(VarInfoOnPosition(wbView.ActiveCell.Column).ColumnID)
            ' An empty ProgressField lets comment items appear. Any other value hides all comment
            ' items and their separator (see the Else branch).
            If FieldD.ProgressField = "" Then
                Select Case SelRangeType
                    Case TypeOfRange.CellInMinutes
                        ' Exactly one path applies. A cell that has a comment offers edit and
                        ' delete; a cell without one offers insert only.
                        If wbView.ActiveCell.Comment IsNot Nothing Then
                            frmEstimate.InsertCommentToolStripMenuItem.Visible = False
                            frmEstimate.EditCommentToolStripMenuItem.Visible = True
                            frmEstimate.DeleteCommentToolStripMenuItem.Visible = True
                        Else
                            frmEstimate.InsertCommentToolStripMenuItem.Visible = True
                            frmEstimate.EditCommentToolStripMenuItem.Visible = False
                            frmEstimate.DeleteCommentToolStripMenuItem.Visible = False
                        End If
                        frmEstimate.ToolStripSeparatorComments.Visible = True
                        ' A document column is either an estimate-row field in Document format or
                        ' the EmbeddedWord column. Import is always enabled for such a cell.
                        If (FieldD.FromWhichTable = FromWhichTableEnum.EstimateRowTable AndAlso FieldD.FieldFormat = Ixdaza.CommonApi.FieldFormat.Document) _
                         OrElse FieldD.ColumnId = "EmbeddedWord" Then
                            frmEstimate.DocumentHandlingToolStripMenuItem.Visible = True
                            frmEstimate.ToolStripSeparatorDocuments.Visible = True
                            frmEstimate.ImportDocumentToolStripMenuItem.Enabled = True
                            ' Export, open and delete need the cell text to be exactly "x". Any
                            ' other text, including empty, leaves them disabled from the reset at
                            ' the top.
                            If wbView.ActiveCell.Text = "x" Then
                                frmEstimate.ExportDocumentToolStripMenuItem.Enabled = True
                                frmEstimate.OpenDocumentToolStripMenuItem.Enabled = True
                                frmEstimate.DeleteDocumentsToolStripMenuItem.Enabled = True
                            End If
                        End If
                    ' For a copy-down selection only deleting comments is shown. Document columns
                    ' get only delete enabled; import, export and open stay disabled.
                    Case TypeOfRange.CellsForCopyDown
                        frmEstimate.InsertCommentToolStripMenuItem.Visible = False
                        frmEstimate.EditCommentToolStripMenuItem.Visible = False
                        frmEstimate.DeleteCommentToolStripMenuItem.Visible = True
                        frmEstimate.ToolStripSeparatorComments.Visible = True
                        If (FieldD.FromWhichTable = FromWhichTableEnum.EstimateRowTable AndAlso FieldD.FieldFormat = Ixdaza.CommonApi.FieldFormat.Document) _
                         OrElse FieldD.ColumnId = "EmbeddedWord" Then
                            frmEstimate.DocumentHandlingToolStripMenuItem.Visible = True
                            frmEstimate.ToolStripSeparatorDocuments.Visible = True
                            frmEstimate.DeleteDocumentsToolStripMenuItem.Enabled = True
                        End If
                End Select
            Else
                frmEstimate.InsertCommentToolStripMenuItem.Visible = False
                frmEstimate.EditCommentToolStripMenuItem.Visible = False
                frmEstimate.DeleteCommentToolStripMenuItem.Visible = False
                frmEstimate.ToolStripSeparatorComments.Visible = False
            End If
        Else
            ' Selections that are neither a minutes cell nor a copy-down range hide every comment
            ' item.
            frmEstimate.InsertCommentToolStripMenuItem.Visible = False
            frmEstimate.EditCommentToolStripMenuItem.Visible = False
            frmEstimate.DeleteCommentToolStripMenuItem.Visible = False
            frmEstimate.ToolStripSeparatorComments.Visible = False
        End If
        ' Runs on every path except the early exit for a shape selection.
        frmEstimate.EnableContextMenuOfTree()
    End Sub


#End Region

#Region "MAKING BOOKMARKS"

    ''' <summary>
    ''' Builds a bookmark for the active cell from the task id, line number, column id and position
    ''' of that cell. It also builds a readable label, and the bookmark list form, created on first
    ''' use, stores the result.
    ''' </summary>
    Friend Sub AddBookmark()
        Dim TISCurrentRow As String = ""
        Dim TISCurrentTask As Integer = -1
        Dim ColCurrentCell As Integer = -1
        Dim Column_Id As String = ""
        ' The -1 is converted to the string "-1" and is overwritten once the column info is read.
        Dim StrPosition As String = -1

        Dim ws As SpreadsheetGear.IWorksheet = wbView.ActiveWorksheet
        ' Any exception while reading row or column identity shows the same warning as failed
        ' validation and adds no bookmark.
        Try
            TISCurrentRow = GetTaskId(wbView.ActiveCell.Row)
            TISCurrentTask = GetLineNr(wbView.ActiveCell.Row)
            ColCurrentCell = wbView.ActiveCell.Column

            Column_Id = VarInfoOnPosition(ColCurrentCell).ColumnID
            StrPosition = VarInfoOnPosition(ColCurrentCell).Position
        Catch ex As Exception
            MdlCommonQDV.MsgBox(My.Resources.CannotGetBookmarkOnSelectedRow, MsgBoxStyle.Exclamation, "", Nothing)
            Return
        End Try
        ' Rejects the bookmark if any of these holds: the task id is not 24 characters long, the
        ' line number is negative or exactly 100000, the active column is 0, or the column id is
        ' empty.
        If Len(TISCurrentRow) <> 24 OrElse TISCurrentTask < 0 OrElse TISCurrentTask = 100000 OrElse ColCurrentCell < 1 OrElse Column_Id = "" Then
            MdlCommonQDV.MsgBox(My.Resources.CannotGetBookmarkOnSelectedRow, MsgBoxStyle.Exclamation, "", Nothing)
            Exit Sub
        End If
        Dim TITitle As String = ""
        ' The title comes from the FirstDescCol cell of the active row. If FirstDescCol is not
        ' positive, the title stays empty.
        If FirstDescCol > 0 Then TITitle = ws.Cells(wbView.ActiveCell.Row, FirstDescCol).Text.Trim
        Dim CS As String = ""
        CS = ws.Cells(1, wbView.ActiveCell.Column).Text.Trim
        ' Row 1 holds the column caption, so a title "Pump" in a column captioned "Qty" gives the
        ' label "Pump [Qty]".
        Dim PositionInMinute As String = TITitle & " [" & CS & "]"
        ' The bookmark list form is created only once and kept on frmEstimate, so later bookmarks
        ' reuse the same instance.
        If frmEstimate.frmBookmarks Is Nothing Then frmEstimate.frmBookmarks = New frmBookMarklist(frmEstimate)
        frmEstimate.frmBookmarks.AddMinutesBookmark(TISCurrentRow, TISCurrentTask, Column_Id, StrPosition, PositionInMinute)
    End Sub

    Friend Sub RemoveBookmark()

    End Sub
#End Region


#Region "NAVIGATION IN MINUTES"

    ''' <summary>
    ''' Moves the selection up by positions rows, never above row 2. With Shift held, it extends or
    ''' shrinks the selection instead. Alt or Ctrl returns False so the caller handles the key. The
    ''' BOQ is unprotected for the move, and the Finally block re-protects it even after an early
    ''' Return inside the Try.
    ''' </summary>
    Friend Function ArrowUp(ByVal e As System.Windows.Forms.KeyEventArgs, Optional ByVal positions As Integer = 1) As Boolean
        If IsEmbeddedWorkbook Then Return False
        Dim rng As SpreadsheetGear.IRange
        rng = wbView.RangeSelection
        Try
            frmEstimate.UnprotectBOQ()
            If e.Alt = False And e.Control = False Then
                Dim MinRow As Integer
                Dim MaxRow As Integer
                If e.Shift = False Then
                    ' Without Shift, at row 2 the handler asks ExtendVisibleRangeIfNeeded about
                    ' row 1. A positive result ends the move here, after moving positions-1 rows
                    ' up from the then-active row, clamped at row 2.
                    If wsheet.WindowInfo.ActiveCell.Row = 2 AndAlso ExtendVisibleRangeIfNeeded(wsheet.Cells(1, FirstVisiblecolumn), True) > 0 Then
                        If positions > 1 Then
                            Dim Destination As SpreadsheetGear.IRange = wsheet.Cells(Math.Max(wbView.ActiveCell.Row - (positions - 1), 2), wbView.ActiveCell.Column)
                            wsheet.WindowInfo.SetSelection(Destination, Destination, 0)
                        End If
                        Return True
                    ElseIf wsheet.WindowInfo.ActiveCell.Row = 2 Then
                        Return True
                    End If
                Else
                    ' With Shift, GetMinMaxRow bounds the move. For example, active row 10, MinRow
                    ' 7 and positions 5 clamp positions to 3, which targets row 7.
                    GetMinMaxRow(wbView.ActiveCell.Row, MinRow, MaxRow)
                    If wbView.ActiveCell.Row <= MinRow Then
                        Return True
                    Else
                        positions = Math.Min(positions, wbView.ActiveCell.Row - MinRow)
                    End If
                End If
                Dim ts As SpreadsheetGear.IRange = Nothing
                ' The target cell keeps the active column, and its row is clamped to at least 2.
                Dim source As SpreadsheetGear.IRange = wsheet.Cells(Math.Max(wbView.ActiveCell.Row - positions, 2), wbView.ActiveCell.Column)
                ' If the active cell is on the top edge of the selection, or only one row is
                ' selected, the bottom edge stays fixed and the range grows up to the target.
                ' Otherwise the active cell is on the bottom edge, so the range shrinks: rows 5–9
                ' with the active cell on 9 become rows 5–8.
                If rng.RowCount = 1 Or rng.Row = wbView.ActiveCell.Row Then
                    If rng.Row + rng.RowCount - 1 < source.Row Then
                        ts = wsheet.Cells(source.Row, rng.Column, source.Row, rng.Column)
                    Else
                        ts = wsheet.Cells(source.Row, rng.Column, rng.Row + rng.RowCount - 1, rng.Column)
                    End If
                Else
                    ts = wsheet.Cells(Math.Min(rng.Row, source.Row), rng.Column, Math.Max(rng.Row, source.Row), rng.Column)
                End If
                ' A selection wider than one column is widened to columns 0 through Maxcol over
                ' the new rows.
                If wbView.RangeSelection.ColumnCount > 1 Then
                    ts = wsheet.Cells(ts.Row, 0, ts.Row + ts.RowCount - 1, Maxcol)
                End If
                ' Without Shift, the selection collapses to the target cell. With Shift, the
                ' computed range is selected and the target becomes the active cell.
                If e.Shift = False Then
                    wsheet.WindowInfo.SetSelection(source, source, 0)
                Else
                    wsheet.WindowInfo.SetSelection(ts, source, 0)
                End If
                ' Adjusts the vertical scroll position after the move, then redraws.
                AdaptVerticalScrollPos()
                wbView.Refresh()
                Return True
            Else
                Return False
            End If
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Function

    ''' <summary>
    ''' Mirror of ArrowUp that moves down, clamped to LastRow and never above row 2, with the same
    ''' Shift behaviour, key filtering and BOQ unprotect and re-protect around the move.
    ''' </summary>
    Friend Function ArrowDown(ByVal e As System.Windows.Forms.KeyEventArgs, Optional ByVal positions As Integer = 1) As Boolean
        If IsEmbeddedWorkbook Then Return False
        Dim rng As SpreadsheetGear.IRange
        rng = wbView.RangeSelection
        Try
            frmEstimate.UnprotectBOQ()
            If e.Alt = False And e.Control = False Then
                Dim MinRow As Integer
                Dim MaxRow As Integer
                If e.Shift = False Then
                    ' Without Shift, extension is tried once the active row passes LastRow minus
                    ' half of max(40, RowsOnScreen). With LastRow 500 and 30 rows on screen, that
                    ' threshold is row 480. A positive result ends the move after moving
                    ' positions-1 rows down, clamped to LastRow.
                    If wsheet.WindowInfo.ActiveCell.Row > LastRow - Math.Max(40, RowsOnScreen) / 2 AndAlso ExtendVisibleRangeIfNeeded(wsheet.Cells(wsheet.WindowInfo.ActiveCell.Row, FirstVisiblecolumn), True) > 0 Then
                        If positions > 1 Then
                            Dim Destination As SpreadsheetGear.IRange = wsheet.Cells(Math.Min(wbView.ActiveCell.Row + positions - 1, LastRow), wbView.ActiveCell.Column)
                            wsheet.WindowInfo.SetSelection(Destination, Destination, 0)
                        End If
                        Return True
                    ElseIf wsheet.WindowInfo.ActiveCell.Row = LastRow Then
                        Return True
                    End If
                Else
                    ' With Shift, the move stops at MaxRow from GetMinMaxRow. For example, active
                    ' row 8, MaxRow 10 and positions 5 clamp positions to 2.
                    GetMinMaxRow(wbView.ActiveCell.Row, MinRow, MaxRow)
                    If wbView.ActiveCell.Row >= MaxRow Then
                        Return True
                    Else
                        positions = Math.Min(positions, MaxRow - wbView.ActiveCell.Row)
                    End If
                End If

                Dim ts As SpreadsheetGear.IRange = Nothing
                Dim source As SpreadsheetGear.IRange = wsheet.Cells(Math.Max(Math.Min(wbView.ActiveCell.Row + positions, LastRow), 2), wbView.ActiveCell.Column)
                ' If the active cell is on the bottom edge, or only one row is selected, the top
                ' edge stays fixed and the range grows down. Otherwise the active cell is on the
                ' top edge, so the range shrinks: rows 5–9 with the active cell on 5 become rows
                ' 6–9.
                If rng.RowCount = 1 Or rng.Row + rng.RowCount - 1 = wbView.ActiveCell.Row Then
                    ts = wsheet.Cells(rng.Row, rng.Column, source.Row, rng.Column)
                Else
                    ts = wsheet.Cells(Math.Min(source.Row, rng.Row + rng.RowCount - 1), rng.Column, Math.Max(rng.Row + rng.RowCount - 1, source.Row), rng.Column)
                End If
                If wbView.RangeSelection.ColumnCount > 1 Then
                    ts = wsheet.Cells(ts.Row, 0, ts.Row + ts.RowCount - 1, Maxcol)
                End If
                If e.Shift = False Then
                    wsheet.WindowInfo.SetSelection(source, source, 0)
                Else
                    wsheet.WindowInfo.SetSelection(ts, source, 0)
                End If
                AdaptVerticalScrollPos()
                wbView.Refresh()
                Return True
            Else
                Return False
            End If
        Finally
            frmEstimate.ProtectBOQ()
        End Try
    End Function

    ''' <summary>
    ''' Moves to the next column that is not hidden, up to MaxcolContext. Unlike the vertical moves,
    ''' it neither unprotects the BOQ nor adjusts the scroll position.
    ''' </summary>
    Friend Function ArrowRight(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
        If IsEmbeddedWorkbook Then Return False
        Dim rng As SpreadsheetGear.IRange
        rng = wbView.RangeSelection
        If e.Alt = False And e.Control = False Then
            If wbView.ActiveCell.Column = MaxcolContext Then
                Return True
            Else
                Dim ColToSelect As Integer
                ' If no visible column is found, the loop leaves ColToSelect at MaxcolContext+1,
                ' which the next test treats as nowhere to go.
                For ColToSelect = wbView.ActiveCell.Column + 1 To MaxcolContext
                    If wsheet.Cells(wbView.ActiveCell.Row, ColToSelect).EntireColumn.Hidden = False Then Exit For
                Next
                If ColToSelect > MaxcolContext Then
                    Return True
                End If
                ' With Shift, the new selection spans the currently selected rows across columns 0
                ' through Maxcol, whatever the target column.
                Dim boundaryRange As SpreadsheetGear.IRange = wsheet.Cells(rng.Row, 0, rng.Row + rng.RowCount - 1, Maxcol)
                Dim source As SpreadsheetGear.IRange = wsheet.Cells(wbView.ActiveCell.Row, ColToSelect)
                ' When whole columns are selected, the target cell is placed on row 1 so the
                ' header selection is kept.
                If rng.IsEntireColumns Then
                    source = wsheet.Cells(1, ColToSelect)
                End If
                If e.Shift = False Then
                    wsheet.WindowInfo.SetSelection(source, source, 0)
                Else
                    wsheet.WindowInfo.SetSelection(boundaryRange, source, 0)
                End If
                wbView.Refresh()
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Mirror of ArrowRight that moves toward FirstVisiblecolumn. It skips hidden columns in the
    ''' same way, and an exhausted loop leaves ColToSelect at FirstVisiblecolumn-1.
    ''' </summary>
    Friend Function ArrowLeft(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
        If IsEmbeddedWorkbook Then Return False
        Dim rng As SpreadsheetGear.IRange
        rng = wbView.RangeSelection
        If e.Alt = False And e.Control = False Then
            If wbView.ActiveCell.Column = FirstVisiblecolumn Then
                Return True
            Else
                Dim ColToSelect As Integer
                For ColToSelect = wbView.ActiveCell.Column - 1 To FirstVisiblecolumn Step -1
                    If wsheet.Cells(wbView.ActiveCell.Row, ColToSelect).EntireColumn.Hidden = False Then Exit For
                Next
                If ColToSelect < FirstVisiblecolumn Then
                    Return True
                End If
                Dim boundaryRange As SpreadsheetGear.IRange = wsheet.Cells(rng.Row, 0, rng.Row + rng.RowCount - 1, Maxcol)
                Dim source As SpreadsheetGear.IRange = wsheet.Cells(wbView.ActiveCell.Row, ColToSelect)
                If rng.IsEntireColumns Then
                    source = wsheet.Cells(1, ColToSelect)
                End If
                If e.Shift = False Then
                    wsheet.WindowInfo.SetSelection(source, source, 0)
                Else
                    wsheet.WindowInfo.SetSelection(boundaryRange, source, 0)
                End If
                wbView.Refresh()
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Jumps straight to Maxcol on the active row, without checking whether that column is hidden.
    ''' With Shift, it selects the current rows across columns 0 through Maxcol; Alt or Ctrl returns
    ''' False.
    ''' </summary>
    Friend Function ArrowEnd(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean
        If IsEmbeddedWorkbook Then Return False
        Dim rng As SpreadsheetGear.IRange
        rng = wbView.RangeSelection
        If e.Alt = False And e.Control = False Then
            If wbView.ActiveCell.Column = Maxcol Then
                Return True
            Else
                Dim boundaryRange As SpreadsheetGear.IRange = wsheet.Cells(rng.Row, 0, rng.Row + rng.RowCount - 1, Maxcol)
                Dim source As SpreadsheetGear.IRange = wsheet.Cells(wbView.ActiveCell.Row, Maxcol)
                If e.Shift = False Then
                    wsheet.WindowInfo.SetSelection(source, source, 0)
                Else
                    wsheet.WindowInfo.SetSelection(boundaryRange, source, 0)
                End If
                wbView.Refresh()
                Return True
            End If
        Else
            Return False
        End If
    End Function

#End Region

End Class
End Namespace
