' Implements the bulk-edit dialog, the workbook export and several small helpers for the minutes
' grid: editing state, column collapse, cell info, validation lists and comments. EditSelection
' checks the selected rows and builds one EditInfo per visible entry column, holding either the
' value shared by all rows or an undefined marker. It shows frmEditSelection, turns the changed
' entries into a column-to-value dictionary, and writes that dictionary row by row inside one undo
' transaction, keeping formulas in each row's serialized comments. GetExportWorkbook copies the
' live workbook into a separate workbook set and trims its shapes, rows and columns down to the
' actual task, its branch, or the selected block. It first calls EnsureHavingCompleteBranch, which
' may reload the view and record SavedTaskIndexBottom, and restores that value afterwards.
Imports System.IO
Imports SpreadsheetGear
Imports QDAPI.Interfaces
Imports LorsaTro.Common
Imports LorsaTro.WorkbookView
Imports SpreadsheetGear.Advanced.Cells
Imports MelneRia.WbkViewUtility
Imports MelneRia.clUndoBase2
Imports Dispatcher
Imports MelneRia

Namespace Quick_Devis.NET

    Partial Public Class clMinutes
        Implements MelneRia.IEditColumns

        ' variable columns

        ' a new column begins at the thousand
        ' set to true if the user pressed a key while cell = groupcell

        'set to true if token MinutesIsGrouped is true

        ' ** tasks are loaded entirely in cache


        Public Sub EditSelection()
            ' CheckSelection fills these: the task and first line of the selection, and the number
            ' of lines it covers. That count can exceed the visible row count when collapsed group
            ' rows are included.
            Dim SingleTaskIndex As String = ""
            Dim SingleLineNr As Integer, DragNrOfLines As Integer

            ' Every selected row is scanned first, so one row whose line number is 100000 aborts
            ' before any dialog is shown.
            For i As Integer = wbView.RangeSelection.Row To (wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1)
                If GetLineNr(i) = 100000 Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.CannotEditSelectionInAreaFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    Exit Sub
                End If
            Next

            Dim AllowFromBase As Boolean = False
            ' AllowFromBase is passed as False. Only the FromBasePartial and Wrong outcomes stop
            ' here; every other result carries on to the dialog.
            Select Case CheckSelection(SingleTaskIndex, SingleLineNr, DragNrOfLines, AllowFromBase, 0)
                Case TypeOfSelection.FromBasePartial
                    MdlCommonQDV.MsgBox(My.Resources.Resources.Minutes_Msg_NotAllowedOnRowsFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    Exit Sub
                Case TypeOfSelection.Wrong
                    MdlCommonQDV.MsgBox(My.Resources.Resources.Minutes_Msg_SelectedLinesMustBeMinutes, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    Exit Sub
            End Select

            ' make the dictionary of editable columns
            Dim dicCol As New SortedList(Of Integer, frmEditSelection.EditInfo)
            Dim coldef As QDAPI.ColumnDefiner
            ' One entry is built per sheet position, not per column ID, so a column spread over
            ' several positions yields several EditInfo items keyed by their sheet column.
            For Each p As Integer In VarInfoOnPosition.Keys
                coldef = (VarColsMinutes(VarInfoOnPosition(p).ColumnID))
                ' Only columns with AllowEntry = 1 that are not hidden in the sheet are offered.
                ' And (not AndAlso) evaluates both sides, so the Hidden lookup runs for every
                ' position.
                If coldef.AllowEntry = 1 And Not wsheet.Cells(0, p).EntireColumn.Hidden Then
                    Select Case coldef.ColumnId

                        Case "ReferenceToInternalArticle", "InternalArticleName"
                            ' allow no edition at this point for article name or code
                        Case Else
                            ' add the column to the dictionary, but 
                            ' begin with hypothesis that all are changed
                            ' If that is not the case, it will be set to the real value
                            Dim colEdit As New frmEditSelection.EditInfo
                            colEdit.ColumnID = coldef.ColumnId
                            colEdit.Position = VarInfoOnPosition(p).Position
                            colEdit.Changed = False
                            colEdit.Defined = True
                            ' The value is seeded with the first selected row's displayed text,
                            ' and the loop clears it as soon as any row differs. For example,
                            ' texts 5, 5, 7 give Defined = False and an empty value, while 5, 5, 5
                            ' keep Defined = True and value 5.
                            colEdit.Value = wsheet.Cells(wbView.RangeSelection.Row, p).Text
                            For r As Integer = wbView.RangeSelection.Row To (wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1)
                                If colEdit.Value <> wsheet.Cells(r, p).Text Then
                                    colEdit.Defined = False
                                    colEdit.Value = ""
                                    Exit For
                                End If
                            Next
                            ' A displayed text of five spaces is replaced by the column's default
                            ' value before the dialog shows it.
                            If colEdit.Value = "     " Then
                                colEdit.Value = coldef.DefaultValue.ToString()
                            End If
                            dicCol.Add(p, colEdit)
                    End Select
                End If
            Next

            ' With no editable column the method ends without opening a dialog.
            If dicCol.Count > 0 Then
                ' show the dialog box with the editable columns
                Dim frmEditSel As New Quick_Devis.NET.frmEditSelection(Me.frmEstimate, dicCol)
                Dim dlgres As System.Windows.Forms.DialogResult = frmEditSel.ShowDialog()
                ' The Changed, Value and Formula fields of the dicCol entries are read after the
                ' form has been disposed.
                frmEditSel.Dispose()

                If dlgres = System.Windows.Forms.DialogResult.OK Then
                    Try
                        ' read all columns to be written in a dictionary of values
                        SingleTaskIndex = GetParentTaskId(wsheet.WindowInfo.RangeSelection.Row)
                        Dim SingleLineNumber As Integer = GetLineNr(wsheet.WindowInfo.RangeSelection.Row)
                        ' dic maps a column ID to the value to write. For ByPosition columns that
                        ' value is itself a Dictionary(Of Integer, Object) keyed by position.
                        ' dicRowInfo holds row-info fields that are written separately.
                        Dim dic As New Dictionary(Of String, Object)
                        Dim dicRowInfo As New Dictionary(Of String, Object)
                        Dim dicFreeText As Dictionary(Of String, String) = New Dictionary(Of String, String)
                        Dim ChangedForced As Boolean = False
                        ' Only entries the dialog marked Changed produce writes.
                        For Each p As Integer In dicCol.Keys
                            Dim colEdit As frmEditSelection.EditInfo = dicCol(p)
                            If colEdit.Changed Then
                                coldef = VarColsMinutes(colEdit.ColumnID)

                                ' if cells are locked or undefined, dont edit anything
                                Dim cl As IRange = wsheet.Cells(wbView.RangeSelection.Row, p, (wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1), p)
                                ' A single locked, or not uniformly defined, cell in this column
                                ' of the selection cancels the whole edit. This happens before the
                                ' transaction starts, so nothing has been written yet.
                                If Not cl.LockedDefined OrElse cl.Locked Then
                                    MdlCommonQDV.MsgBox(My.Resources.Resources.Minutes_Msg_CannotDeleteOrPasteLockedCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                                    Exit Sub
                                End If

                                ' Editing a forced selling field also puts its flag column (from
                                ' GetTakeForcedField) into dic as 0 or 1. The flag is added only
                                ' if it is not already present, and the pairing is noted in
                                ' dicFreeText.
                                If estimate.IsForcedSellingField(coldef) Then
                                    Dim tmp As String = estimate.GetTakeForcedField(coldef)
                                    If tmp <> "" Then
                                        If Not dic.ContainsKey(tmp) Then
                                            If (colEdit.Value = 0) And (TypeOf (colEdit.Value) Is String) Then
                                                dic.Add(tmp, 0)
                                            Else
                                                dic.Add(tmp, 1)
                                            End If
                                            dicFreeText.Add(coldef.ColumnId, tmp)
                                        End If
                                    End If
                                    ChangedForced = True
                                End If

                                ' Editing the flag column itself drops any entry already derived
                                ' for it, so the Add below stores the user's own value. The
                                ' explicit flag therefore wins whichever of the two columns is met
                                ' first.
                                If estimate.IsTakeForcedField(coldef) Then
                                    Dim tmp As String = estimate.GetForcedField(coldef)
                                    ' first delete it altogether
                                    If dic.ContainsKey(coldef.ColumnId) Then
                                        dic.Remove(coldef.ColumnId)
                                    End If
                                    If dicFreeText.ContainsKey(tmp) Then
                                        dicFreeText.Remove(tmp)
                                    End If
                                    ChangedForced = True
                                End If

                                ' TaskInGantt is not written through dic; it goes to dicRowInfo
                                ' and is written per row with WriteRowInfo.
                                If coldef.ColumnId = "TaskInGantt" Then
                                    ' this is rowinfo
                                    dicRowInfo.Add(coldef.ColumnId, colEdit.Value)
                                ElseIf (coldef.FromWhichTable = QDAPI.FromWhichTableEnum.ByPosition) Then
                                    ' Several positions of one ByPosition column merge into a
                                    ' single nested dictionary under the column ID.
                                    If dic.ContainsKey(coldef.ColumnId) Then
                                        CType(dic(coldef.ColumnId), Dictionary(Of Integer, Object)).Add(VarInfoOnPosition(p).Position, colEdit.Value)
                                    Else
                                        Dim newdic As New Dictionary(Of Integer, Object)
                                        newdic.Add(VarInfoOnPosition(p).Position, colEdit.Value)
                                        dic.Add(coldef.ColumnId, newdic)
                                    End If
                                Else
                                    dic.Add(coldef.ColumnId, colEdit.Value)
                                End If
                            End If
                        Next

                        ' now apply edit to selection, 
                        ' dic is dictionary column versus value
                        ExpandSelection(SingleTaskIndex, SingleLineNumber, DragNrOfLines, Nothing)

                        ' the selection covers collapsed group rows
                        If DragNrOfLines > wbView.RangeSelection.RowCount Then
                            ' When collapsed group rows are covered, every column in dic must pass
                            ' IsEditableOnCollapsedGroup and no row-info field may be edited.
                            ' Otherwise a warning is shown and the method leaves before the
                            ' transaction begins.
                            For Each colname As String In dic.Keys
                                If Not estimate.IsEditableOnCollapsedGroup(colname, True) Then
                                    MdlCommonQDV.MsgBox(My.Resources.Resources.Minutes_Msg_OnlyAllowedOnExpandedRows, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                                    Exit Sub
                                End If
                            Next
                            If dicRowInfo.Count > 0 Then
                                MdlCommonQDV.MsgBox(My.Resources.Resources.Minutes_Msg_OnlyAllowedOnExpandedRows, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                                Exit Sub
                            End If
                        End If

                        ' if the edit box is larger then the selection, then the writeifs wont be needing to write for the selection only
                        Dim maxlines As Integer = (SingleLineNumber + DragNrOfLines - 1)
                        If dic.ContainsKey("SetDepth") Then
                            maxlines = Math.Max(maxlines, GetLastAffectedLineInSet(CheckMode.AdaptSetDepth, SingleTaskIndex, SingleLineNumber, DragNrOfLines))
                        End If
                        maxlines = Math.Max(maxlines, GetLastLineOfGroup(SingleTaskIndex, SingleLineNumber + DragNrOfLines - 1))

                        ' WriteRowInfoEnd and CommitTransaction after the loop use the same start
                        ' and count as this bracket. An exception thrown in between is rolled back
                        ' by the Catch.
                        clUndo.BeginTransaction(My.Resources.Resources.EditSelection, GetPositionInfo(), True)
                        clUndo.WriteRowInfoBegin(SingleTaskIndex, SingleLineNumber, maxlines - SingleLineNumber + 1, False, False)

                        Dim needsrecalc As Boolean = False
                        ' Each visible selected row is written on its own. linenr comes from that
                        ' sheet row, while the task index stays the one read from the first row.
                        For i As Integer = wbView.RangeSelection.Row To (wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1)
                            Dim linenr As Integer = GetLineNr(i)

                            ' remove newtext
                            If dic.ContainsKey("NewFreeTextField") Then dic.Remove("NewFreeTextField")

                            ' read existing comment
                            Dim cmdComment As New SQLite.SQLiteCommand("Select NewFreeTextField from Minutes Where ProgressStatementItBelongs = @ProgressStatement AND Taskindex = @TaskIndex AND LineNumber = @LineNumber", estimate.EstimateConnection)
                            ' The row's stored comment text is read from the Minutes table for
                            ' this progress statement, task and line, then deserialized so its
                            ' formula entries can be updated.
                            cmdComment.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                            cmdComment.Parameters.AddWithValue("@TaskIndex", SingleTaskIndex)
                            cmdComment.Parameters.AddWithValue("@LineNumber", linenr)
                            Dim fc As QDAPI.Comments = QDAPI.Comments.DeSerialize(CStr(cmdComment.ExecuteScalar()))
                            cmdComment.Dispose()
                            ' set comment-info
                            For Each p As Integer In dicCol.Keys
                                Dim colEdit As frmEditSelection.EditInfo = dicCol(p)
                                If colEdit.Changed Then
                                    Dim fld As String = VarColsMinutes(colEdit.ColumnID).ColumnId
                                    If VarInfoOnPosition(p).Position > 0 Then fld &= "|" & VarInfoOnPosition(p).Position
                                    If colEdit.Formula = "" Then
                                        fc.RemoveFormula(fld)
                                    Else
                                        fc.AddFormula(fld, colEdit.Formula)
                                    End If
                                End If
                            Next
                            ' The serialized comments are added only when they changed. Removing
                            ' NewFreeTextField at the top of each pass keeps one row's comment
                            ' text from being reused for the next row.
                            If fc.IsChanged Then dic.Add("NewFreeTextField", fc.Serialize)

                            ' if data is written in RowInfo, then dont finalize it in main table
                            If dicRowInfo.Count > 0 Then
                                If dic.Count = 0 Then
                                    clUndo.WriteRowInfo(dicRowInfo, SingleTaskIndex, linenr, False, False, False, True)
                                    needsrecalc = True
                                Else
                                    clUndo.WriteRowInfo(dicRowInfo, SingleTaskIndex, linenr, False, False, False, True)
                                    needsrecalc = True
                                End If
                            End If

                            ' A single-row selection, or a grouped sheet with a forced field
                            ' changed, goes through AdaptRow and the per-field forced-price group
                            ' handling. Other multi-row edits are written directly with
                            ' WriteRowInfo and then copied across the group.
                            If dic.Count > 0 Then
                                If ((wsheet.WindowInfo.RangeSelection.RowCount = 1) OrElse (MinutesGrouped AndAlso ChangedForced)) Then
                                    ' normal handling
                                    AdaptRow(dic, SingleTaskIndex, linenr, i, needsrecalc)
                                    ' dont copy forced fields in entire group
                                    For Each coldefname As String In dic.Keys
                                        ' For a forced selling field, ForcedSell comes from the
                                        ' flag value stored in dic under its companion column. A
                                        ' flag column met on its own is passed with an empty
                                        ' forced field name.
                                        coldef = VarColsMinutes(coldefname)
                                        If estimate.IsForcedSellingField(coldef) Then
                                            Dim fs As String = estimate.GetTakeForcedField(coldef)
                                            If fs <> "" Then
                                                Dim ForcedSell As Boolean = CBool(dic(fs) = 1)
                                                If HandleForcedPricesInGroup(coldef.ColumnId, fs, ForcedSell, SingleTaskIndex, linenr, i) Then
                                                    needsrecalc = True
                                                End If
                                            End If
                                        ElseIf estimate.IsTakeForcedField(coldef) Then
                                            Dim ForcedSell As Boolean = CBool(dic(coldef.ColumnId) = 1)
                                            If HandleForcedPricesInGroup("", coldef.ColumnId, ForcedSell, SingleTaskIndex, linenr, i) Then
                                                needsrecalc = True
                                            End If
                                        End If
                                    Next

                                    ' copy remaining of group
                                    If HandleCopyAcrossGroup(dic, SingleTaskIndex, linenr, i) Then needsrecalc = True
                                Else
                                    ' group rows and writing more than one row
                                    clUndo.WriteRowInfo(dic, SingleTaskIndex, linenr, False, False, False, True)
                                    HandleCopyAcrossGroup(dic, SingleTaskIndex, linenr, i)
                                    needsrecalc = True
                                End If
                            End If

                            ' write QValue on header if any field is written in header
                            If SingleTaskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                                ' For this fixed task index, hosting rows are adapted for each
                                ' written line, and a SetDepth change also forces a repaint.
                                If dic.ContainsKey("SetDepth") Then
                                    needsrecalc = True
                                End If
                                AdaptHostingRows(SingleTaskIndex, linenr, 1)
                            End If
                        Next
                        ' These calls close the bracket opened before the loop, with the same
                        ' start and line count, then commit the undo transaction.
                        clUndo.WriteRowInfoEnd(SingleTaskIndex, SingleLineNumber, maxlines - SingleLineNumber + 1)
                        clUndo.CommitTransaction(Nothing)

                        ' any group square changed -> repaint
                        If needsrecalc OrElse GroupQtyChanged Then
                            ' GroupQtyChanged is reset here, so a later edit only repaints for its
                            ' own changes.
                            GroupQtyChanged = False
                            RepaintView(False)
                        End If

                        ' ComputeAllIfNeeded runs after every committed edit, whether or not a
                        ' repaint happened.
                        Me.frmEstimate.ComputeAllIfNeeded()
                    Catch ex As Exception
                        ' The whole edit is undone and the error reported, so either no row or
                        ' every row of the selection is changed.
                        clUndo.RollBackTransaction()
                        MdlCommonQDV.MyError(ex, True)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Nothing happens when the mode is already set, so repeated calls cost no repaint. The
        ''' bottom splitter is unlocked on either transition.
        ''' </summary>
        Public Sub StartEditEndEdit(ByVal EditMode As Boolean)
            If Me.frmEstimate.EditEnabled <> EditMode Then
                Me.frmEstimate.EditEnabled = EditMode
                Me.frmEstimate.BottomViewSplitter.IsSplitterFixed = False
                RepaintView(False)
            End If
        End Sub

        ''' <summary>
        ''' Returns the actual task itself unless its BoQ row has BoQIsAMinute false. In that case
        ''' it returns the last BoQ index of the branch, provided that index is 24 characters long,
        ''' and otherwise falls back to the actual task.
        ''' </summary>
        Private Function GetLastTaskOfBranchOfActualTask() As String
            Dim cmdSq As New SQLite.SQLiteCommand("Select BoQIsAMinute From BoQ Where ProgressStatementItBelongs = @ProgressStatement AND BOQHexIndex = @TaskIndex", estimate.EstimateConnection)
            cmdSq.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
            cmdSq.Parameters.AddWithValue("@TaskIndex", Me.ActualTaskIndex)
            Dim result As Object = cmdSq.ExecuteScalar()
            If result IsNot Nothing AndAlso result = False Then
                ' this is a structure item, get the full branch, when one of these are executed
                ' the last task is returned
                Dim sgp As String = QDAPI.CommonFunctions.GetSignificantPart(Me.ActualTaskIndex)
                ' LIKE with the significant part plus "%" matches every index starting with that
                ' prefix. Descending BOQPosOnScreen with LIMIT 1 picks the one shown last on
                ' screen.
                cmdSq.CommandText = "Select BOQHexIndex From BOQ Where ProgressStatementItBelongs = @ProgressStatement AND BOQHExindex LIKE @Pattern" & " ORDER BY BOQPosOnScreen Desc LIMIT 1"
                cmdSq.Parameters.Clear()
                cmdSq.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                cmdSq.Parameters.AddWithValue("@Pattern", sgp & "%")
                result = cmdSq.ExecuteScalar()
                If result IsNot Nothing AndAlso result.ToString().Length = 24 Then
                    Return result.ToString()
                End If
            End If
            Return Me.ActualTaskIndex
        End Function

        ''' <summary>
        ''' The view is reloaded up to the branch's last task only when that task is missing from
        ''' TasksLoaded, and TaskindexBottom is saved first so the export can restore it. The result
        ''' is True whenever the last task differs from the actual one, even when nothing was
        ''' reloaded.
        ''' </summary>
        Private Function EnsureHavingCompleteBranch() As Boolean
            Dim last As String = GetLastTaskOfBranchOfActualTask()
            If Not Me.TasksLoaded.ContainsKey(last) Then
                Me.SavedTaskIndexBottom = Me.TaskindexBottom
                OpenView(Me.ActualTaskIndex, True, last, Nothing, False, "")
            End If
            Return last <> Me.ActualTaskIndex
        End Function

        ''' <summary>
        ''' The export works on a copy: the active workbook is saved as XLSX bytes and reopened in a
        ''' new workbook set, so deleting rows, columns and shapes leaves the live sheet untouched.
        ''' Entire-column selections return Nothing after a warning.
        ''' </summary>
        Friend Function GetExportWorkbook(ByVal WithoutHiddenColumns As Boolean) As IWorkbook
            If wbView.RangeSelection.IsEntireColumns Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.NotPossibleForEntireColumns, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                Return Nothing
            End If

            Try
                QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.PreparingTheExport, 100, True, False)

                ' The result decides whether rows and shapes are kept by task prefix (whole
                ' branch) or by exact task index.
                Dim NeededBranchloaded As Boolean = EnsureHavingCompleteBranch()

                ' make a memory stream to temp store the whole file
                Dim ms As Byte() = wbView.ActiveWorkbook.SaveToMemory(FileFormat.XLSX)

                ' make a new instance of spreadsheet gear
                Dim wbset2 As IWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet()
                ' open the memory stream as Excel file in the new instance
                Dim wb As IWorkbook = wbset2.Workbooks.OpenFromMemory(ms)
                Dim iws As SpreadsheetGear.IWorksheet = wb.Worksheets(0)
                iws.Unprotect("")

                ' as follow-up of request EG-12040, export only selected columns when multiple columns selects
                Dim OnlySelection As Boolean = False
                Dim StartRow As Integer = 0
                Dim EndRow As Integer = 0
                ' Selecting more than one column switches to selection-only mode, which limits
                ' shapes to the selected row range. With WithoutHiddenColumns it also limits the
                ' rows.
                If wbView.RangeSelection.ColumnCount > 1 Then
                    OnlySelection = True
                    StartRow = wbView.RangeSelection.Row
                    EndRow = wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                End If

                ' delete all shapes not related to selected task
                Dim significantPart As String = QDAPI.CommonFunctions.GetSignificantPart(Me.ActualTaskIndex)
                ' A shape is kept according to the row of its top-left cell. Depending on the
                ' mode, that row must lie inside the selected rows, have a task ID starting with
                ' the significant part, or equal the actual task.
                For Each sh As SpreadsheetGear.Shapes.IShape In iws.Shapes
                    If OnlySelection Then
                        ' shape is outside selecteion
                        If sh.TopLeftCell.Row < StartRow OrElse sh.TopLeftCell.Row > EndRow Then sh.Delete()
                    Else
                        If NeededBranchloaded AndAlso Not iws.Cells(sh.TopLeftCell.Row, ColTaskId).Text.StartsWith(significantPart) Then
                            sh.Delete()
                        ElseIf Not NeededBranchloaded AndAlso iws.Cells(sh.TopLeftCell.Row, ColTaskId).Text <> Me.ActualTaskIndex Then
                            sh.Delete()
                        End If
                    End If
                Next

                ' Rows 0 and 1 are always kept. The rows below the selection are removed first, so
                ' StartRow still points at the same rows when the rows above are deleted.
                If OnlySelection And WithoutHiddenColumns Then
                    ' multi selected, never with text below nor above
                    iws.Cells(EndRow + 1, 0, (iws.UsedRange.RowCount - 1), 0).EntireRow.Delete()
                    If StartRow > 2 Then iws.Cells(2, 0, StartRow - 1, 0).EntireRow.Delete()
                Else
                    Dim LastRow As Integer = 0

                    ' Delete below last row
                    For LastRow = (iws.UsedRange.RowCount - 1) To 2 Step -1
                        If NeededBranchloaded Then
                            ' bulk should only be kept
                            If iws.Cells(LastRow, ColTaskId).Text.StartsWith(significantPart) Then Exit For
                        Else
                            If iws.Cells(LastRow, ColTaskId).Text = Me.ActualTaskIndex Then Exit For
                        End If
                    Next
                    If LastRow < (iws.UsedRange.RowCount - 1) Then iws.Cells(LastRow + 1, 0, (iws.UsedRange.RowCount - 1), 0).EntireRow.Delete()

                    ' delete other rows
                    Dim LastOfRows As Integer = (iws.UsedRange.RowCount - 1)
                    ' This finds the first row whose task ID equals the actual task, in both
                    ' modes, and deletes rows 2 up to it. For example, a match at row 6 removes
                    ' rows 2 to 5, while a match at row 2 removes nothing.
                    For LastRow = 2 To LastOfRows
                        If iws.Cells(LastRow, ColTaskId).Text = Me.ActualTaskIndex Then
                            Exit For
                        End If
                    Next

                    ' deleting the rows before must not happen if only one task
                    If LastRow > 2 Then iws.Cells(2, 0, LastRow - 1, 0).EntireRow.Delete()
                End If

                ' Builds the layout for the exported sheet. A hidden, text-formatted row 0 gets
                ' each column's ID, and row 1 (the former row 0) gets the parent name at the
                ' field's position. Columns past the last variable column, and hidden ones, are
                ' then removed.
                If WithoutHiddenColumns Then
                    ' add a row 0 in the export with a code 
                    LorsaTro.Common.CommonUtility.SafeUnMergeRange(iws.Cells(0, 0, 0, FirstSysCol))
                    iws.Cells(0, 0).EntireRow.Insert()
                    iws.Cells(0, 0).EntireRow.NumberFormat = "@"
                    iws.Cells(0, 0).EntireRow.Hidden = True
                    iws.Cells(0, 0).EntireRow.WrapText = False
                    iws.Cells(0, 0).EntireRow.HorizontalAlignment = SpreadsheetGear.HAlign.Left
                    iws.Cells(0, 0).EntireRow.VerticalAlignment = SpreadsheetGear.VAlign.Center

                    ' add second row with the common name of the column
                    Dim highestLine As Integer = 0
                    ' highestLine ends as the largest variable position below FirstSysCol.
                    ' Everything to its right, up to column 2100, is deleted next.
                    For Each pos As Integer In VarInfoOnPosition.Keys
                        If VarColsMinutes.ContainsKey(VarInfoOnPosition(pos).ColumnID) Then
                            Dim coldef As QDAPI.ColumnDefiner = VarColsMinutes.Item(VarInfoOnPosition(pos).ColumnID)
                            iws.Cells(0, pos).Value = coldef.ColumnId
                            iws.Cells(1, coldef.PositionOfField).Value = coldef.ParentNameL("")
                        End If
                        If pos < FirstSysCol AndAlso pos > highestLine Then highestLine = pos
                    Next
                    ' delete more columns
                    iws.Cells(0, highestLine + 1, 0, 2100).EntireColumn.Delete()
                    ' Hidden columns are deleted from right to left, so the indexes still to be
                    ' checked do not shift.
                    For i As Integer = highestLine To 0 Step -1
                        If iws.Cells(0, i).EntireColumn.Hidden Then
                            iws.Cells(0, i).EntireColumn.Delete()
                        End If
                    Next

                    ' merge the header fields
                    WbkViewUtility.MergeHeaderFields(Nothing, iws, 1, 1, highestLine, Nothing, Nothing, True)

                    ' delete col 0 at last
                    iws.Cells(0, 0).EntireColumn.Delete()

                    ' Freezing with A4 selected, after column 0 is gone, keeps the first three
                    ' rows fixed while scrolling.
                    iws.WindowInfo.FreezePanes = False
                    iws.Cells("A4").Select()
                    iws.WindowInfo.FreezePanes = True

                    ' hide all rows/columns outside of the sheet
                    iws.Cells(0, highestLine + 1, 0, wbset2.MaxColumns - 1).EntireColumn.Hidden = True
                    ' Rows below the used range and columns right of the data are hidden, so only
                    ' the exported block is visible.
                    iws.Cells(iws.UsedRange.RowCount, 0, wbset2.MaxRows - 1, 0).EntireRow.Hidden = True
                End If

                ' The bottom task saved by EnsureHavingCompleteBranch is restored, with a repaint
                ' only if the view actually moved. SavedTaskIndexBottom is cleared either way.
                If Me.SavedTaskIndexBottom <> "" AndAlso Me.SavedTaskIndexBottom <> TaskindexBottom Then
                    Me.TaskindexBottom = SavedTaskIndexBottom
                    RepaintView(False)
                End If
                SavedTaskIndexBottom = ""
                Return wb
            Finally
                ' The wait bar is stopped whether the export returns normally or throws.
                QDAPI.clGuiWrapper.MainWaitingBar.StopAllProcesses()
            End Try
        End Function

        ''' <summary>
        ''' Returns the validation list registered for the column's field position, or Nothing when
        ''' the column ID is unknown or has no list.
        ''' </summary>
        Public Function GetValidEntries(ByVal ColumnID As Object) As List(Of String)
            If VarColsMinutes.ContainsKey(ColumnID) Then
                Dim coldef As QDAPI.ColumnDefiner = VarColsMinutes(ColumnID)
                If ValidationList.ContainsKey(coldef.PositionOfField) Then
                    Return ValidationList(coldef.PositionOfField)
                End If
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' Task and line come from the cell's row. Reference-to-base, the group header flag and the
        ''' lock state are filled only when DatabaseOfEstimate is set.
        ''' </summary>
        Public Function GetCellInfo(ByVal cell As IRange) As CellInfo
            Dim result As New CellInfo
            result.TaskIndex = GetTaskId(cell.Row)
            result.Linenumber = GetLineNr(cell.Row)
            result.coldef = VarColsMinutes(VarInfoOnPosition(cell.Column).ColumnID)
            If estimate.DatabaseOfEstimate Then
                result.ReferenceToBase = wsheet.Cells(cell.Row, ColReferenceToBase).Text
                result.IsGroupHeader = wsheet.Cells(cell.Row, ColIsGrouped).Value

                result.Locked = cell.Locked
            End If
            Return result
        End Function

        ''' <summary>
        ''' Editing is refused without an estimate or without an editable "M" tab profile. It is
        ''' also refused when the estimate is linearized, the actual task is loaded with a minutes
        ''' workbook, and either editing is off or the user profile is not Model.
        ''' </summary>
        Friend Function IsActiveTaskEditable() As Boolean
            ' if no estimate open or no permissions, no edit modes
            If estimate Is Nothing Then
                Return False
            End If
            If Not estimate.UserProfile.GetTabProfile("M", False).Editable Then
                Return False
            End If

            ' if linearized and quoted, no edit modes
            If (Not Me.frmEstimate.EditEnabled OrElse Not Me.frmEstimate.clUserProfile.Model) AndAlso estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.Linearized) AndAlso Me.TasksLoaded.ContainsKey(Me.ActualTaskIndex) AndAlso Me.TasksLoaded(Me.ActualTaskIndex).HasMinutesWbook Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' A click on any column of a collapsed range acts on that range's first column.
        ''' </summary>
        Friend Sub ShapeAction(ByVal Cell As SpreadsheetGear.IRange)
            Dim cellToCheck As Integer = Cell.Column
            For Each rng As CollapsedColInfo In CollapsedCols
                If rng.VisibleCols.Contains(Cell.Column) Then
                    cellToCheck = rng.FirstCol
                    Exit For
                End If
            Next
            Dim varcol As String = VarInfoOnPosition(cellToCheck).ColumnID
            If VarColsMinutes.ContainsKey(varcol) Then
                Dim coldef As QDAPI.ColumnDefiner = VarColsMinutes(varcol)
                ' If UserCollapsed is clear, it is set. Otherwise the flags are combined with
                ' UserUnCollapsed by And. The definition is then saved for the current profile,
                ' stored back in VarColsMinutes, and the view is repainted.
                If (coldef.Collapsed And QDAPI.ColumnDefiner.COLCOLLAPSED.UserCollapsed) = 0 Then
                    coldef.Collapsed = coldef.Collapsed Or QDAPI.ColumnDefiner.COLCOLLAPSED.UserCollapsed
                Else
                    coldef.Collapsed = coldef.Collapsed And QDAPI.ColumnDefiner.COLCOLLAPSED.UserUnCollapsed
                End If
                estimate.SetColumnDefinition(QDAPI.Estimate.View.Minute, coldef, False, True, Me.frmEstimate.clUserProfile.ProfileID, False)
                VarColsMinutes(varcol) = coldef
                RepaintView(True, Nothing)
            End If
        End Sub


        Public Sub SetDetails()
            Dim SingleTaskIndex As String = ""
            Dim SingleLineNr As Integer, DragNrOfLines As Integer
            Try
                ' A Select Case with only Case Else opens the dialog for any selection result;
                ' CheckSelection is called here to fill SingleTaskIndex.
                Select Case CheckSelection(SingleTaskIndex, SingleLineNr, DragNrOfLines, False, 0)
                    Case Else
                        Dim dlg As New frmSetDetails(Me.frmEstimate, SingleTaskIndex)
                        ' The dialog is disposed on both outcomes, and only OK triggers a repaint.
                        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                            dlg.Dispose()
                            RepaintView(False)
                        Else
                            dlg.Dispose()
                        End If
                End Select
            Catch ex As Exception
                MdlCommonQDV.MyError(ex, True)
            End Try
        End Sub

        Friend Sub InsertComment()
            ' A new empty comment is added only when the active cell has none and its row's line
            ' number lies between 1 and 9999; EditComment then opens it.
            If wbView.ActiveCell IsNot Nothing AndAlso wbView.ActiveCell.Comment Is Nothing Then
                Dim LineNr As Integer = GetLineNr(wbView.ActiveCell.Row)
                If Not (LineNr < 1 Or LineNr > 9999) Then
                    wbView.ActiveCell.AddComment("")
                    EditComment()
                End If
            End If
        End Sub
    End Class
End Namespace
