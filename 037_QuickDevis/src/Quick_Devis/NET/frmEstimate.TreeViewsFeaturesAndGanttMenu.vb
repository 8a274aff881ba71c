' Routes context-menu and double-click actions on the overhead, minutes, nomenclature, planner and
' WBS views to the helper object for the active area. WhereAmI and WhereAmI2 turn the selected tab
' and the last-focused workbook view into a short area code, and the handlers check that code. The
' side trees are also rebuilt here. TreeView3 comes from the estimate's database tree, refilled
' through a timer, and its selection is restored from WantedArticleInDatabaseView. TreeView4 lists
' group-header rows read from SQLite, and AdaptTreeView chooses which of the three trees is
' visible. Deactivation disposes floating windows and detaches this estimate from the main form,
' while the Gantt, WBS and call-off contract toggles update the estimate and then the tab pages or
' BoQ columns.
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports MelneRia
Imports MelneRia.EstimateSchemeDefinition
Imports GemBox.Spreadsheet
Imports Elegant.Ui
Imports System.ComponentModel
Imports QDAPI
Imports System.Threading.Thread
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports QDVMacroHandling
Imports QDVUserAPI
Imports System.Data.SQLite
Imports ResourcesQDV = My.Resources.Resources
Imports ResourcesDbase = My.Resources.Resources

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements IEstimateOptions, IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider


#Region "Overhead Context Menu"

    'PROCEDURE	: DeleteRowsOVHToolStripMenuItem_Click
    Private Sub DeleteRowsOVHToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DeleteRowsOVHToolStripMenuItem.Click
        'Get Cursor position
        Dim AreaWbView As String = Me.WhereAmI(False)
        'If the view area clicked is an overheadview
        If AreaWbView = "O" Then
            ' Acts only when WhereAmI(False) reports "O". With exact False, the WBS tab is
            ' resolved through LastFocusedWbView, so an overhead view last focused inside the WBS
            ' tab also qualifies, not only the overhead tab itself.
            clOverhead.DeleteRows(False)
        End If
    End Sub

    'PROCEDURE	: InsertRowsOVHToolStripMenuItem_Click
    Private Sub InsertRowsOVHToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InsertRowsOVHToolStripMenuItem.Click
        'Get Cursor position
        Dim AreaWbView As String = Me.WhereAmI(False)
        'If the view area clicked is an overheadview
        If AreaWbView = "O" Then
            clOverhead.InsertRows(False)
        End If
    End Sub

    'PROCEDURE	: DeleteUserSheetToolStripMenuItem_Click
    Private Sub DeleteUserSheetToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DeleteUserSheetToolStripMenuItem.Click
        'Get Cursor position
        Dim AreaWbView As String = Me.WhereAmI(False)
        'If the view area clicked is an overheadview
        If AreaWbView = "O" Then
            clOverhead.clGuiConnector.DeleteSheet()
        End If
    End Sub

    'PROCEDURE	: RenameUserSheetToolStripMenuItem_Click
    Private Sub RenameUserSheetToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles RenameUserSheetToolStripMenuItem.Click
        'Get Cursor position
        Dim AreaWbView As String = Me.WhereAmI(False)
        'If the view area clicked is an overheadview
        If AreaWbView = "O" Then
            clOverhead.clGuiConnector.RenameSheet()
        End If
    End Sub

    'PROCEDURE	: PropertiesToolStripMenuItem1_Click
    Private Sub PropertiesToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles PropertiesToolStripMenuItem1.Click
        ' Unlike the sibling overhead handlers, this one calls the overhead helper without
        ' checking the area code first.
        clOverhead.EditProperties()
    End Sub

    'PROCEDURE	: wbViewOverhead_MyDoubleClick
    'double click handler for overhead workbook
    Private Sub wbViewOverhead_MyDoubleClick(sender As MelneRia.MyWorkbookView, e As MelneRia.MyWorkbookView.myEventParams) Handles wbViewOverhead.MyDoubleClick
        clOverhead.DoubleClick()
    End Sub

    Private Sub wbViewOverhead_MyDelete(sender As MelneRia.MyWorkbookView, e As MelneRia.MyWorkbookView.myEventParams) Handles wbViewOverhead.MyDelete

    End Sub

    'PROCEDURE	: SetResetTargetValueMenuItem_Click

    Private Sub SetResetTargetValueMenuItem_Click(sender As System.Object, e As System.EventArgs)
        'Get Cursor position
        Dim AreaWbView As String = Me.WhereAmI(False)
        'If the view area clicked is an minutes view
        If AreaWbView = "M" Then
            ' Acts only for the "M" code, which WhereAmI(False) also returns for the D and H tabs
            ' and for a minutes view last focused in the WBS tab.
            clMinutes.SetResetTargetValue()
        End If
    End Sub

    'PROCEDURE	: ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem_Click
    Private Sub ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem.Click
        'Get Cursor position
        Dim AreaWbView As String = Me.WhereAmI(False)
        'If the view area clicked is an minutes view
        If AreaWbView = "M" Then
            clMinutes.DbaseImposeEstimateScheme()
        End If
    End Sub

    Private Sub ContextMenuMinutes_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuMinutes.Opening

    End Sub

    'PROCEDURE	: CopyToolStripMenuItem1_Click
    Private Sub CopyToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles CopyToolStripMenuItem1.Click
        'Get Cursor position
        Dim AreaWbView As String = Me.WhereAmI(False)
        'If the view area clicked is a minutes view
        Select Case AreaWbView
            ' "C2" comes from a WBS tab whose last-focused view is wbViewWBSMinutes, "N" from the
            ' nomenclature tab or a nomenclature view focused in the WBS tab, and "P2" from the
            ' planner minutes tab; any other code leaves the click without effect.
            Case "C2"
                clWBSMinutes.CopyCell()
            Case "N"
                clNomen.CopyCell()
            Case "P2"
                clGantt.CopyCell()
        End Select
    End Sub

    'PROCEDURE	: PasteToolStripMenuItem1_Click
    Private Sub PasteToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles PasteToolStripMenuItem1.Click
        'Get Cursor position
        Dim AreaWbView As String = Me.WhereAmI(False)
        'If the view area clicked is a minutes view
        Select Case AreaWbView
            ' Same area dispatch as the copy handler, and each of the three helpers receives the
            ' same arguments: Nothing, the paste-cell resource text and False.
            Case "C2"
                clWBSMinutes.PasteCell(Nothing, ResourcesQDV.ContextMenu_PasteCell, False)
            Case "N"
                clNomen.PasteCell(Nothing, ResourcesQDV.ContextMenu_PasteCell, False)
            Case "P2"
                clGantt.PasteCell(Nothing, ResourcesQDV.ContextMenu_PasteCell, False)
        End Select
    End Sub

    'PROCEDURE	: CopyDownToolStripMenuItem_Click
    Private Sub CopyDownToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CopyDownToolStripMenuItem.Click
    End Sub
