' Inserts article images and numbered copy buffers into the minutes grid, copies selected minute
' rows into a buffer, and records and restores the view position for undo and redo. Each editing
' command follows the same path. It validates the selection with CheckSelection and widens it with
' ExpandSelection. It then opens a clUndo transaction that starts from a GetPositionInfo snapshot,
' deletes and inserts rows through clUndo, and passes the net row change to AdaptStoredLastLineNr.
' Finally it commits, or rolls back on error or cancel, and repaints. SetPositionUndo and
' SetPositionRedo restore the stored article and line fields before SetPosition reopens the view.
' The remaining helpers read task ids, line numbers and row ids from sheet cells, using -5, -1, 0
' and the set marker 100000 as sentinels.
Imports QDAPI
Imports SpreadsheetGear.Drawing
Imports QDAPI.clStandardColumns
Imports MelneRia.clUndoBase2
Imports MelneRia
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports My.Resources
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.GUI
Imports SpreadsheetGear.Configuration


Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements MelneRia.IEditColumns

#Region "Declarations for editing columns"



#End Region
#Region "InsertArticles"

    ''' <summary>
    ''' Inserts the articles of ArticlesImage at linenr of Taskindex. With Overwrite it first
    ''' deletes the target rows and may write retained values of the deleted rows back onto the new
    ''' rows, matched in order. Returns False when the selection is refused, the user cancels or an
    ''' error occurs.
    ''' </summary>
    Friend Function CopyArticles(ArticlesImage As QDAPI.ArticleDatabase.ArticlesImage, Optional Taskindex As String = "", Optional ByVal linenr As Integer = 0, Optional ByVal Overwrite As Boolean = False) As Boolean
        Dim LastAffectedLine As Integer
        ' The grid selection is consulted and validated only when no task is passed in; an
        ' explicit Taskindex skips every selection check and message.
        If Taskindex = "" Then
            CheckSelection(Taskindex, linenr, LastAffectedLine)
            Select Case CheckSelection(Taskindex, linenr, LastAffectedLine)
                Case TypeOfSelection.Wrong
                    MsgBox(Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, General_Warning)
                    Return False
                Case TypeOfSelection.FromBasePartial
                    MsgBox(Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, General_Warning)
                    Return False
                ' A selection taken entirely from the base may receive inserted articles, but it
                ' may not be overwritten.
                Case TypeOfSelection.FromBase
                    If Overwrite Then
                        MsgBox(Minutes_Msg_NotAllowedOnSetsFromBase, MsgBoxStyle.Exclamation, General_Warning)
                        Return False
                    End If
            End Select

        End If
        Dim nr As Integer = 0
        Dim nrArticles As Integer = ArticlesImage.Articles.Count
        Dim CurrentData As Dictionary(Of String, Object)
        If Overwrite Then
            ' nr becomes the number of rows to delete. When it exceeds the article count, the
            ' surplus rows disappear without replacement, so only they are checked for BoQ
            ' references. Example: 5 rows and 3 articles checks 2 rows starting at linenr + 3.
            ExpandSelection(Taskindex, linenr, LastAffectedLine)
            nr = LastAffectedLine
            If nr > nrArticles Then
                If estimate.UsedInBoQReferences(Taskindex, linenr + nrArticles, nr - nrArticles) Then
                    If MsgBox(String.Format(SelectionHasReferencesToBoq, vbCrLf), vbYesNo + MsgBoxStyle.Question, General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                        Return False
                    End If
                End If
            End If
        End If
        Try
            ' The transaction is opened before any change. From here on every exit either commits
            ' or rolls back, so the deletion and insertion undo as one step.
            clUndo.BeginTransaction(Undo_InsertArticles, GetPositionInfo, True)
            'Handle the possibility of having set with quantity one and value 0!
            Dim RowMultiplier As Integer = GetLevelFillTreeQuantities(Taskindex, linenr, estimate, Overwrite)
            ' DatabaseOfData holds the column ids of the deleted rows. Rows_Deleted maps each
            ' column id to values indexed by row offset 0 to min(nr, nrArticles) - 1, which are
            ' read back when values are restored.
            Dim DatabaseOfData = New Dictionary(Of String, Dictionary(Of Integer, Object))
            Dim Rows_Deleted = New Dictionary(Of String, Dictionary(Of Integer, Object))

            ' A positive quantity on the first article puts Quantity into the keep-fields prompt
            ' even when no other column is listed.
            Dim OverwriteRow As Boolean = ((ArticlesImage.Articles.Count >= 1) AndAlso (ArticlesImage.Articles(0).Quantity > 0))
            Dim NrOfRowsSpan As Integer = 0
            If Overwrite Then
                ' The old values must be captured before DeleteRowsFromDetail removes the rows.
                ' Only min(nr, nrArticles) rows are captured because only that many new rows can
                ' receive them.
                GetInfoFromRowsToBeDeleted(DatabaseOfData, Rows_Deleted, Taskindex, linenr, Math.Min(nr, nrArticles))
                clUndo.DeleteRowsFromDetail(Taskindex, linenr, nr)
                ' The span starts at minus the deleted count, and the inserted count is added
                ' later. Example: delete 5 and insert 3 gives a net -2 for the stored last line.
                NrOfRowsSpan = -nr
            End If
            ' The new rows are addressed afterwards as linenr to linenr + Articles.Count - 1.
            ' CurrentData is then used to tell which columns the inserted data supplies.
            clUndo.InsertArticles(ArticlesImage, Taskindex, linenr - 1, estimate.GetAllArticleFields, "", False, RowMultiplier, CurrentData)

            If DatabaseOfData.Count > 0 Then

                Dim FieldsMarked As String = ""
                ' Lists for the prompt the article columns that are not replaced on update and are
                ' supplied by the new data. Quantity, the dates and RowID are left out here, and
                ' Quantity is appended separately.
                For Each vcol As ColumnDefiner In VarColsMinutes.Values
                    Select Case vcol.ColumnId
                        Case "Quantity", "AlterDate", "ArticleDate", "RowID"
                        Case Else
                            If vcol.ReplaceWhenUpdating = 0 AndAlso vcol.ForArticles = 1 AndAlso CurrentData.ContainsKey(vcol.ColumnId) Then
                                FieldsMarked &= vbCrLf & "-" & vcol.ShownNameNoSlash
                            End If
                    End Select
                Next
                If OverwriteRow Or FieldsMarked <> "" Then
                    FieldsMarked &= vbCrLf & "-" & VarColsMinutes("Quantity").ShownNameNoSlash
                End If
                Dim KeepAll As Boolean = True

                Dim KeepQuantities As Boolean = True

                ' Without any listed field no dialog appears, and KeepAll and KeepQuantities both
                ' stay True.
                If FieldsMarked <> "" Then
                    Dim frm As New frmKeepFields(String.Format(DoYouWishToKeepDataArticles, FieldsMarked), False)
                    frm.ShowDialog()
                    Select Case frm.Answer
                        Case frmKeepFields.result.KeepAll
                            KeepAll = True
                            KeepQuantities = True
                        Case frmKeepFields.result.KeepOnlyQuantities
                            KeepAll = False
                            KeepQuantities = True
                        Case frmKeepFields.result.ReplaceAll
                            KeepAll = False

                            KeepQuantities = False
                        ' Closing the dialog cancels the whole command; the rollback restores the
                        ' deleted rows and removes the inserted ones.
                        Case frmKeepFields.result.RedCross
                            frm.Dispose()
                            clUndo.RollBackTransaction()
                            Return False
                    End Select
                    frm.Dispose()
                End If
                ' Selects the old columns that must not be written back. Dates and RowID are never
                ' removed. Quantity columns go only when quantities are not kept. A column the new
                ' data does not supply always keeps its old value.
                Dim ToBeRemoved As New List(Of String)
                For Each key As String In DatabaseOfData.Keys
                    Dim vcol As ColumnDefiner = VarColsMinutes(key)
                    Select Case vcol.ColumnId
                        Case "AlterDate", "ArticleDate", "RowID"
                        Case Else
                            If vcol.ColumnId = QuantityRep OrElse vcol.ColumnId = "QuantityPerUnit" Then
                                If Not KeepQuantities Then
                                    ToBeRemoved.Add(key)
                                End If
                            Else
                                ' KeepAll drops only columns flagged 1; otherwise every supplied
                                ' column not flagged 2 is dropped. Example: a supplied column
                                ' flagged 0 gets its old value back under KeepAll, but keeps the
                                ' new value under the other two answers.
                                If KeepAll Then
                                    If vcol.ReplaceWhenUpdating = 1 AndAlso CurrentData.ContainsKey(vcol.ColumnId) Then
                                        ToBeRemoved.Add(key)
                                    End If
                                Else
                                    If vcol.ReplaceWhenUpdating <> 2 AndAlso CurrentData.ContainsKey(vcol.ColumnId) Then
                                        ToBeRemoved.Add(key)
                                    End If
                                End If
                            End If
                    End Select
                Next
                ' Removal happens in a second loop because the dictionary cannot be changed while
                ' its Keys are being enumerated.
                For Each key As String In ToBeRemoved
                    DatabaseOfData.Remove(key)
                Next

                ' Old row i is written onto new row linenr + i. New rows beyond the captured count
                ' keep only their inserted values.
                For i As Integer = 0 To Math.Min(nr, nrArticles) - 1
                    Dim TempDatabase = New Dictionary(Of String, Object)
                    For Each key As String In DatabaseOfData.Keys
                        TempDatabase.Add(key, Rows_Deleted(key)(i))
                    Next
                    estimate.WriteRowInfo(TempDatabase, Taskindex, linenr + i, False, True, True, , , , False, False)
                Next
            End If

            If RowMultiplier > 1 Then
                ' Adapts the quantities of exactly the inserted block, from linenr to linenr +
                ' Articles.Count - 1.
                estimate.CheckAndAdaptQuantities(Taskindex, linenr, linenr + ArticlesImage.Articles.Count - 1)
            End If
            If estimate.CalculationFlags.GetFlag(clCalculationFlags.FL.UpdateMultipleColumns) Then
                estimate.ComputeTask(Taskindex)
            End If


            ' Registers the inserted range with the undo transaction before it is committed.
            clUndo.GeneralRowsInserted(Taskindex, linenr, linenr + ArticlesImage.Articles.Count - 1)
            NrOfRowsSpan += ArticlesImage.Articles.Count
            ' The net span also updates the position info of the current transaction, so redo can
            ' reproduce the stored last line.
            AdaptStoredLastLineNr(NrOfRowsSpan)

            clUndo.CommitTransaction()
            RepaintView()
            If ActualViewType = ViewType.Hat Then
                frmEstimate.RepaintTreeView4()
            End If
            ' Selects every inserted row across all columns, starting from the active row.
            wbView.RangeSelection = wsheet.Cells(wbView.ActiveCell.Row, 0, wbView.ActiveCell.Row + ArticlesImage.Articles.Count - 1, Maxcol)
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex)
            Return False
        End Try
        ' Reached only on success, because both the error path and the cancel path return earlier.
        frmEstimate.ComputeAllIfNeeded()

        Return True
    End Function
