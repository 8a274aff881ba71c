' Handles content dropped onto the bill-of-quantities workbook view, and keeps that view in step
' with estimate changes and with tasks being switched to or from options. DragDrop tests the
' drop's data formats in turn. Articles, article groups and imported minutes are inserted after
' the last minute line of the target task inside one undo transaction. Dragged or buffered
' branches are handed to the estimate form, and builder documents are recorded in the undo system
' and then stored through InsertWordDocumentToRow. EstimateChanged adjusts the expanded sheet's
' columns, headers, caches and changed-task list as notifications arrive. SetResetOption flips a
' task's option flag, calling MoveOptionalTasksToNormalArea first when the task becomes an option,
' all in a transaction that is rolled back on any exception.
Imports DevExpress.Data.Helpers
Imports DevExpress.LookAndFeel
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Charts
Imports SpreadsheetGear.Shapes

Imports QDAPI
Imports Ixdaza.CommonApi

Imports WinForms=System.Windows.Forms
Imports MelneRia
Imports System.Drawing.Drawing2D
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils
Imports DevExpress.Utils.Layout
Imports System.Data.Common
Imports DevExpress.XtraTreeList.Tools
Imports DevExpress.XtraTreeList
Imports Excel = Microsoft.Office.Interop.Excel
Imports LorsaTro.Data
Imports LorsaTro.Common


Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements Quick_Devis.NET.ISpecialCommands



    ''' <summary>
    ''' Returns True only when a drop was handled. The formats are tested in a fixed order:
    ''' articles, minutes, branches, builder document, buffer ID. A drop carrying several formats is
    ''' therefore handled by the first one found. Unknown formats, unsupported tabs and failures
    ''' return False.
    ''' </summary>
    Friend Function DragDrop(ByVal sender As MyWorkbookView, ByVal data As WinForms.IDataObject,
                             ByVal range As IRange) As Boolean
        Dim ArticleRefs As ArticleDatabase.ArticlesImage

        If data.GetDataPresent(MelneRia.DragDrop.DragArticleRefs) Then
            ArticleRefs = data.GetData(MelneRia.DragDrop.DragArticleRefs)
            Dim RowToStartInsert As Integer = -1
            Dim TaskIndexToInsert As String
            ' Tab 0 uses the condensed values: the task comes from the task index column, and the
            ' insert row is the stored expanded index minus one. Tab 1 uses column 0 of the
            ' detailed values as task index and the dropped row itself as the insert row.
            Select Case wbView.ActiveTabIndex
                Case 0
                    TaskIndexToInsert = CondensedValues(range.Row, Column.TaskIndexInCondensed).Text
                    RowToStartInsert = CondensedValues(range.Row, Column.ExpandedIndexInCondensed).Number - 1
                Case 1
                    TaskIndexToInsert = DetailedValues(range.Row, 0).Text
                    RowToStartInsert = range.Row
                Case Else
                    Return False
            End Select
            ' Gets the highest line number of the target task's minutes in the current progress
            ' statement; new rows go after it. The task index is passed as a parameter, while the
            ' progress statement number is concatenated into the text.
            Dim cmdLastRowWithThisTaskIndex As New SQLiteCommand("select max(linenumber) as maxLineNr from Minutes where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND taskindex = @TaskIndex", estimate.EstimateConnection)
            cmdLastRowWithThisTaskIndex.Parameters.AddWithValue("@TaskIndex", TaskIndexToInsert)
            Dim ScalarResult As Object = cmdLastRowWithThisTaskIndex.ExecuteScalar
            Dim LastRowWithThisTaskIndex As Integer
            ' A missing, null or zero maximum means the task has no line to append after. The drop
            ' is refused with the warning and nothing is written; the command is disposed on both
            ' paths.
            If ScalarResult Is Nothing OrElse IsDBNull(ScalarResult) OrElse CInt(ScalarResult) = 0 Then
                cmdLastRowWithThisTaskIndex.Dispose()
                MdlCommonQDV.MsgBox(My.Resources.Resources.NotAllowedForLinkedTasks, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                Return False
            End If
            LastRowWithThisTaskIndex = CInt(ScalarResult)
            cmdLastRowWithThisTaskIndex.Dispose()
            Dim RowInfo As Dictionary(Of String, Object) = Nothing
            ' Only the first article's database name decides between the group path and the plain
            ' article path. An empty article list returns False.
            If ArticleRefs.Articles.Count > 0 Then
                ' ToLower makes the ".grp" test case-insensitive, so a name ending in ".GRP" is
                ' treated as a group too.
                If ArticleRefs.Articles(0).DatabaseName.ToLower.EndsWith(".grp") Then
                    'Points to a group
                    clUndo.BeginTransaction(My.Resources.Resources.Undo_DropGroups, Nothing, True)
                    Dim NewRowID As Integer
                    Try
                        ' CreateGroup returning -1 rolls back the transaction opened just above.
                        ' Otherwise RowInfo has been filled for HandleRowInWBS.
                        NewRowID = MdlCommonQDV.CreateGroup(ArticleRefs, TaskIndexToInsert, LastRowWithThisTaskIndex, frmEstimate, 1, RowInfo, True, False)
                        If NewRowID = -1 Then
                            clUndo.RollBackTransaction()
                            Return False
                        End If
                        Dim MEI As MultiEditInfo = HandleRowInWBS(RowToStartInsert, RowInfo)
                        clUndo.GeneralRowsInserted(TaskIndexToInsert, LastRowWithThisTaskIndex + 1, NewRowID)
                        clUndo.CommitTransaction(MEI)
                        frmEstimate.ComputeAllIfNeeded()
                    Catch ex As Exception
                        clUndo.RollBackTransaction()
                        MyError(ex, True)
                        Return False
                    End Try
                    Return True
                End If
            Else
                Return False
            End If
            Try
                clUndo.BeginTransaction(My.Resources.Resources.Undo_DropArticles, Nothing, True)
                clUndo.InsertArticles(ArticleRefs, TaskIndexToInsert, LastRowWithThisTaskIndex, estimate.GetAllArticleFields(), "", False, 0, RowInfo)
                Dim MEI As MultiEditInfo = HandleRowInWBS(RowToStartInsert, RowInfo)
                clUndo.GeneralRowsInserted(TaskIndexToInsert, LastRowWithThisTaskIndex + 1, LastRowWithThisTaskIndex + ArticleRefs.Articles.Count)
                clUndo.CommitTransaction(MEI)
                frmEstimate.ComputeAllIfNeeded()
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
                Return False
            End Try
            Return True
        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragMinutes) Then
            Try
                ' The waiting bar is stopped in the Finally below, so it closes on every exit from
                ' this branch, including the early Return False and the Exit Try.
                clGuiWrapper.MainWaitingBar.StartProcess("Import Minutes", 100, True, False)
                Dim Minutes As Estimate.ImportMinutesImage = data.GetData(MelneRia.DragDrop.DragMinutes)

                Dim LastRowWithThisTaskIndex As Integer
                Dim Description As String = ""
                Dim FirstColText As String = ""
                Dim HasNoDescription As Boolean = False
                ' Minutes are grouped by their WBS_Item field. When groups exist,
                ' GetAllTaskIndices maps each group key to a task index. If it returns Nothing,
                ' Exit Try leaves the branch and the method ends with False before any transaction
                ' is opened.
                Dim Minutes4Tasks As Dictionary(Of String, Estimate.ImportMinutesImage) = Minutes.SplitAccordingToField("WBS_Item")
                Dim Tasks4Minutes As New Dictionary(Of String, String)
                If Minutes4Tasks.Count > 0 Then
                    Tasks4Minutes = frmEstimate.GetAllTaskIndices(Minutes4Tasks)
                    If Tasks4Minutes Is Nothing Then Exit Try 'something went wrong, nothing has been changed
                    MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.DataHasBeenInserted, vbCrLf, Tasks4Minutes.Count.ToString), MsgBoxStyle.Information, My.Resources.Resources.Information, Nothing)
                Else
                    'no task index has been found, so dropped within the same task, meaning an existing row
                    HasNoDescription = True
                    ' With no groups, all minutes sit under the empty key. In Tasks4Minutes, that
                    ' key points to the task of the dropped row, so the loop below runs once, for
                    ' that task.
                    Minutes4Tasks.Add("", Minutes)

                    Select Case wbView.ActiveTabIndex
                        Case 0
                            Tasks4Minutes.Add("", CondensedValues(range.Row, Column.TaskIndexInCondensed).Text)
                            ' The row's current description is kept (condensed column 1, or
                            ' ColumnDesc on the detailed tab). It serves as the undo text passed
                            ' to GetPositionInfo.
                            If CondensedValues(range.Row, 1) IsNot Nothing Then
                                Description = CondensedValues(range.Row, 1).Text
                            End If
                        Case 1
                            Tasks4Minutes.Add("", DetailedValues(range.Row, 0).Text)
                            If DetailedValues(range.Row, ColumnDesc) IsNot Nothing Then
                                Description = DetailedValues(range.Row, ColumnDesc).Text
                            End If
                        Case Else
                            Return False
                    End Select
                    ' FirstColText is set only when the dropped row has no description and the
                    ' first minute carries a non-empty Description field. The row's description
                    ' cell is then selected, so the later write through wbView.ActiveCell reaches
                    ' it.
                    If Description = "" Then
                        If Minutes.Minutes.Count > 0 Then
                            If Minutes.Minutes(0).Fields.ContainsKey("Description") Then
                                FirstColText = CStr(Minutes.Minutes(0).Fields("Description"))
                                If FirstColText <> "" Then
                                    If wbView.ActiveTabIndex = 0 Then
                                        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(range.Row, 1)
                                    Else
                                        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(range.Row, ColumnDesc)
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
                ' One transaction covers every task. The new and old texts are stored in it only
                ' when FirstColText is non-empty.
                clUndo.BeginTransaction(My.Resources.Resources.Undo_DropMinutes, GetPositionInfo(FirstColText, Description), True)
                Try
                    For Each Guid As String In Tasks4Minutes.Keys
                        Dim TaskIndex As String = Tasks4Minutes(Guid)
                        Dim Minute As Estimate.ImportMinutesImage = Minutes4Tasks(Guid)
                        ' This repeats the article path's last-line lookup for each task. If any
                        ' task has no lines, the whole transaction is rolled back, which also
                        ' undoes rows already inserted for earlier tasks.
                        Dim cmdLastRowWithThisTaskIndex As New SQLiteCommand("select max(linenumber) as maxLineNr from Minutes where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND taskindex = @TaskIndex", estimate.EstimateConnection)
                        cmdLastRowWithThisTaskIndex.Parameters.AddWithValue("@TaskIndex", TaskIndex)
                        Dim ScalarResult As Object = cmdLastRowWithThisTaskIndex.ExecuteScalar
                        If ScalarResult Is Nothing OrElse IsDBNull(ScalarResult) OrElse CInt(ScalarResult) = 0 Then
                            cmdLastRowWithThisTaskIndex.Dispose()
                            MdlCommonQDV.MsgBox(My.Resources.Resources.NotAllowedForLinkedTasks, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                            clUndo.RollBackTransaction()
                            Return False
                        End If
                        LastRowWithThisTaskIndex = CInt(ScalarResult)
                        cmdLastRowWithThisTaskIndex.Dispose()

                        If Minute.Minutes.Count > 0 Then
                            clUndo.InsertRowsIntoDetail(TaskIndex, LastRowWithThisTaskIndex, Minute.Minutes.Count, Estimate.InsertRowMode.ByHand, Nothing)

                            For Ctr As Integer = 0 To Minute.Minutes.Count - 1
                                clUndo.WriteRowInfo(Minute.Minutes(Ctr).Fields, TaskIndex, LastRowWithThisTaskIndex + Ctr + 1, False, False, False, False)
                            Next
                            'If there is no description, the first text cell, if any, is copied to the first cell of the first inserted row
                            If FirstColText <> "" And HasNoDescription Then
                                ' HasNoDescription is only true on the single-task path, so this
                                ' block runs at most once. EndEditBOQ reports problems through
                                ' LocalError. Only without an error is the text put into the
                                ' active cell, as a formula when it starts with "=", between
                                ' BeginUpdate and EndUpdate.
                                Dim LocalError As Boolean = False
                                wbView.BeginUpdate()
                                If wbView.ActiveTabIndex = 0 Then
                                    EndEditBOQ(range.Row, 1, FirstColText, LocalError, True, "", Nothing, False, False)
                                Else
                                    EndEditBOQ(range.Row, ColumnDesc, FirstColText, LocalError, True, "", Nothing, False, False)
                                End If
                                If LocalError = False Then
                                    If FirstColText.StartsWith("=") Then
                                        wbView.ActiveCell.Formula = FirstColText
                                    Else
                                        wbView.ActiveCell.Value = FirstColText
                                    End If
                                End If
                                wbView.EndUpdate()
                            End If
                            clUndo.GeneralRowsInserted(TaskIndex, LastRowWithThisTaskIndex + 1, LastRowWithThisTaskIndex + Minute.Minutes.Count)
                            ' Only when the InsertRowWhenCreated editing option is set is
                            ' DeleteRowsFromDetail called for the task with the former last line
                            ' number. The call stays inside the same transaction.
                            If estimate.EditingOptions.GetFlag(clEditingOptions.FL.InsertRowWhenCreated) Then
                                clUndo.DeleteRowsFromDetail(TaskIndex, 1, LastRowWithThisTaskIndex, False)
                            End If
                        End If
                    Next
                    clUndo.CommitTransaction(Nothing)
                    Return True
                Catch ex As Exception
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                    Return False
                End Try
            Finally
                clGuiWrapper.MainWaitingBar.StopProcess()
            End Try

        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragBranches) Then
            ' The dragged object is the source workbook view, and its form is the source estimate
            ' form. That form is passed to DragBranches together with the target task, which is
            ' read from the condensed task index column whichever tab is active.
            Dim Drag As frmEstimate = CType(CType(data.GetData(MelneRia.DragDrop.DragBranches), MyWorkbookView).FindForm, frmEstimate)
            Dim TaskIndex As String = CondensedValues(range.Row, Column.TaskIndexInCondensed).Text
            frmEstimate.DragBranches(Drag, TaskIndex)
            ' After the branches are dropped, columns 0 to 19 of the active row are selected.
            wbView.RangeSelection = wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, 0, wbView.ActiveCell.Row, 19)
            Return True
        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragWordFromBuilder) Then
            Dim DocAsImage As Byte()
            DocAsImage = data.GetData(MelneRia.DragDrop.DragWordFromBuilder)
            ' Column 0 of the dropped row must hold a 24-character task index. Any other length
            ' falls through to the final Return False without opening a transaction.
            Dim TaskIndex As String = wbView.ActiveWorksheet.Cells(range.Row, 0).Text
            Try
                If TaskIndex.Length = 24 Then
                    clUndo.BeginTransaction(My.Resources.Resources.InsertWordDocument, GetPositionInfo(), True)
                    ' The undo system records the document first, then InsertWordDocumentToRow
                    ' writes it to the database and the sheet, both inside the same transaction.
                    clUndo.InsertDocumentInBoq(TaskIndex, DocAsImage, ExpandedWorksheet.WindowInfo.RangeSelection, range.Row)
                    InsertWordDocumentToRow(TaskIndex, DocAsImage, ExpandedWorksheet.WindowInfo.RangeSelection, range.Row)
                    clUndo.CommitTransaction(Nothing)
                    Return True
                End If
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
                Return False
            End Try

        ElseIf data.GetDataPresent(MelneRia.DragDrop.DragBufferID) Then
            'A called was dropped from the current or another estimate
            Dim ID As Integer = data.GetData(MelneRia.DragDrop.DragBufferID)
            ' The dropped range is selected before PasteAbranch runs, so the paste works on the
            ' drop target.
            wbView.RangeSelection = range
            frmEstimate.PasteAbranch(ID, False)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Stores a task's document bytes, or removes them when the byte array is Nothing. Task indices
    ''' that are not 24 characters long are ignored.
    ''' </summary>
    Friend Sub InsertWordDocumentToRow(ByVal TaskIndex As String, ByVal ImageFileName As Byte(),
                                   ByVal SelectionToRestore As IRange, ByVal TheRow As Integer)
        If TaskIndex.Length <> 24 Then Exit Sub
        If Not IsNothing(ImageFileName) Then
            ' Resolves the BoQ RowID of the task in the current progress statement. The same
            ' command is then reused for an update of the '_Document' free column row. If the
            ' update touches no row, a new row is inserted with the same bytes and TextValue.
            Dim cmd As New SQLiteCommand("Select RowID From BoQ Where ProgressStatementItBelongs = " &
                                         estimate.ProgressStatement & " AND BoQHexIndex = @TaskIndex", estimate.EstimateConnection)
            cmd.Parameters.AddWithValue("@TaskIndex", TaskIndex)
            Dim BoqRowID As Long = CLng(cmd.ExecuteScalar)
            cmd.Parameters.Clear()
            cmd.CommandText = "Update DataBoQFreeCols Set Anydocument = @Anydocument, TextValue = 'ABC' Where IDInBoQ = " & BoqRowID &
                                " AND ColumnID = '_Document'"
            AddParameter2Cmd(cmd, "@Anydocument", DbType.Object, 8, ImageFileName)
            If cmd.ExecuteNonQuery = 0 Then
                cmd.CommandText = "Insert Into DataBoQFreeCols (IdInBoQ, ColumnID, Anydocument, TextValue) Values (" & BoqRowID &
                                    ", '_Document', @AnyDocument, 'ABC')"
                cmd.ExecuteNonQuery()
            End If
            cmd.Dispose()
        Else
            ' The subquery on the task index deletes that task's '_Document' row without a
            ' separate RowID lookup. When no such row exists, nothing is deleted.
            Dim cmd As New SQLiteCommand("Delete From DataBoQFreeCols Where IDInBoQ IN (Select RowID From BoQ Where ProgressStatementItBelongs = " &
                                         estimate.ProgressStatement & " AND BoQHexIndex = @TaskIndex) AND ColumnID = '_Document'", estimate.EstimateConnection)
            cmd.Parameters.AddWithValue("@TaskIndex", TaskIndex)
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        End If

        ' Runs on both the store and the remove path. ColumnDocument is -1 when the expanded sheet
        ' has no document column. Otherwise the cell of TheRow in that column shows "x" while a
        ' document is stored and is emptied when it is removed.
        estimate.mustrecord = True
        'Special column for an image
        If ColumnDocument <> -1 Then
            If IsNothing(ImageFileName) Then
                StoreTextInExpandedCell(TheRow, ColumnDocument, "")
            Else
                StoreTextInExpandedCell(TheRow, ColumnDocument, "x")
            End If
        End If
        AdaptRibbon()
    End Sub
    ''' <summary>
    ''' Builds the undo/redo position record: the UndoEdit and RedoEdit callbacks, plus the tab,
    ''' selection and active cell at the moment of the call. When NewText is non-empty, NewText also
    ''' becomes the redo data and OldText the undo data, and AlsoAction is set. An empty NewText
    ''' leaves these three unset.
    ''' </summary>
    Private Function GetPositionInfo(ByVal NewText As String, ByVal OldText As String) As EditInfo
        Dim PosInfo As New EditInfo
        PosInfo.UndoFunction = New clUndoBase2.UndoRedoFunction(AddressOf UndoEdit)
        PosInfo.RedoFunction = New clUndoBase2.UndoRedoFunction(AddressOf RedoEdit)
        PosInfo.SelectedTab = frmEstimate.TabControl1.SelectedIndex
        PosInfo.SelectedRange = wbView.ActiveWorksheetWindowInfo.RangeSelection
        PosInfo.SelectedCell = wbView.ActiveWorksheetWindowInfo.ActiveCell

        If NewText <> "" Then
            PosInfo.Redodata = NewText
            PosInfo.Undodata = OldText
            PosInfo.AlsoAction = True
        End If
        Return PosInfo
    End Function

    ''' <summary>
    ''' Acts only when this instance is the clBoq currently held by the estimate form; notifications
    ''' reaching any other instance are ignored.
    ''' </summary>
    Private Sub EstimateChanged(ByVal sender As Object, ByVal e As Estimate.EstimateChangedEventArgs)
        If Me Is frmEstimate.clBoq Then
            Select Case e.ChangedPart
                ' GeneralInfo, Article and Minutes have empty cases and change nothing here.
                ' Action only sets Invalidated.
                Case Estimate.WhatIsChanged.GeneralInfo
                Case Estimate.WhatIsChanged.Article
                Case Estimate.WhatIsChanged.Minutes
                Case Estimate.WhatIsChanged.Action
                    Invalidated = True
                Case Estimate.WhatIsChanged.TaskInfo
                    ' TaskInfo and MeasuringElement changes are collected in ChangedTasks, each
                    ' task hex ID at most once.
                    If ChangedTasks.Contains(e.TaskHexID) Then Exit Sub
                    ChangedTasks.Add(e.TaskHexID)
                Case Estimate.WhatIsChanged.MeasuringElement
                    If ChangedTasks.Contains(e.TaskHexID) Then Exit Sub
                    ChangedTasks.Add(e.TaskHexID)
                Case Estimate.WhatIsChanged.MinuteInfo
                    ' A change to the minute field definitions drops the cached minute fields and
                    ' the calculator's _varcols buffer, then invalidates.
                    _MinutesFields = Nothing
                    If Not frmEstimate.EstimateCalc Is Nothing Then frmEstimate.EstimateCalc._varcols = Nothing 'to delete the buffer
                    Invalidated = True
                Case Estimate.WhatIsChanged.EstimateInfo
                    ' Field changes are ignored while the field repository is still initialising.
                    ' They are also ignored when the event is not a WbsFieldChangedEventArgs or
                    ' reports an unspecified change.
                    If Not WbsFieldsRepository.IsInitializationPending Then
                        Dim FieldChange As WbsFieldChangedEventArgs = TryCast(e, WbsFieldChangedEventArgs)
                        If FieldChange IsNot Nothing AndAlso Not FieldChange.UnspecifiedChange Then
                            ' Tracks whether any column was added or removed, so
                            ' SaveAllColumnsFormatting runs once at the end instead of once per
                            ' field.
                            Dim ColumnsHaveBeenAddedOrRemoved As Boolean = False
                            'field was deleted
                            If FieldChange.DeletedFields IsNot Nothing Then
                                For Each _DelID As Integer In FieldChange.DeletedFields
                                    ' A negative column means the deleted field has no column in
                                    ' the expanded sheet, so nothing is removed.
                                    Dim _DelColumn As Integer = GetColumnForFieldInExpanded(_DelID, True)
                                    If _DelColumn >= 0 Then
                                        DeleteFieldColumnsInExpanded(_DelColumn)
                                        ColumnsHaveBeenAddedOrRemoved = True
                                    End If
                                Next
                            End If
                            If FieldChange.UpdatedFields IsNot Nothing Then
                                'a field has been updated
                                Dim FieldNamesToUpdate As Boolean = False
                                For Each UpdatedField As WbsFieldChangedEventArgs.UpdatedFieldInfo In FieldChange.UpdatedFields
                                    ' Each field kind has its own column update routine. Headers
                                    ' are refilled once, after the loop, if any field had no old
                                    ' definition or a changed one. A breakdown field first looks
                                    ' up its column from the old definition (-1 when there is
                                    ' none), and a changed breakdown also counts as a column
                                    ' change.
                                    Select Case UpdatedField.NewFieldDefinition.Kind
                                        Case Ixdaza.CommonApi.WbsFieldKind.FreeCol, Ixdaza.CommonApi.WbsFieldKind.SpecialField
                                            'the column must be changed, and updated
                                            UpdateFreeOrSpecialFieldColumnInExpanded(UpdatedField.NewFieldDefinition, UpdatedField.OldFieldDefinition, -1, False, True)
                                            If UpdatedField.OldFieldDefinition Is Nothing OrElse Not UpdatedField.OldFieldDefinition.Equals(UpdatedField.NewFieldDefinition) Then FieldNamesToUpdate = True
                                        Case WbsFieldKind.NativeCol
                                            UpdateNativeFieldColumnInExpanded(UpdatedField.NewFieldDefinition, UpdatedField.OldFieldDefinition, -1, False)
                                            If UpdatedField.OldFieldDefinition Is Nothing OrElse Not UpdatedField.OldFieldDefinition.Equals(UpdatedField.NewFieldDefinition) Then FieldNamesToUpdate = True
                                        Case Ixdaza.CommonApi.WbsFieldKind.MeasuringColumn
                                            UpdateProgressFieldColumnInExpanded(UpdatedField.NewFieldDefinition, UpdatedField.OldFieldDefinition, -1, False)
                                            If UpdatedField.OldFieldDefinition Is Nothing OrElse Not UpdatedField.OldFieldDefinition.Equals(UpdatedField.NewFieldDefinition) Then FieldNamesToUpdate = True
                                        Case Ixdaza.CommonApi.WbsFieldKind.BreakDown
                                            Dim ColPos As Integer = If(UpdatedField.OldFieldDefinition Is Nothing, -1, GetColumnForFieldInExpanded(UpdatedField.OldFieldDefinition.NumericID, UpdatedField.OldFieldDefinition, True))
                                            UpdateBreakdownFieldColumnInExpanded(UpdatedField.NewFieldDefinition, UpdatedField.OldFieldDefinition, ColPos, False, True)
                                            If UpdatedField.OldFieldDefinition Is Nothing OrElse Not UpdatedField.OldFieldDefinition.Equals(UpdatedField.NewFieldDefinition) Then
                                                FieldNamesToUpdate = True
                                                ColumnsHaveBeenAddedOrRemoved = True
                                            End If
                                    End Select
                                Next
                                If FieldNamesToUpdate Then
                                    FillColumnHeaders()
                                End If
                            End If
                            'field has been added
                            If FieldChange.AddedFields IsNot Nothing Then
                                ' Added fields are inserted in ascending ColumnPosition order.
                                ' Each InsertWbsColumn result above 0 counts as an added column.
                                For Each _Fld As QDAPI.WbsField In FieldChange.AddedFields.OrderBy(Function(fld As WbsField) fld.Formatting.ColumnPosition)
                                    If InsertWbsColumn(_Fld) > 0 Then
                                        ColumnsHaveBeenAddedOrRemoved = True
                                    End If
                                Next
                            End If
                            If ColumnsHaveBeenAddedOrRemoved Then SaveAllColumnsFormatting()
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' For every non-minute condensed row belonging to Branch, turns optional tasks whose index
    ''' starts with SignificantPart(Branch) back into normal tasks and moves them.
    ''' </summary>
    Friend Sub MoveOptionalTasksToNormalArea(ByVal Branch As String)
        'rows has to be moved to inside the entry of the first normal task behind the option
        'we take the most important part of the name, to state that the text should start with the name 
        'but is followed by more text. For this we have to know the exact length of the name, 
        'that is till the first alphanumeric other than the language-specific alphanumerics (for asian languages!)
        Dim RowInfo = GetRowsInfo()
        ' The mask has only IsAnOption set and UseTaskMask is on, so each WriteTaskInfo call below
        ' is handed the option field alone.
        Dim Options As New Estimate.TaskInfo
        Dim ToCheck As New Estimate.TaskMask
        ToCheck.IsAnOption = True
        Options.TaskMaskObject = ToCheck
        Options.UseTaskMask = True
        For CurrentRow As Integer = RowInfo.FirstRowInCondensed To RowInfo.LastRowInCondensed
            If GetTaskOfRow(CurrentRow) = Branch Then
                ' Rows whose IsAMinute cell equals 1 are minute lines and are skipped.
                If CondensedWorksheet.Cells(CurrentRow, Column.IsAMinute).Value <> 1 Then
                    Dim WhatToFind As String = SignificantPart(Branch)
