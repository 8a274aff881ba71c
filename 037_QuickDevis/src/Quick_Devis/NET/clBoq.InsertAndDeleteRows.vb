' Inserts and deletes rows in the expanded BoQ worksheet, either in the free area or among a
' task's detail rows, and rewrites task rows after recalculation. InsertRow and DeleteRows each
' unprotect the sheet, test the selection against the limits from GetRowsInfo and the user
' profile, and ask InsertAndDeleteRowAllowed about the task context. They then change the count in
' column 227 of the condensed row, pass the edited row on to EndEditBOQ or Write2BoqFromBoqMemo,
' record an undo transaction and protect the sheet again. RecalcAllOrWriteRowsOnly recomputes
' either the listed tasks or the whole BoQ, then writes the tasks back while workbook calculation
' is held in manual mode. GetLinkedTasks asks the user, then reads the estimate's SQLite BoQ table
' for the tasks that share a linked parent.
Imports Dispatcher
Imports System.Linq
Imports System.Collections.Generic
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Advanced
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Advanced.Cells
Imports System.Deployment
Imports System.Deployment.Application
Imports System.Deployment.Internal
Imports Elegant.Ui
Imports System.Linq.Expressions
Imports System.Threading

Imports System.Data.SQLite

Imports System.Windows.Forms
Imports System.Collections.Concurrent