#End Region

    ''' <summary>
    ''' Refines the "C1" code, meaning the WBS tab in its first layout, with a letter for the view
    ''' that CurrentViewInBoQ holds. For example, wbViewNomen gives "C1N". Any other code, or a
    ''' CurrentViewInBoQ that is none of the four views, is returned unchanged. It calls WhereAmI
    ''' with exact True, so on the WBS tab only "C1", "C2" or "X" can come back.
    ''' </summary>
    Friend Function WhereAmI2(Optional ShowDistinctD As Boolean = False) As String
        Dim Res As String = Me.WhereAmI(True, ShowDistinctD)
        If Res = "C1" Then
            If CurrentViewInBoQ Is Nothing Then
                Res = "C1"
            ElseIf CurrentViewInBoQ Is wbViewBoQ Then
                Res = "C1B"
            ElseIf CurrentViewInBoQ Is wbViewMinutes Then
                Res = "C1M"
            ElseIf CurrentViewInBoQ Is wbViewNomen Then
                Res = "C1N"
            ElseIf CurrentViewInBoQ Is wbViewOverhead Then
                Res = "C1O"
            End If
        End If
        Return Res
    End Function

    '' where am I in WorkBook view ?
    Friend Function WhereAmI(Optional exact As Boolean = False, Optional ShowDistinctDandH As Boolean = False) As String
        ' "X" is what is returned when there is no selected tab, the tab has no Tag, the tag is
        ' unknown, or, in exact mode on the WBS tab, WBSView is neither 1 nor 2.
        Dim Res As String = "X"
        If TabControl1.SelectedTab Is Nothing OrElse TabControl1.SelectedTab.Tag Is Nothing Then
            Return Res
        End If
        ' The tab's Tag is compared as a string code. Most codes are returned as they are, while
        ' C, D, H and P are translated below.
        Select Case TabControl1.SelectedTab.Tag
            Case "A"
                Res = "A"
            Case "B"
                Res = "B"
            Case "C"
                ' tab WBS is selected
                If exact Then
                    ' In exact mode the WBS tab reports only which of its two layouts WBSView
                    ' selects, ignoring which view last had focus.
                    Select Case WBSView
                        Case 1
                            Res = "C1"
                        Case 2
                            Res = "C2"
                    End Select
                    Return Res
                End If
                ' determine where we were in WBS the last time ?
                If LastFocusedWbView Is wbViewBoQ Then
                    Res = "B"
                ElseIf LastFocusedWbView Is wbViewMinutes Then
                    ' A minutes view showing its Hat view type gives "H" only when the caller asks
                    ' for distinct codes; otherwise it counts as plain minutes, "M".
                    If ShowDistinctDandH AndAlso clMinutes IsNot Nothing AndAlso clMinutes.ActualViewType = clMinutes.ViewType.Hat Then
                        Res = "H"
                    Else
                        Res = "M"
                    End If
                ElseIf LastFocusedWbView Is wbViewNomen Then
                    Res = "N"
                ElseIf LastFocusedWbView Is wbViewOverhead Then
                    Res = "O"
                ElseIf LastFocusedWbView Is wbViewWBSMinutes Then
                    Res = "C2"
                Else
                    Res = "C1"
                End If
            Case "M"
                Res = "M"
            Case "D"
                ' The D and H tabs collapse to "M" unless ShowDistinctDandH is True, so handlers
                ' that test for "M" also run on those tabs.
                If ShowDistinctDandH Then
                    Res = "D"
                Else
                    Res = "M"
                End If
            Case "H" ' handle H code like D, it is wrong to return M
                If ShowDistinctDandH Then
                    Res = "H"
                Else
                    Res = "M"
                End If
            Case "P"
                ' The code depends on which right-hand planner page PlannerTab holds. If it
                ' matches none of the five, Res stays "X".
                If PlannerTab Is TabRightPlanner Then
                    Res = "P1"
                ElseIf PlannerTab Is TabRightResourceChart Then
                    Res = "PRC"
                ElseIf PlannerTab Is TabRightResources Then
                    Res = "PR"
                ElseIf PlannerTab Is TabRightSkills Then
                    Res = "PSK"
                ElseIf PlannerTab Is TabRightPlannerMinutes Then
                    Res = "P2"
                End If
            Case "N"
                Res = "N"
            Case "O"
                Res = "O"
            Case "R"
                Res = "R"
            Case Else
                Res = "X"
        End Select
        Return Res
    End Function

    Private Sub frmEstimate_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Each floating helper window is disposed and its field set to Nothing, so that the next
        ' use creates a new instance; for example, the summary handler tests frmSum Is Nothing.
        If frmGantt IsNot Nothing Then
            frmGantt.Dispose()
            frmGantt = Nothing
        End If
        If frmSum IsNot Nothing Then
            frmSum.Dispose()
            frmSum = Nothing
        End If
        If FormulaEditor IsNot Nothing Then
            FormulaEditor.Dispose()
            FormulaEditor = Nothing
        End If
        If frmAnomalies IsNot Nothing Then
            frmAnomalies.Dispose()
            frmAnomalies = Nothing
        End If
        CloseBookmarksWindwow()
        CloseMissingListWindow()
        CloseAllVersionsWindow()
        CloseMultiReportsWindow()
        If MinutesSearch IsNot Nothing Then
            MinutesSearch.Dispose()
            MinutesSearch = Nothing
        End If
        If GeneralSearch IsNot Nothing Then
            GeneralSearch.Dispose()
            GeneralSearch = Nothing
        End If
        If Glossary IsNot Nothing Then
            Glossary.Dispose()
            Glossary = Nothing
        End If
        ' Detaching from shared main-form commands happens only when the form is an MDI child.
        ' Just one of the three branches runs, with the embedded minutes workbook checked before
        ' the embedded BoQ, and only the non-embedded case calls UnSubscribeCommandsEvents here.
        If MdiParent IsNot Nothing Then
            If clMinutes IsNot Nothing AndAlso clMinutes.IsEmbeddedWorkbook Then
                clMinutes.clEmbed.DisConnectFromGui()
            ElseIf clBoq IsNot Nothing AndAlso clBoq.IsEmbeddedWorkbook Then
                clBoq.clEmbed.DisConnectFromGui()
            Else
                UnSubscribeCommandsEvents()
            End If
            If clReports IsNot Nothing AndAlso clReports.IsHeader Then
                clReports.DisConnectFromGui()
            End If
            If clReports IsNot Nothing Then
                ' An overhead report has its editing ended with StartEditEndEdit(False), and
                ' command events are then unsubscribed for it as well.
                If TypeOf (clReports) Is clReportsOverhead Then
                    clReports.StartEditEndEdit(False)
                    UnSubscribeCommandsEvents()
                End If
            End If
            If clBottom IsNot Nothing Then
                clBottom.DisConnectFromGui()
            End If
            If clOverhead IsNot Nothing AndAlso clOverhead.clGuiConnector IsNot Nothing Then
                clOverhead.clGuiConnector.DisConnectAll()
            End If
            ' Clears the main form's print objects, profile and free-text labels and version
            ' button, and sets the unlock toggle from this estimate's Transparency, so no state
            ' from this estimate stays shown.
            If MainForm IsNot Nothing Then
                MainForm.RemoveAllPrintObjects()
                MainForm.UserProfileLabel.Text = ""
                MainForm.lblFreeText.Text = ""
                MainForm.UpdateBtnVersion("", 0, False)
                MainForm.UpdateTglUnlockForParent(MatchingEstimate.Transparency)
            End If
        End If
    End Sub

    Friend Sub RepaintTreeView3()
        ' A rebuild is needed only when the estimate has no database tree yet or flags
        ' MustAdaptDbaseTree; otherwise nothing happens.
        If MatchingEstimate.DbaseTree Is Nothing OrElse MatchingEstimate.MustAdaptDbaseTree Then
            ' The timer is stopped and restarted, so repeated calls inside one interval restart
            ' the countdown, and one refill runs at the next Tick.
            If Treeview3Timer.Enabled Then Treeview3Timer.Stop()
            Dim DbaseChanged As Boolean
            MatchingEstimate.GetDatabaseofEstimateTree(DbaseTreeBound, DbaseChanged)
            If DbaseChanged Then
                clUndo.InitUndoStack()
            End If
            'if the undo list has changed on oter estimates we reinit undo on that estimate. The problmen with that is that 
            ' events in monitorundo are not triggered since you work in treview. So pe have to readd event handlers to recreate accurate undo stacks.
            Treeview3Timer.Start()
        End If
    End Sub

    Private Sub Treeview3Timer_Tick(sender As Object, e As System.EventArgs) Handles Treeview3Timer.Tick
        ' Disabling the timer first makes each Start produce a single refill. The refill reselects
        ' WantedArticleInDatabaseView, the tag of the node last wanted.
        Treeview3Timer.Enabled = False
        FillTreeView3AndSelectNode(WantedArticleInDatabaseView)
    End Sub

    ''' <summary>
    ''' ArticleName is a node tag: "#Branch#" plus a key, "#Articles#" plus a key, "#NotNamed#", or
    ''' a plain set name. Treeview3FillingBusy stays True for the whole rebuild and is cleared in
    ''' Finally, even if the fill throws.
    ''' </summary>
    Friend Sub FillTreeView3AndSelectNode(ArticleName As String)
        Treeview3FillingBusy = True
        Try
            ' Builds the database tree on demand when the timer path was skipped, resetting the
            ' undo stack if the database changed, just as RepaintTreeView3 does.
            If MatchingEstimate.DbaseTree Is Nothing Then
                Dim DBaseChanged As Boolean
                MatchingEstimate.GetDatabaseofEstimateTree(DbaseTreeBound, DBaseChanged)
                If DBaseChanged Then
                    clUndo.InitUndoStack()
                End If
            End If
            TreeView3.BeginUpdate()

            Dim CollapsedBranches As List(Of String) = Nothing
            Dim OldTopNode As String = ""
            Dim TopNodeBranch As TreeNode = Nothing
            ' Before the nodes are cleared, the tag of the top visible node and the list of
            ' collapsed branches are saved, so scroll position and collapse state can be reapplied
            ' to the new nodes.
            If TreeView3.TopNode IsNot Nothing Then OldTopNode = CStr(TreeView3.TopNode.Tag)
            If TreeView3.Nodes.Count > 0 Then
                CollapsedBranches = GetCollapsedTreeView3Branches()
            End If
            TreeView3.Nodes.Clear()
            TreeView3.FullRowSelect = False
            TreeView3Nodes.Clear()
            Dim Found As Boolean = False
            Dim BranchFound As Boolean = False
            Dim ArticlesFound As Boolean = False
            Dim SetFound As Boolean = False
            Dim NotNamedFound As Boolean = False
            ' Strips the prefix and remembers the kind. "#Branch#" is 8 characters and
            ' "#Articles#" is 10, so "#Articles#Main" gives ArticlesFound with ArticleName "Main".
            ' "#NotNamed#" keeps its text, and anything else, including an empty string, is
            ' treated as a set name.
            If ArticleName.StartsWith("#Branch#") Then
                BranchFound = True
                ArticleName = ArticleName.Substring(8)
            ElseIf ArticleName.StartsWith("#Articles#") Then
                ArticlesFound = True
                ArticleName = ArticleName.Substring(10)
            ElseIf ArticleName.StartsWith("#NotNamed#") Then
                NotNamedFound = True
            Else
                SetFound = True
            End If
            ' A child is added under ParentNode.TreeNode, which is set when the parent is visited,
            ' so the tree must enumerate parents before their children.
            For Each BranchNode As DbaseNode In MatchingEstimate.DbaseTree
                Dim BranchTreeNode As TreeNode
                If BranchNode.ParentNode Is Nothing Then
                    ' Root branches show only their key, and child branches show
                    ' "Key-[Description]" when a description exists; for example, key "A1" with
                    ' description "Pumps" gives "A1-[Pumps]". The tag is "#Branch#" plus the key
                    ' in both cases.
                    BranchTreeNode = TreeView3.Nodes.Add(BranchNode.Key)
                Else
                    If BranchNode.Description <> "" Then
                        BranchTreeNode = BranchNode.ParentNode.TreeNode.Nodes.Add(BranchNode.Key & "-[" & BranchNode.Description & "]")
                    Else
                        BranchTreeNode = BranchNode.ParentNode.TreeNode.Nodes.Add(BranchNode.Key)
                    End If
                End If
                BranchNode.TreeNode = BranchTreeNode
                BranchTreeNode.ImageIndex = 28
                BranchTreeNode.SelectedImageIndex = 29
                BranchTreeNode.Tag = "#Branch#" & BranchNode.Key
                ' Any node whose tag equals the saved top-node tag becomes the new top node; if
                ' several match, the last one wins.
                If CStr(BranchTreeNode.Tag) = OldTopNode Then TopNodeBranch = BranchTreeNode
                TreeView3Nodes.Add(CStr(BranchTreeNode.Tag), BranchTreeNode)
                ' Only the first match is selected. Once Found is True, later nodes with the same
                ' key are not selected.
                If Not Found Then
                    If BranchFound Then
                        If BranchNode.Key = ArticleName Then
                            TreeView3.SelectedNode = BranchTreeNode
                            Found = True
                        End If
                    End If
                End If
                ' A not-named node is added only under root branches, and only if the tree reports
                ' not-named articles. An empty ArticleName is replaced here with "#NotNamed#",
                ' which makes this node the default selection.
                If BranchNode.ParentNode Is Nothing AndAlso MatchingEstimate.DbaseTree.HasNotNamedArticles Then
                    Dim NotNamedTreeNode As TreeNode = BranchTreeNode.Nodes.Add(ResourcesQDV.NotNamed)
                    NotNamedTreeNode.ImageIndex = 30
                    NotNamedTreeNode.SelectedImageIndex = 31
                    NotNamedTreeNode.Tag = "#NotNamed#"
                    If CStr(NotNamedTreeNode.Tag) = OldTopNode Then TopNodeBranch = NotNamedTreeNode
                    TreeView3Nodes.Add(CStr(NotNamedTreeNode.Tag), NotNamedTreeNode)
                    If ArticleName = "" Then
                        ArticleName = "#NotNamed#"
                        NotNamedFound = True
                    End If
                    If Not Found Then
                        If NotNamedFound Then
                            TreeView3.SelectedNode = NotNamedTreeNode
                            Found = True
                        End If
                    End If
                End If
                ' An Articles node is added only when the branch has both articles and sets. If
                ' ArticleName is still empty it takes this branch's key, so the first such branch
                ' becomes the selection.
                If BranchNode.Articles IsNot Nothing AndAlso BranchNode.Articles.Count > 0 AndAlso BranchNode.Sets IsNot Nothing AndAlso BranchNode.Sets.Count > 0 Then
                    Dim ArticlesTrNode As TreeNode = BranchTreeNode.Nodes.Add(ResourcesQDV.Articles)
                    ArticlesTrNode.ImageIndex = 30
                    ArticlesTrNode.SelectedImageIndex = 31
                    ArticlesTrNode.Tag = "#Articles#" & BranchNode.Key
                    If CStr(ArticlesTrNode.Tag) = OldTopNode Then TopNodeBranch = ArticlesTrNode
                    TreeView3Nodes.Add(CStr(ArticlesTrNode.Tag), ArticlesTrNode)
                    If ArticleName = "" Then
                        ArticleName = BranchNode.Key
                        ArticlesFound = True
                    End If
                    If Not Found Then
                        If ArticlesFound Then
                            If BranchNode.Key = ArticleName Then
                                TreeView3.SelectedNode = ArticlesTrNode
                                Found = True
                            End If
                        End If
                    End If
                End If
                ' Set nodes are tagged with the bare set name, with no prefix. If no earlier node
                ' claimed the empty name, the first set visited becomes the default selection.
                If BranchNode.Sets IsNot Nothing Then
                    For Each ArticleSet As String In BranchNode.Sets
                        Dim SetTreeNode As TreeNode = BranchTreeNode.Nodes.Add(ArticleSet)
                        SetTreeNode.ImageIndex = 32
                        SetTreeNode.SelectedImageIndex = 33
                        SetTreeNode.Tag = ArticleSet
                        If CStr(SetTreeNode.Tag) = OldTopNode Then TopNodeBranch = SetTreeNode
                        TreeView3Nodes.Add(CStr(SetTreeNode.Tag), SetTreeNode)
                        If ArticleName = "" Then
                            ArticleName = ArticleSet
                            SetFound = True
                        End If
                        If Not Found Then
                            If SetFound Then
                                If ArticleName = ArticleSet Then
                                    TreeView3.SelectedNode = SetTreeNode
                                    Found = True
                                End If
                            End If
                        End If
                    Next
                End If
            Next
            ' When nothing matched, for example a set that no longer exists, the first root node
            ' is selected and the wanted view is reset to the main database branch tag.
            If Not Found Then
                TreeView3.SelectedNode = TreeView3.Nodes(0)
                WantedArticleInDatabaseView = "#Branch#" & ResourcesDbase.DbaseMain
            Else
                ' Rebuilds the prefixed tag for the next refill, testing the flags in a fixed
                ' order. An empty starting name sets both SetFound and NotNamedFound, so
                ' "#NotNamed#" wins over the set name in that case.
                If BranchFound Then
                    WantedArticleInDatabaseView = "#Branch#" & ArticleName
                ElseIf ArticlesFound Then
                    WantedArticleInDatabaseView = "#Articles#" & ArticleName
                ElseIf NotNamedFound Then
                    WantedArticleInDatabaseView = "#NotNamed#"
                ElseIf SetFound Then
                    WantedArticleInDatabaseView = ArticleName
                End If
            End If
            ' Collapse state and the top node are reapplied after all nodes exist, since the saved
            ' references are tags and the old nodes are gone.
            If CollapsedBranches IsNot Nothing Then
                RestoreCollapsedTreeView3Branches(CollapsedBranches)
            End If
            If TopNodeBranch IsNot Nothing Then
                TreeView3.TopNode = TopNodeBranch
            End If
        Finally
            TreeView3.EndUpdate()
            Treeview3FillingBusy = False
        End Try
    End Sub


    ''' <summary>
    ''' Builds a two-level tree. A root "main" node tagged 0 has one child per group-header row
    ''' whose TaskIndex equals a fixed marker, each tagged with its LineNumber. The ORDER BY keeps
    ''' the children ascending, which SelectCorrespondingGroupInTreeView4 depends on.
    ''' </summary>
    Friend Sub RepaintTreeView4()
        Treeview4FillingBusy = True
        Try
            TreeView4.BeginUpdate()

            Dim Command As New SQLiteCommand("", MatchingEstimate.EstimateConnection)
            Command.CommandText = "Select LineNumber, Description, ReferenceToInternalArticle from Minutes where " & _
                                  "ProgressStatementItBelongs = " & MatchingEstimate.ProgressStatement & _
                                  " AND TaskIndex = 'ZZZZZZZZZZZZZZZZZZZZZZZZ' AND IsGroupHeader = 1 order by LineNumber"
            Dim MainDa As New SQLiteDataAdapter(Command)
            Dim MainDt As New DataTable
            MainDa.Fill(MainDt)

            TreeView4.Nodes.Clear()
            TreeView4.FullRowSelect = False
            TreeView4.HideSelection = False
            Dim MainTrNode As TreeNode = TreeView4.Nodes.Add(ResourcesQDV.HatMain)
            MainTrNode.Tag = 0
            MainTrNode.ImageIndex = 28
            MainTrNode.SelectedImageIndex = 29
            For Each mRow As DataRow In MainDt.Rows
                Dim LineNumber As Integer = CInt(mRow(0))
                Dim Description As String = CStr(mRow(1))
                Dim ArticleReference As String = CStr(mRow(2))
                ' When a group header references an internal article, its text becomes the
                ' Description of the row that has the other TaskIndex marker and the same
                ' InternalArticleName. The same command object is reused with new text and a
                ' cleared parameter list.
                If ArticleReference <> "" Then
                    Command.CommandText = "Select Description from Minutes Where " & _
                                          "ProgressStatementItBelongs = " & MatchingEstimate.ProgressStatement & " AND " & _
                                          "TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND " & _
                                          "InternalArticleName = @InternalArticleName"
                    Command.Parameters.Clear()
                    Command.Parameters.AddWithValue("@InternalArticleName", ArticleReference)
                    Description = CStr(Command.ExecuteScalar)
                End If
                Dim HatTrNode As TreeNode = MainTrNode.Nodes.Add(Description)
                HatTrNode.Tag = LineNumber
                HatTrNode.ImageIndex = 30
                HatTrNode.SelectedImageIndex = 31
            Next
            TreeView4.ExpandAll()
            ' After the rebuild, the group holding LineNrForTreeview4 is selected again.
            SelectCorrespondingGroupInTreeView4(LineNrForTreeview4)
        Finally
            TreeView4.EndUpdate()
            Treeview4FillingBusy = False
        End Try
    End Sub

    Friend Sub SelectCorrespondingGroupInTreeView4(LineNumber As Integer)
        Dim PreviousTrNode As TreeNode = Nothing
        If TreeView4.Nodes.Count > 0 Then
            For Each TrNode As TreeNode In TreeView4.Nodes.Item(0).Nodes
                If TrNode.Tag > LineNumber Then
                    If PreviousTrNode IsNot Nothing Then
                        TreeView4.SelectedNode = PreviousTrNode
                        TreeView4.SelectedNode.EnsureVisible()
                        LineNrForTreeview4 = LineNumber
                        Return
                    Else
                        Continue For
                    End If
                Else
                    PreviousTrNode = TrNode
                End If
            Next
            If PreviousTrNode IsNot Nothing Then
                TreeView4.SelectedNode = PreviousTrNode
                TreeView4.SelectedNode.EnsureVisible()
                LineNrForTreeview4 = LineNumber
            End If
        End If
    End Sub

    Friend Sub AdaptDescriptionInTreeView4(Description As String, LineNumber As Integer)
        If TreeView4.Nodes.Count > 0 Then
            ' Renames every child group whose tag equals LineNumber; the root node is not checked.
            For Each TrNode As TreeNode In TreeView4.Nodes.Item(0).Nodes
                If TrNode.Tag = LineNumber Then
                    TrNode.Text = Description
                End If
            Next
        End If
    End Sub

    Private Sub AdaptTreeView()
        Dim MyView As String = WhereAmI2()
        ' TreeView1 is enabled only when no embedded minutes or BoQ workbook and no bottom sheet
        ' is loaded. Its enabled state is left untouched in the nomenclature views.
        If MyView <> "N" AndAlso MyView <> "C1N" Then 'for views where TreeView1 is not shown, I can not find a reason why it must be disbled
            If (clMinutes IsNot Nothing AndAlso clMinutes.IsEmbeddedWorkbook) OrElse _
               (clBoq IsNot Nothing AndAlso clBoq.IsEmbeddedWorkbook) OrElse _
                clBottom IsNot Nothing Then
                'for embedded sheets or bottom sheet the WBS of the host estimate must be not accessible, it is not allowed to add a group of task colum, for instance
                TreeView1.Enabled = False
            Else
                TreeView1.Enabled = True
            End If

        End If
        ' Uses distinct codes, so the Hat code "H" shows TreeView4, "D" shows TreeView3 and every
        ' other area shows TreeView1. "H" also arises from a Hat minutes view focused in the WBS
        ' tab.
        Select Case WhereAmI(False, True)
            Case "H"
                TreeView1.Visible = False
                TreeView3.Visible = False
                TreeView4.Visible = True
            Case "D"
                TreeView3.Visible = True
                TreeView1.Visible = False
                TreeView4.Visible = False
            Case Else
                TreeView1.Visible = True
                TreeView3.Visible = False
                TreeView4.Visible = False
        End Select
    End Sub


    Private Sub wbViewMinutes_MyDoubleClick(sender As MelneRia.MyWorkbookView, e As MelneRia.MyWorkbookView.myEventParams) Handles wbViewMinutes.MyDoubleClick
        ' Although raised by wbViewMinutes, the double click is sent to the helper for the current
        ' area code, so areas C2, N and P2 reach their own helpers; any other area ignores it.
        Dim AreaWbView As String = Me.WhereAmI(False)
        Select Case AreaWbView
            Case "C2"
                clWBSMinutes.DoubleClick()
            Case "M"
                clMinutes.DoubleClick()
            Case "N"
                clNomen.DoubleClick()
            Case "P2"
                clGantt.DoubleClick()
        End Select
    End Sub

    Friend Sub CreateGanttFeature(ByVal TypeOfGantt As Estimate.EGantt)
        ' The tab pages are updated only after the estimate has created the feature, so
        ' HideOrShowTabPages sees the new state.
        MatchingEstimate.CreateGanttFeature(TypeOfGantt)
        ' if it is necessary show Gantt Tab, if is not necessary Hide Gantt Tab
        HideOrShowTabPages()
    End Sub

    Friend Sub CreateCallOffContract(Mode As QDAPI.Estimate.IdiqModeKind)
        ' Order matters: the estimate is switched first, then target-value handling is turned off,
        ' forced-in-BoQ marks are removed and all links are deleted. Only the two CoC modes show
        ' the CoC columns in the BoQ; every other mode hides them.
        MatchingEstimate.CreateCallOffContract(Mode)
        EstimateCalc.SetMustHandleTargetValue(False)
        MatchingEstimate.RemoveForcedInBoq()
        MatchingEstimate.DeleteAllLinks(True)
        Select Case Mode
            Case Estimate.IdiqModeKind.CoCWithoutTarget, Estimate.IdiqModeKind.CoCWithTarget
                clBoq.UnhideCoCColumns()
            Case Else
                clBoq.HideCoCColumns()
        End Select

    End Sub

    Public Sub SetUseTargetValue(UseTargetValue As Boolean) Implements QDAPI.IMacrosFrmEstimate.SetUseTargetValue
        ' Writes the flag through SetMustHandleTargetValue, while the getter below reads it
        ' through the overhead-based getter.
        EstimateCalc.SetMustHandleTargetValue(UseTargetValue)
    End Sub
    Public Function GetTheTargetValueFlag() As Boolean Implements QDAPI.IMacrosFrmEstimate.GetTheTargetValueFlag
        Return EstimateCalc.GetMustHandleTargetValueFromOverhead
    End Function
    Friend Sub RemoveCallOffContract()
        ' Removing the contract always hides the CoC columns in the BoQ.
        MatchingEstimate.RemoveCallOffContract()
        clBoq.HideCoCColumns()
    End Sub

    Friend Sub RemoveGanttFeature()
        ' The planner is uninitialized before the estimate drops the feature. PlannerTab is reset
        ' to TabRightPlanner, so WhereAmI reports "P1" rather than a page that no longer applies.
        clPlanner.UnInitialize()
        MatchingEstimate.RemoveGanttFeature()
        HideOrShowTabPages()
        If clGantt IsNot Nothing Then
            clGantt.Dispose()
            clGantt = Nothing
            PlannerTab = TabRightPlanner
        End If

    End Sub

    Friend Sub CreateWBSFeature()
        MatchingEstimate.CreateWBSFeature()
        ' if it is necessary show WBS Tab, if is not necessary Hide WBS Tab
        HideOrShowTabPages()
    End Sub

    Friend Sub RemoveWBSFeature()
        ' WBSView is reset to 1 once the WBS minutes helper is disposed, so the exact WhereAmI
        ' gives "C1" and no longer points at the removed layout.
        MatchingEstimate.RemoveWBSFeature()
        ' if it is necessary show WBS Tab, if is not necessary Hide WBS Tab
        HideOrShowTabPages()
        If clWBSMinutes IsNot Nothing Then
            clWBSMinutes.Dispose()
            clWBSMinutes = Nothing
            WBSView = 1
        End If
    End Sub

