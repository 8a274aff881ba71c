' Copies the value of the top selected cell in the minutes grid down into the selected rows below
' it, and replaces database-linked rows with local copies of their content. CopyDown reads the
' source cell's value and comment, rejects the selection if it is not allowed, opens an undo
' transaction over the affected line range, then writes each lower row through the estimate or the
' undo layer. When an empty article reference is copied onto a row whose reference exists in the
' base, it calls BreakTheLinkToBase, which pastes the linked line's rows as plain rows below it
' and deletes the original. A goBackToBase flag collects whether any step needs a full repaint,
' which happens once at the end. AdaptChangedRow redraws edited lines in every loaded task whose
' parent is the edited task, inserting sheet rows and shifting the stored start rows of later
' tasks when needed.
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Windows.Forms
Imports MelneRia
Imports QDAPI
Imports MDIMain
Imports SpreadsheetGear.Shapes
Imports System.Threading
Imports Qdv.VsConnector
Imports SpreadsheetGear.Drawing
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Imaging
Imports SpreadsheetGear.Styles
Imports Elegant.Ui
Imports Ixdaza.CommonApi
Imports Dispatcher
Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns




    ''' <summary>
    ''' Replaces a linked line with plain copies of the rows GetRowInfo returns for it (only its
    ''' first level when OnlyfirstLevel is set). Quantities, set structure, visibility, editable
    ''' hosting fields and the Gantt image are carried over, then the original line is deleted. A
    ''' row deeper than estimate.MaxDepth aborts before anything is written.
    ''' </summary>
    Private Sub BreakTheLinkToBase(TaskIndex As String, LineNumber As Integer, OnlyfirstLevel As Boolean)
        ' Each key names a column to fetch; GetRowInfo fills the value with a dictionary indexed
        ' by returned row, so every list below is read with the same index i.
        Dim dicReturnColumnswithList As New Dictionary(Of String, Dictionary(Of Integer, Object))
        dicReturnColumnswithList.Add("RowID", Nothing)
        dicReturnColumnswithList.Add(QuantityRep, Nothing)
        ' QuantityReps can contain QuantityRep itself, so the ContainsKey check keeps Add from
        ' throwing on a duplicate key.
        For Each s In QuantityReps
            If Not dicReturnColumnswithList.ContainsKey(s) Then
                dicReturnColumnswithList.Add(s, Nothing)
            End If
        Next
        dicReturnColumnswithList.Add("QuantityPerUnit", Nothing)
        dicReturnColumnswithList.Add("IsGroupHeader", Nothing)
        dicReturnColumnswithList.Add("SetDepth", Nothing)
        dicReturnColumnswithList.Add("TaskInGantt", Nothing)
        'We need this one in case og Setdepth > 8
        dicReturnColumnswithList.Add("LineNumber", Nothing)
        dicReturnColumnswithList.Add("SetVisibility", Nothing)


        ' Collects the hosting-oriented columns the user may enter, plus DatabasePath and
        ' DatabaseSource; these are written back onto each pasted row.
        Dim lstOfForcedFields As New List(Of String)

        For Each cv In VarColsMinutes.Values
            If cv.IsHostingOriented Then
                If cv.AllowEntry = 1 OrElse cv.ColumnId = "DatabasePath" OrElse cv.ColumnId = "DatabaseSource" Then 'database path and source may be filled by the system and must be copied because DatabasePath is needed to check if a comment is a header
                    If Not dicReturnColumnswithList.ContainsKey(cv.ColumnId) Then
                        dicReturnColumnswithList.Add(cv.ColumnId, Nothing)
                    End If
                    lstOfForcedFields.Add(cv.ColumnId)
                End If
            End If
        Next

        ' Only one line is requested, but several entries can still come back for it, so
        ' everything below loops over the returned RowID list.
        estimate.GetRowInfo(TaskIndex, LineNumber, LineNumber, dicReturnColumnswithList, False, False, True, True, 0, False, 0, False, False, OnlyfirstLevel)


        Dim ganti As GanttImage = Nothing
        ' The Gantt image is read once for the original line and attached to every pasted row.
        If estimate.GanttIsHostingOriented Then
            ganti = estimate.GetRowInfoGantt(TaskIndex, LineNumber)
        End If
        Dim i As Integer
        ' Checking every returned row before any paste means a too-deep set leaves the estimate
        ' untouched.
        For i = 0 To dicReturnColumnswithList("RowID").Count - 1
            If dicReturnColumnswithList("SetDepth")(i) > estimate.MaxDepth Then
                MsgBox(My.Resources.Resources.CannotBreakLinkForSetsExceedingMaxDepth, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

        Next
        ' The depth of the following line must be read now, before pasting changes what sits at
        ' LineNumber + 1. Because & binds looser than +, LineNumber 7 gives "LineNumber = 8".
        Dim cmdLaterDepth As New SQLiteCommand("Select SetDepth from Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND TaskIndex = @TaskIndex AND LineNumber = " & LineNumber + 1, estimate.EstimateConnection)
        cmdLaterDepth.Parameters.AddWithValue("@TaskIndex", TaskIndex)
        Dim LaterDepth = cmdLaterDepth.ExecuteScalar
        Dim LaterDepthInt = 0
        ' With no following line, or a NULL depth, LaterDepthInt stays 0.
        If Not LaterDepth Is Nothing AndAlso Not IsDBNull(LaterDepth) Then
            LaterDepthInt = LaterDepth
        End If

        For i = 0 To dicReturnColumnswithList("RowID").Count - 1

            estimate.CopyToBufferFromDetail(dicReturnColumnswithList("RowID")(i), 0)
            estimate.PasteFromBufferToDetail(TaskIndex, LineNumber + 1 + i, 0, False)

            ' A fresh dictionary per row, since quantities and set values differ for each returned
            ' row.
            Dim dicWriteRowInfoForInternalToExternal As New Dictionary(Of String, Object)

            dicWriteRowInfoForInternalToExternal.Add(QuantityRep, dicReturnColumnswithList(QuantityRep)(i))
            For Each s In QuantityReps
                If Not dicWriteRowInfoForInternalToExternal.ContainsKey(s) Then
                    dicWriteRowInfoForInternalToExternal.Add(s, dicReturnColumnswithList(s)(i))
                End If
            Next

            dicWriteRowInfoForInternalToExternal.Add("QuantityPerUnit", dicReturnColumnswithList("QuantityPerUnit")(i))
            dicWriteRowInfoForInternalToExternal.Add("SetDepth", dicReturnColumnswithList("SetDepth")(i))
            dicWriteRowInfoForInternalToExternal.Add("IsGroupHeader", dicReturnColumnswithList("IsGroupHeader")(i))
            dicWriteRowInfoForInternalToExternal.Add("SetVisibility", dicReturnColumnswithList("SetVisibility")(i))


            If estimate.mustHandleFormulaOnQuantity Then
                dicWriteRowInfoForInternalToExternal.Add("FORMULA_FOR_QUANTITY", dicReturnColumnswithList("FORMULA_FOR_QUANTITY")(i))
            End If
            If estimate.mustHandleEvaluatedQuantity Then
                dicWriteRowInfoForInternalToExternal.Add("EVALUATED_QUANTITY", dicReturnColumnswithList("EVALUATED_QUANTITY")(i))
            End If
            If estimate.mustHandleCommentForQuantityFormula Then
                dicWriteRowInfoForInternalToExternal.Add("COMMENT_ABOUT_QUANTITY", dicReturnColumnswithList("COMMENT_ABOUT_QUANTITY")(i))
            End If

            dicWriteRowInfoForInternalToExternal.Add("InternalArticleName", "")

            ' Forced hosting fields are taken from index 0, the first returned row, so every
            ' pasted row receives the same values. TaskInGantt is skipped here because it is
            ' written from ganti below.
            For Each s In lstOfForcedFields
                If s <> "TaskInGantt" Then
                    If Not dicWriteRowInfoForInternalToExternal.ContainsKey(s) Then
                        dicWriteRowInfoForInternalToExternal.Add(s, dicReturnColumnswithList(s)(0))
                    End If
                End If
            Next
            ' The image is only written when it holds at least one task.
            If Not ganti Is Nothing AndAlso ganti.Tasks.Count > 0 Then
                dicWriteRowInfoForInternalToExternal.Add("TaskInGantt", ganti)
            End If

            estimate.WriteRowInfo(dicWriteRowInfoForInternalToExternal, TaskIndex, LineNumber + 1 + i, False, True, False, False, False, False, False, False)

        Next
        If LaterDepthInt > dicReturnColumnswithList("SetDepth")(0) Then
            estimate.InsertRowsIntoDetail(TaskIndex, LineNumber + i, 1, 2, 0)
        End If

        ' Deleting the original line last keeps the line numbers used above valid while the copies
        ' are pasted.
        estimate.DeleteRowsFromDetail(TaskIndex, LineNumber, 1, False)


    End Sub

    ''' <summary>
    ''' Copies the top selected cell's value, formula and comment to the other selected rows of the
    ''' same column. It stops for a locked selection, a selection containing a base-area row (line
    ''' number 100000), a failed task lookup or a failed validation. Any exception rolls back the
    ''' undo transaction.
    ''' </summary>
    Friend Sub CopyDown()
        Dim TaskIndexOfClipBoard As String = ""
        Dim TaskIndexToEdit As String = ""
        Dim RowToStartEditing As Integer
        Dim goBackToBase As Boolean = False

        Try
            ' Only the top-left cell is the source. A Nothing value becomes an empty string, which
            ' later selects the link-breaking path for ReferenceToInternalArticle.
            Dim ClipBoardText As String = If(wbView.RangeSelection.Cells(0, 0).Value Is Nothing, "", wbView.RangeSelection.Cells(0, 0).Value.ToString())

            Dim OldComment As String = ""
            OldComment = If(wbView.RangeSelection.Cells(0, 0).Comment IsNot Nothing, wbView.RangeSelection.Cells(0, 0).Comment.ToString, "")
            Dim Formula As String = ""
            Dim ActualComment As String = ""
            ' Splits the source comment into its formula part and its plain comment part; both are
            ' mirrored onto each target row below.
            QDAPI.Comments.EvaluateComment(OldComment, Formula, ActualComment)


            If RangeType(Nothing) <> TypeOfRange.CellsForCopyDown Then Exit Sub

            ' LockedDefined is False when the selection mixes locked and unlocked cells, so a
            ' mixed selection is refused as well as a fully locked one.
            If Not wbView.RangeSelection.LockedDefined OrElse wbView.RangeSelection.Locked Then
                MsgBox(My.Resources.Resources.Minutes_Msg_CannotDeleteOrPasteLockedCells, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                Exit Sub
            End If
            Dim cv As ColumnDefiner = VarColsMinutes(VarInfoOnPosition(wbView.RangeSelection.Column).ColumnID)
            For i As Integer = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                ' The whole selection is checked before anything is written, so one base-area row
                ' stops the entire copy.
                If GetLineNr(i) = 100000 Then
                    MsgBox(My.Resources.Resources.CannotCopyDownInAreaFromBase, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Exit Sub
                End If
            Next
            If Not GetTaskAndLineToEditFromRow(wbView.RangeSelection.Row, cv.ColumnId, TaskIndexOfClipBoard, TaskIndexToEdit, RowToStartEditing, goBackToBase) Then Exit Sub

            Dim dicWriteRowInfo As New Dictionary(Of String, Object)
            ' For a forced selling column, the matching forced flag is copied too. A numeric zero
            ' gives 0; anything else, including the text "0", gives 1.
            If estimate.IsForcedSellingField(cv) Then
                Dim ForcedField As String = estimate.GetTakeForcedField(cv)
                If ForcedField = "" Then
                Else
                    If ClipBoardText = "0" AndAlso wbView.RangeSelection.Cells(0, 0).ValueType = SpreadsheetGear.ValueType.Number Then
                        dicWriteRowInfo.Add(ForcedField, 0)
                    Else
                        dicWriteRowInfo.Add(ForcedField, 1)
                    End If
                End If
            End If
            Dim Errornr As Integer = 0
            ' Empty values, five spaces and StartPeriod skip validation.
            If ClipBoardText <> "" AndAlso ClipBoardText <> "     " AndAlso cv.HardColumnName <> "StartPeriod" Then
                If Not ValidationCheck(wbView.RangeSelection.Column, ClipBoardText, Errornr) Then
                    Exit Sub
                End If
            End If

            ' The Gantt column copies the source row's Gantt image object, not the cell text.
            If cv.ColumnId = "TaskInGantt" Then
                Dim ganti As GanttImage = estimate.GetRowInfoGantt(GetParentTaskId(wbView.RangeSelection.Row), GetLineNr(wbView.RangeSelection.Row))
                dicWriteRowInfo.Add(cv.ColumnId, ganti)
            ElseIf cv.FieldFormat = FieldFormat.DateFields Then
                ' An empty date is stored as 1900-01-01; otherwise the cell's numeric serial is
                ' read as an OLE Automation date.
                If ClipBoardText = "" Then
                    Dim NullDate As Date = New DateTime(1900, 1, 1)
                    dicWriteRowInfo.Add(cv.ColumnId, NullDate)
                Else
                    dicWriteRowInfo.Add(cv.ColumnId, Date.FromOADate(ClipBoardText))
                End If

            ElseIf cv.FromWhichTable = 17 Then
                Dim dic As New Dictionary(Of Integer, Object)
                dic.Add(VarInfoOnPosition(wbView.RangeSelection.Column).Position, ClipBoardText)
                dicWriteRowInfo.Add(cv.ColumnId, dic)
            Else
                dicWriteRowInfo.Add(cv.ColumnId, ClipBoardText)
            End If
            Dim TotRows As Integer = wbView.RangeSelection.RowCount
            ExpandSelection(TaskIndexToEdit, RowToStartEditing, TotRows, Nothing)
            Dim FirstRowToCopy As Integer = TotRows
            Dim LastRowToCopy As Integer = wbView.RangeSelection.RowCount
            Dim LastLineToWrite As Integer = RowToStartEditing + TotRows - 1

            'we have to expand LastLineToWrite if we are changing setdepth. New lines may have to be written in those cases
            If dicWriteRowInfo.ContainsKey("SetDepth") Then
                LastLineToWrite = Math.Max(LastLineToWrite, GetLastAffectedLineInSet(CheckMode.AdaptSetDepth, TaskIndexToEdit, RowToStartEditing, TotRows))
            End If
            If cv.FieldBehavior.Contains("S") Then 'the follwing block of code is only necessary if a value for the forced field is changed. But we may not detect the change if we are in shadow. So we have to do it.
                LastLineToWrite = Math.Max(LastLineToWrite, GetLastAffectedLineInSet(CheckMode.NoAction, TaskIndexToEdit, RowToStartEditing, TotRows))
            End If
            If estimate.IsForcedFieldAll(cv, True) OrElse cv.FieldBehavior.Contains("C") Then 'idem here. If we are copying across, then the field may have been forced or not, so we have to ask
                LastLineToWrite = Math.Max(LastLineToWrite, GetLastLineOfGroup(TaskIndexToEdit, RowToStartEditing + TotRows - 1))
            End If
            ' Copying an empty article reference breaks links, which cannot be undone. After the
            ' user confirms, the undo stack is reset instead of opening a transaction.
            If ClipBoardText = "" AndAlso cv.ColumnId = "ReferenceToInternalArticle" Then

                If MsgBox(My.Resources.Resources.NoUndoForBreakingTheLink, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                    clUndo.InitUndoStack()
                Else
                    Exit Sub
                End If
            Else
                clUndo.BeginTransaction(My.Resources.Resources.ContextMenu_CopyDown, GetPositionInfo, True)

                clUndo.WriteRowInfoBegin(TaskIndexToEdit, RowToStartEditing + 1, (LastLineToWrite - RowToStartEditing), False, False)
            End If

            ' Starting at Row + 1 skips the source row itself.
            For i As Integer = wsheet.WindowInfo.RangeSelection.Row + 1 To wsheet.WindowInfo.RangeSelection.Row + wsheet.WindowInfo.RangeSelection.RowCount - 1

                Dim LineNr As Integer = GetLineNr(i)
                ' Only rows whose base reference exists in the base are unlinked; other rows fall
                ' through to the normal write with an empty reference.
                If ClipBoardText = "" AndAlso cv.ColumnId = "ReferenceToInternalArticle" AndAlso CheckIfArticleExistsInBase(wsheet.Cells(i, ColReferenceToBase).Text) Then
                    BreakTheLinkToBase(TaskIndexToEdit, LineNr, True)
                    goBackToBase = True
                Else
                    ' dicWriteRowInfo is reused for every row, so the previous row's comment entry
                    ' must go before Add, which would throw on a duplicate key.
                    If dicWriteRowInfo.ContainsKey("NewFreeTextField") Then dicWriteRowInfo.Remove("NewFreeTextField")
                    Dim cmdComment As New SQLiteCommand("Select NewFreeTextField from Minutes Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND Taskindex = @TaskIndex AND LineNumber = " & LineNr, estimate.EstimateConnection)
                    cmdComment.Parameters.AddWithValue("@TaskIndex", TaskIndexToEdit)
                    Dim Comm As Comments = Comments.DeSerialize(CStr(cmdComment.ExecuteScalar))
                    ' A column X at position 3 gives the key "X|3"; unpositioned columns use the
                    ' bare id.
                    Dim FormulaKey As String = cv.ColumnId
                    If VarInfoOnPosition(wbView.RangeSelection.Column).Position > 0 Then
                        FormulaKey &= "|" & VarInfoOnPosition(wbView.RangeSelection.Column).Position
                    End If
                    ' The target gets exactly the source's formula and comment: an empty part
                    ' removes any existing one. The serialized text is only written when something
                    ' actually changed.
                    If Formula = "" Then
                        Comm.RemoveFormula(FormulaKey)
                    Else
                        Comm.AddFormula(FormulaKey, Formula)
                    End If
                    If ActualComment = "" Then
                        Comm.RemoveComment(FormulaKey)
                    Else
                        Comm.AddComment(FormulaKey, ActualComment)
                    End If
                    If Comm.IsChanged Then
                        dicWriteRowInfo.Add("NewFreeTextField", Comm.Serialize)
                    End If

                    ' The row-adapting branches run when exactly two rows are selected or, in
                    ' grouped view, for a grouped row with no base reference. The forced flag is
                    ' passed to the group handler as a Boolean, and a handler returning True
                    ' requests a repaint.
                    If estimate.IsForcedSellingField(cv) AndAlso (wsheet.WindowInfo.RangeSelection.RowCount = 2 OrElse (MinutesGrouped AndAlso wsheet.Cells(i, ColIsGrouped).Value = 1 AndAlso wsheet.Cells(i, ColReferenceToBase).Text = "")) Then
                        AdaptRow(dicWriteRowInfo, TaskIndexToEdit, LineNr, i, goBackToBase)

                        Dim ForcedField As String = estimate.GetTakeForcedField(cv)
                        If ForcedField = "" Then
                        Else
                            If HandleForcedPricesInGroup(cv.ColumnId, ForcedField, (dicWriteRowInfo(ForcedField) = 1), TaskIndexToEdit, LineNr, i) Then goBackToBase = True
                        End If

                    ElseIf estimate.IsTakeForcedField(cv) AndAlso (wsheet.WindowInfo.RangeSelection.RowCount = 2 OrElse (MinutesGrouped AndAlso wsheet.Cells(i, ColIsGrouped).Value = 1 AndAlso wsheet.Cells(i, ColReferenceToBase).Text = "")) Then
                        AdaptRow(dicWriteRowInfo, TaskIndexToEdit, LineNr, i, goBackToBase)

                        If HandleForcedPricesInGroup("", cv.ColumnId, (dicWriteRowInfo(cv.ColumnId) = 1), TaskIndexToEdit, LineNr, i) Then goBackToBase = True
                    ElseIf wsheet.WindowInfo.RangeSelection.RowCount = 2 Then
                        AdaptRow(dicWriteRowInfo, TaskIndexToEdit, LineNr, i, goBackToBase)
                        If HandleCopyAcrossGroup(dicWriteRowInfo, TaskIndexToEdit, LineNr, i) Then goBackToBase = True
                    Else
                        ' Otherwise the value is written directly through the undo layer, and a
                        ' repaint is always requested.
                        clUndo.WriteRowInfo(dicWriteRowInfo, TaskIndexToEdit, LineNr, False, False, False, True)

                        HandleCopyAcrossGroup(dicWriteRowInfo, TaskIndexToEdit, LineNr, i)
                        goBackToBase = True
                    End If
                    If cv.ColumnId = "ReferenceToInternalArticle" Then
                        ' When the edited task is loaded more than once, the other loaded copies
                        ' show the same line, so the view is repainted.
                        If GetNrOfLinkedTasksLoaded(TaskIndexToEdit) > 1 Then
                            goBackToBase = True
                        End If
                    End If
                    ' For this fixed task index, article and depth changes need a repaint; any
                    ' other column only adapts the hosting rows of that line.
                    If TaskIndexToEdit = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                        Select Case cv.ColumnId
                            Case "ReferenceToInternalArticle", "InternalArticleName", "SetDepth"
                                goBackToBase = True
                            Case Else
                                AdaptHostingRows(TaskIndexToEdit, LineNr, 1)
                        End Select
                    End If

                End If
            Next

            ' Uses the same condition as when the transaction was opened: the link-breaking path
            ' opened none, so only the other path closes and commits.
            If ClipBoardText <> "" OrElse cv.ColumnId <> "ReferenceToInternalArticle" Then
                clUndo.WriteRowInfoEnd(TaskIndexToEdit, RowToStartEditing + 1, (LastLineToWrite - RowToStartEditing))
                clUndo.CommitTransaction(Nothing)
            End If
            ' The repaint happens once for the whole copy, and GroupQtyChanged is reset so the
            ' next operation starts clean.
            If goBackToBase OrElse GroupQtyChanged Then
                GroupQtyChanged = False
                RepaintView(False)
            End If
            frmEstimate.ComputeAllIfNeeded()


        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Redraws lines from Linenumber onward in every loaded task whose ParentTask is Taskindex.
    ''' Each line is placed at the same offset below that task's header as row has below its own
    ''' task's header. With InsertIfMultipleRows, a line that now returns several entries gets extra
    ''' sheet rows, and later tasks' stored rows shift down.
    ''' </summary>
    Private Sub AdaptChangedRow(Taskindex As String, Linenumber As Integer, row As Integer, Optional InsertIfMultipleRows As Boolean = False)
        ' OffsetBelowHeader ends as the row's offset below the header of the nearest loaded task at or above
        ' it, or 100000 if none; a task at row 20 with 2 header rows and row 25 gives 3.
        Dim OffsetBelowHeader As Integer = 100000
        For Each t In TasksLoaded.Keys
            If TasksLoaded(t).row <= row Then
                Dim TaskOffset = row - (TasksLoaded(t).row + TasksLoaded(t).nrRowsInHeader)
                If OffsetBelowHeader > TaskOffset Then
                    OffsetBelowHeader = TaskOffset
                End If
            End If
        Next

        Dim dicReturnColumnswithList As New Dictionary(Of String, Dictionary(Of Integer, Object))

        For i = 0 To VarColsMinutes.Count - 1
            Dim cv As ColumnDefiner = VarColsMinutes.Values(i)
            ' Only columns with a field position are fetched. Progress columns are included only
            ' when inserting, and each column's take-forced field is added with it.
            If cv.PositionOfField > 0 OrElse cv.SystemPositionOfField > 0 Then
                If InsertIfMultipleRows OrElse cv.ProgressField = "" Then
                    If Not dicReturnColumnswithList.ContainsKey(cv.ColumnId) Then
                        dicReturnColumnswithList.Add(cv.ColumnId, Nothing)
                    End If
                    Dim ProgressFld As String = estimate.GetTakeForcedField(cv)
                    If ProgressFld <> "" Then
                        If Not dicReturnColumnswithList.ContainsKey(ProgressFld) Then
                            dicReturnColumnswithList.Add(ProgressFld, Nothing)
                        End If
                    End If
                End If
            End If
        Next

        Dim Hostinglinenumber As Integer = Linenumber
        ' The range is extended to the last line of the set affected by Linenumber, so that set's
        ' following lines are redrawn too.
        Hostinglinenumber = Math.Max(Hostinglinenumber, GetLastAffectedLineInSet(CheckMode.NoAction, Taskindex, Linenumber, 1))
        Dim ModifiesColumns = estimate.GetReturnColumnIds(Taskindex, Linenumber, Hostinglinenumber, False)
        ' traversals is a sorted copy, so TasksLoaded entries can be reassigned below while its
        ' keys are iterated.
        Dim traversals As New SortedList(Of String, LoadedTaskInfo)(TasksLoaded)

        For Each t In traversals.Keys
            If TasksLoaded(t).ParentTask = Taskindex Then 'which tasks have to be verified
                ' For example, a linked task at row 40 with 2 header rows and an offset of 3 puts
                ' the line at row 45.
                row = TasksLoaded(t).row + TasksLoaded(t).nrRowsInHeader + OffsetBelowHeader
                ' In Database view, a positive StoredLastLineNr below the range end caps the
                ' range, and the cap then holds for later tasks too.
                If ActualViewType = ViewType.Database AndAlso StoredLastLineNr > 0 AndAlso StoredLastLineNr < Hostinglinenumber Then Hostinglinenumber = StoredLastLineNr
                estimate.GetRowInfo(t, Linenumber, Hostinglinenumber, dicReturnColumnswithList, Not frmEstimate.ShowAlwaysExpanded AndAlso MinutesGrouped, False, If(frmEstimate.ShowAlwaysExpanded, True, False), True, 0, False, 0, False, True, False)
                ' One line yielding three entries inserts two sheet rows below row, raises LastRow
                ' by two and shifts every loaded task that starts below row by two.
                If InsertIfMultipleRows And dicReturnColumnswithList("LineNumber").Count > 1 Then
                    CType(wsheet.Cells(row + 1, 0, row + dicReturnColumnswithList("LineNumber").Count - 1, 0), IRange).EntireRow.Insert()
                    ' Inserted rows get the same vertical borders as the rest of the sheet: light
                    ' gray with gridlines, none otherwise.
                    If MinutesGridlines Then
                        CType(wsheet.Cells(row + 1, 1, row + dicReturnColumnswithList("LineNumber").Count - 1, Maxcol), IRange).Borders(BordersIndex.EdgeRight).Color = Colors.LightGray
                        CType(wsheet.Cells(row + 1, 1, row + dicReturnColumnswithList("LineNumber").Count - 1, Maxcol), IRange).Borders(BordersIndex.InsideVertical).Color = Colors.LightGray
                    Else
                        CType(wsheet.Cells(row + 1, 1, row + dicReturnColumnswithList("LineNumber").Count - 1, Maxcol), IRange).Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.None
                        CType(wsheet.Cells(row + 1, 1, row + dicReturnColumnswithList("LineNumber").Count - 1, Maxcol), IRange).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
                    End If
                    LastRow += (dicReturnColumnswithList("LineNumber").Count - 1)

                    ' LastRow + 1 turns the zero-based row index into the 1-based row number the
                    ' reference string uses; LastRow 50 shows "1:51".
                    wbView.DisplayReference = "1:" & CStr(LastRow + 1)
                    For Each s In traversals.Keys
                        Dim d As LoadedTaskInfo = traversals(s)
                        ' The changed entry is written back into TasksLoaded, so the outer loop,
                        ' which reads TasksLoaded, sees the shifted rows.
                        If d.row > row Then
                            d.row += (dicReturnColumnswithList("LineNumber").Count - 1)
                            TasksLoaded(s) = d
                        End If
                    Next
                End If
                ' Each returned entry is drawn on consecutive rows starting at row.
                For k As Integer = 0 To dicReturnColumnswithList("LineNumber").Count - 1
                    AddRow(k, dicReturnColumnswithList, row, True, ModifiesColumns, False, False, False)
                    row += 1
                Next
            End If
        Next

    End Sub

End Class
End Namespace
