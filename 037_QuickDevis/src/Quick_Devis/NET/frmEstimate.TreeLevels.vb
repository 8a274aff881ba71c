' Tree depth controls for the estimate form: eight menu items and eight picture boxes each call
' RefreshLevel with a depth from 0 to 7. RefreshLevel collapses the tree, expands it again from
' the first root node to that depth, resets every level icon to light grey and then marks the
' chosen one grey. SelectionBusy stays True for the whole refresh. ResizeTreeLevel lines the eight
' icons up across the splitter width, and there are also handlers for showing all versions and
' saving the planner on a timer.
Imports MelneRia
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports LorsaTro.WorkbookView

#Region " Quick Devis .NET "

Namespace Quick_Devis.NET
Public Class frmEstimate

    Private Sub ShowAllVersionsToolStripMenuItem1_Click_1(sender As Object, e As EventArgs) Handles ShowAllVersionsToolStripMenuItem1.Click
        Dim currentLocation As String = WhereAmI(False, False)
        ' The versions view is opened only when WhereAmI reports location "A" or "B", and only if
        ' its window does not already exist.
        If currentLocation = "A" OrElse currentLocation = "B" Then
            If frmAllVersionsWBS Is Nothing Then clBoq.ShowAllVersions()
        End If
    End Sub

    Private Sub SaveGanttTimer_Tick(sender As Object, e As EventArgs) Handles SaveGanttTimer.Tick
        ' The timer turns itself off before saving, so each time it is enabled it leads to at most
        ' one save.
        Me.SaveGanttTimer.Enabled = False
        If clPlanner IsNot Nothing Then clPlanner.Save(False)
    End Sub

#Region " Level changes "
    Private Sub RefreshLevel(Level As Integer)
        Me.SelectionBusy = True
        Me.TreeView1.CollapseAll()
        ' Level 0 leaves the tree collapsed. Any higher level expands only Nodes(0), so the tree
        ' must have at least one root node.
        If Level > 0 Then ExpandNode(TreeView1.Nodes(0), Level)

        NothingLevelSelected()

        ' Level n greys icon n+1: level 2 greys pbxLevel3. A level outside 0 to 7 leaves all icons
        ' light grey.
        Select Case Level
            Case 0
                pbxLevel1.Image = My.Resources._1_Grey_16x16
            Case 1
                pbxLevel2.Image = My.Resources._2_Grey_16x16
            Case 2
                pbxLevel3.Image = My.Resources._3_Grey_16x16
            Case 3
                pbxLevel4.Image = My.Resources._4_Grey_16x16
            Case 4
                pbxLevel5.Image = My.Resources._5_Grey_16x16
            Case 5
                pbxLevel6.Image = My.Resources._6_Grey_16x16
            Case 6
                pbxLevel7.Image = My.Resources._7_Grey_16x16
            Case 7
                pbxLevel8.Image = My.Resources._8_Grey_16x16
        End Select
        Me.SelectionBusy = False
    End Sub

    Private Sub NothingLevelSelected()
        pbxLevel1.Image = My.Resources._1_LightGrey_16x16
        pbxLevel2.Image = My.Resources._2_LightGrey_16x16
        pbxLevel3.Image = My.Resources._3_LightGrey_16x16
        pbxLevel4.Image = My.Resources._4_LightGrey_16x16
        pbxLevel5.Image = My.Resources._5_LightGrey_16x16
        pbxLevel6.Image = My.Resources._6_LightGrey_16x16
        pbxLevel7.Image = My.Resources._7_LightGrey_16x16
        pbxLevel8.Image = My.Resources._8_LightGrey_16x16
    End Sub

    Private Sub Level0ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Level0ToolStripMenuItem.Click, pbxLevel1.Click
        RefreshLevel(0)
    End Sub

    Private Sub Level1ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Level1ToolStripMenuItem.Click, pbxLevel2.Click
        RefreshLevel(1)
    End Sub

    Private Sub Level2ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Level2ToolStripMenuItem.Click, pbxLevel3.Click
        RefreshLevel(2)
    End Sub

    Private Sub Level3ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Level3ToolStripMenuItem.Click, pbxLevel4.Click
        RefreshLevel(3)
    End Sub

    Private Sub Level4ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Level4ToolStripMenuItem.Click, pbxLevel5.Click
        RefreshLevel(4)
    End Sub

    Private Sub Level5ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Level5ToolStripMenuItem.Click, pbxLevel6.Click
        RefreshLevel(5)
    End Sub

    Private Sub Level6ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Level6ToolStripMenuItem.Click, pbxLevel7.Click
        RefreshLevel(6)
    End Sub

    Private Sub Level7ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles Level7ToolStripMenuItem.Click, pbxLevel8.Click
        RefreshLevel(7)
    End Sub
#End Region

#Region "Expand tree"
    ''' <summary>
    ''' Depth counts the node itself: level 1 expands only Node, and level 3 expands Node, its
    ''' children and its grandchildren.
    ''' </summary>
    Private Sub ExpandNode(Node As TreeNode, level As Integer)
        Node.Expand()
        If level > 1 Then
            For Each Nd As TreeNode In Node.Nodes
                ExpandNode(Nd, level - 1)
            Next
        End If
    End Sub
#End Region


#Region "Tree view level resizing"
    Private Sub ResizeTreeLevel()
        Dim size As Integer = 0
        ' A splitter at 135 or less gives size 0, which is then raised to 16. A splitter at 200
        ' gives 25, placing the icons at x = 0, 25, 50 and so on up to 175.
        If TreeViewSplitter.SplitterDistance > 135 Then
            size = CInt(TreeViewSplitter.SplitterDistance / 8)
        End If

        If size < 16 Then size = 16

        Me.pbxLevel1.Location = New Point(0, 0)
        Me.pbxLevel2.Location = New Point(1 * size, 0)
        Me.pbxLevel3.Location = New Point(2 * size, 0)
        Me.pbxLevel4.Location = New Point(3 * size, 0)
        Me.pbxLevel5.Location = New Point(4 * size, 0)
        Me.pbxLevel6.Location = New Point(5 * size, 0)
        Me.pbxLevel7.Location = New Point(6 * size, 0)
        Me.pbxLevel8.Location = New Point(7 * size, 0)
    End Sub
#End Region

End Class

End Namespace
#End Region