#End Region
#Region "CopyFromBuffer"
    ''' <summary>
    ''' Accepts a single cell in a single area whose row belongs to a task with a 24-character
    ''' parent id and has a positive line number that is not the set marker 100000. With
    ''' AllowAfterLastRow, a row without a line number also passes when the row above it has a
    ''' positive one.
    ''' </summary>
    Private Function CheckSelectionIsOK(range As IRange, AllowAfterLastRow As Boolean) As Boolean
        If range.AreaCount <> 1 Then
            Return False
        End If


        If range.CellCount <> 1 Then
            Return False
        End If

        Dim RowCells As Integer = range.Row

        If GetParentTaskId(RowCells).Length <> 24 Then
            Return False
        End If
        Dim currentLineNr As Integer = GetLineNr(RowCells)
        If currentLineNr = 100000 Then
            Return False
        End If
        If currentLineNr > 0 Then
            Return True
        Else
            If AllowAfterLastRow Then
                currentLineNr = GetLineNr(RowCells - 1)
                If currentLineNr > 0 Then
                    Return True
                End If
            End If
            Return False
        End If

    End Function

#End Region
#Region "Copy to Buffer"


    ''' <param name="BufferId">Buffer to which we want to copy = number 0 - 9 </param>
    Friend Sub CopyToBuffer(BufferId As Integer)
        ' Copying is allowed for rows fully from the base but refused for partial base selections.
        ' The selection is expanded first so whole rows are copied.
        Dim nr As Integer
        Try
            Dim taskIndex As String = ""
            Dim linenr As Integer
            Select Case CheckSelection(taskIndex, linenr, nr)
                Case TypeOfSelection.FromBasePartial
                    MsgBox(Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, General_Warning)
                    Exit Sub
                Case TypeOfSelection.Wrong
                    MsgBox(Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, General_Warning)
                    Return
            End Select

            ExpandSelection(taskIndex, linenr, nr)
            estimate.CopyToBufferFromDetail(taskIndex, linenr, nr, BufferId)
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Pastes buffer BufferId at the selection. When more than one column is selected, the selected
    ''' rows are deleted and replaced; otherwise the buffer is inserted at linenr.
    ''' </summary>
    Friend Sub CopyFromBuffer(BufferId As Integer)
        Dim nr As Integer
        Try
            Dim taskIndex As String = ""
            Dim linenr As Integer
            Dim RowList As String = ""
            Select Case CheckSelection(taskIndex, linenr, nr, True)
                Case TypeOfSelection.FromBasePartial
                    MsgBox(Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, General_Warning)
                    Exit Sub
                Case TypeOfSelection.Wrong
                    MsgBox(Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, General_Warning)
                    Exit Sub
            End Select

            Dim TaskId As String = GetTaskId(wbView.ActiveCell.Row)


            ' The minutes-workbook guard applies only when editing is disabled or the user profile
            ' is not a model profile.
            If Not frmEstimate.EditEnabled OrElse Not frmEstimate.clUserProfile.Model Then
                If estimate.EditingOptions.GetFlag(clEditingOptions.FL.ChangeMinutesWorkbook) AndAlso TasksLoaded.ContainsKey(TaskId) AndAlso TasksLoaded(TaskId).HasMinutesWbook Then
                    MsgBox(NotAllowedForMinutesWorkbook, MsgBoxStyle.Exclamation, General_Warning)
                    Exit Sub
                End If
            End If

            ExpandSelection(taskIndex, linenr, nr)

            ' Reset before the paste and read afterwards to decide whether to warn about changed
            ' set quantities.
            QuantityChanged = False
            If wbView.RangeSelection.ColumnCount > 1 Then '"entire set selected"
                If estimate.UsedInBoQReferences(taskIndex, linenr, nr) Then
                    If MsgBox(String.Format(SelectionHasReferencesToBoq, vbCrLf), vbYesNo + MsgBoxStyle.Question, General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                        Return
                    End If
                End If
            End If

            Dim LastLineNr As Integer
            Try
                clUndo.BeginTransaction(Undo_CopyFromGlossary, GetPositionInfo, False)
                ' Records for undo the rows between the affected range and LastLineNr. In replace
                ' mode this starts after the rows being deleted. Example: linenr 10, nr 3 and
                ' LastLineNr 20 start at 13 with a count of 8.
                LastLineNr = GetLastAffectedLineInSet(CheckMode.PasteRows, taskIndex, linenr, nr)
                If wbView.RangeSelection.ColumnCount > 1 Then '"entire set selected"
                    If LastLineNr >= linenr + nr Then
                        clUndo.WriteRowInfoBegin(taskIndex, linenr + nr, LastLineNr - (linenr + nr) + 1)
                    End If
                Else
                    If LastLineNr >= linenr Then
                        clUndo.WriteRowInfoBegin(taskIndex, linenr, LastLineNr - linenr + 1)
                    End If
                End If
                Dim NrOfRowsSpan As Integer = 0
                If wbView.RangeSelection.ColumnCount > 1 Then '"entire set selected"
                    clUndo.DeleteRowsFromDetail(taskIndex, linenr, nr)
                    NrOfRowsSpan = -nr

                End If

                Dim Diff As Integer
                ' Diff receives the net number of rows added by the paste. RowList names the rows
                ' that could not be pasted, and those rows are reported after the repaint.
                RowList = clUndo.PasteFromBufferToDetail(taskIndex, linenr, BufferId, False, False, Diff, estimate.DatabaseOfEstimate)
                NrOfRowsSpan += Diff
                AdaptStoredLastLineNr(NrOfRowsSpan)

                clUndo.CommitTransaction()
            Catch ex As Exception
                ' The inner handler only rolls back. The repaint and the follow-up messages still
                ' run after a failed paste.
                clUndo.RollBackTransaction()
                MyError(ex)
            End Try

            RepaintView()
            If ActualViewType = ViewType.Hat Then
                frmEstimate.RepaintTreeView4()
            End If
            If RowList <> "" Then
                ShowMissedMessage(RowList)
            End If
            If QuantityChanged Then
                If estimate.EditingOptions.GetFlag(clEditingOptions.FL.ChangePriceSetWhenQuantitiesChanges) Then
                    MsgBox(YouHaveChangedASetQuantities, MsgBoxStyle.Exclamation, General_Warning)
                End If
            End If
            frmEstimate.ComputeAllIfNeeded()

        Catch ex As Exception
            MyError(ex)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Reports through Valid whether the selection is usable and through SingleCell whether it is
    ''' one cell. Valid stays False on every refusal, and each refusal shows its own message.
    ''' </summary>
    Friend Sub CheckSelection(ByRef Valid As Boolean, ByRef SingleCell As Boolean)
        Dim taskIndex As String
        Dim linenr As Integer
        Dim LastAffectedLine As Integer
        taskIndex = ""
        Valid = False
        If wsheet.WindowInfo.RangeSelection.CellCount = 1 Then
            SingleCell = True
        Else
            SingleCell = False
        End If
        Select Case CheckSelection(taskIndex, linenr, LastAffectedLine)
            Case TypeOfSelection.FromBasePartial
                MsgBox(Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, General_Warning)
                Return
            Case TypeOfSelection.Wrong
                MsgBox(Minutes_Msg_RecordArticlesRequiresRowsInMinutes, MsgBoxStyle.Exclamation, General_Warning)
                Return
        End Select

        Valid = True
    End Sub

#Region "RunCommand"



#Region "Add Minutes functions"

    ''' <summary>
    ''' Adds the row delta to the current transaction's position info so redo can replay it. It also
    ''' shifts StoredLastLineNr, but only when a last line is stored; a negative value means none.
    ''' </summary>
    Private Sub AdaptStoredLastLineNr(DeltaLastLineNr As Integer)
        Dim PosInfoMinutes As PositionInfoMinutes = CType(clUndo.GetPositionInfoOfCurrentTransaction, PositionInfoMinutes)
        If PosInfoMinutes IsNot Nothing Then
            PosInfoMinutes.DeltaLastLineNr += DeltaLastLineNr
        End If
        If StoredLastLineNr >= 0 Then
            StoredLastLineNr += DeltaLastLineNr
        End If

    End Sub

    ''' <summary>
    ''' Snapshots the tab, the selection, the active cell, the scroll offsets, the view bounds, the
    ''' grouping and the stored article and line fields, and wires the undo and redo callbacks.
    ''' DeltaLastLineNr starts empty and grows through AdaptStoredLastLineNr.
    ''' </summary>
    Private Function GetPositionInfo() As PositionInfoMinutes
        Return New PositionInfoMinutes With {.UndoFunction = New UndoRedoFunction(AddressOf SetPositionUndo),
                                             .RedoFunction = New UndoRedoFunction(AddressOf SetPositionRedo),
                                    .SelectedTab = frmEstimate.TabControl1.SelectedIndex,
                                    .SelectedRange = wsheet.WindowInfo.RangeSelection,
                                    .SelectedCell = wsheet.WindowInfo.ActiveCell,
                                    .ScrollRow = wsheet.WindowInfo.Panes(SpreadsheetGear.WindowPane.TopLeft).ScrollRow,
                                    .ScrollCol = wsheet.WindowInfo.Panes(SpreadsheetGear.WindowPane.TopLeft).ScrollColumn,
                                    .TaskIndexBottom = TaskindexBottom,
                                    .TaskIndexTop = TaskIndexTop,
                                    .MinutesAreGrouped = MinutesGrouped,
                                             .StoredArticleName = StoredArticleName,
                                             .StoredFirstLineNr = StoredFirstLineNr,
                                             .StoredLastLineNr = StoredLastLineNr}


    End Function

    ''' <summary>
    ''' Undo restores the stored fields exactly as they were before the transaction.
    ''' </summary>
    Friend Sub SetPositionUndo(Pos_Info As MelneRia.clUndoBase2.PositionInfo)
        Dim PosInfo As PositionInfoMinutes = CType(Pos_Info, PositionInfoMinutes)
        frmEstimate.TabControl1.SelectedIndex = PosInfo.SelectedTab
        StoredArticleName = PosInfo.StoredArticleName
        StoredFirstLineNr = PosInfo.StoredFirstLineNr
        StoredLastLineNr = PosInfo.StoredLastLineNr
        SetPosition(Pos_Info)

    End Sub

    ''' <summary>
    ''' Redo rebuilds the state after the transaction by adding the accumulated delta. Example: a
    ''' captured 40 with a delta of -2 gives 38. When nothing was stored, StoredLastLineNr stays -1.
    ''' </summary>
    Friend Sub SetPositionRedo(Pos_Info As MelneRia.clUndoBase2.PositionInfo)
        Dim PosInfo As PositionInfoMinutes = CType(Pos_Info, PositionInfoMinutes)

        frmEstimate.TabControl1.SelectedIndex = PosInfo.SelectedTab
        StoredArticleName = PosInfo.StoredArticleName
        StoredFirstLineNr = PosInfo.StoredFirstLineNr
        StoredLastLineNr = -1
        If PosInfo.StoredLastLineNr >= 0 Then
            StoredLastLineNr = PosInfo.StoredLastLineNr + PosInfo.DeltaLastLineNr
        End If
        SetPosition(Pos_Info)

    End Sub



    ''' <summary>
    ''' Restores the grouping and persists it, chooses the view type, and then reopens the view.
    ''' Selection and scrolling are applied only after OpenView, because the view is rebuilt by that
    ''' call.
    ''' </summary>
    Friend Sub SetPosition(Pos_Info As MelneRia.clUndoBase2.PositionInfo)
        Dim PosInfo As PositionInfoMinutes = CType(Pos_Info, PositionInfoMinutes)
        MinutesGrouped = PosInfo.MinutesAreGrouped
        estimate.SetInformation("MinutesGrouped", CInt(MinutesGrouped))
        wbView.SelectAndBringToFront()

        ' The two fixed 24-character values select the database view and the hat view; any other
        ' task index opens the normal view.
        Select Case PosInfo.TaskIndexTop
            Case "YYYYYYYYYYYYYYYYYYYYYYYY"
                ActualViewType = ViewType.Database
                frmEstimate.TreeViewAdapt(PosInfo.TaskIndexTop, PosInfo.StoredArticleName, 0)
            Case "ZZZZZZZZZZZZZZZZZZZZZZZZ"
                ActualViewType = ViewType.Hat
            Case Else
                ActualViewType = ViewType.Normal
        End Select
        OpenView(PosInfo.TaskIndexTop, True, PosInfo.TaskIndexBottom, Nothing, False, StoredArticleName)
        wbView.RangeSelection = PosInfo.SelectedRange
        PosInfo.SelectedCell.Activate()
        wsheet.WindowInfo.Panes(SpreadsheetGear.WindowPane.TopLeft).ScrollRow = PosInfo.ScrollRow
        wsheet.WindowInfo.Panes(SpreadsheetGear.WindowPane.TopLeft).ScrollColumn = PosInfo.ScrollCol


        If ActualViewType = ViewType.Hat Then
            frmEstimate.RepaintTreeView4()
        End If

        FillOverview()
        AdaptRibbon()
    End Sub
