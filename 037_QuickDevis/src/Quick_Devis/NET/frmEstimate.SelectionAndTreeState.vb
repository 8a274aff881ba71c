' Keeps the estimate form's workbook views, its three navigation trees and the ribbon in step with
' the current selection. A selection change in a workbook view is passed to the matching view
' controller, and the task it returns is selected in TreeView1 through TreeViewAdapt. A node
' selected in TreeView1 drives the workbook back to that task through ConformToSelectedtag. The
' flags WorkbookViewEventBusy, FromTaskManagement and DoNotHandleTreeView3and4Events stop these
' two directions from feeding back into each other. The file also saves and restores which tree
' branches are collapsed, and it runs macros chosen from function buttons.
Imports LorsaTro.Common

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider


#Region "Declarations"


#End Region

#Region "Methods"

    ''' <summary>
    ''' Handles focus for every workbook view. LastFocusedWbView is updated only when the view has
    ''' an active workbook, and only then is the tree selection pushed back into the view. The
    ''' overhead hide/show check runs whether or not a workbook is active.
    ''' </summary>
    Private Sub wbViewBoQ_GotFocus(sender As Object, e As EventArgs) Handles wbViewBoQ.GotFocus, wbViewEmbedded.GotFocus, wbViewGantt.GotFocus, wbViewMinutes.GotFocus, wbViewNomen.GotFocus, wbViewOverhead.GotFocus, wbViewWBS.GotFocus, wbViewWBSMinutes.GotFocus
        If Me.Disposing OrElse MyDisposing Then
            Exit Sub
        End If
        Dim MyView As MelneRia.MyWorkbookView = DirectCast(sender, MelneRia.MyWorkbookView)

        If MyView.ActiveWorkbook IsNot Nothing Then

            ' The previous value is kept so that the zoom slider is adapted only when focus really
            ' moves to a different view, not when the same view gets focus again.
            Dim OldValue As Object = Me.LastFocusedWbView
            Me.LastFocusedWbView = DirectCast(sender, MelneRia.MyWorkbookView)
            Try
                ' Minutes and BoQ views that show an embedded workbook are left with their zoom as
                ' it is.
                If MyView Is Me.wbViewMinutes AndAlso Me.clMinutes.IsEmbeddedWorkbook Then
                ElseIf MyView Is Me.wbViewBoQ AndAlso Me.clBoq.IsEmbeddedWorkbook Then
                Else
                    If OldValue IsNot MyView Then
                        Me.AdaptZoomSlider()
                    End If
                End If

                ' Passes StayInBaseOrHat = True, so a minutes view already showing another task is
                ' reopened only if its task index starts with "001".
                ConformToSelectedtag(Me.TreeView1.SelectedNode, True)


            Catch ex As Exception
                MyError(ex, True)
            End Try

        End If

        If MyView Is Me.wbViewOverhead AndAlso Me.clOverhead IsNot Nothing Then
            Me.clOverhead.CheckIfHideShowMustBeDone()
        End If
    End Sub

    ''' <summary>
    ''' The timer is started only when it is not already running. Repeated calls inside the 40 ms
    ''' window therefore share one pending tick instead of pushing it back.
    ''' </summary>
    Friend Sub AdaptRibbonDelayed()
        If Not Me.RibbonTimer.Enabled Then
            Me.RibbonTimer.Interval = 40
            Me.RibbonTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' When clBottom exists it owns the ribbon and the other controllers are skipped. Otherwise the
    ''' controller is chosen from the WhereAmI code. An embedded BoQ or minutes workbook delegates
    ''' to its clEmbed, and any code not listed leaves the ribbon untouched.
    ''' </summary>
    Private Sub AdaptRibbon()
        If Me.clBottom IsNot Nothing Then
            Me.clBottom.AdaptRibbon()
            Exit Sub
        End If

        Select Case Me.WhereAmI(False, False)
            Case "A", "B"
                If Me.clBoq.IsEmbeddedWorkbook Then
                    Me.clBoq.clEmbed.AdaptRibbon()
                Else
                    ' While Createlinkbusy is set, the non-embedded BoQ ribbon is not adapted.
                    If Createlinkbusy Then
                        ' Nothing to do
                    Else
                        Me.clBoq.AdaptRibbon()
                    End If

                End If
            Case "M"
                If Me.clMinutes.IsEmbeddedWorkbook Then
                    Me.clMinutes.clEmbed.AdaptRibbon()
                Else
                    Me.clMinutes.AdaptRibbon()
                End If
            Case "N"
                Me.clNomen.AdaptRibbon()
            Case "O"
                Me.clOverhead.AdaptRibbon()
            Case "C1"
                Me.clWBS.AdaptRibbon()
            Case "C2"
                Me.clWBSMinutes.AdaptRibbon()
            Case "R"
                Me.clReports.AdaptRibbon()
        End Select
    End Sub

    Private Sub wbViewMinutes_SizeChanged(sender As Object, e As EventArgs) Handles wbViewMinutes.SizeChanged
        If Me.clMinutes Is Nothing Then Exit Sub
        Me.clMinutes.SizeChanged()
    End Sub

    Private Sub wbViewMinutes_RangeSelectionChanging(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangingEventArgs) Handles wbViewMinutes.RangeSelectionChanging
        ' It prevents from changing the selection in the embedded workbook
        If Me.clMinutes Is Nothing Then
            Exit Sub
        End If
        ' Cancelling the event keeps the cursor fixed while the minutes view shows an embedded
        ' workbook.
        If Me.clMinutes.IsEmbeddedWorkbook Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub wbViewBoQ_RangeSelectionChanging(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangingEventArgs) Handles wbViewBoQ.RangeSelectionChanging
        ' It prevents from changing the selection in the embedded workbook
        If Me.clBoq Is Nothing Then
            Exit Sub
        End If
        ' Same rule as for the minutes view: an embedded BoQ workbook may not have its selection
        ' changed.
        If Me.clBoq.IsEmbeddedWorkbook Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Dispatches on the view's Name to the controller for that view. WorkbookViewEventBusy blocks
    ''' re-entry while a controller changes the selection itself. Because it is cleared in Finally,
    ''' the early exits inside the Try still reset it.
    ''' </summary>
    Private Sub WorkbookView1_RangeSelectionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles wbViewBoQ.RangeSelectionChanged, wbViewGantt.RangeSelectionChanged, wbViewMinutes.RangeSelectionChanged, wbViewNomen.RangeSelectionChanged, wbViewOverhead.RangeSelectionChanged, wbViewWBSMinutes.RangeSelectionChanged
        If WorkbookViewEventBusy Then
            Exit Sub
        End If

        WorkbookViewEventBusy = True
        Me.LabelToolTipLink.Visible = False

        Try


            Dim MyView As MelneRia.MyWorkbookView
            MyView = CType(sender, MelneRia.MyWorkbookView)


            ' FromTaskManagement is true while TreeView1_AfterSelect is moving the workbook to the
            ' selected node. Exiting here stops that move from reselecting the tree.
            If FromTaskManagement Then Exit Sub


            Dim indextask As String = ""

            Select Case MyView.Name
                Case "wbViewBoQ"


                    indextask = Me.clBoq.RangeSelectionChanged()
                    ' The tree is synced from the task of the active cell, read after the
                    ' controller has handled the selection.
                    indextask = clBoq.GetTaskOfActiveCell(-1)
                    Me.TreeViewAdapt(indextask, DoNotHandleTreeView3and4Events:=False)

                Case "wbViewMinutes"

                    indextask = Me.clMinutes.RangeSelectionChanged()
                    Me.DisplayToolTipIfNeeded()

                Case "wbViewNomen"
                    indextask = Me.clNomen.RangeSelectionChanged()

                Case "wbViewGantt"
                    indextask = Me.clGantt.RangeSelectionChanged()
                Case "wbViewWBSMinutes"
                    indextask = Me.clWBSMinutes.RangeSelectionChanged()
                Case "wbViewOverhead"
                    clOverhead.RangeSelectionChanged()
                Case Else
                    If sender Is wbViewReports Then
                        clReports.RangeSelectionChanged()
                    End If
            End Select

        Catch ex As Exception
            MyError(ex, True)
        Finally
            WorkbookViewEventBusy = False
        End Try

    End Sub

    ''' <summary>
    ''' Selects the node for a task in the tree that matches it, then, if asked, switches
    ''' TabControl1 among the "D", "M" and "H" tabs and shows only that tab's tree. Two fixed
    ''' 24-character values are handled apart from real task indices: all 'Z' targets TreeView4 and
    ''' tab "H", and all 'Y' targets the TreeView3 article and tab "D". Any other value targets
    ''' TreeView1 and tab "M".
    ''' </summary>
    Friend Sub TreeViewAdapt(taskindex As String, _
                             Optional ArticleName As String = "", _
                             Optional Linenumber As Integer = 0, _
                             Optional SwitchToCorrespondingTab As Boolean = True, _
                             Optional DoNotHandleTreeView3and4Events As Boolean = False)
        Dim SwitchDBTab As String = "M"

        If taskindex = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
            Me.TreeView1.SelectedNode = Nothing
            ' The caller's flag is in force only while the TreeView4 selection changes, and it is
            ' always reset to False afterwards.
            Me.DoNotHandleTreeView3and4Events = DoNotHandleTreeView3and4Events
            Me.SelectCorrespondingGroupInTreeView4(Linenumber)
            Me.DoNotHandleTreeView3and4Events = False
            SwitchDBTab = "H"

        ElseIf taskindex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then

            If ArticleName <> "" Then
                ' If the article is already indexed, its node is selected directly. Otherwise the
                ' cached database tree is dropped and TreeView3 is rebuilt, which also selects the
                ' article.
                If TreeView3Nodes.ContainsKey(ArticleName) Then
                    Dim SelectedNode As TreeNode = TreeView3Nodes(ArticleName)
                    Me.DoNotHandleTreeView3and4Events = DoNotHandleTreeView3and4Events
                    TreeView3.SelectedNode = SelectedNode
                    TreeView3.HideSelection = False
                    WantedArticleInDatabaseView = ArticleName
                    Me.DoNotHandleTreeView3and4Events = False
                Else
                    ' Non trouvé, to fill the treeview
                    MatchingEstimate.DbaseTree = Nothing
                    FillTreeView3AndSelectNode(ArticleName)
                End If
            End If
            
            SwitchDBTab = "D"
        Else

            Dim ChangeSelectedNode As Boolean = False

            If Me.TreeView1.SelectedNode Is Nothing Then
                ChangeSelectedNode = True
            Else
                ' Node tags start with the 24-character task index. When the selected node already
                ' carries this task, nothing is searched or reselected.
                If Microsoft.VisualBasic.Left(CStr(Me.TreeView1.SelectedNode.Tag), 24) <> taskindex Then
                    ChangeSelectedNode = True
                End If
            End If
            If ChangeSelectedNode And Me.TreeView1.Nodes.Count > 0 Then
                Dim FoundNode As Boolean = False
                ' The search starts from the first root only, so tasks under any other root node
                ' are not found.
                Dim NodeIsFound As TreeNode = GetNodeWithItsTaskIndex(Me.TreeView1.Nodes(0), taskindex, FoundNode)
                If FoundNode Then
                    ' BeginUpdate and EndUpdate bracket the selection and scrolling so the tree
                    ' repaints once. EndUpdate is in Finally so the tree cannot be left frozen
                    ' after an error.
                    Me.TreeView1.BeginUpdate()
                    Try
                        Me.TreeView1.SelectedNode = NodeIsFound
                        Me.TreeView1.HideSelection = False
                        Select Case Me.WhereAmI(False, False)
                            Case "A"
                                SetTopPosition()
                            Case Else
                                EnsureActiveNodeIsVisible()
                        End Select

                    Catch ex As Exception
                        MyError(ex, True)
                    Finally
                        Me.TreeView1.EndUpdate()
                    End Try
                End If
            End If
        End If

        If SwitchToCorrespondingTab Then

            If SwitchDBTab = "D" Then
                ' A tab is switched only when the current tab is one of the other two tree tabs.
                ' For example, with an ordinary task and the current tab "D", SwitchDBTab is "M"
                ' and Tabs("M") is selected. On any other tab the selection stays where it is.
                If Me.WhereAmI(False, True) = "M" OrElse Me.WhereAmI(False, True) = "H" Then
                    If Tabs.ContainsKey("D") Then Me.TabControl1.SelectedIndex = Tabs("D")
                End If
            End If

            If SwitchDBTab = "M" Then
                If Me.WhereAmI(False, True) = "D" OrElse Me.WhereAmI(False, True) = "H" Then
                    If Tabs.ContainsKey("M") Then Me.TabControl1.SelectedIndex = Tabs("M")
                End If
            End If

            If SwitchDBTab = "H" Then
                If Me.WhereAmI(False, True) = "D" OrElse Me.WhereAmI(False, True) = "M" Then
                    If Tabs.ContainsKey("H") Then Me.TabControl1.SelectedIndex = Tabs("H")
                End If
            End If

            ' WhereAmI is queried again here, so the visible tree follows the tab that is current
            ' after any switch above.
            Select Case Me.WhereAmI(False, True)
                Case "M"
                    Me.TreeView1.Visible = True
                    Me.TreeView3.Visible = False
                    Me.TreeView4.Visible = False
                Case "D"
                    Me.TreeView1.Visible = False
                    Me.TreeView3.Visible = True
                    Me.TreeView4.Visible = False
                Case "H"
                    Me.TreeView1.Visible = False
                    Me.TreeView3.Visible = False
                    Me.TreeView4.Visible = True
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Depth-first pre-order search that returns the first node whose tag starts with Task. Returns
    ''' Nothing when there is no match. FoundNode is only ever set to True, so callers must start it
    ''' at False. A tag shorter than 24 characters is compared whole.
    ''' </summary>
    Friend Function GetNodeWithItsTaskIndex(ParentNode As TreeNode, Task As String, ByRef FoundNode As Boolean) As TreeNode
        Dim intNode As TreeNode = Nothing
        If Microsoft.VisualBasic.Left(CStr(ParentNode.Tag), 24) = Task Then
            intNode = ParentNode
            FoundNode = True
            Return intNode
        End If
        For Each CurrentNode As TreeNode In ParentNode.Nodes
            If Microsoft.VisualBasic.Left(CStr(CurrentNode.Tag), 24) = Task Then
                intNode = CurrentNode
                FoundNode = True
                Exit For
            End If
            ' The recursive call shares FoundNode, so a match found in a subtree stops the loop at
            ' this level too.
            If CurrentNode.Nodes.Count > 0 Then
                Dim intNode2 As TreeNode = GetNodeWithItsTaskIndex(CurrentNode, Task, FoundNode)
                If FoundNode Then
                    intNode = intNode2
                    FoundNode = True
                    Exit For
                End If
            End If
        Next CurrentNode
        Return intNode
    End Function

    ''' <summary>
    ''' Returns the task indices of every node under the first root that is not expanded. Leaf nodes
    ''' are never expanded, so they are listed as well.
    ''' </summary>
    Public Function GetCollapsedTaskIndices(TreeView As TreeView) As List(Of String)
        Dim OutputList = New List(Of String)()
        If TreeView.Nodes.Count > 0 Then
            GetCollapsedTaskIndices(OutputList, TreeView.Nodes(0))
        End If
        Return OutputList
    End Function

    Private Sub GetCollapsedTaskIndices(ListOfCollapsedTaskIndices As List(Of String), ParentNode As TreeNode)
        If Not ParentNode.IsExpanded Then
            ' Each tag must be at least 24 characters long, otherwise Substring throws.
            ListOfCollapsedTaskIndices.Add(ParentNode.Tag.ToString().Substring(0, 24))
        End If
        For Each Tn As TreeNode In ParentNode.Nodes
            GetCollapsedTaskIndices(ListOfCollapsedTaskIndices, Tn)
        Next Tn
    End Sub

    Public Sub RestoreCollapsedTaskIndices(ListOfCollapsedTaskIndices As List(Of String), TreeView As TreeView)
        If TreeView.Nodes.Count > 0 Then
            RestoreCollapsedTaskIndices(ListOfCollapsedTaskIndices, TreeView.Nodes(0))
        End If
    End Sub

    ''' <summary>
    ''' Applies the list to the whole subtree: a listed node is collapsed and any other node is
    ''' expanded. The list has to come from GetCollapsedTaskIndices on a tree with the same tags.
    ''' </summary>
    Private Sub RestoreCollapsedTaskIndices(ListOfCollapsedTaskIndices As List(Of String), ParentNode As TreeNode)
        If ListOfCollapsedTaskIndices.Contains(ParentNode.Tag.ToString().Substring(0, 24)) Then
            If ParentNode.IsExpanded Then
                ParentNode.Collapse()
            End If
        Else
            If Not ParentNode.IsExpanded Then
                ParentNode.Expand()
            End If
        End If
        For Each Tn As TreeNode In ParentNode.Nodes
            RestoreCollapsedTaskIndices(ListOfCollapsedTaskIndices, Tn)
        Next Tn
    End Sub

    ''' <summary>
    ''' Unlike the TreeView1 variant, this walks every root and records full tags, and only for
    ''' nodes that have children.
    ''' </summary>
    Public Function GetCollapsedTreeView3Branches() As List(Of String)
        Dim OutputList = New List(Of String)()
        For Each Tn As TreeNode In TreeView3.Nodes
            GetCollapsedTreeView3Branches(OutputList, Tn)
        Next Tn
        Return OutputList
    End Function

    Private Sub GetCollapsedTreeView3Branches(ListOfCollapsedBranches As List(Of String), ParentNode As TreeNode)
        If ParentNode.Nodes.Count > 0 Then
            If Not ParentNode.IsExpanded Then
                ListOfCollapsedBranches.Add(CStr(ParentNode.Tag))
            End If
            For Each Tn As TreeNode In ParentNode.Nodes
                GetCollapsedTreeView3Branches(ListOfCollapsedBranches, Tn)
            Next Tn
        End If
    End Sub

    ''' <summary>
    ''' Reads the comma-separated tags stored under "CollapsedTreeview3Branches". If the read fails,
    ''' the error is swallowed and CollapsedNodes stays empty, so the branches are expanded rather
    ''' than collapsed.
    ''' </summary>
    Private Sub RestoreCollapsedTreeView3Branches()
        Dim CollapsedNodes As String = ""
        Try
            CollapsedNodes = MatchingEstimate.GetInformationText("CollapsedTreeview3Branches", False)
        Catch ex As Exception
            'nothing
        End Try
        Dim CollapsedNodesList As List(Of String) = CollapsedNodes.Split(","c).ToList()
        Me.RestoreCollapsedTreeView3Branches(CollapsedNodesList)
    End Sub

    Private Sub RestoreCollapsedTreeView3Branches(ListOfCollapsedBranches As List(Of String))
        For Each Tn As TreeNode In TreeView3.Nodes
            RestoreCollapsedTreeView3Branches(ListOfCollapsedBranches, Tn)
        Next Tn
    End Sub

    ''' <summary>
    ''' Collapses listed nodes and expands all others, leaves included. Expanding a node without
    ''' children has no visible effect.
    ''' </summary>
    Private Sub RestoreCollapsedTreeView3Branches(ListOfCollapsedBranches As List(Of String), ParentNode As TreeNode)
        If ListOfCollapsedBranches.Contains(CStr(ParentNode.Tag)) Then
            If ParentNode.IsExpanded Then
                ParentNode.Collapse()
            End If
        Else
            If Not ParentNode.IsExpanded Then
                ParentNode.Expand()
            End If
        End If
        For Each Tn As TreeNode In ParentNode.Nodes
            RestoreCollapsedTreeView3Branches(ListOfCollapsedBranches, Tn)
        Next Tn
    End Sub


    ''' <summary>
    ''' The prefix of MacroID selects how the macro is found and run. "#EXTERNAL#" carries its own
    ''' path after the prefix. Every other ID must match a key in the owner's macro dictionary
    ''' exactly, and its value, with every '|' removed, is the macro to run.
    ''' </summary>
    Public Sub RunMacroFromFunctionButton(MacroID As String) Implements QDAPI.IMacrosFrmEstimate.RunMacroFromFunctionButton
        Dim MacroFound As Boolean = False

        Dim MyOwner = MacroOwner

        Dim Macros As Dictionary(Of String, String) = MyOwner.GetAllMacros()
        Dim MacroToRun As String = ""

        If MacroID.StartsWith("#EXTERNAL#") Then
            ' The prefix is 10 characters long. For example, "#EXTERNAL#  macro.txt" gives
            ' "macro.txt" after the Trim.
            MacroToRun = MacroID.Substring(10).Trim()
            MacroToRun = CommonUtility.AdaptPathWithUserNameAndOtherStuff(MacroToRun)
            MacroFound = True
        Else
            For Each Macro As KeyValuePair(Of String, String) In Macros
                If Macro.Key = MacroID Then
                    MacroToRun = Macro.Value.ToString().Replace("|", "")
                    MacroFound = True
                    Exit For
                End If
            Next Macro
        End If


        If Not MacroFound Then
            MsgBox(My.Resources.Resources.MacroDoesntExist, MsgBoxStyle.Critical, My.Resources.Resources.MacroNotFound)
            Exit Sub
        End If

        Dim CallFromContext = MyOwner.GetContextForUserMacros("", False, False)

        Dim ResultStruct As New QDVUserAPI.QDVEstimate.RunMacroEvent()

        ' Only the four known prefixes run anything. A key that exists in the dictionary but has
        ' none of these prefixes reaches the final message instead.
        If MacroID.StartsWith("#MINI#") Then
            EstimateInUserAPIFormat.RunQDVRequest(MacroToRun, 1, 1, 1, ResultStruct)
        ElseIf MacroID.StartsWith("#NORMAL#") Then
            EstimateInUserAPIFormat.RunQDVMacro(MacroToRun, ResultStruct, CallFromContext)
        ElseIf MacroID.StartsWith("#EXCEL#") Then
            EstimateInUserAPIFormat.RunEXCELMacro(MacroToRun, 1, ResultStruct, CallFromContext)
        ElseIf MacroID.StartsWith("#EXTERNAL#") Then
            EstimateInUserAPIFormat.RunQDVMacro(MacroToRun, ResultStruct, CallFromContext)
        Else
            MsgBox("Macro identifier is not recognized!", MsgBoxStyle.Critical)
        End If
        ' An error is shown only when the result carries both a positive error number and a
        ' non-empty message.
        If ResultStruct.ErrorNumber > 0 And ResultStruct.ErrorMessage <> "" Then
            MsgBox(My.Resources.Resources.MessageError & " " & ResultStruct.ErrorNumber.ToString() & vbCrLf & ResultStruct.ErrorMessage, MsgBoxStyle.Critical, My.Resources.Resources.ErrorExecutingMacro)
        End If

    End Sub

    ''' <summary>
    ''' Runs when TreeView1's selection changes. For the "A" and "B" views it first points
    ''' CurrentEnvironment at the task's line-0 row in Minutes for the current progress statement.
    ''' It then moves the active workbook to the node while FromTaskManagement is set, which
    ''' suppresses the workbook selection feedback.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterSelect

        If Me.Disposing OrElse MyDisposing Then Exit Sub

        LeaveEditModeForAllWorkbooks()
        Dim SaveFromTaskManagement As Boolean
        Select Case Me.WhereAmI(False, False)
            Case "A", "B"
                ' Update Current environment
                Dim Index As String = Microsoft.VisualBasic.Left(CStr(e.Node.Tag), 24)

                ' Tags shorter than 24 characters cannot hold a task index, so the query is
                ' skipped. If no matching row exists, CurrentEnvironment keeps its previous
                ' values.
                If Index.Length = 24 Then
                    Using Cmd As New SQLite.SQLiteCommand("Select RowID From Minutes Where ProgressStatementItBelongs = @ProgressStatement AND TaskIndex = @TaskIndex AND Linenumber = 0", Me.MatchingEstimate.EstimateConnection)
                    Cmd.Parameters.AddWithValue("@ProgressStatement", Me.MatchingEstimate.ProgressStatement)
                    Cmd.Parameters.AddWithValue("@TaskIndex", Index)
                    Dim M As Object = Cmd.ExecuteScalar()
                    If M IsNot Nothing Then
                        Dim RowID As Long = CLng(M)
                        Me.CurrentEnvironment.taskindex = Index
                        Me.CurrentEnvironment.linenumber = 0
                        Me.CurrentEnvironment.RowID = RowID
                    End If
                    End Using
                End If

            Case Else
                ' Selections made while a tree drag is in progress are ignored outside the "A" and
                ' "B" views.
                If DragTreeBusy Then Exit Sub
        End Select


        ' The previous flag value is restored in Finally rather than cleared, so a caller that had
        ' already set it keeps it set.
        SaveFromTaskManagement = Me.FromTaskManagement
        Try
            Me.FromTaskManagement = True
            ConformToSelectedtag(e.Node, False)
            ' The summary and Gantt forms are refreshed for every view code except "C2".
            If Me.WhereAmI(True, False) <> "C2" Then
                If Me.frmSum IsNot Nothing Then Me.frmSum.Adapt(frmSummary.type.Selection)
                If Me.frmGantt IsNot Nothing Then Me.frmGantt.SelectTask()
            End If

        Catch ex As Exception
            MyError(ex, True)
        Finally
            Me.FromTaskManagement = SaveFromTaskManagement
        End Try
    End Sub

    ''' <summary>
    ''' Moves the view that is current to the task in the node's tag. The first 24 characters are
    ''' the task index, and the last 5 characters, plus 2, give the row. For example, a tag ending
    ''' in "00003" targets row 5. The last 5 characters must be numeric or CInt throws.
    ''' </summary>
    Friend Sub ConformToSelectedtag(ByRef SelectedNode As TreeNode, Optional ByVal StayInBaseOrHat As Boolean = False)

        If SelectedNode Is Nothing Then Exit Sub


        Dim CurrentTaskIndex As String = ""
        Dim CurrentLineNumber As Integer = 0

        CurrentTaskIndex = Microsoft.VisualBasic.Left(CStr(SelectedNode.Tag), 24)
        CurrentLineNumber = CInt(Microsoft.VisualBasic.Right(CStr(SelectedNode.Tag), 5)) + 2

        Select Case Me.WhereAmI(False, True)
            Case "A", "B"
                Me.clBoq.NavigateToTaskAndRow(CurrentTaskIndex, CurrentLineNumber, -1, False, False)
            Case "D"
            Case "H"
            Case "M"
                ' The minutes view is reopened only for a different task. When StayInBaseOrHat is
                ' True, it is reopened only if the task shown now starts with "001".
                If Me.clMinutes.GetActualTaskIndex <> CurrentTaskIndex And (Not StayInBaseOrHat OrElse Me.clMinutes.GetActualTaskIndex.StartsWith("001")) Then
                    Me.clMinutes.OpenView(CurrentTaskIndex, False)
                End If
            Case "N"
                If Me.clNomen.GetActualTaskIndex <> CurrentTaskIndex Then
                End If
            Case "P2"
                If clGantt.GetActualTaskIndex <> CurrentTaskIndex Then
                End If
            Case "C1"
                ' For "C1", the target depends on which workbook view CurrentViewInBoQ holds, and
                ' the same BoQ and minutes rules as above apply.
                If CurrentViewInBoQ Is Me.wbViewBoQ Then
                    If Me.clBoq IsNot Nothing Then
                        Me.clBoq.NavigateToTaskAndRow(CurrentTaskIndex, CurrentLineNumber, -1, False, False)


                    End If
                ElseIf CurrentViewInBoQ Is Me.wbViewMinutes Then
                    If Me.clMinutes.GetActualTaskIndex <> CurrentTaskIndex And (Not StayInBaseOrHat OrElse Me.clMinutes.GetActualTaskIndex.StartsWith("001")) Then
                        Me.clMinutes.OpenView(CurrentTaskIndex, False)
                    End If
                End If

        End Select
    End Sub

#End Region


End Class
End Namespace
