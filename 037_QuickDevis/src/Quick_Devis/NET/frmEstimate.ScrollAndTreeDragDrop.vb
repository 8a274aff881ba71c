' Keeps the estimate form's spreadsheet views and its task tree in step. When a workbook view
' scrolls, the handler redraws that view's overlay controls and forwards the scroll to the helper
' object behind that view. For the BoQ view, it also scrolls the tree and the all-versions window
' to match. Expanding or collapsing tree nodes swaps their icons and shows or hides the matching
' BoQ rows, using the row number kept at the end of each node's Tag. Drag-and-drop handlers move
' task branches inside one tree or between two estimate forms through MoveNode. The shared
' DragTreeBusy flag is raised on drag enter and cleared on leave or drop.
Imports MelneRia
Imports QDAPI.Common
Imports SpreadsheetGear
Imports QDV_VsConnector
Imports AlroNia
Imports System.Windows.Forms.DataFormats
Namespace Quick_Devis.NET

    Partial Public Class frmEstimate
        Inherits Form
        Implements IEstimateOptions
        Implements QDAPI.IMacrosFrmEstimate
        Implements QDVUserAPI.IExecutionContextProvider


        Private Sub WorkbookView1_ScrollPositionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.ScrollPositionChangedEventArgs) Handles wbViewBoQ.ScrollPositionChanged, wbViewGantt.ScrollPositionChanged, wbViewMinutes.ScrollPositionChanged, wbViewNomen.ScrollPositionChanged, wbViewWBSMinutes.ScrollPositionChanged

            ' The text box and auto-list overlays are redrawn on every scroll, before the
            ' re-entrancy guard, so they follow the grid even while a nested scroll event is being
            ' handled.
            With CType(sender, MyWorkbookView)
                ' no problem with suspend
                .RepaintTextBox()

                ' no problem with suspend
                .RepaintAutoList()
            End With


            ' The static flag lives across calls, so scrolls caused by this handler (for example,
            ' setting another window's scroll column) do not start the synchronisation again.
            Static bLock As Boolean = False
            If Not bLock Then
                bLock = True

                Select Case CType(sender, MyWorkbookView).Name

                    Case "wbViewBoQ"

                        Dim Top As Integer

                        ' SetTopPosition scrolls the task tree so its top node is the task shown
                        ' on the BoQ's current scroll row.
                        Top = SetTopPosition()

                        If wbViewBoQ.ActiveTabIndex = 0 Then

                            Dim RowAddOn = wbViewBoQ.ActiveWorksheetWindowInfo.Panes(1).ScrollRow
                        End If

                        If Not frmAllVersionsWBS Is Nothing Then
                            If wbViewBoQ.ActiveTabIndex = 0 Then
                                With frmAllVersionsWBS
                                    ' On the first sheet, the all-versions window's pane 3 follows
                                    ' BoQ pane 1 with a one-column shift. For example, BoQ column
                                    ' 10 becomes column 11.
                                    .wbView.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn = wbViewBoQ.ActiveWorksheetWindowInfo.Panes(1).ScrollColumn + 1
                                End With
                            Else
                                With frmAllVersionsWBS


                                    ' On other sheets, the scrolling pane depends on how the
                                    ' window is split. With one pane it is pane 0, with two it is
                                    ' pane 1, and with four it is the bottom-right pane 3. The
                                    ' target gets that column minus 25, so BoQ column 40 gives 15.
                                    ' Any other pane count leaves the all-versions window
                                    ' untouched.
                                    Select Case wbViewBoQ.ActiveWorksheetWindowInfo.Panes.Count
                                        Case 1

                                            .wbView.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn = wbViewBoQ.ActiveWorksheetWindowInfo.Panes(0).ScrollColumn - 25
                                        Case 2

                                            .wbView.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn = wbViewBoQ.ActiveWorksheetWindowInfo.Panes(1).ScrollColumn - 25
                                        Case 4

                                            .wbView.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn = wbViewBoQ.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn - 25
                                    End Select


                                End With
                            End If
                        End If

                    Case "wbViewMinutes"
                        ' suspend is not helpful here. Watch flickering for user
                        clMinutes.ScrollPositionChanged()

                    Case "wbViewNomen"
                        clNomen.ScrollPositionChanged()

                    Case "wbViewGantt"
                        clGantt.ScrollPositionChanged()

                    Case "wbViewWBSMinutes"
                        clWBSMinutes.ScrollPositionChanged()

                    Case "wbViewOverhead"

                    ' wbViewReports is compared by reference rather than by name, unlike the other
                    ' views.
                    Case Else
                        If sender Is wbViewReports Then
                            clReports.ScrollPositionChanged()
                        End If

                End Select

                bLock = False
            End If
        End Sub
        ''' <summary>
        ''' Returns 0 whenever the tree is not moved. That happens when WhereAmI does not report
        ''' "A", when the scroll row has no 24-character task index, when the top node already
        ''' belongs to that task, or when no node with that index exists. Otherwise it returns the
        ''' number in Tag characters 24 to 28 plus 2. For example, a Tag ending in "00012" yields
        ''' 14.
        ''' </summary>
        Friend Function SetTopPosition() As Integer

            Dim sWhere As String
            sWhere = WhereAmI(False, False)

            If sWhere = "A" Then
                Dim TaskIndex As String = clBoq.GetTaskOfScrollRow()

                If Len(TaskIndex) = 24 And TreeView1.TopNode IsNot Nothing AndAlso Strings.Left(CStr(TreeView1.TopNode.Tag), 24) <> TaskIndex Then


                    Dim pNode As TreeNode
                    Dim bFound As Boolean
                    pNode = GetNodeWithItsTaskIndex(TreeView1.Nodes(0), TaskIndex, bFound)
                    If bFound Then

                        TreeView1.TopNode = pNode
                        Return CInt(TreeView1.TopNode.Tag.ToString.Substring(24, 5)) + 2
                    End If
                End If
            End If
            Return 0

        End Function
        Friend Sub EnsureActiveNodeIsVisible()
            Try
                ' Nothing is scrolled when UsageOfAPI is Usage.LorsaTro. Any exception from
                ' EnsureVisible is swallowed.
                If UsageOfAPI <> Usage.LorsaTro Then
                    If Not TreeView1.SelectedNode Is Nothing Then TreeView1.SelectedNode.EnsureVisible()
                End If
            Catch ex As Exception

            End Try
        End Sub

        Private Sub DisplayFormTimer_Tick(sender As Object, e As EventArgs) Handles DisplayFormTimer.Tick
            ' The previous SetSplitterBusy value is saved and restored in Finally, so the flag is
            ' put back even if layout or tab selection throws.
            Dim Old As Boolean = SetSplitterBusy
            Try
                SetSplitterBusy = True
                ' Disabling the timer first makes the tick run once per enable.
                DisplayFormTimer.Enabled = False

                ' Layout is suspended while the splitter is shown and resized, so it is laid out
                ' once on ResumeLayout.
                TreeViewSplitter.SuspendLayout()
                TreeViewSplitter.Visible = True

                AdaptTreeviewSplitter()
                TreeViewSplitter.ResumeLayout()

                wbViewBoQ.SelectAndBringToFront()
                ' Runs the tab-change logic directly, with no sender, so the newly shown BoQ view
                ' gets the same setup as a user tab switch.
                Call TabControl1_SelectedIndexChanged(Nothing, Nothing)
            Finally
                SetSplitterBusy = Old
            End Try


        End Sub

        Private Sub WorkbookView1_ShowError(sender As Object, e As SpreadsheetGear.Windows.Forms.ShowErrorEventArgs) Handles wbViewBoQ.ShowError, wbViewGantt.ShowError, wbViewMinutes.ShowError, wbViewNomen.ShowError, wbViewOverhead.ShowError, wbViewResources.ShowError, wbViewWBSMinutes.ShowError
            Dim WorkbookView As SpreadsheetGear.Windows.Forms.WorkbookView = CType(sender, SpreadsheetGear.Windows.Forms.WorkbookView)
            ' Messages are recognised by their text. Only the matched cases set Handled, so
            ' unmatched errors are left to the view's own reporting.
            If e.Handled = False Then
                If InStr(e.Message, "Locked cells cannot be modified") Then
                    MdlCommonQDV.MsgBox(My.Resources.Estimate_Msg_CannotEdit, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    e.Handled = True
                ElseIf InStr(e.Message, "Operation is not valid on locked cells") Then
                    ' On the overhead view, the locked-cell message depends on the estimate: one
                    ' text when the version is frozen, another asking for edit mode.
                    If WorkbookView Is wbViewOverhead Then

                        If MatchingEstimate.VersionFrozen Then
                            MdlCommonQDV.MsgBox(My.Resources.ControlsNotPossibleInFrozenEstimate, MsgBoxStyle.Exclamation, My.Resources.General_Information, CType(0, MsgBoxResult))
                        Else
                            MdlCommonQDV.MsgBox(My.Resources.OperationOnlyPossibleInEditMode, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                        End If
                    Else
                        MdlCommonQDV.MsgBox(My.Resources.OperationNotValidOnLocked, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                    e.Handled = True

                ElseIf e.Message.ToLower.Contains("invalid formula") Then
                    MdlCommonQDV.MsgBox(My.Resources.BoQ_Msg_InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    e.Handled = True

                ElseIf e.Message.ToLower.Contains("operation is not valid for a partial merged cell") Then
                    MdlCommonQDV.MsgBox(My.Resources.OperationNotValidOnMerged, MsgBoxStyle.Exclamation, My.Resources.General_Warning, CType(0, MsgBoxResult))
                    e.Handled = True

                ElseIf InStr(e.Message, "Operation cannot be performed on a protected worksheet") Then

                    ' On a protected overhead sheet with its outline shown, the error is silenced
                    ' when cell IV2 holds one of the five listed keywords. Other sheets still get
                    ' the default error.
                    If sender Is wbViewOverhead AndAlso
                        Not IsNothing(WorkbookView.ActiveWorksheet) AndAlso WorkbookView.ActiveWorksheet.WindowInfo.DisplayOutline Then

                        Select Case WorkbookView.ActiveWorksheet.Cells("IV2").Text

                            Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"

                                If Not Me.clOverhead.CurrentlyEditing Then
                                End If
                                e.Handled = True
                        End Select
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Looks up the node whose Tag starts with the 24-character task index, searching from the
        ''' root. It sets the trimmed text and the tooltip, and does nothing if the task is not in
        ''' the tree.
        ''' </summary>
        Friend Sub WriteTextToTree(Task24Chars As String, TextToBeWritten As String, tooltipText As String)

            Dim bFound As Boolean
            Dim pNode As TreeNode
            pNode = GetNodeWithItsTaskIndex(Me.TreeView1.Nodes.Item(0), Task24Chars, bFound)
            If bFound Then
                pNode.Text = Trim(TextToBeWritten)
                pNode.ToolTipText = tooltipText
            End If
        End Sub


        Private Sub TreeView1_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterCollapse
            ' Events raised while the form is disposing are ignored.
            If MyDisposing Then Return

            Dim pNode = e.Node
            ' Icons are swapped to their collapsed forms: image 0 to 4 and 6 to 10, selected image
            ' 1 to 5 and 7 to 11. AfterExpand applies the reverse mapping.
            If pNode.ImageIndex = 0 Then pNode.ImageIndex = 4

            If pNode.ImageIndex = 6 Then pNode.ImageIndex = 10
            If pNode.SelectedImageIndex = 1 Then pNode.SelectedImageIndex = 5

            If pNode.SelectedImageIndex = 7 Then pNode.SelectedImageIndex = 11

            NothingLevelSelected()

            ' The BoQ is only changed for user-driven changes after loading. TreeviewActionsBusy
            ' blocks it while code changes the tree in bulk, and leaf nodes are skipped.
            If Not TreeviewActionsBusy AndAlso Loaded Then
                If pNode IsNot Nothing Then

                    If pNode.Nodes.Count > 0 Then
                        ' The last five Tag characters hold a number, and adding 2 turns it into
                        ' the BoQ row. For example, "00007" collapses the branch at row 9.
                        Dim Index As Integer = CInt(Strings.Right(CStr(pNode.Tag), 5)) + 2
                        If clBoq IsNot Nothing Then clBoq.CollapseBranch(Index)
                    End If
                End If
            End If
        End Sub

        Private Sub TreeView1_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterExpand

            If MyDisposing Then Return

            Dim pNode = e.Node

            If pNode.ImageIndex = 4 Then pNode.ImageIndex = 0

            If pNode.ImageIndex = 10 Then pNode.ImageIndex = 6
            If pNode.SelectedImageIndex = 5 Then pNode.SelectedImageIndex = 1

            If pNode.SelectedImageIndex = 11 Then pNode.SelectedImageIndex = 7

            NothingLevelSelected()

            If Not TreeviewActionsBusy AndAlso Loaded Then
                If pNode IsNot Nothing Then

                    If pNode.Nodes.Count > 0 Then

                        Dim Index As Integer = CInt(Strings.Right(CStr(pNode.Tag), 5)) + 2

                        If clBoq IsNot Nothing Then clBoq.ExpandBranch(Index)

                        ' Re-applies the collapsed state of descendants, so BoQ rows under child
                        ' branches that are still collapsed in the tree stay hidden after the
                        ' parent's rows are shown.
                        CollapseSubNodes(pNode)
                    End If
                End If
            End If
        End Sub

        Private Sub TreeView3_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeView3.AfterCollapse
            If MyDisposing Then Return

            Dim pNode As TreeNode
            pNode = e.Node

            ' The third tree uses its own icon pair: image 26 and 28, selected image 27 and 29.
            If pNode.ImageIndex = 26 Then pNode.ImageIndex = 28

            If pNode.SelectedImageIndex = 27 Then pNode.SelectedImageIndex = 29

        End Sub
        Private Sub TreeView3_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles TreeView3.AfterExpand
            If MyDisposing Then Return

            Dim pNode As TreeNode
            pNode = e.Node

            If pNode.ImageIndex = 28 Then pNode.ImageIndex = 26

            If pNode.SelectedImageIndex = 29 Then pNode.SelectedImageIndex = 27
        End Sub


        ''' <summary>
        ''' Recurses through expanded nodes. Each collapsed node with children has its BoQ branch
        ''' collapsed and is not descended further. Leaves do nothing.
        ''' </summary>
        Private Sub CollapseSubNodes(Node As TreeNode)

            If Node.IsExpanded Then
                For Each pnode As TreeNode In Node.Nodes
                    Call CollapseSubNodes(pnode)
                Next
            Else
                If Node.Nodes.Count > 0 Then
                    Dim Index As Integer = CInt(Strings.Right(CStr(Node.Tag), 5)) + 2
                    If clBoq IsNot Nothing Then clBoq.CollapseBranch(Index)
                End If
            End If

        End Sub

        Private Sub TreeView1_DragDrop(sender As Object, e As DragEventArgs) Handles TreeView1.DragDrop

            ' should be already false. Bug 10592
            DragTreeBusy = False
            ' Any exception during the drop is reported through MyError instead of escaping the
            ' event.
            Try

                ' Check that there is a TreeNode being dragged
                If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", False) = False Then
                Else

                    ' The mouse locations are relative to the screen, so they
                    '  must be converted to client coordinates.
                    Dim Target As TreeNode
                    ' e.X and e.Y are screen coordinates, so they are converted before
                    ' hit-testing.
                    Dim pt As Point = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))

                    ' See if the node is within a valid child node
                    Target = CType(sender, TreeView).GetNodeAt(pt)
                    ' A drop on empty space, or data that is not a TreeNode, does nothing.
                    If Target Is Nothing Then
                    Else

                        ' Retrieve the node that was dragged
                        Dim DragNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)

                        ' Confirm that the node at the drop location is not 
                        '  the dragged node
                        If Target.TreeView Is DragNode.TreeView Then

                            ' Dropping a node on itself within the same tree is ignored. Within
                            ' one tree, MoveNode receives Nothing as the source estimate.
                            If Target IsNot DragNode Then

                                MoveNode(DragNode, Target, 0, False, Nothing)

                            End If
                        Else ' different estimate

                            ' A node from another tree is assumed to sit on an frmEstimate. That
                            ' form is passed as the source, and this form is activated first so
                            ' the move runs with the target estimate in front.
                            Dim SourceEstimate As frmEstimate = CType(DragNode.TreeView.FindForm, frmEstimate)
                            Me.Activate()
                            MoveNode(DragNode, Target, 0, False, SourceEstimate)

                        End If
                    End If
                End If

            Catch ex As Exception
                MyError(ex, True)
            End Try
        End Sub

        Private Sub TreeView1_DragEnter(sender As Object, e As DragEventArgs) Handles TreeView1.DragEnter
            If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then

                ' Only TreeNode data is accepted. DragTreeBusy stays raised until DragLeave or
                ' DragDrop clears it.
                e.Effect = DragDropEffects.Move
                DragTreeBusy = True

            Else
                e.Effect = DragDropEffects.None
            End If
        End Sub

        Private Sub TreeView1_DragLeave(sender As Object, e As EventArgs) Handles TreeView1.DragLeave
            DragTreeBusy = False
        End Sub

        Private Sub TreeView1_DragOver(sender As Object, e As DragEventArgs) Handles TreeView1.DragOver
            Try
                ' Check that there is a TreeNode being dragged
                If (e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) = False) Then Exit Sub

                ' The mouse locations are relative to the screen, so they
                '  must be converted to client coordinates.
                Dim tree As TreeView = CType(sender, TreeView)
                ' Hit-testing uses client coordinates, as in DragDrop.
                Dim pt As Point = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))

                Dim OK As Boolean = True
                Dim Target As TreeNode = tree.GetNodeAt(pt)


                'Select the node at the mouse position.
                If tree.SelectedNode IsNot Target Then tree.SelectedNode = Target

                ' Check if the Target node is a child of the current node
                ' to prevent cycling
                Dim DragNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
                If Target Is Nothing Then
                    OK = False
                Else
                    ' Walks up from the target through its parents and refuses the drop if it
                    ' meets the dragged node. This blocks moving a branch into itself. For
                    ' example, dragging A over its grandchild C checks C, then B, then A, and the
                    ' effect becomes None.
                    While Not Target Is Nothing
                        If Target Is DragNode Then
                            OK = False
                            Exit While
                        Else
                            Target = Target.Parent
                        End If
                    End While
                End If

                If Not OK Then

                    e.Effect = DragDropEffects.None

                Else

                    e.Effect = DragDropEffects.Move

                End If

            Catch ex As Exception
                MyError(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Finds the node in this tree whose Tag starts with taskindex. If found, and this form's
        ''' tree has a selection, it moves the node selected in the source estimate's tree onto that
        ''' node through MoveNode.
        ''' </summary>
        Friend Sub DragBranches(SourceEstimate As frmEstimate, taskindex As String)


            Dim bFound As Boolean
            Dim pNode As TreeNode
            pNode = GetNodeWithItsTaskIndex(Me.TreeView1.Nodes.Item(0), taskindex, bFound)
            If bFound And Not TreeView1.SelectedNode Is Nothing Then
                MoveNode(SourceEstimate.TreeView1.SelectedNode, pNode, 0, False, SourceEstimate)

            End If

        End Sub

    End Class
End Namespace
