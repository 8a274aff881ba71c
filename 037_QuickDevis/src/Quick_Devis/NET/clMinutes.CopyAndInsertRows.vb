' These routines edit rows of the minutes sheet. They overwrite one line from a field dictionary,
' copy a task's description, unit and a quantity of 1 onto a selected line, open the
' copy-to-whole-estimate dialog, copy or cut lines to the estimate buffer, and insert blank or
' copied lines. Most commands first call CheckSelection to get the task index, starting line and
' line count, and they refuse the selection types they do not accept. The data change then runs
' inside a clUndo transaction, which is rolled back on an exception. Afterwards the sheet is
' repainted, and for inserts the task is recomputed when the BOQ calculation flag is set.
Imports SpreadsheetGear.Advanced.Cells
Imports System.Data.SQLite
Imports Ixdaza.CommonApi.BlobManagement
Imports LorsaTro.Common.Resources
Imports MelneRia
Imports Ixdaza.CommonApi.Analytics
Imports SpreadsheetGear
Imports Ixdaza.DynamicCompilation

Namespace Quick_Devis.NET
    Partial Class clMinutes
        Implements IEditColumns


        ''' <summary>
        ''' Writes the given field values to one minutes line through clUndo and redraws that sheet
        ''' row. Returns the text from WriteRowInfo, or the curve warning text when editing is
        ''' refused. The caller opens and commits the undo transaction around it.
        ''' </summary>
        Private Function AdaptRow(ByVal fields As Dictionary(Of String, Object), ByVal Taskindex As String, ByVal Linenumber As Integer, ByVal row As Integer, Optional ByRef MustRepaint As Boolean = False) As String
            Dim errormessage As String = ""

            ' Pre-check before anything is written. A dictionary-of-integer value for a quantity
            ' column whose set of fields uses curves is refused when the stored line already has a
            ' curve. In that case the method returns at once and no field of the dictionary is
            ' written.
            For Each key As String In fields.Keys
                Dim Definer As QDAPI.ColumnDefiner = VarColsMinutes(key)
                If (Definer.FromWhichTable = QDAPI.FromWhichTableEnum.Minutes_Quantities) Then
                    If estimate.GetSetOfFieldInfo(Definer.SetOfFields).Curves Then
                        If TypeOf fields(key) Is Dictionary(Of Integer, Object) Then
                            'This is a curve
                            Dim Cv As Object
                            ' Joins Minutes to DataMinutesPL on the row id and filters on the
                            ' current progress statement, task, line and set of fields.
                            ' ExecuteScalar gives the Curve of the first match, or Nothing when no
                            ' row matches.
                            Using sqlc As New SQLiteCommand("Select Curve From Minutes m Inner Join DataMinutesPL d On m.RowID = d.IDInMinutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @TaskIndex" & " AND LineNumber = " & Linenumber & " AND SetOfFields = @SetOfFields", estimate.EstimateConnection)
                                sqlc.Parameters.AddWithValue("@TaskIndex", Taskindex)
                                sqlc.Parameters.AddWithValue("@SetOfFields", Definer.SetOfFields)
                                Cv = sqlc.ExecuteScalar
                            End Using
                            ' Nothing, DBNull and an empty text all count as no curve, so only a
                            ' stored non-empty curve blocks the edit.
                            If Not Cv Is Nothing AndAlso Not IsDBNull(Cv) AndAlso Not Cv.ToString = "" Then
                                errormessage = My.Resources.Resources.NotAllowedToEditIndividualValues
                                MsgBox(errormessage, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                                Return errormessage
                            End If
                        End If
                    End If
                End If
            Next
            Try
                errormessage = clUndo.WriteRowInfo(fields, Taskindex, Linenumber, True, False, MustRepaint, True)
                ' From here the sheet stays unprotected until the Finally block protects it again.
                ' This holds for the early Return below and for exceptions too.
                frmEstimate.UnprotectBOQ()
                Dim NewWBS As Boolean = False
                If fields.ContainsKey("ReferenceToInternalArticle") Then
                    ' When more than one loaded task is linked to this task, the method returns
                    ' right after the write and skips the row deletion, redraw and header refresh.
                    If GetNrOfLinkedTasksLoaded(Taskindex) > 1 Then
                        Return errormessage
                    End If
                    NewWBS = True

                    'Delete rows below, owned by this article
                    Dim FirstRowOfNextTask As Integer
                    ' Scans down from the row below for the first row whose line number is not
                    ' 100000. If none is found, the loop variable ends at LastRow + 1. After the
                    ' decrement it holds the last row of that run. Example: row 10 is edited, rows
                    ' 11 and 12 read 100000 and row 13 does not. The loop stops at 13, the
                    ' decrement gives 12, rows 11 to 12 are deleted and LastRow drops by 2.
                    For FirstRowOfNextTask = row + 1 To LastRow
                        If GetLineNr(FirstRowOfNextTask) <> 100000 Then
                            Exit For
                        End If
                    Next
                    FirstRowOfNextTask -= 1
                    If FirstRowOfNextTask > row Then
                        ' Deleting entire rows shifts everything below upward. So LastRow, the
                        ' display reference and the start rows of loaded tasks below must all move
                        ' up by the same count.
                        wsheet.Cells(row + 1, 0, FirstRowOfNextTask, 0).EntireRow.Delete()
                        LastRow -= FirstRowOfNextTask - row
                        ' Cells are zero-based, so the last used row LastRow is row LastRow + 1 in
                        ' this one-based row reference.
                        wbView.DisplayReference = "1:" & CStr(LastRow + 1)
                        ' Loops over a copy because TasksLoaded entries are reassigned inside the
                        ' loop, and changing the dictionary while enumerating it would throw.
                        Dim TL As New SortedList(Of String, LoadedTaskInfo)(TasksLoaded)
                        For Each key As String In TL.Keys
                            Dim LI As clMinutes.LoadedTaskInfo = TL(key)
                            ' Only tasks that start below the edited row are moved. The changed
                            ' value is stored back into TasksLoaded under the same key.
                            If LI.row > row Then
                                LI.row -= (FirstRowOfNextTask - row)
                                TasksLoaded(key) = LI
                            End If

                        Next
                    End If
                End If
                ' Hyperlinks are removed from the whole edited row before AdaptChangedRow redraws
                ' it.
                LorsaTro.Common.CommonUtility.DeleteHyperlinks(wsheet.Cells(row, 0).EntireRow)

                ' NewWBS is True only when ReferenceToInternalArticle was among the written
                ' fields.
                AdaptChangedRow(Taskindex, Linenumber, row, NewWBS)

                ' Outside the Database view, every loaded task whose ParentTask is the edited task
                ' has its header rows refilled. row is reused to hold the first row after that
                ' task's header.
                If ActualViewType <> ViewType.Database Then

                    'Header needs update
                    For Each CurrentTask As String In TasksLoaded.Keys
                        If TasksLoaded(CurrentTask).ParentTask = Taskindex Then
                            row = TasksLoaded(CurrentTask).row + TasksLoaded(CurrentTask).nrRowsInHeader
                            ' With totals shown, the total row is refilled and the first row is
                            ' filled as a task row. Without totals, the first header row gets a
                            ' total fill followed by a task fill.
                            If MinutesShowTotal Then
                                FillTaskHeaderTotalRow(GetRowWithTotals(row), False, False, True, False, False)
                            End If
                            If MinutesShowFirstRow Then
                                If MinutesShowTotal Then
                                    FillTaskHeaderTaskRow(GetRowWithHeader(row), True, False, CurrentTask, CurrentTask, False, False, False)
                                Else
                                    FillTaskHeaderTotalRow(GetRowWithHeader(row), False, False, True, False, False)
                                    FillTaskHeaderTaskRow(GetRowWithHeader(row), False, False, CurrentTask, CurrentTask, False, False, False)
                                End If
                            End If
                        End If
                    Next
                End If


                Adaptstructure()

                'If changed active row, recompute overview and linked cells
                Dim tsk2 As String = GetTaskId(wbView.ActiveCell.Row)
                Dim lnr2 As Integer = GetLineNr(wbView.ActiveCell.Row)
                If tsk2 = Taskindex AndAlso lnr2 = Linenumber Then
                    FillOverview()
                End If


            Finally
                frmEstimate.ProtectBOQ()

            End Try

            Return errormessage
        End Function

        ''' <summary>
        ''' Overwrites the single selected minutes line of a task with the task's description and
        ''' unit text, one value per language column, and a quantity of 1. It also empties
        ''' NewFreeTextField. All of this is one undo step.
        ''' </summary>
        Friend Sub CopyFirstRow()
            Dim LineInfo As New QDAPI.Estimate.TaskInfo

            Dim Taskindex As String = ""
            Dim RowStart, RowEnd As Integer
            Try
                Dim selection As TypeOfSelection
                ' CheckSelection fills Taskindex, RowStart and RowEnd by reference. RowStart is
                ' used below as a line number.
                selection = CheckSelection(Taskindex, RowStart, RowEnd, False, 0)

                Select Case selection
                    Case TypeOfSelection.Wrong
                        MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    Case TypeOfSelection.FromBasePartial
                        MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    Case TypeOfSelection.FromBase
                        MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnSetsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    Case Else
                        ' Every selection type not refused above is still accepted only when
                        ' exactly one sheet row is selected.
                        If wsheet.WindowInfo.RangeSelection.RowCount > 1 Then
                            MsgBox(My.Resources.Resources.Minutes_Msg_WorksOnlyOnSingleRow, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                            Exit Sub
                        End If

                        Estimate.GetTaskInfo(Taskindex, LineInfo)
                        'Selection is allowed
                        'Get data of task

                        Dim bti As BoqTaskImage = QDAPI.BlobManager.GetBoqTaskImage(LineInfo.DataMemo)
                        Dim fields As New Dictionary(Of String, Object)
                        ' The dictionary keys are the ColumnID of each description column and each
                        ' unit column, plus QuantityRep. Add throws if two positions share a
                        ' ColumnID.
                        For Each colnum As Integer In Coldescs.Keys
                            fields.Add(VarInfoOnPosition(colnum).ColumnID, Nothing)
                        Next
                        For Each colnum As Integer In ColUnits.Keys
                            fields.Add(VarInfoOnPosition(colnum).ColumnID, Nothing)
                        Next
                        fields.Add(QuantityRep, Nothing)
                        Estimate.GetRowInfo(Taskindex, 0, QDAPI.Estimate.GetRowInfoMode.QuantitiesOnly, fields, MinutesGrouped, 0, True, True, , True)
                        For Each colnum As Integer In Coldescs.Keys
                            ' When the task image has no buffer, the description and unit cells
                            ' become empty strings. Otherwise each column gets the text picked by
                            ' its Coldescs or ColUnits value from the first buffer entry.
                            If bti.BoQTaskBuffer Is Nothing Then
                                fields(VarInfoOnPosition(colnum).ColumnID) = ""
                            Else
                                fields(VarInfoOnPosition(colnum).ColumnID) = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(bti.BoQTaskBuffer(0).Description, Coldescs(colnum))
                            End If
                        Next
                        For Each colnum As Integer In ColUnits.Keys
                            If bti.BoQTaskBuffer Is Nothing Then
                                fields(VarInfoOnPosition(colnum).ColumnID) = ""
                            Else
                                fields(VarInfoOnPosition(colnum).ColumnID) = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(bti.BoQTaskBuffer(0).Unit, ColUnits(colnum))
                            End If
                        Next
                        fields(QuantityRep) = 1
                        fields("NewFreeTextField") = ""

                        ' The transaction wraps only AdaptRow. RowStart is passed as the line
                        ' number and the selection's top row as the sheet row.
                        clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_CopyFirstRow, GetPositionInfo(), False)
                        AdaptRow(fields, Taskindex, RowStart, wsheet.WindowInfo.RangeSelection.Row)
                        clUndo.CommitTransaction(Nothing)
                        ' For this one fixed task index only, hosting rows are adapted after the
                        ' commit, outside the undo transaction.
                        If Taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                            AdaptHostingRows(Taskindex, RowStart, 1)
                        End If

                        frmEstimate.ComputeAllIfNeeded()
                End Select
            Catch ex As Exception
                ' Any exception in the command rolls back the open undo transaction before the
                ' error is reported.
                clUndo.RollBackTransaction()
                MyError(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Checks the selection the same way as CopyFirstRow, then opens frmCtrlK for the task and
        ''' line. The dialog gets the ColumnID of the first description column, or "Description"
        ''' when FirstDescCol is not positive. The view is repainted and computation requested only
        ''' when the dialog returns OK.
        ''' </summary>
        Friend Sub CopyToWholeEstimate()
            Dim TaskInfo As New QDAPI.Estimate.TaskInfo

            Dim Taskindex As String = ""
            Dim RowStart, RowEnd As Integer
            Try
                Select Case CheckSelection(Taskindex, RowStart, RowEnd, False, 0)
                    Case TypeOfSelection.Wrong
                        MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    Case TypeOfSelection.FromBasePartial
                        MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    Case TypeOfSelection.FromBase
                        MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnSetsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    Case Else
                        If wsheet.WindowInfo.RangeSelection.RowCount > 1 Then
                            MsgBox(My.Resources.Resources.Minutes_Msg_WorksOnlyOnSingleRow, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                            Exit Sub
                        End If

                        Dim dlg As New frmCtrlK(frmEstimate, GetPositionInfo(), Taskindex, RowStart, If(FirstDescCol > 0, VarInfoOnPosition(FirstDescCol).ColumnID, "Description"))


                        ' The dialog is disposed in both branches, after its result has been read.
                        If dlg.ShowDialog = DialogResult.OK Then
                            dlg.Dispose()
                            RepaintView(False)
                            frmEstimate.ComputeAllIfNeeded()
                        Else
                            dlg.Dispose()
                        End If
                End Select
            Catch ex As Exception
                MyError(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Turns a selection into a count of lines starting at FirstLine. It uses the line number
        ''' of the first row below the selection if that row is in range and has a higher line
        ''' number. Otherwise it uses StoredLastLineNr in the Database view, and in other views the
        ''' highest LineNumber of the task in the Minutes table.
        ''' </summary>
        Private Sub ExpandSelection(ByVal Taskindex As String, ByVal FirstLine As Integer, ByRef Nrlines As Integer, Optional ByVal Range As SpreadsheetGear.IRange = Nothing)
            If Range Is Nothing Then
                Range = wbView.RangeSelection
            End If
            Dim FirstRowBelowSelection As Integer = Range.Row + Range.RowCount
            If FirstRowBelowSelection <= LastRow AndAlso GetLineNr(FirstRowBelowSelection) > FirstLine Then
                If GetLineNr(FirstRowBelowSelection) <> 100000 Then
                    Nrlines = GetLineNr(FirstRowBelowSelection) - FirstLine
                End If
            Else
                ' Example: StoredLastLineNr 9 and FirstLine 3 give Nrlines 7. The Minutes query
                ' path below uses the same formula with MaxLine.
                If ActualViewType = ViewType.Database AndAlso Me.StoredLastLineNr >= 0 Then
                    Nrlines = StoredLastLineNr - FirstLine + 1
                Else
                    'last row of selection is last line of task
                    'Look for number of lines of minutes
                    Dim sqlc As New SQLiteCommand("Select Max(LineNumber) from Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @TaskIndex", estimate.EstimateConnection)
                    sqlc.Parameters.AddWithValue("@TaskIndex", Taskindex)
                    Dim MaxLine As Integer = CInt(sqlc.ExecuteScalar)
                    ' A MaxLine below FirstLine leaves Nrlines unchanged.
                    If MaxLine >= FirstLine Then
                        Nrlines = MaxLine - FirstLine + 1
                    End If
                    sqlc.Dispose()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Copies lines of the selected task into the estimate buffer and returns True on success,
        ''' so CutRows knows it may remove them. MoveRowsOnPaste is set before anything else,
        ''' whatever the outcome. FromBase selections fall into Case Else and are copied.
        ''' </summary>
        Friend Function CopyRows(ByVal Move As Boolean) As Boolean
            frmEstimate.MoveRowsOnPaste = Move

            ' The estimate's DatabaseOfEstimate value is passed to CopyToBufferFromDetail as its
            ' last argument.
            Dim IsHosted As Boolean = estimate.DatabaseOfEstimate

            Dim Taskindex As String = ""
            Dim RowStart, NrLines As Integer
            Try
                Select Case CheckSelection(Taskindex, RowStart, NrLines, False, 0)
                    Case TypeOfSelection.Wrong
                        MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    Case TypeOfSelection.FromBasePartial
                        MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    Case Else

                        ' ExpandSelection may replace the count from CheckSelection, so the copy
                        ' reaches up to the next line shown or to the task's last line.
                        ExpandSelection(Taskindex, RowStart, NrLines)
                        estimate.CopyToBufferFromDetail(Taskindex, RowStart, NrLines, 0, False, IsHosted)

                        Return True

                End Select
            Catch ex As Exception
                MyError(ex, True)

                Return False

            End Try
        End Function

        ''' <summary>
        ''' Rows are removed only when the copy succeeded. Otherwise the message shown by CopyRows
        ''' is the only effect.
        ''' </summary>
        Friend Sub CutRows()
            If CopyRows(True) Then
                RemoveRows(My.Resources.Resources.ContextMenu_CutRows, True)
            End If
        End Sub

        ''' <summary>
        ''' Inserts blank normal lines, passing RowStart - 1 as the position, in one undo step. The
        ''' count is the number of selected sheet rows. When RangeType reports CellInMinutes, the
        ''' user types the count instead, and an empty or non-numeric entry cancels. FromBase
        ''' selections are not refused here.
        ''' </summary>
        Friend Sub InsertBefore()
            Dim Taskindex As String = ""
            Dim RowStart, Nrlines As Integer
            Try
                Select Case CheckSelection(Taskindex, RowStart, Nrlines, False, 0)
                    Case TypeOfSelection.FromBasePartial
                        MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    Case TypeOfSelection.Wrong
                        MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                End Select

                ' This overwrites the line count that CheckSelection returned.
                Nrlines = wbView.RangeSelection.RowCount
                If RangeType() = TypeOfRange.CellInMinutes Then
                    Dim NrItems As String = ""
                    NrItems = InputBox(My.Resources.Resources.NumberOfRows, My.Resources.Resources.InsertRows, "1")
                    If NrItems = "" Then
                        Exit Sub
                    End If
                    If IsNumeric(NrItems) Then
                        ' CInt rounds fractional input, so "2.5" becomes 2.
                        Nrlines = CInt(NrItems)
                    Else
                        Exit Sub
                    End If
                End If


                clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_InsertBefore, GetPositionInfo(), False)

                clUndo.InsertRowsIntoDetail(Taskindex, RowStart - 1, Nrlines, QDAPI.Estimate.InsertRowMode.Blank, QDAPI.Common.RowType.Normal)
                ' StoredLastLineNr is shifted by the inserted count inside the same transaction as
                ' the insert.
                AdaptStoredLastLineNr(Nrlines)
                clUndo.CommitTransaction(Nothing)

                ' The task is recomputed only when the BOQ calculation flag is set. The repaint
                ' always happens.
                If estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.BOQ) Then
                    estimate.ComputeTask(Taskindex, False, False)
                End If
                RepaintView(False)
                If ActualViewType = ViewType.Hat Then
                    frmEstimate.RepaintTreeView4()
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)

            End Try

        End Sub

        ''' <summary>
        ''' Inserts one copied line after the last line of the selected block, then moves the
        ''' selection onto RowToInsertBelow. In debug mode 3, each stage is timed and the timings
        ''' are shown in a message box at the end.
        ''' </summary>
        Friend Sub InsertRows()
            If estimate.MyAPI.Debugging AndAlso estimate.MyAPI.DebugNr = 3 Then
                estimate.PerformanceList = New System.Collections.Generic.List(Of String)
                estimate.stopWatch = System.Diagnostics.Stopwatch.StartNew()
                estimate.PerformanceList.Add(String.Concat(Format(estimate.stopWatch.ElapsedMilliseconds, "00000"), "  Start Insert Rows"))
            End If

            Dim Taskindex As String = ""
            Dim RowStart, Nrlines As Integer

            Try

                ' RowToInsertBelow is only the sheet row that gets selected afterwards. The data
                ' position comes from RowStart and Nrlines.
                Dim RowToInsertBelow As Integer = -1
                Select Case CheckSelection(Taskindex, RowStart, Nrlines, False, 0)
                    Case TypeOfSelection.Wrong
                        MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Exit Sub
                    Case TypeOfSelection.Partial, TypeOfSelection.All, TypeOfSelection.FromBase
                        ' For these selection types, the new selection goes to the row just below
                        ' the top row of the selection.
                        RowToInsertBelow = wbView.RangeSelection.Row + 1
                    Case Else
                        Dim FirstRow As Integer
                        Dim LastRowOfTask As Integer
                        GetMinMaxRow(wbView.ActiveCell.Row, FirstRow, LastRowOfTask)
                        ' Otherwise the code scans from below the active cell to the task's last
                        ' row. It takes the first row whose line number is neither 100000 nor
                        ' RowStart, and falls back to the row after LastRowOfTask.
                        For RowNr As Integer = wbView.ActiveCell.Row + 1 To LastRowOfTask
                            Dim LineNr As Integer = GetLineNr(RowNr)
                            If LineNr <> 100000 Then
                                If Not LineNr = RowStart Then
                                    RowToInsertBelow = RowNr
                                    Exit For
                                End If
                            End If
                        Next
                        If RowToInsertBelow = -1 Then
                            'use total row of task
                            RowToInsertBelow = LastRowOfTask + 1
                        End If

                End Select

                ' A selection spanning several lines is refused before ExpandSelection.
                ' ExpandSelection can then widen a single line to reach the next line shown, or
                ' the task's last line.
                If Nrlines > 1 Then
                    MsgBox(My.Resources.Resources.Minutes_Msg_InsertRowOnlyOnSingleRow, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Error)
                    Exit Sub
                End If

                ExpandSelection(Taskindex, RowStart, Nrlines)

                If estimate.PerformanceList IsNot Nothing Then
                    estimate.PerformanceList.Add(String.Concat(Format(estimate.stopWatch.ElapsedMilliseconds, "00000"), "  After expand selection"))
                End If

                clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_InsertRows, GetPositionInfo(), False)
                clUndo.InsertRowsIntoDetail(Taskindex, RowStart + Nrlines - 1, 1, QDAPI.Estimate.InsertRowMode.Copy, QDAPI.Common.RowType.Normal)

                If estimate.PerformanceList IsNot Nothing Then
                    estimate.PerformanceList.Add(String.Concat(Format(estimate.stopWatch.ElapsedMilliseconds, "00000"), "  After insertion in database"))
                End If

                AdaptStoredLastLineNr(1)
                clUndo.CommitTransaction(Nothing)
                If estimate.PerformanceList IsNot Nothing Then
                    estimate.PerformanceList.Add(String.Concat(Format(estimate.stopWatch.ElapsedMilliseconds, "00000"), "  After commit transaction"))
                End If

                If estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.BOQ) Then
                    estimate.ComputeTask(Taskindex, False, False)
                End If
                RepaintView(False)
                If ActualViewType = ViewType.Hat Then
                    frmEstimate.RepaintTreeView4()
                End If
                If estimate.PerformanceList IsNot Nothing Then
                    estimate.PerformanceList.Add(String.Concat(Format(estimate.stopWatch.ElapsedMilliseconds, "00000"), "  After repaint view"))
                End If

                ' Keeps the shape of the selection. A multi-column selection becomes columns 0 to
                ' Maxcol of the target row, a single column stays that column, and the active cell
                ' keeps its column.
                Dim WantedSelection As SpreadsheetGear.IRange = wbView.RangeSelection
                Dim rng As SpreadsheetGear.IRange
                If WantedSelection.Columns.ColumnCount > 1 Then
                    rng = wsheet.Cells(RowToInsertBelow, 0, RowToInsertBelow, CInt(Maxcol))
                Else
                    rng = wsheet.Cells(RowToInsertBelow, WantedSelection.Column)
                End If
                Dim rng2 As SpreadsheetGear.IRange = wsheet.Cells(RowToInsertBelow, wbView.ActiveCell.Column)
                wsheet.WindowInfo.SetSelection(rng, rng2, 0)
                If estimate.PerformanceList IsNot Nothing Then
                    estimate.PerformanceList.Add(String.Concat(Format(estimate.stopWatch.ElapsedMilliseconds, "00000"), "  After set selection"))
                End If
                wbView.Refresh()
                If estimate.PerformanceList IsNot Nothing Then
                    estimate.PerformanceList.Add(String.Concat(Format(estimate.stopWatch.ElapsedMilliseconds, "00000"), "  After Refresh view"))
                End If

            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            End Try

            ' This runs after the Try block, so timings are shown even after a failure. Setting
            ' the list to Nothing stops later calls from logging.
            If estimate.PerformanceList IsNot Nothing Then
                estimate.PerformanceList.Add(String.Concat(Format(estimate.stopWatch.ElapsedMilliseconds, "00000"), "  End Insert Rows"))
                Dim msg As String = ""
                For Each item In estimate.PerformanceList
                    msg &= item & vbCrLf
                Next
                MsgBox(msg, MsgBoxStyle.Information, "Performance Info")
                estimate.PerformanceList = Nothing
            End If
        End Sub


    End Class
End Namespace
