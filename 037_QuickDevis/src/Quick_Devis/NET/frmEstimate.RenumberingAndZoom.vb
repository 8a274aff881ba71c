' Handles renumbering of bill-of-quantities tasks, zoom per workbook view, removal of
' zero-quantity tasks, and the edit context menu of the estimate form. Renumbering and branch
' copying read the task index from the first 24 characters of the selected tree node's Tag. Each
' renumbering runs inside a clUndo transaction that is committed or rolled back, and the tree is
' then rebuilt so the same task index is selected again. Zoom changes are stored in form fields
' and saved to the estimate only when the value changes. The view code from WhereAmI ("A", "B",
' "O", and so on) decides which worksheet or helper object each command acts on.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Qdv.Analytics
Imports Qdv.Common
Imports Qdv.DeveloperVision
Imports Ixdaza.EditorConnector
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Windows.Forms
Imports QDAPI
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports LorsaTro.Data.BoqAndWbsSupervision
Imports LorsaTro.WorkbookView
Imports MelneRia
Imports Ribbon
Imports CommonLibResources = My.Resources.Resources

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements IEstimateOptions
    Implements IMacrosFrmEstimate
    Implements QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Opens the auto-numbering dialog preset with the current rule and the selected task, then
    ''' applies whatever the user picks. A changed rule renumbers the whole estimate at once only
    ''' while automatic numbering stays checked.
    ''' </summary>
    Public Sub RenumberTools()
        Dim frm As New frmAutoNumbering(Me)
        frm.chkAutoNumbering.Checked = MatchingEstimate.AutoNumbering
        Dim TaskIndex As String = ""
        NumberingArray2String(MatchingEstimate.NumberingArray)
        frm.DataLoaded = True

        If MatchingEstimate.AutoNumbering Then
            frm.WasInAutoMode = True
        End If

        ' The root node counts as no selection, so the dialog gets empty task values, as it does
        ' when nothing is selected.
        If TreeView1.SelectedNode Is Nothing OrElse TreeView1.SelectedNode Is TreeView1.Nodes(0) Then
            frm.TaskIndexPassed = ""
            frm.TaskLabelParentPassed = ""
            frm.TaskLabelPassed = ""
        Else
            TaskIndex = Strings.Left(TreeView1.SelectedNode.Tag, 24)
            frm.TaskIndexPassed = TaskIndex
            ' A node's label is the text before "-[", trimmed. The parent's text is cut the same
            ' way only when it also contains "-[". When the selected node has no marker, the
            ' parent text is used whole.
            If TreeView1.SelectedNode.Text.IndexOf("-[") > -1 Then
                frm.TaskLabelPassed = Trim(TreeView1.SelectedNode.Text.Substring(0, TreeView1.SelectedNode.Text.IndexOf("-[")))
                frm.TaskLabelParentPassed = Trim(If(TreeView1.SelectedNode.Parent.Text.IndexOf("-[") > -1, TreeView1.SelectedNode.Parent.Text.Substring(0, TreeView1.SelectedNode.Parent.Text.IndexOf("-[")), TreeView1.SelectedNode.Parent.Text))
            Else
                frm.TaskLabelParentPassed = Trim(TreeView1.SelectedNode.Parent.Text)
                frm.TaskLabelPassed = Trim(TreeView1.SelectedNode.Text)
            End If
        End If

        frm.ShowDialog(Nothing)

        ' The dialog is modal, so PickChanges and MyNumberingArray are read only after the user
        ' has closed it.
        If frm.PickChanges Then
            Try
                ' Indices 0 to 6 give seven numbering levels. Each one is stored as seven
                ' caret-separated fields in the order start, variable, end, level, type,
                ' upper-case and step. Type and upper-case are converted through CDbl before being
                ' written as text.
                For i As Int32 = 0 To 6
                    With frm.MyNumberingArray.NumberingArray(i)
                        MatchingEstimate.NumberingNewRule(i) = .NB_start & "^" & .NB_Variable & "^" & .NB_End & "^" & .NB_Level & "^" &
                                                               CDbl(.NB_Type).ToString & "^" & CDbl(.NB_Ucase).ToString & "^" & .NB_Pas.ToString
                    End With
                Next
            Catch Ex As Exception
                MyError(Ex, True)
            End Try

            ' Runs even if building the rule strings failed and raised an error, so the numbering
            ' array is always replaced once changes are picked.
            MatchingEstimate.NumberingArray = frm.MyNumberingArray

            If frm.chkAutoNumbering.Checked Then
                MatchingEstimate.AutoNumbering = True
                ' Done is set to True only on failure. It stops the commit and the repaint after a
                ' rollback.
                Dim Done As Boolean = False
                clUndo.BeginTransaction(CommonLibResources.ContextMenu_RenumberAllTasks, Nothing, False)
                Try
                    ' Empty description and task index with a level of 0 tell RenumberBoq to
                    ' renumber the whole estimate, as in RenumberBOQ.
                    clUndo.RenumberBoq(MatchingEstimate.NumberingArray, "", "", 0)
                Catch ex As Exception
                    Done = True
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                End Try
                If Done = False Then
                    clUndo.CommitTransaction(Nothing)
                    ' Reselects the task that was selected before the dialog. An empty index means
                    ' no task was selected, or the root was.
                    RepaintTreeViewAndSelectTask(TaskIndex, True, Nothing)
                End If
            Else
                MatchingEstimate.AutoNumbering = False
            End If
        End If
        ' ShowDialog does not dispose the form, so it is disposed here on every path, including
        ' when nothing was picked.
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Refuses to run without a selection, so RenumberBOQ always receives a node and takes the
    ''' branch path unless the node's level resolves below 2.
    ''' </summary>
    Public Sub RenumberCurrentBranch()
        If TreeView1.SelectedNode Is Nothing Then
            MsgBox(CommonLibResources.Estimate_Msg_SelectATaskFirst, MsgBoxStyle.Exclamation, CommonLibResources.General_Warning)
            Exit Sub
        End If
        RenumberBOQ(TreeView1.SelectedNode)
    End Sub

    Public Sub RenumberEntireEstimate()
        RenumberBOQ()
    End Sub

    ''' <summary>
    ''' Renumbers either the whole estimate or the branch under Node, after a Yes/No confirmation
    ''' whose default button is No. The mode comes from the last five characters of the node's Tag
    ''' plus one. For example, a Tag ending in "00003" gives 4 and a branch renumber, while Nothing
    ''' gives 0 and a full renumber.
    ''' </summary>
    Friend Sub RenumberBOQ(Optional ByVal Node As TreeNode = Nothing)
        Dim N_TaskIndex As Integer = 0
        If Node IsNot Nothing Then
            N_TaskIndex = CInt(Strings.Right(Node.Tag, 5)) + 1
        End If
        Dim TaskIndex As String = ""
        Dim Answer As Integer = 0
        Dim Description As String = ""
        ' The task index and description always come from the tree's selected node, not from Node.
        ' The description is cut before "-[" so the label shown in the prompt has no suffix.
        If Not TreeView1.SelectedNode Is Nothing Then
            TaskIndex = Strings.Left(TreeView1.SelectedNode.Tag, 24)
            Description = Trim(TreeView1.SelectedNode.Text)
            If Description.IndexOf("-[") > -1 Then
                Description = Description.Substring(0, Description.IndexOf("-["))
            End If
        End If
        If N_TaskIndex < 2 Then 'Estimate Level, N_TaskIndex is zero in that case as for a task, it should be 1 or more.
            Description = ""
            Answer = MsgBox(CommonLibResources.Estimate_Msg_RenumberAll & vbNewLine & vbNewLine & CommonLibResources.General_Msg_AreYouSure, MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, CommonLibResources.General_Confirmation, MsgBoxResult.Yes)
        Else
            ' Renumbering a single branch is refused while automatic numbering is on. Renumbering
            ' the whole estimate stays allowed.
            If MatchingEstimate.AutoNumbering Then
                MsgBox(CommonLibResources.Estimate_Msg_AutoRenumberingIsSet, MsgBoxStyle.Exclamation, CommonLibResources.General_Warning)
                Exit Sub
            End If
            If TreeView1.SelectedNode Is Nothing Then
                MsgBox(CommonLibResources.Estimate_Msg_SelectATaskFirst, MsgBoxStyle.Exclamation, CommonLibResources.General_Warning)
                Exit Sub
            End If

            Description = Trim(TreeView1.SelectedNode.Text)
            If Description.IndexOf("-[") > -1 Then
                Description = Description.Substring(0, Description.IndexOf("-["))
            End If

            Answer = MsgBox(String.Format(CommonLibResources.Estimate_Msg_RenumberBranch, Description) & vbNewLine & vbNewLine & CommonLibResources.General_Msg_AreYouSure, MsgBoxStyle.Information + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, CommonLibResources.General_Confirmation, MsgBoxResult.Yes)
        End If
        If Answer = MsgBoxResult.Yes Then
            ' Renumbering commands are disabled during the transaction and re-enabled on both the
            ' success and the failure path.
            EnableRenumber(False, False)
            Try
                If N_TaskIndex < 2 Then
                    clUndo.BeginTransaction(CommonLibResources.ContextMenu_RenumberAllTasks, Nothing, False)
                    clUndo.RenumberBoq(MatchingEstimate.NumberingArray, Description, "", 0)
                Else
                    clUndo.BeginTransaction(String.Format(CommonLibResources.Undo_RenumberTask, Description), Nothing, False)
                    clUndo.RenumberBoq(MatchingEstimate.NumberingArray, Description, TaskIndex, N_TaskIndex)
                End If
                clUndo.CommitTransaction(Nothing)
                ' Passing an empty index makes the repaint reselect whatever node is selected at
                ' that moment.
                RepaintTreeViewAndSelectTask("", True, Nothing)
                EnableRenumber(True, False)
            Catch ex As Exception
                clUndo.RollBackTransaction()
                EnableRenumber(True, False)
                MyError(ex, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Builds an undo position record. The undo and redo task indexes are both the current
    ''' selection, and both callbacks restore the tree selection to them.
    ''' </summary>
    Private Function GetPositionInfo() As PositionInfoTree
        Dim Output As New PositionInfoTree
        If TreeView1.SelectedNode IsNot Nothing Then Output.TaskIndexUndo = GetSelectedTask()
        Output.TaskIndexRedo = Output.TaskIndexUndo
        Output.UndoFunction = AddressOf SetPositionUndo
        Output.RedoFunction = AddressOf SetPositionRedo
        Return Output
    End Function

    ''' <summary>
    ''' Searches from the root for the stored task index. When the task no longer exists (Done stays
    ''' False), the selection is left unchanged.
    ''' </summary>
    Friend Sub SetPositionUndo(Pos_Info As clUndoBase2.PositionInfo)
        Dim Pos_Info2 As PositionInfoTree = CType(Pos_Info, PositionInfoTree)
        Dim Done As Boolean = False
        Dim Node As TreeNode = GetNodeWithItsTaskIndex(TreeView1.Nodes(0), Pos_Info2.TaskIndexUndo, Done)
        If Done Then
            TreeView1.SelectedNode = Node
            ConformToSelectedtag(Node, False)
        End If
    End Sub

    ''' <summary>
    ''' Same as SetPositionUndo but uses the redo index. GetPositionInfo sets both indexes to the
    ''' same task.
    ''' </summary>
    Friend Sub SetPositionRedo(Pos_Info As clUndoBase2.PositionInfo)
        Dim Pos_Info2 As PositionInfoTree = CType(Pos_Info, PositionInfoTree)
        Dim Done As Boolean = False
        Dim Node As TreeNode = GetNodeWithItsTaskIndex(TreeView1.Nodes(0), Pos_Info2.TaskIndexRedo, Done)
        If Done Then
            TreeView1.SelectedNode = Node
            ConformToSelectedtag(Node, False)
        End If
    End Sub

    Public Sub CopyBranch()
        If TreeView1.SelectedNode IsNot Nothing Then
            Dim TaskIndex As String = Strings.Left(TreeView1.SelectedNode.Tag, 24)
            ' The tree is disabled while the branch is copied into the buffer. AdaptTreeView runs
            ' in Finally, whether the copy succeeds or fails.
            TreeView1.Enabled = False
            Try
                QDAPI.Estimate.CopyToBufferFromBoq(TaskIndex, 0, False, MatchingEstimate, MatchingEstimate.DatabaseOfEstimate)
                ' Cleared only after a successful copy, so a failed copy leaves the previous paste
                ' mode in place.
                MoveTaskOnPaste = False
            Catch Ex As Exception
                MyError(Ex, True)
            Finally
                AdaptTreeView()
            End Try
        Else
            MsgBox(CommonLibResources.Estimate_Msg_SelectATaskFirst, vbExclamation + vbOKOnly, CommonLibResources.General_Warning)
        End If
    End Sub

    ''' <summary>
    ''' Deletes every task or branch whose quantity is zero, working in the BoQ views only. The BoQ
    ''' sheet is scanned from row 2 onward. Column 220 holds the 24-character task index, column 221
    ''' the minute flag, and column 3 the quantity.
    ''' </summary>
    Public Sub DeleteWhereQuantityIsNull()
        Dim Where As String = WhereAmI(False, False)

        If Where = "A" OrElse Where = "B" Then
            Dim dctTasksToBeRemoved As Dictionary(Of String, tasksOrBranchesToRemove) = New Dictionary(Of String, tasksOrBranchesToRemove)
            Dim forbiddenBranchPrefix As String = ""
            Dim wsBoQ As IWorksheet = MatchingEstimate.GetWBSWorkbook.Worksheets(0)
            For index As Int32 = 2 To wsBoQ.UsedRange.RowCount - 1
                Dim s As String = wsBoQ.Cells(index, 220).Text.Trim
                If s.Length = 24 Then
                    Dim isAMinute As Integer = CInt(wsBoQ.Cells(index, 221).Value)
                    Dim vQty As Double = 0
                    ' Any quantity that is not a number, including an empty cell, counts as zero.
                    If wsBoQ.Cells(index, 3).ValueType = SpreadsheetGear.ValueType.Number Then
                        vQty = CDbl(wsBoQ.Cells(index, 3).Value)
                    End If
                    If vQty = 0 Then
                        Dim OK As Boolean = True
                        ' Only the most recently collected branch prefix is checked. Rows under a
                        ' removed branch are therefore skipped only while they come right after
                        ' it. Those rows are not listed, because deleting the branch already
                        ' covers them.
                        If forbiddenBranchPrefix <> "" AndAlso s.StartsWith(forbiddenBranchPrefix) Then
                            OK = False
                        End If
                        If OK Then
                            forbiddenBranchPrefix = QDAPI.CommonFunctions.GetSignificantPart(s)
                            Dim tobeDeleted As tasksOrBranchesToRemove = New tasksOrBranchesToRemove
                            tobeDeleted.item = wsBoQ.Cells(index, 0).Text.Trim
                            tobeDeleted.description = wsBoQ.Cells(index, 1).Text.Trim
                            tobeDeleted.isAMinute = isAMinute
                            ' Add throws if the same task index appears twice in column 220.
                            dctTasksToBeRemoved.Add(s, tobeDeleted)
                        End If
                    End If
                End If
            Next
            ' Second pass: collects the rows that would remain, mapped to their row number. Rows
            ' that are removed, and rows after them sharing the removed prefix, are left out.
            Dim dctSurvivors As Dictionary(Of String, Int32) = New Dictionary(Of String, Int32)
            forbiddenBranchPrefix = ""
            For index As Int32 = 2 To wsBoQ.UsedRange.RowCount - 1
                Dim s As String = wsBoQ.Cells(index, 220).Text.Trim
                If s.Length = 24 Then
                    If dctTasksToBeRemoved.ContainsKey(s) Then
                        forbiddenBranchPrefix = QDAPI.CommonFunctions.GetSignificantPart(s)
                        Continue For
                    End If
                    Dim OK As Boolean = True
                    If forbiddenBranchPrefix <> "" AndAlso s.StartsWith(forbiddenBranchPrefix) Then
                        OK = False
                    End If
                    If OK Then
                        dctSurvivors.Add(s, index)
                    End If
                End If
            Next
            For Each kvp As KeyValuePair(Of String, Int32) In dctSurvivors
                ' Each surviving row with a minute flag of 0 counts the survivors that start with
                ' its significant part, itself included. A count of 1 means nothing would remain
                ' under it. The user is warned about that first row and nothing is deleted.
                If CInt(wsBoQ.Cells(kvp.Value, 221).Value) = 0 Then
                    Dim trimmedPrefix As String = QDAPI.CommonFunctions.GetSignificantPart(kvp.Key)
                    Dim count As Int32 = 0
                    For Each sraw As String In dctSurvivors.Keys
                        If sraw.StartsWith(trimmedPrefix) Then
                            count += 1
                        End If
                    Next
                    If count <= 1 Then
                        Dim branchItem As String = wsBoQ.Cells(kvp.Value, 0).Text.Trim
                        Dim branchDesc As String = wsBoQ.Cells(kvp.Value, 1).Text.Trim
                        MsgBox(String.Format(CommonLibResources.BranchWouldBecomeOrphan, branchItem & " / " & branchDesc, vbNewLine),
                               MsgBoxStyle.Exclamation, CommonLibResources.WouldLeadToOrphanBranches)
                        Exit Sub
                    End If
                End If
            Next
            ' The all-zeros-after-"001" index is the main branch. If it is selected for removal,
            ' the whole operation is refused.
            If dctTasksToBeRemoved.ContainsKey("001000000000000000000000") Then
                MsgBox(CommonLibResources.MainBranchCannotBeRemoved, MsgBoxStyle.Exclamation, CommonLibResources.CannotRemoveMainBranch)
                Exit Sub
            End If
            If dctTasksToBeRemoved.Count = 0 Then
                MsgBox(CommonLibResources.NoBranchOfTaskToRemove, MsgBoxStyle.Exclamation, CommonLibResources.NothingToRemove)
                Exit Sub
            End If
            ' Deletion uses no undo transaction. When the estimate has unsaved changes, the user
            ' must confirm going on, with No as the default.
            If MatchingEstimate.MustBeSaved Then
                If MsgBox(String.Format(CommonLibResources.CannotRollbackOperation, vbNewLine),
                          MsgBoxStyle.Exclamation + vbYesNo + vbDefaultButton2, CommonLibResources.ContinueAnyway) <> vbYes Then
                    Exit Sub
                End If
            End If
            If MsgBox(String.Format(CommonLibResources.ConfirmRemoveTasksAndBranches, vbNewLine),
                      MsgBoxStyle.Question + vbYesNo + vbDefaultButton2, CommonLibResources.RemoveTasksAndBranchesFromWBS) = vbYes Then
                ' Tasks are deleted one by one without reindexing. ReindexEstimate then runs once
                ' after the last deletion.
                For Each TaskIndexToRemove As String In dctTasksToBeRemoved.Keys
                    MatchingEstimate.DeleteTask(TaskIndexToRemove, False, False, False)
                Next
                ReindexEstimate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies a zoom to the view given by Where, or to the current view when Where is empty. An
    ''' active editor connector takes the zoom instead, and then no view and no overview are
    ''' touched.
    ''' </summary>
    Public Sub SetZoomFactor(RealFactor As Integer, Optional Where As String = "")
        Try
            If CurrentConnector IsNot Nothing Then
                CurrentConnector.SetZoomFactor(RealFactor)
                Exit Sub
            End If
            If Where = "" Then Where = WhereAmI(False, False)
            Select Case Where
                Case "A"
                    wbViewBoQ.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    wbViewBoQ.ZoomThumbNails()
                    ' The zoom is saved to the estimate only when it differs from the stored
                    ' field, so repeating the same zoom writes nothing.
                    If BoQZoomA <> RealFactor Then
                        BoQZoomA = RealFactor
                        MatchingEstimate.SetInformation("BoqZoomA", RealFactor, "", True, False)
                    End If
                Case "B"
                    wbViewBoQ.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    If Not frmAllVersionsWBS Is Nothing Then frmAllVersionsWBS.wbView.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    If BoQZoomB <> RealFactor Then
                        BoQZoomB = RealFactor
                        MatchingEstimate.SetInformation("BoQZoomB", RealFactor, "", True, False)
                    End If
                Case "R"
                    clReports.Zoom(RealFactor)
                ' C1 and C2 share WBSMinutesZoom, so zooming one of them also changes the value
                ' saved for the other.
                Case "C1"
                    wbViewWBS.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    If WBSMinutesZoom <> RealFactor Then
                        WBSMinutesZoom = RealFactor
                        MatchingEstimate.SetInformation("WBSMinutesZoom", RealFactor, "", True, False)
                    End If
                Case "C2"
                    wbViewWBSMinutes.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    wbViewWBSMinutesBottom.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    If WBSMinutesZoom <> RealFactor Then
                        WBSMinutesZoom = RealFactor
                        MatchingEstimate.SetInformation("WBSMinutesZoom", RealFactor, "", True, False)
                    End If
                Case "M"
                    wbViewMinutes.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    wbViewMinutesBottom.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    If Not frmAllVersions Is Nothing Then frmAllVersions.wbView.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    If MinutesZoom <> RealFactor Then
                        MinutesZoom = RealFactor
                        MatchingEstimate.SetInformation("MinutesZoom", RealFactor, "", True, False)
                    End If
                Case "N"
                    wbViewNomen.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    wbViewNomenBottom.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    If NomenclaturesZoom <> RealFactor Then
                        NomenclaturesZoom = RealFactor
                        MatchingEstimate.SetInformation("NomenclaturesZoom", RealFactor, "", True, False)
                    End If
                Case "P2"
                    wbViewGantt.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    wbViewGanttBottom.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    If GanttZoom <> RealFactor Then
                        GanttZoom = RealFactor
                        MatchingEstimate.SetInformation("GanttZoom", RealFactor, "", True, False)
                    End If
                ' The overhead view, like reports, is zoomed without saving the value to the
                ' estimate.
                Case "O"
                    wbViewOverhead.ActiveWorksheet.WindowInfo.Zoom = RealFactor
                    wbViewOverhead.ZoomThumbNails()
            End Select
            ' Runs after every view, including an unrecognized view code that matched no case.
            AdaptOverview()
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the tree and reselects a task by index, with an empty index meaning the currently
    ''' selected task. FromTaskManagement is True during the rebuild and is restored to its previous
    ''' value afterwards, so nested calls keep the outer setting.
    ''' </summary>
    Friend Sub RepaintTreeViewAndSelectTask(TaskToBeSelected As String, MustFillWorkbookTaskNums As Boolean, Optional CollapsedTaskIndices As List(Of String) = Nothing)
        Dim oldFromTaskManagement As Boolean = FromTaskManagement
        FromTaskManagement = True
        TreeView1.BeginUpdate()
        Try
            ' The index is read before the rebuild because the rebuild replaces the nodes and the
            ' old selection.
            If TaskToBeSelected = "" AndAlso Not TreeView1.SelectedNode Is Nothing Then
                TaskToBeSelected = Strings.Left(TreeView1.SelectedNode.Tag, 24)
            End If
            ReBuildTheTreeViewOnly(MustFillWorkbookTaskNums, TreeView1, ShowDescriptionTree, CollapsedTaskIndices)
            If TaskToBeSelected <> "" Then
                Dim Done As Boolean = False
                Dim node As TreeNode = GetNodeWithItsTaskIndex(TreeView1.Nodes(0), TaskToBeSelected, Done)
                ' If the task is not found in the rebuilt tree, no node is selected. In view A the
                ' top position is still adjusted.
                If Done Then
                    TreeView1.SelectedNode = node
                    TreeView1.Focus()
                End If
                If WhereAmI(False, False) = "A" Then SetTopPosition()
            End If
        Catch ex As Exception
            MyError(ex, True)
        Finally
            ' EndUpdate sits in Finally so the tree always redraws again, even when the rebuild
            ' throws.
            TreeView1.EndUpdate()
            EnsureActiveNodeIsVisible()
            FromTaskManagement = oldFromTaskManagement
        End Try
    End Sub

    ''' <summary>
    ''' The edit menu handlers work the same way: views A and B go to clBoq, view O to clOverhead,
    ''' and any other view does nothing.
    ''' </summary>
    Private Sub CutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CutToolStripMenuItem1.Click
        Dim Where As String = WhereAmI(False, False)
        Select Case Where
            Case "A", "B" : clBoq.Cut()
            Case "O" : clOverhead.Cut()
        End Select
    End Sub

    Private Sub CopyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToolStripMenuItem2.Click
        Dim Where As String = WhereAmI(False, False)
        Select Case Where
            Case "A", "B" : clBoq.Copy(Global.Quick_Devis.NET.clBoq.CopyType.normal)
            Case "O" : clOverhead.Copy()
        End Select
    End Sub

    Private Sub PasteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteToolStripMenuItem2.Click
        Dim Where As String = WhereAmI(False, False)
        Select Case Where
            Case "A", "B" : clBoq.Paste(SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)
            Case "O" : clOverhead.Paste(SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)
        End Select
    End Sub

    Private Sub PasteSpecialToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteSpecialToolStripMenuItem.Click
        Dim Where As String = WhereAmI(False, False)
        Select Case Where
            Case "A", "B" : clBoq.PasteSpecial()
            Case "O" : clOverhead.PasteSpecial()
        End Select
    End Sub

    Private Sub EraseToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EraseToolStripMenuItem1.Click
        Dim Where As String = WhereAmI(False, False)
        Select Case Where
            Case "A", "B" : clBoq.Delete(False)
            Case "O" : clOverhead.Delete(False)
        End Select
    End Sub

End Class
End Namespace
