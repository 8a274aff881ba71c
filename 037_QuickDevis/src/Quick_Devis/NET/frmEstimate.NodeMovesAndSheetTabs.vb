' Moves tree branches and keeps the estimate's workbook tabs in step with the rest of the form.
' MoveNode checks where the branch may go, copies it to a buffer, pastes the copy at the target
' inside one undo transaction, and then deletes the original (same estimate only).
' GetBestPastingNode finds an anchor node by scanning BoQ rows upward. The tab-change handlers
' share the WorkbookViewEventBusy flag and all end in AdaptZoomSlider, which reads the zoom for
' the active view from WhereAmI. The remaining routines set article-manager shortcut rights, clear
' undo after overhead saves and turn progress events into status text.
Imports QDAPI
Imports QDAPI.Common
Imports QDAPI.Estimate
Imports SyveVik
Imports LorsaTroGroupManager
Imports MelneRia

Imports SpreadsheetGear
Imports System.Runtime.InteropServices
Imports System.Threading

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements IEstimateOptions, IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Move a branch
    ''' </summary>
    ''' <param name="MovedNode">Node of the treeview that is going to be moved</param>
    ''' <param name="TargetNode">Anchor of the treeview node that will be moved</param>
    ''' <param name="PastingMode">0=Ask, 1=Sibling, 2=Child</param>
    Friend Sub MoveNode(ByVal MovedNode As TreeNode, ByVal TargetNode As TreeNode, Optional ByVal PastingMode As Integer = 0, Optional ByVal DoNotAlterUndoRedoStack As Boolean = False,
                        Optional ByRef SourceEstimate As frmEstimate = Nothing)
        ' Nothing can be a sibling of the root, so a drop on the root always pastes as a child.
        ' This also keeps the sibling branch below from reading TargetNode.Parent on the root.
        If TargetNode Is TreeView1.Nodes.Item(0) Then PastingMode = 2

        'Check
        Dim Cursor As TreeNode
        ' Walks from the target up to the root. If the moved node is met on the way, the target is
        ' the moved node or lies inside it, so the move is refused.
        Cursor = TargetNode
        Do
            If Cursor Is MovedNode Then
                MsgBox(My.Resources.Estimate_Msg_UnableToMoveToChild, , My.Resources.General_Error)
                Exit Sub
            End If
            If Cursor.Parent Is Nothing Then
                Exit Do
            End If
            Cursor = Cursor.Parent
        Loop
        'GetTaskOfNode Entry Node 
        Dim MovedTaskList As String = Trim(MovedNode.Text)
        ' The node tag holds the 24-character task index at its start and the BoQ row at its end.
        ' The row gets +2 because the first two BoQ rows are hidden; for example, a tag ending in
        ' "00005" reads sheet row 7.
        Dim MovedTaskIndex As String = Strings.Left(MovedNode.Tag, 24)
        Dim TargetTaskIndex As String = Strings.Left(TargetNode.Tag, 24)
        'FetchtheContext
        Dim SrcBoQRow As Object = CInt(Strings.Right(MovedNode.Tag, 5)) + 2
        Dim TargetBoQRow As Object = CInt(Strings.Right(TargetNode.Tag, 5)) + 2
        ' A branch is foreign only when SourceEstimate is supplied and is a different form. In
        ' that case, the source is only copied and never deleted.
        Dim bnForeign As Boolean = False
        If Not IsNothing(SourceEstimate) Then
            If Not SourceEstimate Is Me Then bnForeign = True
        End If
        Dim SourceContext As Context
        SourceContext = clBoq.GetContext2(wbViewBoQ.ActiveWorkbook.Worksheets(0).Range(SrcBoQRow, 0))
        Dim TargetContext As Context
        TargetContext = clBoq.GetContext2(wbViewBoQ.ActiveWorkbook.Worksheets(0).Range(TargetBoQRow, 0))
        Dim bnForwardProgress As Boolean = False
        ' With a non-empty UserPath, an in-estimate move may only start from a row whose context
        ' is Tasks or Forward.
        If Not bnForeign AndAlso MatchingEstimate.UserPath <> "" Then
            If Not (SourceContext = Context.Tasks OrElse SourceContext = Context.Forward) Then
                MsgBox(My.Resources.NoRightsToMoveBranchOrMinute, , My.Resources.General_Warning)
                Exit Sub
            End If
        End If
        ' Moving a task that has a progress statement needs confirmation. The dialog defaults to
        ' No, so pressing Enter cancels.
        If Not bnForeign AndAlso MatchingEstimate.TaskHasProgressStatement(MovedTaskIndex) Then
            If MsgBox(My.Resources.ProgressAndMoving, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If
        ' Ask mode: No pastes as a child and Yes pastes as a sibling. Cancel, or closing the box,
        ' aborts before anything is copied.
        If PastingMode = 0 Then
            CustomMessageBox.CustomMsgBox({My.Resources.General_Yes, My.Resources.General_No, My.Resources.General_Cancel})

            Select Case MsgBox(My.Resources.Estimate_Msg_MoveTask1 & vbCrLf & vbCrLf & My.Resources.Estimate_Msg_MoveTask2, MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton3, My.Resources.General_Question, MsgBoxResult.Yes)
                Case DialogResult.No
                    bnForwardProgress = True
                Case DialogResult.Yes
                    bnForwardProgress = False
                Case Else
                    Exit Sub
            End Select
        Else
            ' Any mode other than 0 and 2 is treated as sibling pasting.
            If PastingMode = 2 Then bnForwardProgress = True Else bnForwardProgress = False
        End If
        ' With a non-empty UserPath, a child paste needs an allowed target context. A sibling
        ' paste is checked against the context of the target's parent row instead.
        If MatchingEstimate.UserPath <> "" Then
            If bnForwardProgress Then
                Select Case TargetContext
                    Case Context.Tasks, Context.TasksAdded, Context.Forward, Context.ForwardAdded, Context.ProgressStatementAdded
                    Case Else
                        MsgBox(My.Resources.NotAllowedToMoveOrPasteHere, , My.Resources.General_Warning)
                        Exit Sub
                End Select
            Else 'Move or copy as sibling
                Dim MyTargetBoQRowOfParent As Object = CInt(Strings.Right(TargetNode.Parent.Tag, 5)) + 2
                Dim TargetContextOfParent As Context
                TargetContextOfParent = clBoq.GetContext2(wbViewBoQ.ActiveWorkbook.Worksheets(0).Range(MyTargetBoQRowOfParent, 0))
                Select Case TargetContextOfParent
                    Case Context.ProgressStatement, Context.TasksForbiddenNumber
                        MsgBox(My.Resources.NotAllowedToMoveOrPasteToThisBranch, , My.Resources.General_Warning)
                        Exit Sub
                End Select
            End If
        End If

        'Copy to MatchingEstimate.ClipBoard the datasource of both article managers 
        Try
            ' Fills the clipboard buffer that PasteAbranch reads. A foreign branch is read from
            ' the source estimate and its database. On failure, nothing has changed yet, so the
            ' method just reports the error and returns.
            If Not bnForeign Then
                QDAPI.Estimate.CopyToBufferFromBoq(MovedTaskIndex, 0, False, MatchingEstimate, False)
            Else
                QDAPI.Estimate.CopyToBufferFromBoq(MovedTaskIndex, 0, False, SourceEstimate.MatchingEstimate, SourceEstimate.MatchingEstimate.DatabaseOfEstimate)
            End If
        Catch ex As Exception
            MyError(ex)
            Exit Sub
        End Try
        Dim bnReplaceEntireEstimate As Boolean = False
        ' Only a foreign branch dropped on the root offers to replace the whole estimate. Yes
        ' turns off child pasting for the call below, No keeps the chosen mode, and Cancel aborts.
        If bnForeign AndAlso TargetNode Is TreeView1.Nodes.Item(0) Then
            Dim ReplaceAnswer As DialogResult = CType(MsgBox(String.Format(My.Resources.ReplaceEntireEstimate, vbCrLf), MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, My.Resources.General_Question), DialogResult)
            If ReplaceAnswer = DialogResult.Cancel Then Exit Sub
            If ReplaceAnswer = DialogResult.Yes Then bnReplaceEntireEstimate = True
        End If
        Dim NewTaskIndex As String = ""
        Dim bnIsTheInsertedTaskWriten As Boolean = False
        Dim SerializedTaskIndex As String = MovedTaskIndex
        Dim bnRenumberedIndexFollowers As Boolean = False
        Try
            If Not bnForeign Then
                ClUndo.BeginTransaction(String.Format(My.Resources.Undo_MoveTask, MovedTaskList))
                ' Gives the moved task a fresh Guid inside the transaction, with the mask limiting
                ' the write to the Guid. The pasted copy can then take the original Guid once the
                ' original is deleted.
                Dim TaskInfoObject As New TaskInfo
                Dim TaskMaskObject As New TaskMask
                TaskInfoObject.UseTaskMask = True
                TaskInfoObject.TaskMaskObject = TaskMaskObject
                TaskMaskObject.ReturnNone()
                TaskMaskObject.Guid = True
                TaskInfoObject.Guid = System.Guid.NewGuid.ToString
                ClUndo.WriteTaskInfo(TaskInfoObject, MovedTaskIndex, False, False)
            Else
                ClUndo.BeginTransaction(String.Format(My.Resources.Undo_InsertForeignTask, MovedTaskList))
            End If
            TreeView1.BeginUpdate()
            ' Returns the index of the inserted task, or "" when no row was created.
            ' bnRenumberedIndexFollowers is set when later task indexes were shifted.
            NewTaskIndex = PasteAbranch(bnForwardProgress AndAlso Not bnReplaceEntireEstimate,
                                        TargetNode, False, False, 0, False, True, "", bnRenumberedIndexFollowers)
            SerializedTaskIndex = NewTaskIndex
            If NewTaskIndex <> "" Then
                ' This index only commits the transaction. Reindex runs after the Finally block,
                ' once the tree update has ended.
                If NewTaskIndex = "001000000000000000000000" Then
                    ClUndo.CommitTransaction()
                Else
                    bnIsTheInsertedTaskWriten = False
                    ' Confirms the pasted row really exists in the tree before the original is
                    ' removed.
                    GetNodeWithItsTaskIndex(TreeView1.Nodes.Item(0), NewTaskIndex, bnIsTheInsertedTaskWriten)
                    If bnIsTheInsertedTaskWriten Then
                        If Not bnForeign Then
                            bnIsTheInsertedTaskWriten = False
                            ' The original is found again by its old index. It is deleted only
                            ' after the copy exists, and links pointing to the old index are then
                            ' moved to the new one.
                            Dim MovedNewNode As TreeNode = GetNodeWithItsTaskIndex(TreeView1.Nodes.Item(0), MovedTaskIndex, bnIsTheInsertedTaskWriten)
                            If bnIsTheInsertedTaskWriten Then
                                'NewTaskIndex should be inserted first to maintain guids consistency
                                DeleteTheTaskOrBranch(MovedNewNode, False, "DELETE")
                                ClUndo.ChangeLinks(MovedTaskIndex, NewTaskIndex)
                            Else
                                ' If the original cannot be found, the copy is deleted again so
                                ' the workbook view does not hold two identical rows. The redo
                                ' position then falls back to the old index.
                                MsgBox(My.Resources.Estimate_Msg_UnableToMove, MsgBoxStyle.Exclamation, My.Resources.General_Error)
                                'Delete inserted row because wbview does not allow 2 identical rows
                                bnIsTheInsertedTaskWriten = False
                                MovedNewNode = GetNodeWithItsTaskIndex(TreeView1.Nodes.Item(0), NewTaskIndex, bnIsTheInsertedTaskWriten)
                                If bnIsTheInsertedTaskWriten Then DeleteTheTaskOrBranch(MovedNewNode, True, "DELETE")
                                SerializedTaskIndex = MovedTaskIndex
                            End If
                            clBoq.AdaptProgressInExpanded()
                        End If
                    Else
                        MsgBox(My.Resources.Estimate_Msg_UnableToMove & vbCrLf & vbCrLf & My.Resources.Estimate_Msg_PleaseReindex, MsgBoxStyle.Exclamation, My.Resources.General_Error)
                    End If
                    ' Undo returns to the original index (or to the target for a foreign insert),
                    ' and redo goes to the index finally kept.
                    Dim PositionInfo1 As PositionInfoTree = GetPositionInfo()
                    If Not bnForeign Then
                        PositionInfo1.TaskIndexUndo = MovedTaskIndex
                    Else
                        PositionInfo1.TaskIndexUndo = TargetTaskIndex
                    End If
                    PositionInfo1.TaskIndexRedo = SerializedTaskIndex
                    ClUndo.CommitTransaction(PositionInfo1)
                    bnIsTheInsertedTaskWriten = False
                    ' Selects the resulting node and syncs the views to its tag. The node is
                    ' searched for again because the deletions may have rebuilt the tree.
                    Cursor = GetNodeWithItsTaskIndex(TreeView1.Nodes.Item(0), SerializedTaskIndex, bnIsTheInsertedTaskWriten)
                    If bnIsTheInsertedTaskWriten Then
                        TreeView1.SelectedNode = Cursor
                        ConformToSelectedtag(Cursor)
                    End If
                End If
            Else 'No row has been created
                ' An empty index means no row was created, so the Guid change is rolled back as
                ' well.
                ClUndo.RollBackTransaction()
            End If
        Catch ex As Exception
            ClUndo.RollBackTransaction()
            MyError(ex)
        Finally
            ' If indexes of following tasks were renumbered, the undo stack is cleared, so stored
            ' entries never refer to the shifted indexes. EndUpdate always runs so the tree
            ' repaints even after an error.
            If bnRenumberedIndexFollowers Then ClUndo.InitUndoStack()
            TreeView1.EndUpdate()
        End Try
        If NewTaskIndex = "001000000000000000000000" Then
            Reindex(True)
        End If
        ' Callers that pass DoNotAlterUndoRedoStack skip the recomputation here.
        If Not DoNotAlterUndoRedoStack Then ComputeAllIfNeeded()
    End Sub

    ''' <summary>
    ''' Choose the best node for pasting among TargetNode (SelectedNode for legacy pasting) and its ancestor
    ''' </summary>
    Friend Function GetBestPastingNode(ByVal FromNode As TreeNode) As TreeNode
        ' Returns Nothing for no input. It also returns Nothing when the scan finds no node for
        ' the chosen task.
        If IsNothing(FromNode) Then Return Nothing
        Dim Ta As String = Strings.Left(FromNode.Tag, 24)
        Dim BoQRow As Object = CInt(Strings.Right(FromNode.Tag, 5)) + 2 '+2: first 2 rows of boq are filled and hidden
        Dim Temp As String = SignificantPart(Ta)
        Dim CurrentTemp As String = ""
        Dim CurrentTask As String = ""
        ' Drops the last three characters to get the parent prefix of the start node's task. For
        ' example, "001002003" gives "001002".
        Temp = Strings.Left(Temp, Len(Temp) - 3)
        Dim C As Integer = 0
        C = BoQRow - 1
        ' Scans upward from the row just above the node and stops before the two hidden rows. With
        ' the example above, a row giving "001002002005" is skipped, a previous sibling
        ' "001002001" matches, and a shorter prefix, such as the parent row, ends the scan.
        Do Until C < 2
            Dim Ta2 As String = clBoq.GetTaskOfRow(C)
            CurrentTemp = SignificantPart(Ta2)
            CurrentTemp = Strings.Left(CurrentTemp, Len(CurrentTemp) - 3)
            If Len(CurrentTemp) < Len(Temp) Then
                CurrentTask = Ta2
                Exit Do
            ElseIf CurrentTemp = Temp Then
                CurrentTask = Ta2
                Exit Do
            End If
            C -= 1
        Loop
        Dim bnNodeFound As Boolean = False
        ' If the scan never matched, CurrentTask stays "" and is looked up as it is.
        Dim Mynode = GetNodeWithItsTaskIndex(TreeView1.Nodes.Item(0), CurrentTask, bnNodeFound)
        If bnNodeFound Then
            Return Mynode
        Else
            Return Nothing
        End If
    End Function

    Private Sub TreeView1_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles TreeView1.ItemDrag
        'Initiate the DragDrop
        Try
            ' Only the Move effect is offered, so the drop side is asked to move the branch, not
            ' copy it.
            DoDragDrop(e.Item, DragDropEffects.Move)
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Re-entrancy guard shared by the overhead and WBS tab handlers. A tab change raised during
    ''' handling is ignored instead of being processed again.
    ''' </summary>
    Private WorkbookViewEventBusy As Boolean
    Private Sub wbViewOverhead_ActiveTabChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.ActiveTabChangedEventArgs) Handles wbViewOverhead.ActiveTabChanged
        If clOverhead Is Nothing OrElse WorkbookViewEventBusy Then Exit Sub
        WorkbookViewEventBusy = True
        clOverhead.ActiveTabChanged()
        ' The print object name is built from a resource prefix, the sheet name and a closing
        ' quote.
        If Not MainForm Is Nothing Then
            MainForm.SelectCurrentPrintObject(My.Resources.Overheadsheet & wbViewOverhead.ActiveWorksheet.Name & "'")
        End If
        ' Zoom errors are swallowed so a tab change never fails on them. Finally always releases
        ' the guard.
        Try
            AdaptZoomSlider()
        Catch
        Finally
            WorkbookViewEventBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the selected print object in step with the active report tab. Zoom errors are ignored,
    ''' as in the other handlers.
    ''' </summary>
    Private Sub wbViewReports_ActiveTabChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.ActiveTabChangedEventArgs)
        If clReports Is Nothing Then Exit Sub
        clReports.SelectCurrentPrintObject()
        Try
            AdaptZoomSlider()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Passes mouse-downs on the reports view to clReports for its outline handling. Nothing
    ''' happens before clReports exists.
    ''' </summary>
    Private Sub wbViewReports_MouseDown(sender As Object, e As MouseEventArgs)
        If clReports Is Nothing Then Exit Sub
        clReports.HandleMouseDownForOutlines(sender, e)
    End Sub

    Private Sub wbViewWBS_ActiveTabChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.ActiveTabChangedEventArgs) Handles wbViewWBS.ActiveTabChanged
        If WorkbookViewEventBusy Then Exit Sub
        WorkbookViewEventBusy = True
        Try
            AdaptZoomSlider()
        Catch
        Finally
            WorkbookViewEventBusy = False
        End Try
    End Sub

    Private Sub AdaptZoomSlider()
        Dim DesiredZoom As Integer = 100
        Dim bnZoomAvailable As Boolean = True
        ' When clBottom exists, the slider is shown at 100 and disabled, whatever view is active.
        If Not clBottom Is Nothing Then
            bnZoomAvailable = False
            GoTo SetZoomSlider
        End If
        ' Most views keep their own zoom field. Views R, C1 and O read it from the active
        ' worksheet window, and the slider is left unchanged when that window is missing. Unknown
        ' view codes leave the slider as it is.
        Select Case WhereAmI()
            Case "A"
                DesiredZoom = BoQZoomA
            Case "B"
                DesiredZoom = BoQZoomB
            Case "R"
                If wbViewReports.ActiveWorksheetWindowInfo Is Nothing Then GoTo noSetzoomSlider
                DesiredZoom = wbViewReports.ActiveWorksheetWindowInfo.Zoom
            Case "C1"
                If wbViewWBS.ActiveWorksheetWindowInfo Is Nothing Then GoTo noSetzoomSlider
                DesiredZoom = wbViewWBS.ActiveWorksheetWindowInfo.Zoom
            Case "C2"
                DesiredZoom = WBSMinutesZoom
            Case "M"
                DesiredZoom = MinutesZoom
            Case "N"
                DesiredZoom = NomenclaturesZoom
            ' These views have no zoom, so the slider is disabled and reset to 100.
            Case "P1", "PRC", "PR", "PSK"
                bnZoomAvailable = False
                DesiredZoom = 100
            Case "P2"
                DesiredZoom = GanttZoom
            Case "O"
                If wbViewOverhead.ActiveWorksheetWindowInfo Is Nothing Then GoTo noSetzoomSlider
                DesiredZoom = wbViewOverhead.ActiveWorksheetWindowInfo.Zoom
            Case Else
                Exit Sub
        End Select
SetZoomSlider:
        SetSliderValue(DesiredZoom, bnZoomAvailable)
noSetzoomSlider:
    End Sub

    Private Sub AdaptArticleManagers()
        'Add to estimate 
        Dim bnLootAllowed As Boolean = False
        Dim bnChangeColorsAllowed As Boolean = False
        ' Both flags start False, so views other than those listed disable all the shortcuts.
        Select Case WhereAmI2()
            Case "M", "C1M"
                ' F7 is only allowed in the minutes views when the active task is editable and the
                ' M tab profile allows rows.
                bnLootAllowed = clMinutes.IsActiveTaskEditable() AndAlso clUserProfile.GetTabProfile("M").RowsAllowed
            Case "N", "C1N"
                bnChangeColorsAllowed = Elegant.Ui.ApplicationCommands.ColorMarker.Enabled AndAlso wbViewNomen.RangeSelection.RowCount = 1
        End Select
        clArticleManagement.AllowF7 = bnLootAllowed
        ' F8 follows F7 in the minutes views. In the nomenclature views it depends on the color
        ' marker command being enabled and exactly one selected row.
        clArticleManagement.AllowF8 = If(bnLootAllowed, True, bnChangeColorsAllowed)
        clSetManagement.AllowF7F8 = bnLootAllowed
        ' All three managers are pointed at this form's estimate, so they act on the estimate
        ' currently in use.
        clArticleManagement.ActiveEstimate = MatchingEstimate
        clSetManagement.ActiveEstimate = MatchingEstimate
        EstimateHandler.ActiveEstimate = MatchingEstimate
    End Sub

#Region "Overhead"
    Private Sub OverheadSaved()
        If ClUndo Is Nothing Then Exit Sub
        ' Clears the undo history after an overhead save. Nothing happens before ClUndo exists.
        ClUndo.InitUndoStack()
    End Sub

    ''' <summary>
    '''     pisteur de progression
    ''' </summary>
    ''' <param name="Text">passed in case of overhead duplication</param>

    Private Sub ProgressEstimate(ByVal ProgressId As ProgressEvents, ByVal Text As String)
        ' Maps each progress event to status text. Text is only used for the event that loads the
        ' following workbook.
        Dim info As String = "Progress text"
        Select Case ProgressId
            Case ProgressEvents.rwsComputeMinutesRows : info = "" 'avoid title in status bar
            Case ProgressEvents.rwsComputeMinutes : info = My.Resources.ProgressComputeMinutesRows
            Case ProgressEvents.bothComputeWBS : info = My.Resources.ProgressComputeWBS
            Case ProgressEvents.bothComputeBoq : info = My.Resources.ProgressComputeCustomerBoQ
            Case ProgressEvents.rwsComputeCompensationTemplate : info = My.Resources.ProgressComputeCompensation
            Case ProgressEvents.estimateLoadFollowingWorkbook : info = My.Resources.ProgressLoadOverheadSheet & " " & Text
            Case ProgressEvents.estimateReadCoeffFollowingWorkbook : info = My.Resources.ProgressReadCoefficients
            Case ProgressEvents.estimateComputeMinuteTotals : info = My.Resources.ProgressCalculateTotalsOfMinute
            Case ProgressEvents.estimateComputeMinuteRows : info = My.Resources.ProgressCalculateMinutesRows
            Case ProgressEvents.estimateComputeMinuteFromEstimate : info = My.Resources.ProgressCalculateReadFromEstimate
            Case ProgressEvents.estimateComputeEmbeddedWorkBooks : info = My.Resources.ProgressCalculateEmbeddedWorkbooks
            Case ProgressEvents.CloseProgress : clGuiWrapper.MainWaitingBar.StopAllProcesses() : Exit Sub
            ' Other events below rwsComputeMinutes keep the default text. Any event not listed
            ' returns without updating anything.
            Case Is < ProgressEvents.rwsComputeMinutes
            Case Else : Exit Sub
        End Select

        ' The status bar is only updated while a waiting-bar operation is running.
        If clGuiWrapper.MainWaitingBar.OperationName = "" Then Exit Sub
        clGuiWrapper.MainWaitingBar.UpdateProgress(info)
    End Sub

#End Region


End Class
End Namespace