#Region "gantt task context menu"
    Private Sub EditTaskToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles EditTaskToolStripMenuItem.Click
        clPlanner.EditItem()
    End Sub
    Private Sub CutTasksToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CutTasksToolStripMenuItem.Click
        clPlanner.Cut()
    End Sub
    Private Sub CopyTaskssToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CopyTaskssToolStripMenuItem.Click
        clPlanner.Copy()
    End Sub
    Private Sub PasteTaskssToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PasteTaskssToolStripMenuItem.Click
        ' Plain paste passes False, the same argument as paste-above; only paste-below passes
        ' True.
        clPlanner.Paste(False)
    End Sub
    Private Sub PasteTasksBelowsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PasteTasksBelowsToolStripMenuItem.Click
        clPlanner.Paste(True)
    End Sub
    Private Sub PasteTasksAbovesToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles PasteTasksAbovesToolStripMenuItem.Click
        clPlanner.Paste(False)
    End Sub
    Private Sub InsertTaskToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InsertTaskToolStripMenuItem.Click
        clPlanner.InsertTaskInGantt()
    End Sub
    Private Sub InsertGroupToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InsertGroupToolStripMenuItem.Click
        clPlanner.InsertGroupInGantt()
    End Sub
    Private Sub DeleteTaskOrGroupToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DeleteTaskOrGroupToolStripMenuItem.Click
        clPlanner.DeleteInGantt()
    End Sub
    Private Sub FindToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles FindToolStripMenuItem1.Click
        clPlanner.Search()
    End Sub
    Private Sub FindNextToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles FindNextToolStripMenuItem.Click
        clPlanner.SearchNext()
    End Sub
    Private Sub SelectAllToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SelectAllToolStripMenuItem.Click
        clPlanner.SelectAll()
    End Sub
    Private Sub InverseSelectionToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InverseSelectionToolStripMenuItem.Click
        clPlanner.InverseSelection()
    End Sub
    Private Sub ShowMinutesOfToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ShowMinutesOfToolStripMenuItem.Click
        ' edit the minutes of the current line of gantt
        SwitchPlannerView(TabRightPlannerMinutes)
    End Sub
    Private Sub SummaryToolStripMenuItem1_Click_1(sender As System.Object, e As System.EventArgs) Handles SummaryToolStripMenuItem1.Click
        ' A single summary window is reused. It is created and shown, owned by this form, on first
        ' use; otherwise it is adapted to the Gantt task type. Deactivate disposes it and clears
        ' the field.
        If frmSum Is Nothing Then
            frmSum = New frmSummary(Me, frmSummary.type.GanttTask)
            frmSum.Show(Me)
        Else
            frmSum.Adapt(frmSummary.type.GanttTask)
        End If
    End Sub
#End Region

#Region "WBS context menu"
    Private Sub ImportBoQToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ImportBoQToolStripMenuItem.Click
        clWBS.ImportFromExcel("")
    End Sub

    Private Sub SaveBoQAsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveBoQAsToolStripMenuItem.Click
        clWBS.SaveBoqAs(False, "")
    End Sub

    Private Sub FormulaEditorToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles FormulaEditorToolStripMenuItem.Click
        ' The general formula-editor entry passes False, and the WBS menu entry below passes True.
        FormulaEditorClicked(False)
    End Sub
    Private Sub FormulaEditorFromWBSToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles FormulaEditorFromWBSToolStripMenuItem.Click
        FormulaEditorClicked(True)
    End Sub

#End Region


End Class
End Namespace