#End Region


    ''' <summary>
    ''' Returns the text of the task id column, or an empty string when that cell holds nothing.
    ''' </summary>
    Friend Function GetTaskId(row As Integer) As String

        If Cells(row, ColTaskId) Is Nothing Then
            Return ""
        End If
        Return Cells(row, ColTaskId).Text


    End Function
    ''' <summary>
    ''' This always returns a 24-digit taskid. For rows in the forbidden zone, it returns the begin-minutesid of the set
    ''' </summary>
    Private Function GetParentTaskId(row As Integer) As String
        ' A task listed in TasksLoaded yields its ParentTask; otherwise the id itself is returned,
        ' and an empty id fails the 24-character test in CheckSelectionIsOK.
        Dim CurrentTaskId As String = GetTaskId(row)
        If TasksLoaded.ContainsKey(CurrentTaskId) Then
            Return TasksLoaded(CurrentTaskId).ParentTask
        End If
        Return CurrentTaskId
    End Function


    ''' <summary>
    ''' Returns -5 for a row outside of the minutes, 100000 for a set
    ''' </summary>
    Friend Function GetLineNr(row As Integer) As Integer
        ' Empty cells, text values and any exception all collapse to -5, so callers cannot tell
        ' these cases apart.
        Try
            If Cells(row, ColLineNr) Is Nothing Then
                Return -5
            End If
            If Cells(row, ColLineNr).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                Return CInt(Cells(row, ColLineNr).Number)
            Else
                Return -5
            End If
        Catch ex As Exception
            Return -5
        End Try


    End Function
    ''' <summary>
    ''' Returns the numeric RowID of the row, or -1 when it is missing, non-numeric or unreadable;
    ''' callers test for a value of at least 0.
    ''' </summary>
    Private Function GetRowID(row As Integer) As Long

        Try
            If Cells(row, ColRowID) Is Nothing Then
                Return -1
            End If
            If Cells(row, ColRowID).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                Return CLng(Cells(row, ColRowID).Number)
            Else
                Return -1
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Private Function GetLineNrOfVirtualRowInSet(row As Integer) As Integer

        Dim NrOfVirtualRows As Integer = 1
        Dim CurrentBeforeRowID As Long = -1
        Dim CommandString As String
        Dim result As Object
        Dim sqlCommand As System.Data.SQLite.SQLiteCommand
        Try
            If Cells(row, ColLineNr) Is Nothing Then
                Return 0
            End If
            If Cells(row, ColLineNr).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                If Cells(row, ColLineNr).Number = 100000 Then
                    Dim CurrentDepth As Integer = CInt(Cells(row, ColDepth).Number)
                    ' The upward walk stops at row 1, so row 0 is never examined.
                    For i As Integer = row - 1 To 1 Step -1
                        If Cells(i, ColDepth).Number = CurrentDepth - 1 Then
                            CurrentBeforeRowID = GetRowID(i)
                            Exit For
                        Else
                            If Cells(i, ColDepth).Number = CurrentDepth Then
                                NrOfVirtualRows += 1
                            End If
                        End If

                    Next
                Else
                    Return 0

                End If
            Else
                Return 0
            End If
            If CurrentBeforeRowID >= 0 Then
                CommandString = "Select LineNumber From Minutes Where RowID = @RowID"

                ' The RowID is passed as a bound parameter, and the Using block disposes the
                ' command once the scalar has been read.
                sqlCommand = New SQLiteCommand(CommandString, estimate.EstimateConnection)
                Using sqlCommand
                    sqlCommand.Parameters.AddWithValue("@RowID", CurrentBeforeRowID)
                    result = sqlCommand.ExecuteScalar
                End Using
                If result IsNot Nothing AndAlso Not IsDBNull(result) Then
                    Return CInt(result) + NrOfVirtualRows
                End If
            End If
            Return 0

        Catch ex As Exception
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Returns the RowID of the set's parent row. Position counts every row passed, deeper ones
    ''' included, and starts at 1. Example: a parent directly above gives Position 1, and two rows
    ''' between gives 3. Returns -5 when there is no set row or no parent.
    ''' </summary>
    Private Function GetRowIDOfSetAndPosition(row As Integer, ByRef Position As Integer) As Long

        Position = 1
        Try
            If Cells(row, ColLineNr) Is Nothing Then
                Return -5
            End If
            If Cells(row, ColLineNr).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                If Cells(row, ColLineNr).Number = 100000 Then
                    Dim CurrentDepth As Integer = CInt(Cells(row, ColDepth).Number)
                    For i As Integer = row - 1 To 1 Step -1
                        If Cells(i, ColDepth).Number = CurrentDepth - 1 Then
                            Return GetRowID(i)
                        End If
                        Position += 1
                    Next
                End If
            End If
            Return -5

        Catch ex As Exception
            Return -5
        End Try

    End Function

    Private Function GetLineNrAndPosition(row As Integer, ByRef Position As Integer) As Integer
        Position = 0
        Try
            If Cells(row, ColLineNr) Is Nothing Then
                Return -5
            End If
            If Cells(row, ColLineNr).Type = SpreadsheetGear.Advanced.Cells.ValueType.Number Then
                If Cells(row, ColLineNr).Number = 100000 Then
                    For i As Integer = row - 1 To 1 Step -1
                        Position += 1
                        If Cells(i, ColLineNr).Number <> 100000 Then
                            Return CInt(Cells(i, ColLineNr).Number)
                        End If
                    Next
                    Return -5
                End If
                Return CInt(Cells(row, ColLineNr).Number)
            End If
            Return -5

        Catch ex As Exception
            Return -5
        End Try

    End Function

#End Region

End Class

End Namespace
