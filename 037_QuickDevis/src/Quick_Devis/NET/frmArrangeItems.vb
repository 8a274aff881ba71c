' Lets the user reorder the estimate's item rows by dragging them in a tree, then rewrites the
' worksheet in that order. On load, each row from row 12 onward becomes a tree node keyed by its
' row number and nested by its outline level. The drag handlers move nodes according to the chosen
' placement option. On accept, a snapshot copy of the sheet supplies the original row contents,
' which are written back in tree order with outline levels taken from tree depth.
Imports LorsaTro.Common

Namespace Quick_Devis.NET
Public Class frmArrangeItems

    Private estimate As QDAPI.Estimate
    Private sheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Temporary snapshot made on accept, so rows can still be read from it after their originals
    ''' in the sheet are overwritten; it is deleted once writing ends.
    ''' </summary>
    Private CopiedSheet As SpreadsheetGear.IWorksheet
    ''' <summary>
    ''' Next sheet row to write during the tree walk; it starts at 12 and goes up by one for each
    ''' node.
    ''' </summary>
    Private NewRow As Integer

    Public Sub New(frmestimate As Quick_Devis.NET.frmEstimate, sheet As SpreadsheetGear.IWorksheet)
        ' This call is required by the designer.
        Me.frmEstimate = frmestimate
        ' Both the owning form and its estimate are kept, because accept later aligns outlines
        ' through the estimate and reapplies fonts through the form.
        estimate = frmestimate.MatchingEstimate
        Me.sheet = sheet
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub TreeViewArrange_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TreeViewArrange.ItemDrag
        ' Initiate the DragDrop
        DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub 'TreeViewArrange_ItemDrag

    Public Sub TreeViewArrange_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeViewArrange.DragEnter
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub 'TreeViewArrange_DragEnter


    Public Sub TreeViewArrange_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeViewArrange.DragOver
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            Dim treeView As TreeView = DirectCast(sender, TreeView)
            Dim pos As Point = DirectCast(sender, TreeView).PointToClient(New Point(e.X, e.Y))
            ' The node under the cursor is made the selected node, and the drop handler later
            ' reads that selection as its target.
            Dim nodeAtPosition As TreeNode = treeView.GetNodeAt(pos)
            If treeView IsNot nodeAtPosition Then
                treeView.SelectedNode = nodeAtPosition
                If nodeAtPosition IsNot Nothing Then
                    Dim prevVisibleNode As TreeNode = nodeAtPosition.PrevVisibleNode
                    If prevVisibleNode IsNot Nothing Then
                        prevVisibleNode.EnsureVisible()
                    End If
                End If
                ' Assume that you don't want to allow dropping a parent node
                ' onto its child node. Loop through all parents of the node
                ' that is being dropped on to make sure it is not an offspring
                ' of the node being dragged.
                Dim draggedNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
                ' Walks up from the target through its ancestors, refusing the drop if the dragged
                ' node is the target or one of its ancestors.
                Do While nodeAtPosition IsNot Nothing
                    If nodeAtPosition Is draggedNode Then
                        e.Effect = DragDropEffects.None
                        Return
                    End If
                    nodeAtPosition = nodeAtPosition.Parent
                Loop
            End If
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    Public Sub TreeViewArrange_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeViewArrange.DragDrop
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            Dim treeView As TreeView = DirectCast(sender, TreeView)
            'Take Node from data object
            Dim draggedNode As TreeNode = DirectCast(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            ' The dragged node is removed before the target's index is read, so the index already
            ' reflects the removal. For siblings A(0), B(1), C(2), dropping A above C reads C's
            ' index as 1 and gives B, A, C.
            Dim targetNode As TreeNode = treeView.SelectedNode
            draggedNode.Remove()

            If (targetNode Is Nothing) Then
                treeView.Nodes.Add(draggedNode)
            Else
                If (RbMoveAbove.Checked) Then
                    If (targetNode.Parent IsNot Nothing) Then
                        targetNode.Parent.Nodes.Insert(targetNode.Index, draggedNode)
                    Else
                        treeView.Nodes.Insert(targetNode.Index, draggedNode)
                    End If
                ElseIf (rbMoveBelow.Checked) Then
                    If (targetNode.Parent IsNot Nothing) Then
                        targetNode.Parent.Nodes.Insert(targetNode.Index + 1, draggedNode)
                    Else
                        treeView.Nodes.Insert(targetNode.Index + 1, draggedNode)
                    End If

                ElseIf (rbMoveAsChildToBottom.Checked) Then
                    targetNode.Nodes.Add(draggedNode)
                ElseIf (rbMoveAsChildToTop.Checked) Then
                    targetNode.Nodes.Insert(0, draggedNode)
                End If
            End If
            ' Let's make sure the selected node is visible and selected.
            draggedNode.EnsureVisible()
            treeView.SelectedNode = draggedNode
        End If
    End Sub 'TreeViewArrange_DragDrop

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        TreeViewArrange.AllowDrop = True
        TreeViewArrange.HideSelection = False

        Dim NbOfRows As Integer = estimate.GetNbOfRows(sheet)
        Dim LastColumn As Integer = QDAPI.Estimate.GetLastColumn(sheet)
        Try
            sheet.Unprotect("")
            Dim Levels As New Dictionary(Of Integer, TreeNode)
            ' Covers NbOfRows - 1 rows starting at row 12, so with NbOfRows = 4 it reads rows 12
            ' to 14.
            For i As Integer = 12 To 12 + NbOfRows - 2
                sheet.Cells(i, LastColumn + 1).Value = i
                Dim level As Integer = sheet.Cells(i, 0).EntireRow.OutlineLevel
                Dim name As String = sheet.Cells(i, 0).Text & " (" & sheet.Cells(i, 1).Text & ")"
                Dim newnode As TreeNode = Nothing

                If (level = 1) Then
                    ' The node's key is the row number as text; WriteNodeToSheet parses it back to
                    ' find the source row.
                    newnode = TreeViewArrange.Nodes.Add(CStr(i), name)
                ElseIf (Levels.ContainsKey(level - 1)) Then
                    newnode = Levels.Item(level - 1).Nodes.Add(CStr(i), name)
                Else
                    MsgBox("The sheet does not contain a valid tree structure! Please correct this first.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    DialogResult = DialogResult.Cancel
                    Me.Close()
                    Exit Sub
                End If

                ' Keeps only the latest node at each level, which makes it the parent for the rows
                ' that follow.
                If Levels.ContainsKey(level) Then
                    Levels(level) = newnode
                Else
                    Levels.Add(level, newnode)
                End If
            Next
        Finally
            ' Runs on the early cancel exit as well, so the sheet is always protected again.
            sheet.Protect("")
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnAccept_Click(sender As Object, e As EventArgs) Handles btnAccept.Click

        CopiedSheet = sheet.CopyAfter(sheet)

        Try
            NewRow = 12
            sheet.Unprotect("")
            sheet.WorkbookSet.BeginUpdate()

            For Each node As TreeNode In TreeViewArrange.Nodes
                WriteNodeToSheet(node, 1)
            Next

            estimate.AlignOutlinesInOptionsAnOverhead(sheet)

            DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MyError(ex)
        Finally
            sheet.Outline.SummaryRow = SpreadsheetGear.SummaryRow.None
            sheet.WorkbookSet.EndUpdate()
            sheet.Protect("")
            ' The snapshot is deleted whether or not the rewrite succeeded.
            If Not CopiedSheet Is Nothing Then CopiedSheet.Delete()
            sheet.Select()
            frmEstimate.clOverhead.ApplyFonts()
        End Try
    End Sub

    ''' <summary>
    ''' Writes in pre-order, so a parent lands directly above its whole subtree and each node's
    ''' outline level is its depth, starting at 1 for top-level nodes.
    ''' </summary>
    Private Sub WriteNodeToSheet(node As TreeNode, level As Integer)
        Dim nbr As Integer = CInt(node.Name)

        ' When the source row equals the target row, the copy is skipped. Rows below NewRow have
        ' not been overwritten yet, so the sheet still holds that row's original content. Moving
        ' row 14 to the top writes 14 into 12, then 12 into 13, then 13 into 14.
        If nbr <> NewRow Then
            CopiedSheet.Cells(nbr, 0, nbr, 255).Copy(sheet.Cells(NewRow, 0, NewRow, 255))
        End If
        sheet.Cells(NewRow, 0).EntireRow.OutlineLevel = level
        NewRow += 1

        For Each subnode As TreeNode In node.Nodes
            WriteNodeToSheet(subnode, level + 1)
        Next

    End Sub

End Class
End Namespace