Namespace Quick_Devis.NET
    Partial Public Class clBoq
        Implements ISpecialCommands

        ''' <summary>
        ''' Returns a map from BOQHexIndex to BOQPosOnScreen for every task in the linked group. The
        ''' map is empty when the row is not linked, when linking is not forced, or when the user
        ''' answers No. InExpanded chooses which of the two row arguments is used to index
        ''' CondensedValues.
        ''' </summary>
        Private Function GetLinkedTasks(ByVal rowIntree As Integer, ByVal row As Integer, ByVal InExpanded As Boolean) As Dictionary(Of String, Integer)
            Dim TaskforcedToCondsensed As Boolean = False
            Dim GroupLinked As New Dictionary(Of String, Integer)
            Dim testrow As Integer = 0
            If InExpanded Then
                testrow = rowIntree
            Else
                testrow = row
            End If
            ' A row of 0 or below is never examined, so the result stays empty.
            If testrow > 0 Then
                ' Only rows whose column 221 holds 1 are considered. Column 220 then gives the
                ' parent key that the queries use.
                If CondensedValues(testrow, 221).Number = 1 Then
                    Dim Parent As String = CondensedValues(testrow, 220).Text
                    Dim OldestLinkedParent As String = ""
                    Dim CountCommand As New SQLiteCommand("Select Count(*) From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQLinkedToParent = @Parent", estimate.EstimateConnection)
                    CountCommand.Parameters.AddWithValue("@Parent", Parent)
                    Dim Nbdocu As Long = CType(CountCommand.ExecuteScalar, Long)
                    CountCommand.Dispose()
                    ' If more than one record of the current progress statement names this parent,
                    ' the group already has several members, so the parent itself becomes the
                    ' group key.
                    If Nbdocu > 1 Then
                        TaskforcedToCondsensed = True
                        OldestLinkedParent = Parent
                    Else
                        ' Otherwise the parent's own record is read. If that record is linked to a
                        ' different parent, that parent becomes the group key. A parent that links
                        ' to itself, or no record at all, leaves the flag False and the result
                        ' empty.
                        Dim MySelect As New SQLiteCommand("Select BOQLinkedToParent From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQHexIndex = @Parent", estimate.EstimateConnection)
                        MySelect.Parameters.AddWithValue("@Parent", Parent)
                        Dim mySQLiteAdapter As New SQLiteDataAdapter(MySelect)
                        Dim myDatatable As New DataTable()
                        mySQLiteAdapter.Fill(myDatatable)
                        mySQLiteAdapter.Dispose()
                        MySelect.Dispose()

                        ' Only the first returned record matters, because both branches leave the
                        ' loop.
                        For Each row3 As DataRow In myDatatable.Rows
                            Dim ParentOfLink As String = row3("BOQLinkedToParent").ToString().Trim
                            If ParentOfLink = Parent Then
                                Exit For
                            Else
                                TaskforcedToCondsensed = True
                                OldestLinkedParent = ParentOfLink
                                Exit For
                            End If
                        Next
                    End If
                    If TaskforcedToCondsensed Then
                        ' Propagation needs the user's consent. Answering No returns the empty
                        ' dictionary.
                        If MdlCommonQDV.MsgBox(My.Resources.Resources.PropagateForcedOnLink, vbQuestion + vbYesNo, My.Resources.Resources.PropagateForcedOnLinkTitle, CType(0, MsgBoxResult)) = MsgBoxResult.Yes Then
                            Dim LinkedTasks As New SQLiteCommand("Select BOQHexIndex, BOQPosOnScreen From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BOQLinkedToParent = @Parent", estimate.EstimateConnection)
                            LinkedTasks.Parameters.AddWithValue("@Parent", OldestLinkedParent)
                            Dim LinkedTasksAdapter As New SQLiteDataAdapter(LinkedTasks)
                            Dim LinkedTasksDatatable As New DataTable()
                            LinkedTasksAdapter.Fill(LinkedTasksDatatable)
                            LinkedTasksAdapter.Dispose()
                            LinkedTasks.Dispose()

                            For Each row4 As DataRow In LinkedTasksDatatable.Rows
                                Dim TaskIndex As String = row4("BOQHexIndex").ToString().Trim
                                ' CInt fails if BOQPosOnScreen is empty or not numeric after
                                ' trimming.
                                Dim TaskPosOnScreen As Integer = CInt(row4("BOQPosOnScreen").ToString().Trim)

                                ' Dictionary.Add throws if a BOQHexIndex appears twice in the
                                ' query result.
                                GroupLinked.Add(TaskIndex, TaskPosOnScreen)
                            Next
                        End If
                    End If
                End If
            End If

            Return GroupLinked
        End Function


        ''' <summary>
        ''' Single-task entry point. It passes ClearProgress False, which only affects the per-task
        ''' branch.
        ''' </summary>
        Friend Sub RecalcAllOrWriteRowsOnly(task As String)

            Dim Tasks2Recalc As New List(Of String)
            Tasks2Recalc.Add(task)
            RecalcAllOrWriteRowsOnly(Tasks2Recalc, False)
        End Sub

        ''' <summary>
        ''' BeginUpdate and EndUpdate sit around all the work, and the Finally makes sure EndUpdate
        ''' runs even when a compute or write call throws.
        ''' </summary>
        Private Sub RecalcAllOrWriteRowsOnly(ByVal tasks As List(Of String), ClearProgress As Boolean)

            wbView.BeginUpdate()
            Try

                ' The per-task path runs only when WBS allocation to selling prices is not pending
                ' and at least one of these holds: no hard update, costs or selling prices need
                ' recalculating, or parent-progress adaptation is off. For example, a hard update
                ' with nothing pending and AdaptParentProgress set takes the full branch below.
                If Not estimate.mustAllocateWBSColumnToWBSSellingPrices AndAlso (Not estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.InHardUpdate) OrElse estimate.GetMustRecalcCosts() OrElse estimate.GetMustRecalcSellingPrices() OrElse Not estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.AdaptParentProgress)) Then
                    For Each task In tasks
                        ' Every task is computed before any row is written, so each write sees all
                        ' the new values.
                        estimate.ComputeBoQOnly(True, True, task, False)
                    Next
                    ' Calculation is set to manual during the writes so the workbook does not
                    ' recalculate after each cell. The Finally restores the earlier mode only if
                    ' it was changed.
                    Dim calc As Calculation = wbView.ActiveWorkbookSet.Calculation
                    If (calc <> SpreadsheetGear.Calculation.Manual) Then
                        wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                    End If
                    Try
                        For Each task In tasks
                            WriteRowToWorkbook(task, False, ClearProgress, False)
                        Next
                    Finally
                        If (calc <> SpreadsheetGear.Calculation.Manual) Then
                            wbView.ActiveWorkbookSet.Calculation = calc
                        End If
                    End Try
                    ' Under parent-progress adaptation, SetNAinSellingPrices runs after the rows
                    ' are written.
                    If estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.AdaptParentProgress) Then
                        SetNAinSellingPrices()
                    End If
                Else
                    ' ComputeBoQOnly and AdaptValues get an empty task key here instead of a task,
                    ' and the AdaptParentProgress flag is passed through.
                    estimate.ComputeBoQOnly(True, True, "", estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.AdaptParentProgress))
                    AdaptValues("")

                    Dim calc As Calculation = wbView.ActiveWorkbookSet.Calculation
                    If (calc <> SpreadsheetGear.Calculation.Manual) Then
                        wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                    End If
                    Try
                        For Each Task In tasks
                            ' In this branch progress is always cleared on write, whatever
                            ' ClearProgress says.
                            WriteRowToWorkbook(Task, False, True, False)
                        Next
                    Finally
                        If (calc <> SpreadsheetGear.Calculation.Manual) Then
                            wbView.ActiveWorkbookSet.Calculation = calc
                        End If
                    End Try

                    ' CompensateTargetValueInWBS is called only on the full-recalculation path.
                    estimate.CompensateTargetValueInWBS()

                End If
            Finally

                wbView.EndUpdate()
            End Try

        End Sub


        ''' <summary>
        ''' Converts the detailed row to its condensed row and decides by that row's context.
        ''' Condensed item or group rows are always allowed. Detailed, recursive and sub-detailed
        ''' contexts are allowed only when frmEstimate.AllInParentEnabled is set. Every other
        ''' context is refused. Each refusal shows a warning before returning False, so callers
        ''' simply skip the operation.
        ''' </summary>
        Private Function InsertAndDeleteRowAllowed(ByVal RowInDetailed As Integer) As Boolean
            Dim RowInCondensed As Integer = GetRowInCondensed(RowInDetailed)
            Select Case GetContext2(CondensedWorksheet.Cells(RowInCondensed, 0), False, False)
                Case QDAPI.Common.Context.BoQItemCondensed, QDAPI.Common.Context.BoQGroupCondensed
                    InsertAndDeleteRowAllowed = True
                Case QDAPI.Common.Context.BoQItemDetailed, QDAPI.Common.Context.BoQGroupDetailed, QDAPI.Common.Context.BoQItemRecursiveDetailed, QDAPI.Common.Context.BoQItemSubDetailed, QDAPI.Common.Context.BoQItemRecursiveSubDetailed
                    If frmEstimate.AllInParentEnabled Then
                        InsertAndDeleteRowAllowed = True
                    Else
                        MdlCommonQDV.MsgBox(My.Resources.Resources.NotAllowedToInsertOrDeleteRowsForThisTask, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                        InsertAndDeleteRowAllowed = False
                    End If
                Case Else
                    MdlCommonQDV.MsgBox(My.Resources.Resources.NotAllowedToInsertOrDeleteRowsForThisTask, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    InsertAndDeleteRowAllowed = False
            End Select

        End Function

        ''' <summary>
        ''' On undo or redo, the method first switches to the BoQ and restores the recorded
        ''' selection. When taskinfo is given, its memo is written back to the task instead of
        ''' running a plain end-edit.
        ''' </summary>
        Friend Sub InsertRow(Optional ByVal UndoRedoSelection As SpreadsheetGear.IRange = Nothing, Optional ByVal UndoRedoAction As Boolean = False, Optional taskinfo As QDAPI.Estimate.TaskInfo = Nothing)

            Dim row As Integer
            If UndoRedoAction Then
                frmEstimate.SwitchToBoQ(False)
                ExpandedWorksheet.WindowInfo.RangeSelection = UndoRedoSelection
            End If
            ' On tab index 0 nothing happens and no message is shown.
            If wbView.ActiveTabIndex <> 0 Then
                Dim myrowinfo As RowInfo = GetRowsInfo()
                Dim row1 As Integer = wbView.RangeSelection.Row
                Dim rowN As Integer = wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1

                frmEstimate.UnprotectBOQ()
                Dim RowWhereInsertionDone As Integer = 0
                Dim sel As IRange = ExpandedWorksheet.WindowInfo.RangeSelection
                ' Only rows with a height above zero are counted, so hidden rows add no inserted
                ' rows. For example, a selection of 5 rows with 2 hidden inserts 3.
                Dim VisibleRows As Integer = 0
                For iRow As Integer = sel.Row To sel.Row + sel.RowCount - 1
                    If ExpandedWorksheet.Cells(iRow, 0).RowHeight > 0 Then
                        VisibleRows += 1
                    End If
                Next iRow
                ' A selection that starts at or before row 13 is refused with the first-row
                ' message.
                If row1 <= 13 Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotInsertAtFirstRow, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                ElseIf row1 >= myrowinfo.FreeArea And row1 <= myrowinfo.OptionHeaderRow Then
                    If GetFreeAreaProfile().RowsAllowed Then
                        Dim OldFreeArea As Integer = frmEstimate.FreeAreaSize
                        clUndo.BeginTransaction(My.Resources.Resources.Undo_InsertRow, GetPositionInfo(), False)
                        Try
                            commandLauncher.ExcelInsert(wbView.RangeSelection.EntireRow)
                            If row1 = myrowinfo.FreeArea Then
                                commandLauncher.ExcelClear(wbView.RangeSelection.EntireRow)
                            End If
                            commandLauncher.ExcelLockCells(wbView.RangeSelection.EntireRow, False)

                            clUndo.SetFreeAreaSize(OldFreeArea + (rowN - row1 + 1))

                            clUndo.CommitTransaction(Nothing)
                        Catch ex As Exception
                            clUndo.RollBackTransaction()
                            MyError(ex, True)
                        End Try
                    Else
                        MdlCommonQDV.MsgBox(My.Resources.Resources.InsertionOnlyInEditMode, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                ElseIf row1 >= myrowinfo.OptionHeaderRow And row1 <= myrowinfo.OptionHeaderRow + 2 Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotInsertAtFirstRow, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                ElseIf sel.RowCount > 100 Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotInsertMoreThen100, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))

                Else
                    ' If column 0 of the selected row holds a 24-character value, or the selection
                    ' is on the last row, the insertion starts one row above the selection.
                    ' Otherwise it starts at the selected row. In this branch, when the profile
                    ' forbids rows, nothing happens and no message is shown.
                    If Len(ExpandedWorksheet.Cells(sel.Row, 0).Value) = 24 Or row1 = myrowinfo.LastRowInExpanded Then
                        If frmEstimate.clUserProfile.GetTabProfile("B", False).RowsAllowed Then
                            ' The row two above the selection is tested first. If it is a total
                            ' row, the insertion is refused.
                            If ItsATotalRow(sel.Row - 2) Then
                                MdlCommonQDV.MsgBox(My.Resources.Resources.CannotInsertRowsAfterTotalRow, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                            Else
                                ' If the selected row is itself a total row, rows are still
                                ' inserted above it unless the row two above is also a total.
                                If ItsATotalRow(sel.Row) Then
                                    If ItsATotalRow(sel.Row - 2) Then
                                        MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotInsertBetweenTotals, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                                    ElseIf InsertAndDeleteRowAllowed(sel.Row - 1) Then
                                        ExpandedWorksheet.Range(sel.Row - 1, 0, sel.Row + VisibleRows - 2, 0).EntireRow.Insert()
                                        ClearRangeInBOQ(sel.Row - 1, sel.Row + VisibleRows - 2)
                                        ChangeRowSelection(sel.Row - 1, VisibleRows)
                                        RowWhereInsertionDone = sel.Row - 1
                                    End If
                                Else
                                    If sel.Row <= 3 Then
                                        MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotInsertAtFirstRow, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                                    Else
                                        If InsertAndDeleteRowAllowed(sel.Row - 1) Then
                                            ExpandedWorksheet.Range(sel.Row - 1, 0, sel.Row + VisibleRows - 2, 0).EntireRow.Insert()
                                            ClearRangeInBOQ(sel.Row - 1, sel.Row + VisibleRows - 2)
                                            ChangeRowSelection(sel.Row - 1, VisibleRows)
                                            RowWhereInsertionDone = sel.Row - 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' When insertion happens at the selected row, it is refused directly after
                        ' a total row, and also when there is a total both above and below.
                        If ItsATotalRow(sel.Row - 1) Then
                            MdlCommonQDV.MsgBox(My.Resources.Resources.CannotInsertRowsAfterTotalRow, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                        Else
                            If ItsATotalRow(sel.Row + 1) And ItsATotalRow(sel.Row - 1) Then
                                MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotInsertBetweenTotals, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                            Else
                                If frmEstimate.clUserProfile.GetTabProfile("B", False).RowsAllowed Then
                                    If InsertAndDeleteRowAllowed(sel.Row) Then
                                        ExpandedWorksheet.Range(sel.Row, 0, sel.Row + VisibleRows - 1, 0).EntireRow.Insert()
                                        ClearRangeInBOQ(sel.Row, sel.Row + VisibleRows - 1)
                                        ChangeRowSelection(sel.Row, VisibleRows)
                                        RowWhereInsertionDone = sel.Row
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
                ' RowWhereInsertionDone stays 0 for refused and free-area cases, so the
                ' bookkeeping below runs only after an insertion into a task.
                If RowWhereInsertionDone > 0 Then
                    row = GetRowInCondensed(RowWhereInsertionDone)

                    ' Column 227 of the condensed row goes up by the visible rows inserted.
                    ' DeleteRows lowers the same cell.
                    CondensedValues.SetNumber(row, 227, CondensedValues(row, 227).Number + VisibleRows)

                    For row = RowWhereInsertionDone To RowWhereInsertionDone + VisibleRows - 1
                        ' Each new row gets =Row() in column 6, which evaluates to that row's own
                        ' sheet row.
                        DetailedValues.SetFormula(row, 6, "=Row()")
                    Next row
                    If Not taskinfo Is Nothing Then
                        ' Scans upward, stopping at row 12, for the nearest row whose column 0 has
                        ' 24 characters, and writes the memo there. If no such row is found, the
                        ' loop ends with row at 11.
                        For row = RowWhereInsertionDone To 12 Step -1
                            If Len(ExpandedWorksheet.Cells(row, 0).Value) = 24 Then Exit For
                        Next
                        Write2BoqFromBoqMemo(row, taskinfo.DataMemo, -1, False, -1, False)
                    Else
                        ' The first inserted row is ended as an edit of the description column
                        ' with empty text.
                        EndEditBOQ(RowWhereInsertionDone, ColumnDesc, "", False, True, "", Nothing, False, False)
                    End If
                    ' An undo or redo replay records no new transaction. Otherwise the selections
                    ' from before and after the insertion are stored.
                    If Not UndoRedoAction Then
                        clUndo.BeginTransaction(My.Resources.Resources.Undo_InsertRow, GetPositionInfo(), False)
                        Try
                            clUndo.InsertRowInBoq(sel, ExpandedWorksheet.WindowInfo.RangeSelection)
                            clUndo.CommitTransaction(Nothing)
                        Catch ex As Exception
                            clUndo.RollBackTransaction()
                            MyError(ex, True)
                        End Try
                    End If

                    AdaptDisplayReference()
                End If
                frmEstimate.ProtectBOQ()
            End If
        End Sub

        ''' <summary>
        ''' Selects the whole rows from newrow through newrow + rowcount - 1 in the sheet that
        ''' WhereAmI reports ("A" for condensed, "B" for expanded). The active cell stays in the
        ''' current column at newrow. Any other answer leaves the selection as it is.
        ''' </summary>
        Private Sub ChangeRowSelection(ByVal newrow As Integer, ByVal rowcount As Integer)

            Select Case frmEstimate.WhereAmI(False, False)
                Case "A"
                    Dim rangeRows As IRange = CondensedWorksheet.Cells(newrow, 0, newrow + rowcount - 1, 0).EntireRow
                    Dim rangeSelection As IRange = CondensedWorksheet.Cells(newrow, wbView.ActiveCell.Column)
                    CondensedWorksheet.WindowInfo.SetSelection(rangeRows, rangeSelection, 0)
                Case "B"
                    Dim rangeRows As IRange = ExpandedWorksheet.Cells(newrow, 0, newrow + rowcount - 1, 0).EntireRow
                    Dim rangeSelection As IRange = ExpandedWorksheet.Cells(newrow, wbView.ActiveCell.Column)
                    ExpandedWorksheet.WindowInfo.SetSelection(rangeRows, rangeSelection, 0)
            End Select
        End Sub


        ''' <summary>
        ''' On undo or redo, the after-selection is applied first, and the before-selection is
        ''' restored once the rows are deleted.
        ''' </summary>
        Friend Sub DeleteRows(Optional ByVal UndoRedoSelectionBefore As SpreadsheetGear.IRange = Nothing, Optional ByVal UndoRedoSelectionAfter As SpreadsheetGear.IRange = Nothing, Optional ByVal UndoRedoAction As Boolean = False)
            If UndoRedoAction Then
                frmEstimate.SwitchToBoQ(False)
                ExpandedWorksheet.WindowInfo.RangeSelection = UndoRedoSelectionAfter
            End If
            If wbView.ActiveTabIndex <> 0 Then
                frmEstimate.UnprotectBOQ()
                Dim sel As IRange = ExpandedWorksheet.WindowInfo.RangeSelection
                Dim row1 As Integer = sel.Row
                Dim rowN As Integer = sel.Row + sel.RowCount - 1

                Dim row As Integer = 0
                Dim myrowinfo As RowInfo = GetRowsInfo()
                Dim VisibleRows As Integer = 0
                For iRow As Integer = sel.Row To sel.Row + sel.RowCount - 1
                    If ExpandedWorksheet.Cells(iRow, 0).RowHeight > 0 Then
                        VisibleRows += 1
                    End If
                Next iRow
                ' A selection that starts at or before row 13 is refused.
                If row1 <= 13 Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotDeleteFirstRow, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                ElseIf row1 >= myrowinfo.FreeArea And rowN < myrowinfo.OptionHeaderRow Then
                    If GetFreeAreaProfile().RowsAllowed Then
                        Dim NewFreeAreaSize As Integer = frmEstimate.FreeAreaSize - (rowN - row1 + 1)
                        clUndo.BeginTransaction(My.Resources.Resources.Undo_DeleteRow, GetPositionInfo(), False)
                        Try
                            commandLauncher.ExcelDelete(sel.EntireRow)
                            clUndo.SetFreeAreaSize(NewFreeAreaSize)
                            clUndo.CommitTransaction(Nothing)
                        Catch ex As Exception
                            clUndo.RollBackTransaction()
                            MyError(ex, True)
                        End Try
                    Else
                        MdlCommonQDV.MsgBox(My.Resources.Resources.DeletionOnlyInEditMode, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                ElseIf row1 >= myrowinfo.TotalHeaderRow And row1 <= myrowinfo.OptionHeaderRow + 2 Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotDeleteHere, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                ElseIf row1 = myrowinfo.LastRowInExpanded Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotDeleteHere, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                ElseIf rowN >= myrowinfo.LastRowInExpanded - 1 Then
                    ' deleting the last blank row
                    MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotDeleteHere, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))

                ElseIf frmEstimate.clUserProfile.GetTabProfile("B", False).RowsAllowed Then
                    Dim found As Boolean = False
                    ' The row just after the selection, and each row inside it, are checked for a
                    ' 24-character value in column 0. Finding one refuses the deletion with the
                    ' across-tasks message.
                    If Len(ExpandedWorksheet.Cells(sel.Row + sel.RowCount, 0).Value) = 24 Then
                        found = True
                    Else
                        For rowi As Integer = sel.Row To sel.Row + sel.RowCount - 1
                            If Len(ExpandedWorksheet.Cells(rowi, 0).Value) = 24 Then
                                found = True
                                Exit For
                            End If
                        Next
                    End If
                    If Not found Then
                        If InsertAndDeleteRowAllowed(sel.Row) Then
                            ' The undo record is taken before the deletion, while the rows and the
                            ' active cell's task still exist.
                            If Not UndoRedoAction Then
                                clUndo.BeginTransaction(My.Resources.Resources.Undo_DeleteRow, GetPositionInfo(), False)
                                Try
                                    clUndo.DeleteRowInBoq(sel, GetTaskOfActiveCell(-1))
                                    clUndo.CommitTransaction(Nothing)
                                Catch ex As Exception
                                    clUndo.RollBackTransaction()
                                    MyError(ex, True)
                                End Try
                            End If

                            ' String.Format yields the row numbers as text, and the +1 turns the
                            ' zero-based rows into a one-based A1 row range. For example, sel.Row
                            ' 20 with RowCount 2 gives "21:22", which deletes rows 20 and 21.
                            ExpandedWorksheet.Range(String.Format(sel.Row + 1, "0") & ":" & String.Format(sel.Row + sel.RowCount, "0")).EntireRow.Delete()
                            row = GetRowInCondensed(sel.Row)
                            ' Column 227 is lowered by the full RowCount, hidden rows included.
                            CondensedValues.SetNumber(row, 227, CondensedValues(row, 227).Number - sel.RowCount)

                            Dim desc As String = ""
                            ' The row above the deleted block is ended again with its current
                            ' description text, or with empty text when that cell is Nothing.
                            If Not DetailedValues(sel.Row - 1, ColumnDesc) Is Nothing Then desc = DetailedValues(sel.Row - 1, ColumnDesc).Text
                            EndEditBOQ(sel.Row - 1, ColumnDesc, desc, False, True, "", Nothing, False, False)
                            If UndoRedoAction Then
                                ExpandedWorksheet.WindowInfo.RangeSelection = UndoRedoSelectionBefore
                            End If
                        End If
                    Else
                        MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotDeleteAcrossTasks, vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                End If
                ' AdaptDisplayReference runs after every branch, refusals included, before the
                ' sheet is protected again.
                AdaptDisplayReference()

                frmEstimate.ProtectBOQ()
            End If

        End Sub
    End Class
End Namespace
