' Manages the task tree of an estimate form: it creates a sub task under a node, deletes or cuts a
' task or branch, and pastes a buffered branch at the same level or the next level down. Each
' editing operation wraps the model change in a single clUndo transaction, which is rolled back on
' error. It then applies the matching clBoq row update while the BoQ is unprotected, reprotects
' the BoQ in a Finally block, and repaints and reselects the tree. A tree node tag carries a
' 24-character hex index on the left and a 5-character row number on the right, and the affected
' BoQ rows start at that row plus 2. Cut and paste share state through MoveTaskOnPaste and
' MovedTaskOrBranch: the cut sets them and the paste reads and resets them.
Imports QDAPI
Imports MelneRia
Imports MelneRia.CommonQDV
Imports QDVUserAPI
Imports CommonResources = My.Resources.Resources

Namespace Quick_Devis.NET
    Partial Public Class frmEstimate
        Inherits System.Windows.Forms.Form
        Implements IEstimateOptions
        Implements QDAPI.IMacrosFrmEstimate
        Implements IExecutionContextProvider

#Region "Methods"

        ''' <summary>
        ''' Creates a sub task under CurrentNode, or under the selected node when none is given. It
        ''' returns the new task's 24-character hex index, or "" when nothing is selected, the depth
        ''' or task limit is reached, or creation fails. With DoNotAlterUndoRedoStack the change is
        ''' still recorded, but in an unlabelled transaction.
        ''' </summary>
        Public Function CreateNewSubTask(Optional CurrentNode As TreeNode = Nothing, Optional DoNotAlterUndoRedoStack As Boolean = False) As String

            stopWatch = Stopwatch.StartNew
            If IsNothing(CurrentNode) Then
                If (Not TreeView1.SelectedNode Is Nothing) Then
                    CurrentNode = TreeView1.SelectedNode
                    ' The depth limit is only checked for the selected node, so a node passed in
                    ' by the caller skips it; levels above 7 are refused.
                    If QDAPI.Common.SignificantLevel(Strings.Left(CurrentNode.Tag, 24)) > 7 Then
                        MsgBox(CommonResources.Estimate_Msg_DepthLevelMax, MsgBoxStyle.Exclamation, CommonResources.General_Warning)
                        Return ""
                    End If
                Else
                    MsgBox(CommonResources.Estimate_Msg_SelectATaskFirst, MsgBoxStyle.Exclamation, CommonResources.General_Warning)
                    Return ""
                End If
            End If
            Dim MatchingHexIndex1 As String
            Dim MatchingTaskIndex1 As String
            Dim FirstAvailableRow As Object
            Dim MatchingHexIndex2 As String = ""

            ' check if adding a new sub task is possible
            If CheckTaskLimitReached(1) Then Return ""

            ' The tag holds the hex index in its first 24 characters and the row number in its
            ' last 5; for a tag ending in "00010" the new rows start at row 12.
            MatchingHexIndex1 = Strings.Left(CurrentNode.Tag, 24)

            MatchingTaskIndex1 = CurrentNode.Text
            FirstAvailableRow = CInt(Strings.Right(CurrentNode.Tag, 5)) + 2
            ' FromTaskManagement stays True and the tree stays disabled for the whole change, and
            ' the Finally block resets the flag whatever the outcome.
            FromTaskManagement = True
            TreeView1.Enabled = False

            ' The BoQ is unprotected before any row is written and reprotected in the Finally
            ' block, so the sheet is protected again even after an error.
            UnprotectBOQ()
            Try
                If DoNotAlterUndoRedoStack = False Then
                    clUndo.BeginTransaction(String.Format(CommonResources.Undo_CreateNewSubTask, MatchingTaskIndex1), Nothing, False)
                Else
                    clUndo.BeginTransaction("", Nothing, False)
                End If
                ' create the output
                Dim blnWithError1 As Boolean = False
                Try
                    ' The model creates the sub task and then moves the parent's links onto it, so
                    ' whatever pointed at the former leaf now points at its new child; both steps
                    ' share one transaction.
                    MatchingHexIndex2 = clUndo.CreateNewSubTask(MatchingHexIndex1)
                    clUndo.ChangeLinks(MatchingHexIndex1, MatchingHexIndex2)
                Catch ex As QDAPIException

                    clUndo.RollBackTransaction()
                    blnWithError1 = True

                    ' Error number 30206 is rolled back without a message, while any other API
                    ' error is reported.
                    If ex.ContainsErrorNumber(30206) = False Then
                        MyError(ex, True)
                    End If

                Catch ex As Exception

                    MyError(ex, True)
                    blnWithError1 = True
                    clUndo.RollBackTransaction()

                End Try

                If blnWithError1 = False Then

                    clUndo.CommitTransaction(Nothing)

                    Dim colIndices As List(Of String)
                    ' Collapsed nodes are captured before the BoQ and tree change so the repaint
                    ' can restore them.
                    colIndices = GetCollapsedTaskIndices(TreeView1)

                    ' The BoQ rows follow the model only after the commit, and they are inserted
                    ' at FirstAvailableRow below the parent.
                    clBoq.NewSubTaskCreated(FirstAvailableRow, MatchingHexIndex1, MatchingHexIndex2)
                    clBoq.MoveOptionsInExpanded(MatchingHexIndex2, False)

                    AdaptTreeView()
                    RepaintTreeViewAndSelectTask(MatchingHexIndex2, MatchingEstimate.AutoNumbering, colIndices)

                    ' Focus returns to the BoQ view only when WhereAmI reports "A" or "B".
                    Select Case WhereAmI(False, False)
                        Case "A", "B"
                            wbViewBoQ.Focus()
                    End Select

                Else
                    ' operation failed for some reason
                    MatchingHexIndex2 = ""
                End If

            Catch ex As Exception

                MyError(ex, True)

            Finally
                ProtectBOQ()
                FromTaskManagement = False
                AdaptTreeView()

            End Try

            ' Recalculation runs after the Finally block, on success and failure alike.
            ComputeAllIfNeeded()

            Return MatchingHexIndex2

        End Function


        ''' <summary>
        ''' Macro entry point. An empty index deletes the selected node with the usual prompts. A
        ''' given index is looked up in the tree and deleted without prompts, and an index not found
        ''' in the tree does nothing.
        ''' </summary>
        Public Sub DeleteTheTaskOrBranch(HexIndex As String) Implements IMacrosFrmEstimate.DeleteTheTaskOrBranch
            If HexIndex = "" Then
                DeleteTheTaskOrBranch(Nothing, False, "DELETE")
            Else
                Dim nodeWithHexIndex As TreeNode = GetNodeWithItsTaskIndex(TreeView1.Nodes(0), HexIndex, False)
                If nodeWithHexIndex IsNot Nothing Then
                    DeleteTheTaskOrBranch(nodeWithHexIndex, False, "DELETE")
                End If
            End If
        End Sub


        ''' <currentmodule>Estimate</currentmodule>
        ''' <summary>
        ''' This function deletes a task or branch in the selected estimate. 
        ''' </summary>
        Public Sub DeleteTheTaskOrBranch(Optional NodeToBeDeleted As TreeNode = Nothing, _
            Optional DoNotAlterUndoRedoStack As Boolean = False, _
            Optional Operation As String = "DELETE")

            Dim MatchingHexIndex1 As String
            Dim MatchingTaskIndex1 As String
            Dim FirstAvailableRow As Object
            Dim FirstRowNOTPresent As Object

            Dim AllChildrenDeleted As Boolean
            Dim userHexIndexBefore As String
            Dim HexIndexOfFather As String = ""

            ' delete a node and its children
            ' a user warning must be displayed if there are links to the BoQ
            If DoNotAlterUndoRedoStack = False AndAlso NodeToBeDeleted Is Nothing Then

                ' Prompts and checks in this block run only for an interactive call, meaning the
                ' undo stack is in use and no node was supplied; calls that supply a node go
                ' straight to the deletion below.
                Dim indexOfTaskToDelete As String

                If Operation = "CUT" Then
                    If TreeView1.SelectedNode IsNot Nothing Then
                        ' The root node cannot be cut, and neither can the only branch under the
                        ' root; both cases stop before anything is copied.
                        If TreeView1.SelectedNode Is TreeView1.Nodes.Item(0) Then
                            'node 0 cannot be cut -> error message
                            MsgBox(CommonResources.Estimate_Msg_CannotCutMainBranch, MsgBoxStyle.Exclamation, CommonResources.General_Warning)
                            Exit Sub
                        Else
                            NodeToBeDeleted = TreeView1.SelectedNode
                            ' node is the last branch in the estimate -> error message
                            If TreeView1.Nodes.Item(0).FirstNode Is TreeView1.Nodes.Item(0).LastNode And NodeToBeDeleted Is TreeView1.Nodes.Item(0).LastNode Then
                                MsgBox(CommonResources.Estimate_Msg_CannotCutLastBranch, MsgBoxStyle.Exclamation, CommonResources.General_Warning)
                                Exit Sub
                            End If
                            ' A cut first copies the task from the BoQ into the macro buffer. It
                            ' then flags the task through MoveTaskOnPaste and MovedTaskOrBranch so
                            ' the next paste moves it and redirects its links instead of
                            ' duplicating it. A copy failure ends the cut.
                            indexOfTaskToDelete = Strings.Left(NodeToBeDeleted.Tag, 24)
                            Try
                                If Operation = "CUT" Then
                                    'move task from BOQ to macros buffers 3-4
                                    QDAPI.Estimate.CopyToBufferFromBoq(indexOfTaskToDelete, 0, False, MatchingEstimate, MatchingEstimate.DatabaseOfEstimate)
                                Else
                                    'move task from BOQ to macros buffers 3-4
                                    QDAPI.Estimate.CopyToBufferFromBoq(indexOfTaskToDelete, 0, False, MatchingEstimate, False)
                                End If
                                ' Set current task as one to move when pasting
                                ' not elegant but avoids a new parameter in the call of the function
                                MoveTaskOnPaste = True
                                MovedTaskOrBranch = indexOfTaskToDelete

                            Catch ex As Exception
                                MyError(ex, True)
                                Exit Sub
                            End Try
                        End If
                    Else
                        MsgBox(CommonResources.Estimate_Msg_SelectATaskFirst, MsgBoxStyle.Exclamation, CommonResources.General_Warning)
                        Exit Sub
                    End If
                Else
                    ' Operation is "delete", not "cut"
                    If Not TreeView1.SelectedNode Is Nothing Then
                        ' The default button is No, so pressing Enter cancels the deletion.
                        If MsgBox(String.Format(CommonResources.Estimate_Msg_DeleteConfirmation1, TreeView1.SelectedNode.Text) _
                                   & vbCrLf & vbCrLf & CommonResources.General_Msg_Proceed, _
                                   MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, _
                                    CommonResources.General_Confirmation, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                            Exit Sub
                        End If
                        NodeToBeDeleted = TreeView1.SelectedNode
                    Else
                        MsgBox(CommonResources.Estimate_Msg_SelectATaskFirst, MsgBoxStyle.Exclamation, CommonResources.General_Warning)
                        Exit Sub
                    End If
                End If

                indexOfTaskToDelete = Strings.Left(NodeToBeDeleted.Tag, 24)

                ' Declining here cancels the operation. For a cut the move flag is also cleared,
                ' so a later paste is treated as a plain copy even though the buffer already holds
                ' the task.
                If MatchingEstimate.TaskHasProgressStatement(indexOfTaskToDelete) Then
                    If MsgBox(CommonResources.ProgressAndDeleting, MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, CommonResources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                        If Operation = "CUT" Then MoveTaskOnPaste = False
                        Exit Sub
                    End If
                End If

                ' Tasks used in BoQ references need a second confirmation, with a cut-specific
                ' message for cuts.
                If MatchingEstimate.UsedInBoQReferences(indexOfTaskToDelete) Then
                    If Operation = "CUT" Then
                        If MsgBox(String.Format(CommonResources.SelectionHasReferencesToBoqForCut, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, CommonResources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                            MoveTaskOnPaste = False
                            Exit Sub
                        End If
                    Else
                        If MsgBox(String.Format(CommonResources.SelectionHasReferencesToBoq, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, CommonResources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                End If
            End If

            stopWatch = Stopwatch.StartNew

            ' The checks below repeat for non-interactive calls, which skip the prompts above: the
            ' root and the only branch under the root are never deleted.
            MatchingTaskIndex1 = NodeToBeDeleted.Text

            'check if the call is to delete branch '0' => error message
            If NodeToBeDeleted Is TreeView1.Nodes.Item(0) Then

                MsgBox(CommonResources.Estimate_Msg_CannotDeleteMainBranch, MsgBoxStyle.Exclamation, CommonResources.General_Warning)
                Exit Sub

            ElseIf TreeView1.Nodes.Item(0).FirstNode Is TreeView1.Nodes.Item(0).LastNode And NodeToBeDeleted Is TreeView1.Nodes.Item(0).LastNode Then

                ' node is the last branch in the estimate -> error message
                MsgBox(CommonResources.Estimate_Msg_CannotDeleteLastBranch, MsgBoxStyle.Exclamation, CommonResources.General_Warning)
                Exit Sub

            End If
            MatchingHexIndex1 = Strings.Left(NodeToBeDeleted.Tag, 24)
            ' FirstAvailableRow is the node's row plus 2. FirstRowNOTPresent starts equal to it,
            ' and a leaf keeps that value.
            FirstAvailableRow = CInt(Strings.Right(NodeToBeDeleted.Tag, 5)) + 2
            FirstRowNOTPresent = FirstAvailableRow
            AllChildrenDeleted = False

            '  find the first row NOT present
            '   so the available space in the BoQ can be set
            If NodeToBeDeleted.Nodes.Count > 0 Then


                ' new code to speed up delete in long files
                Dim TaskHeader As String = QDAPI.Common.SignificantPart(MatchingHexIndex1)
                Dim i As Integer = 0

                ' Scans down from the first row while each row holds a 24-character index starting
                ' with the significant part of the deleted index. At the first row that does not
                ' match, FirstRowNOTPresent becomes the row before it: if rows 12 to 15 match and
                ' row 16 does not, it becomes 15. If no such row appears up to 65535, the starting
                ' value is kept.
                For i = CInt(FirstAvailableRow) To 65535
                    Dim s As String = clBoq.GetTaskOfRow(i)
                    If Len(s) <> 24 Then
                        FirstRowNOTPresent = i - 1
                        Exit For
                    ElseIf (Strings.Left(s, Len(TaskHeader)) <> TaskHeader) Then
                        FirstRowNOTPresent = i - 1
                        Exit For
                    End If
                Next
                ' AllChildrenDeleted is True for any node that has children.
                AllChildrenDeleted = True

            End If

            Dim CurrentNodeFather As TreeNode = NodeToBeDeleted.Parent
            Dim onlyDeleteBranch As Boolean = False
            ' The parent always contains the node, so this test passes. onlyDeleteBranch is set
            ' when the node is its parent's sole child, and HexIndexOfFather is passed on to the
            ' BoQ deletion.
            If CurrentNodeFather.Nodes.Count > 0 Then
                HexIndexOfFather = Strings.Left(CurrentNodeFather.Tag, 24)

                If CurrentNodeFather.Nodes.Count = 1 Then
                    onlyDeleteBranch = True
                End If
            End If

            userHexIndexBefore = ""

            UnprotectBOQ()

            Try

                ' find from where to delete the  progress of the child nodes
                ' speed up for large files
                If NodeToBeDeleted.Nodes.Count = 0 Then
                    ' For a leaf, the task selected afterwards is the one in the row below the
                    ' first row.
                    userHexIndexBefore = clBoq.GetTaskOfRow((FirstAvailableRow + 1))

                Else
                    Dim TaskHeader As String = QDAPI.Common.SignificantPart(MatchingHexIndex1)
                    Dim i As Integer

                    ' For a branch, the same prefix scan runs again. The first task outside the
                    ' branch becomes the selection; if the scan meets a row without a 24-character
                    ' index, the last task of the branch is kept instead.
                    For i = CInt(FirstAvailableRow) To 65535
                        Dim s As String = clBoq.GetTaskOfRow(i)
                        If Len(s) <> 24 Then
                            Exit For
                        ElseIf (Strings.Left(s, Len(TaskHeader)) <> TaskHeader) Then
                            userHexIndexBefore = s
                            Exit For
                        End If
                        userHexIndexBefore = s
                    Next
                End If

                ' find where to take the progress if all the children are deleted
                'with the branch -> row above the first row of the deleted branch
                If userHexIndexBefore = "" Then
                    ' When nothing was found, the task in the row above the deleted rows is
                    ' selected.
                    userHexIndexBefore = clBoq.GetTaskOfRow((FirstAvailableRow - 1))
                End If

                FromTaskManagement = True
                TreeView1.Enabled = False
                Try

                    If DoNotAlterUndoRedoStack = False Then
                        If Operation = "CUT" Then
                            clUndo.BeginTransaction(String.Format(CommonResources.Undo_CutTask, MatchingTaskIndex1), Nothing, False)
                        Else
                            clUndo.BeginTransaction(String.Format(CommonResources.Undo_DeleteTask, MatchingTaskIndex1), Nothing, False)
                        End If
                    Else
                        clUndo.BeginTransaction("", Nothing, False)
                    End If
                    ' Optional tasks of the deleted index are moved into the normal area before
                    ' the model deletion. The BoQ rows are removed only after the commit, using
                    ' the bounds computed above.
                    clBoq.MoveOptionalTasksToNormalArea(MatchingHexIndex1)
                    clUndo.DeleteTask(NodeToBeDeleted)
                    clUndo.CommitTransaction(Nothing)
                    clBoq.DeleteTheTaskOrBranch(CInt(FirstAvailableRow), CInt(FirstRowNOTPresent), onlyDeleteBranch, AllChildrenDeleted, HexIndexOfFather)

                Catch ex As Exception
                    ' On failure the transaction is rolled back and reported, but the tree and
                    ' view are still repainted below.
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                End Try

                AdaptTreeView()
                RepaintTreeViewAndSelectTask(userHexIndexBefore, MatchingEstimate.AutoNumbering, Nothing)
                RepaintCurrentView(False, True, True)

                ' Progress is adapted in the expanded BoQ, and recalculation runs, only for calls
                ' that use the undo stack; nested calls made with DoNotAlterUndoRedoStack leave
                ' both to their caller.
                If DoNotAlterUndoRedoStack = False Then
                    clBoq.AdaptProgressInExpanded()
                End If

                Select Case WhereAmI(False, False)
                    Case "A", "B"
                        wbViewBoQ.Focus()
                End Select

            Catch ex As Exception

                MyError(ex, True)

            Finally
                ProtectBOQ()
                FromTaskManagement = False
                AdaptTreeView()

            End Try

            If DoNotAlterUndoRedoStack = False Then
                ComputeAllIfNeeded()
            End If

            Return

        End Sub

        ''' <summary>
        ''' Returns True when Node is the only child of its parent. Node must have a parent, because
        ''' Parent is read without a check, so the root cannot be passed.
        ''' </summary>
        Friend Function LastInBranch(ByVal Node As TreeNode) As Boolean

            Dim TselectedNodeFather As TreeNode
            Dim HexIndexofFather As String
            LastInBranch = False

            TselectedNodeFather = Node.Parent

            If TselectedNodeFather.Nodes.Count > 0 Then
                HexIndexofFather = Strings.Left(TselectedNodeFather.Tag, 24)

                If TselectedNodeFather.Nodes.Count = 1 Then
                    LastInBranch = True
                End If
            End If


        End Function

        ''' <summary>
        ''' Macro entry point that pastes from the given buffer id at the same or the next level,
        ''' with prompts and without moving a cut task.
        ''' </summary>
        Public Sub PasteAbranch(bufferId As Integer, ByVal ToNextLevel As Boolean) Implements IMacrosFrmEstimate.PasteAbranch
            PasteAbranch(ToNextLevel, Nothing, False, False, bufferId)
        End Sub
        ''' <summary>
        ''' Macros. Paste a branch at same level. Used only in DoMacro.
        ''' </summary>
        Public Sub PasteABranchSameLevel() Implements IMacrosFrmEstimate.PasteABranchSameLevel
            ' MoveTaskOnPaste is passed as Full and the cut task index as MovedTaskOrBranch, so a
            ' paste right after a cut moves the task. Both values are read before the called
            ' function resets the flag.
            PasteAbranch(False, Nothing, False, False, 0, False, _
                         MoveTaskOnPaste, _
                         MovedTaskOrBranch)
        End Sub

        ''' <summary>
        ''' Macros. Paste a branch at next level. Used only in DoMacro.
        ''' </summary>
        Public Sub PasteAbranchNextLevel() Implements IMacrosFrmEstimate.PasteAbranchNextLevel
            PasteAbranch(True, Nothing, False, False, 0, False, _
                         MoveTaskOnPaste, _
                         MovedTaskOrBranch)
        End Sub


        ''' <summary>
        ''' Paste the contents of one of the buffers cells to the branch
        ''' displayed at the current row.
        ''' </summary>
        Friend Function PasteAbranch(ByVal ToNextLevel As Boolean, _
                         Optional NodeToPasteFrom As TreeNode = Nothing, _
                         Optional DoNotAlterUndoRedoStack As Boolean = False, _
                         Optional UseUndoRedoBuffer As Boolean = False, _
                         Optional IDInBuffer As Integer = 0, _
                         Optional DoNotPromptUser As Boolean = False, _
                         Optional Full As Boolean = False, _
                         Optional ByVal MovedTaskOrBranch As String = "", _
                         Optional ByRef MustClearUndoStack As Boolean = False, _
                         Optional ByVal dontShowMissingList As Boolean = False) As String

            ' reset the MoveTaskOnPaste indicator (set by the cutting function)
            MoveTaskOnPaste = False

            ' Returns the hex index of the pasted task, or "" when nothing is selected, the user
            ' declines, the task limit is reached or the paste fails.
            PasteAbranch = ""

            Dim blnWithError As Boolean = False

            ToNextLevel = ToNextLevel
            Dim clearUndoStack As Boolean = False

            ' Paste commands are disabled for the duration and re-enabled at every exit below,
            ' including the early ones.
            EnablePasteBranch(False, False)

            ' actual pasting
            ' ===============

            ' if the node is missing, use the selected node and continue
            ' this is used to paste one level under a task while recycling the paste task code
            Dim selectedNode As TreeNode = Nothing
            ' NodeToPasteFrom takes precedence over the tree selection.
            If IsNothing(NodeToPasteFrom) = True Then
                selectedNode = TreeView1.SelectedNode
            Else
                selectedNode = NodeToPasteFrom
            End If

            If Not selectedNode Is Nothing Then

                ' Pasting under a leaf asks for confirmation because it cannot be undone;
                ' DoNotPromptUser skips the question.
                If ToNextLevel = True AndAlso selectedNode.Nodes.Count = 0 AndAlso DoNotPromptUser = False Then
                    ' add special buttons for this function
                    CustomMessageBox.CustomMsgBox({CommonResources.General_Yes, CommonResources.General_No})

                    If MsgBox(CommonResources.Estimate_Msg_PastingToNextLevel & vbCrLf & vbCrLf & _
                                CommonResources.NoUndoPossible & vbCrLf & vbCrLf & _
                                CommonResources.General_Msg_Proceed, _
                                MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                                CommonResources.General_Question, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                        EnablePasteBranch(True, False)
                        Exit Function
                    Else
                        ' If a transaction is already open, MustClearUndoStack tells the caller to
                        ' clear the undo stack; otherwise the stack is cleared here after the
                        ' paste.
                        MustClearUndoStack = clUndo.TransactionBusy
                        If MustClearUndoStack = False Then
                            clearUndoStack = True
                        End If

                    End If
                End If

                ' if the path ends with a progressive number, truncate the name
                Dim taskName As String = selectedNode.Text
                ' stop at an opening bracket [ if non Default estimate.
                If taskName.IndexOf("-[") > -1 Then
                    ' The name is cut before "-[" and, if still over 40 characters, shortened to
                    ' 36 characters plus "...]", so a 50-character name becomes 40 characters.
                    ' Names without "-[" are kept whole.
                    taskName = taskName.Substring(0, taskName.IndexOf("-["))
                    taskName = If(taskName.Length > 40, taskName.Substring(0, 36) & "...]", taskName)
                End If
                Dim selectedIsBranch As Boolean = False
                ' Whether the target had children is captured before pasting, since the paste
                ' changes its child nodes.
                If selectedNode.Nodes.Count > 0 Then
                    selectedIsBranch = True
                End If

                Dim recentHexIndex1 As String = Strings.Left(selectedNode.Tag, 24)
                Dim recentHexIndex2 As String = ""
                Dim allMissedTasks = ""

                TreeView1.Enabled = False
                If DoNotAlterUndoRedoStack = False Then

                    ' pasting a branch = can be many items = multiple undo =
                    '  one transaction
                    clUndo.BeginTransaction(String.Format(CommonResources.Undo_PasteTask, taskName), Nothing, False)
                Else
                    clUndo.BeginTransaction("", Nothing, False)
                End If
                Try
                    ' The paste returns the list of missed tasks, and recentHexIndex2 is read
                    ' afterwards as the pasted task's index. The task limit is checked after the
                    ' paste, and reaching it rolls back the whole paste; moves (Full) skip that
                    ' check.
                    allMissedTasks = clUndo.PasteFromBufferToBoq(recentHexIndex1, ToNextLevel, IDInBuffer, UseUndoRedoBuffer, recentHexIndex2, Full, MovedTaskOrBranch, DoNotAlterUndoRedoStack, dontShowMissingList)
                    If Full = False Then
                        If CheckTaskLimitReached(0) Then
                            clUndo.RollBackTransaction()
                            EnablePasteBranch(True, False)
                            Return ""
                        End If
                    End If
                    ' For a move that uses the undo stack, links pointing at the cut task are
                    ' redirected to its pasted copy inside the same transaction.
                    If Full And MovedTaskOrBranch <> "" AndAlso recentHexIndex2.Length = 24 AndAlso Not DoNotAlterUndoRedoStack Then
                        clUndo.ChangeLinks(MovedTaskOrBranch, recentHexIndex2)
                    End If
                    clUndo.CommitTransaction(Nothing)
                Catch ex As QDAPIException

                    clUndo.RollBackTransaction()
                    blnWithError = True
                    ' As in creation, error 30206 rolls back without a message.
                    If ex.ContainsErrorNumber(30206) = False Then
                        MyError(ex, True)
                    End If
                Catch ex As Exception

                    clUndo.RollBackTransaction()
                    blnWithError = True
                    MyError(ex, True)
                Finally
                    ' The Finally block runs AdaptTreeView even on the early Return above.
                    AdaptTreeView()
                End Try

                ' The undo stack is cleared whenever the user confirmed a next-level paste with no
                ' transaction busy, even if the paste failed.
                If clearUndoStack Then
                    clUndo.InitUndoStack()
                End If

                If blnWithError = False Then
                    ' Missing tasks are listed unless dontShowMissingList is set.
                    If allMissedTasks <> "" And dontShowMissingList = False Then

                        clMinutes.ShowMissedMessage(allMissedTasks)
                    End If

                    ' When the pasted index equals this fixed value, the BoQ update, renumbering
                    ' and repaint are skipped and the value is returned as is.
                    If recentHexIndex2 <> "001000000000000000000000" Then

                        UnprotectBOQ()
                        Try
                            ' Pasted rows start at the target's row plus 2, as in creation and
                            ' deletion.
                            Dim FirstAvailableRow As Object = CInt(Strings.Right(selectedNode.Tag, 5)) + 2

                            Dim colIndices As List(Of String)
                            colIndices = GetCollapsedTaskIndices(TreeView1)
                            ' implementation
                            clBoq.PasteABranch(FirstAvailableRow, selectedIsBranch, ToNextLevel, recentHexIndex1, recentHexIndex2)

                            ' Passes True here, where sub task creation passes False.
                            clBoq.MoveOptionsInExpanded(recentHexIndex2, True)
                            MatchingEstimate.AdaptOwnerAndGuidInExpanded("")

                            ' With auto numbering, the BoQ is renumbered under the target for a
                            ' next-level paste, or under the target's parent otherwise, and the
                            ' parent's name is truncated the same way as the target's. Renumbering
                            ' errors are reported without stopping the repaint.
                            If MatchingEstimate.AutoNumbering = True Then
                                Try
                                    If ToNextLevel = True Then

                                        MatchingEstimate.RenumberBoq(MatchingEstimate.NumberingArray, taskName, recentHexIndex1)
                                    Else
                                        Dim CurrentNodeFather As TreeNode = selectedNode.Parent
                                        Dim taskName2 As String = CurrentNodeFather.Text
                                        Dim HexIndexOfFather2 As String = Strings.Left(CurrentNodeFather.Tag, 24)

                                        If taskName2.IndexOf("-[") > -1 Then
                                            taskName2 = taskName2.Substring(0, taskName2.IndexOf("-["))
                                            taskName2 = If(taskName2.Length > 40, taskName2.Substring(0, 36) & "...]", taskName2)
                                        End If

                                        MatchingEstimate.RenumberBoq(MatchingEstimate.NumberingArray, taskName2, HexIndexOfFather2)
                                    End If
                                Catch ex As Exception
                                    MyError(ex, True)
                                End Try
                            End If

                            RepaintTreeViewAndSelectTask(recentHexIndex2, MatchingEstimate.AutoNumbering, colIndices)
                            ' The result is set before the final repaint, so a failing repaint
                            ' still returns the index.
                            PasteAbranch = recentHexIndex2
                            RepaintCurrentView(False, True, True)

                        Catch ex As Exception

                            MyError(ex, True)

                        Finally
                            ProtectBOQ()
                            AdaptTreeView()

                        End Try
                    Else
                        PasteAbranch = recentHexIndex2
                    End If

                End If
            Else
                ' End if no node selected
                MsgBox(CommonResources.Estimate_Msg_SelectATaskFirst, MsgBoxStyle.Exclamation, CommonResources.General_Warning)
            End If

            EnablePasteBranch(True, False)
            ' Recalculation is left to the caller when DoNotAlterUndoRedoStack is set.
            If DoNotAlterUndoRedoStack = False Then
                ComputeAllIfNeeded()
            End If

        End Function

#End Region


    End Class

End Namespace