ContinueWithNext:
                    ' Row info is read again on every restart because MoveOptionsInExpanded
                    ' reorders rows. The scan starts two rows below the option header row and
                    ' stops at the row of Branch itself.
                    Dim ExpRowInfo = GetRowsInfo()
                    'optional *rows* must all be located in the sub part of the option parent task
                    For ExpandedRow As Integer = ExpRowInfo.OptionHeaderRow + 2 To ExpRowInfo.LastRowInExpanded
                        ' Each task found whose index starts with WhatToFind is made normal,
                        ' rewritten and moved. Because row positions have then changed, the scan
                        ' restarts through ContinueWithNext.
                        If ExpandedWorksheet.Range(ExpandedRow, 0).Text = Branch Then
                            Exit For
                        ElseIf ExpandedWorksheet.Range(ExpandedRow, 0).Text.StartsWith(WhatToFind) Then
                            'turn it into normal
                            Options.IsAnOption = 0
                            clUndo.WriteTaskInfo(Options, ExpandedWorksheet.Range(ExpandedRow, 0).Text, True, False, False)
                            WriteRowToWorkbook(ExpandedWorksheet.Range(ExpandedRow, 0).Text, False, False, False)
                            MoveOptionsInExpanded(ExpandedWorksheet.Range(ExpandedRow, 0).Text, False)
                            GoTo ContinueWithNext
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the active task's option flag when IsOption is True and clears it otherwise. Clearing
    ''' is refused when the stored IsAnOption is 2. The root task, "001" padded with zeros to 24
    ''' characters, can never be changed.
    ''' </summary>
    Friend Sub SetResetOption(ByVal IsOption As Boolean)
        'not allowed when called in a branch being option
        Dim Options As New Estimate.TaskInfo
        Dim ToCheck As New Estimate.TaskMask
        ToCheck.IsAnOption = True
        Options.TaskMaskObject = ToCheck
        Options.UseTaskMask = True
        Dim ActualTaskIndex As String = Me.ActualTaskIndex
        ' Reads only the active task's option flag, through the masked TaskInfo.
        estimate.GetTaskInfo(ActualTaskIndex, Options)
        If Options.IsAnOption = 2 And Not IsOption Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotResetOption, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            AdaptRibbon()
            Exit Sub
        End If
        If ActualTaskIndex = ("001").PadRight(24, "0"c) Then
            'Estimate cannot be an option
            MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_CannotSetEstimateAsOption, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            AdaptRibbon()
            Exit Sub
        End If
        Dim RestartOnProgress As Boolean = False
        ' A task with a progress statement needs confirmation, and No is the default button. No
        ' exits through the delayed ribbon refresh. Yes sets RestartOnProgress, which makes the
        ' Finally block clear the undo stack whether or not the change succeeds.
        If estimate.TaskHasProgressStatement(Me.ActualTaskIndex) Then
            If MdlCommonQDV.MsgBox(My.Resources.Resources.ProgressAndOptions, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                RestartOnProgress = True
            Else
                frmEstimate.AdaptRibbonDelayed()
                Exit Sub
            End If
        End If
        ' The sheet is unprotected inside the Try and protected again in Finally, so it ends up
        ' protected after both success and failure.
        clUndo.BeginTransaction(My.Resources.Resources.SetResetOption, GetPositionInfo(), False)
        Try
            frmEstimate.UnprotectBOQ()
            ' When the task becomes an option, matching optional tasks are first turned normal by
            ' MoveOptionalTasksToNormalArea. The RebuildTree field then requests a tree view
            ' rebuild after the move, and is reset once that is done.
            If IsOption Then
                RebuildTree = True
                MoveOptionalTasksToNormalArea(ActualTaskIndex)
            End If
            'Set the option status of the task
            Options.IsAnOption = If(IsOption, 1, 0)
            ' 1 sets the flag and 0 clears it. The flag is written first; then the row is
            ' rewritten, values adapted and the row moved, all in the same transaction.
            clUndo.WriteTaskInfo(Options, ActualTaskIndex, True, False, False)
            'Update the expanded sheet to show the Option column
            WriteRowToWorkbook(ActualTaskIndex, False, False, False)
            'Update formulas if they are already present in this row
            AdaptValues("")
            'Move this task to become the first or last task of its branch
            MoveOptionsInExpanded(ActualTaskIndex, False)
            'Reset tree if it was created
            If RebuildTree Then
                frmEstimate.ReBuildTheTreeViewOnly(False, frmEstimate.TreeView1, False, New List(Of String))
                RebuildTree = False
            End If
            'If a progress statement is present then it must be updated
            AdaptProgressInExpanded()
            ' The commit comes only after the progress columns are adapted; an exception at any
            ' earlier step rolls back everything.
            clUndo.CommitTransaction(Nothing)
            frmEstimate.ComputeAllIfNeeded()
        Catch ex As Exception
            clUndo.RollBackTransaction()
            MyError(ex, True)
        Finally
            If RestartOnProgress Then
                clUndo.InitUndoStack()
            End If
            frmEstimate.ProtectBOQ()
        End Try
        ' The ribbon is refreshed on every path reaching this line, including after a rollback.
        AdaptRibbon()
    End Sub
End Class
End Namespace
