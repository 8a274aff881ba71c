' Shows the estimate tree in a modal picker and returns the chosen node's key and caption. The
' owning frmEstimate rebuilds its tree into this form's TreeView, and the first node starts
' selected. OK, or a double-click on the form, stores the values, which GetSelectedTask and
' GetSelectedText then return.
Imports LorsaTro.Data
Namespace Quick_Devis.NET
Public Class frmTreeViewNomen
	Private SelectedTask As String
	Private SelectedText As String

	Public Sub New(ByVal frmestimate As frmEstimate)

		' This call is required by the Windows Form Designer.
		InitializeComponent()
		frmestimate.ReBuildTheTreeViewOnly(False, TreeView1, frmestimate.ShowDescriptionTree, Nothing)
		' Needs the rebuilt tree to hold at least one node.
		TreeView1.SelectedNode = TreeView1.Nodes(0)
		' Add any initialization after the InitializeComponent() call.

	End Sub

	Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles BtnOK.Click

		' The key is the first 24 characters of the node Tag, so shorter tags fail here.
		SelectedTask = TreeView1.SelectedNode.Tag.ToString.Substring(0, 24)
		' The key "001" followed by 21 zeros gets the FullEstimate caption; other nodes use their
		' tooltip.
		If SelectedTask = "001".PadRight(24, "0"c) Then SelectedText = My.Resources.Resources.FullEstimate Else SelectedText = TreeView1.SelectedNode.ToolTipText
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()

	End Sub

	Public Function GetSelectedTask() As String
		Return SelectedTask
	End Function
	Public Function GetSelectedText() As String
		Return SelectedText
	End Function

	Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click

		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()

	End Sub

    Private Sub btnExpandAll_Click(sender As Object, e As EventArgs) Handles btnExpandAll.Click
        Me.TreeView1.ExpandAll()
    End Sub

    Private Sub frmTreeViewNomen_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
        btnOK_Click(Nothing, Nothing)

    End Sub

	Private Sub frmTreeViewNomen_MouseDoubleClick(sender As Object, e As EventArgs) Handles Me.MouseDoubleClick

		btnOK_Click(Nothing, Nothing)

	End Sub
End Class
End Namespace
