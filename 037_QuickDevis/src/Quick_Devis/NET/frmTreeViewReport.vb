' Shows an estimate's tree in a dialog and lets the user pick how deep it is expanded, either by
' choosing Manual, Expand all or Level 1 to 8 in the combo or by expanding nodes by hand. The
' constructor fills the tree from the estimate form. Changing the combo sets the tree's expansion.
' Expanding or collapsing by hand switches the combo back to Manual. SelectionBusy keeps the
' form's own tree changes from causing that switch. On OK the visible node positions are recorded
' for the report, along with the expanded nodes and the combo entry, and the first Activated of a
' later showing of the same instance applies them again.
Imports Quick_Devis.NET

''' <summary>
'''   Selection of a level to print or nothing.
''' </summary>
Namespace Quick_Devis.NET
Public Class frmTreeViewReport
    ''' <summary>
    ''' Set while code changes the tree or the combo, so the AfterExpand and AfterCollapse handlers
    ''' do not react to those changes.
    ''' </summary>
    Dim SelectionBusy As Boolean = False

    ''' <summary>
    '''  Used to keep the current selection when two rapports are printed
    ''' </summary>
    Dim MySelection As List(Of Integer)
    Dim MyExpandedNodes As List(Of TreeNode)
    Dim SelectedItem As String = ""

    ''' <summary>
    ''' When above -1, the first activation applies this depth instead of the saved expanded nodes.
    ''' After OK it holds the zero-based Level.
    ''' </summary>
    Dim Wantedlevel As Integer = -1

    ''' <summary>
    ''' Zero-based depth chosen in the combo: "Level 1" gives 0 and "Level 8" gives 7. Manual and
    ''' Expand all give -1.
    ''' </summary>
    Friend Level As Integer = -1

    ''' <summary>
    ''' True once the saved state has been applied for the current showing of the dialog.
    ''' </summary>
    Dim StateRestored As Boolean = False
    Public Sub New(frmestimate As frmEstimate, level As Integer)


        Wantedlevel = level

        InitializeComponent()
        SelectionBusy = True
        frmestimate.ReBuildTheTreeViewOnly(False, TreeView1, True, Nothing)

        cmbLevel.Items.Add(My.Resources.Resources.Manual)
        cmbLevel.Items.Add(My.Resources.Resources.ExpandAll)
        For I As Integer = 1 To 8
            cmbLevel.Items.Add(String.Format(My.Resources.Resources.LevelX, I))

            If level = I Then
                cmbLevel.SelectedItem = String.Format(My.Resources.Resources.LevelX, I)
            End If
        Next
        If level = -1 Then
            cmbLevel.SelectedItem = My.Resources.Resources.ExpandAll
        End If

        SelectionBusy = False
    End Sub

    ''' <summary>
    ''' Adds the node and then recurses into its children, but only while nodes are expanded.
    ''' Parents are therefore listed before their children, and the subtree under a collapsed node
    ''' is skipped.
    ''' </summary>
    Private Sub AddExpandedNodes(node As TreeNode, List As List(Of TreeNode))
        If node.IsExpanded Then
            List.Add(node)
            For Each MyNode As TreeNode In node.Nodes
                AddExpandedNodes(MyNode, List)
            Next
        End If

    End Sub

    Private Sub AddExpandedPositions(node As TreeNode, List As List(Of Integer))
        ' Drops the first character of the node name and reads the rest as a number. A name whose
        ' rest is "5" gives position 6. A non-numeric rest makes CInt throw.
        Dim position As Integer = CInt(node.Name.Substring(1)) + 1


        ' The node itself is always recorded because it is visible. Its children are recorded only
        ' when it is expanded.
        List.Add(position)
        If node.IsExpanded Then
            For Each MyNode As TreeNode In node.Nodes
                AddExpandedPositions(MyNode, List)
            Next
        End If
    End Sub
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' With Expand all there is no list at all, so GetSelection returns Nothing instead of a
        ' list of positions.
        If cmbLevel.SelectedItem = My.Resources.Resources.ExpandAll Then
            MySelection = Nothing
        Else
            MySelection = New List(Of Integer)
            AddExpandedPositions(TreeView1.Nodes(0), MySelection)
        End If

        MyExpandedNodes = New List(Of TreeNode)
        AddExpandedNodes(TreeView1.Nodes(0), MyExpandedNodes)
        SelectedItem = cmbLevel.SelectedItem

        Me.DialogResult = DialogResult.OK
        ' Storing the zero-based Level here means a later showing restores this depth. A Manual or
        ' Expand all choice leaves -1, so the saved nodes are used instead.
        Wantedlevel = Me.Level
        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns Nothing before OK has been pressed and after OK with Expand all.
    ''' </summary>
    Function GetSelection() As List(Of Integer)
        Return MySelection
    End Function

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()

    End Sub


    Private Sub cmbLevel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLevel.SelectedIndexChanged
        SelectionBusy = True

        ' Stays -1 for Manual, so the tree is left as it is, and for Expand all, which has already
        ' expanded the tree above.
        Level = -1

        Select Case cmbLevel.SelectedItem
            Case My.Resources.Resources.ExpandAll
                TreeView1.ExpandAll()
            Case String.Format(My.Resources.Resources.LevelX, 1)
                Level = 0
            Case String.Format(My.Resources.Resources.LevelX, 2)
                Level = 1
            Case String.Format(My.Resources.Resources.LevelX, 3)
                Level = 2
            Case String.Format(My.Resources.Resources.LevelX, 4)
                Level = 3
            Case String.Format(My.Resources.Resources.LevelX, 5)
                Level = 4
            Case String.Format(My.Resources.Resources.LevelX, 6)
                Level = 5
            Case String.Format(My.Resources.Resources.LevelX, 7)
                Level = 6
            Case String.Format(My.Resources.Resources.LevelX, 8)
                Level = 7
        End Select

        If Level > -1 Then
            TreeView1.CollapseAll()
            ' Level 0 ("Level 1") only collapses, so just the root is shown. Level 2 ("Level 3")
            ' expands the root and its children.
            If Level > 0 Then ExpandNode(TreeView1.Nodes(0), Level)
        End If
        SelectionBusy = False
    End Sub

    ''' <summary>
    ''' Expands this node and recurses with one level less. With level 1 only this node is expanded,
    ''' so its children become visible but stay closed.
    ''' </summary>
    Sub ExpandNode(Node As TreeNode, level As Integer)
        Node.Expand()

        If level > 1 Then
            For Each MyNode As TreeNode In Node.Nodes
                ExpandNode(MyNode, level - 1)
            Next
        End If
    End Sub

    Private Sub TreeView1_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterCollapse
        If SelectionBusy = False Then

            cmbLevel.SelectedItem = My.Resources.Resources.Manual
        End If
    End Sub

    Private Sub TreeView1_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterExpand
        If SelectionBusy = False Then
            ' While Expand all is selected, an expand by hand keeps that choice. A collapse still
            ' switches to Manual.
            If cmbLevel.SelectedItem <> My.Resources.Resources.ExpandAll Then

                cmbLevel.SelectedItem = My.Resources.Resources.Manual
            End If
        End If
    End Sub

    ''' <summary>
    ''' Activated fires on every activation, not just the first, so the saved state is applied
    ''' only on the first activation of each showing.
    ''' </summary>
    Private Sub frmTreeView_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If StateRestored Then Exit Sub
        StateRestored = True
        SelectionBusy = True

        ' A fixed depth takes priority. The saved nodes are used only when no depth is set and OK
        ' was pressed on an earlier showing.
        If Wantedlevel > -1 Then
            Level = Wantedlevel
            If Level > -1 Then
                TreeView1.CollapseAll()
                If Level > 0 Then ExpandNode(TreeView1.Nodes(0), Level)
            End If
            cmbLevel.SelectedItem = String.Format(My.Resources.Resources.LevelX, Level + 1)
        ElseIf MyExpandedNodes IsNot Nothing Then
            ' These are node objects of this same TreeView, and parents come before children, so
            ' expanding them in order rebuilds the saved view.
            For Each MyNode In MyExpandedNodes
                MyNode.Expand()
            Next
            cmbLevel.SelectedItem = SelectedItem
        End If

        SelectionBusy = False

    End Sub

    Private Sub frmTreeView_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Cleared so that the next showing of this instance applies the saved state again on its
        ' first activation.
        StateRestored = False
    End Sub

    Private Sub frmTreeView_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub
End Class
End Namespace
