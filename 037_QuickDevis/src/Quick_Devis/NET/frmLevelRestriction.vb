' Shows a modal dialog where the user picks a tree depth, either "expand all" or one of levels 0
' to 7. The constructor fills the combo box with localized labels and preselects the entry for the
' level passed in. OK turns the chosen label back into a number in Level, where -1 means "expand
' all", and closes with DialogResult.OK. Cancel leaves Level unchanged.
Namespace Quick_Devis.NET
Public Class frmLevelRestriction
	Dim MySelection As List(Of Integer)
	Dim Wantedlevel As Integer = -1 											'contient le niveau choisi par l'utilisateur
	Friend Level As Integer = -1 												'contient le niveau selectionné lors de l'appel modal

	Public Sub New(ByVal level As Integer)

		' This call is required by the Windows Form Designer.
		Wantedlevel = level
		InitializeComponent()
		' Item 0 is "expand all", so level i ends up at combo index i + 1.
		cmbLevel.Items.Add(My.Resources.Resources.ExpandAll)
		For i As Integer = 0 To 7
			cmbLevel.Items.Add(String.Format(My.Resources.Resources.LevelX, i))
			If level = i Then
				cmbLevel.SelectedItem = String.Format(My.Resources.Resources.LevelX, i)
			End If
		Next
		' A level outside -1 to 7 leaves nothing selected.
		If level = -1 Then cmbLevel.SelectedItem = My.Resources.Resources.ExpandAll

		' Add any initialization after the InitializeComponent() call.

	End Sub

	Private Sub cmbLevel_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLevel.SelectedIndexChanged

	End Sub

	Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
	End Sub

	Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click

		' Reset first so "expand all" or an empty selection gives -1. Picking the level 3 label
		' gives 3.
		Level = -1
		' Each case rebuilds the same formatted string that the constructor added, so the match
		' depends on both using the same format.
		Select Case cmbLevel.SelectedItem
			Case String.Format(My.Resources.Resources.LevelX, 0)
				Level = 0
			Case String.Format(My.Resources.Resources.LevelX, 1)
				Level = 1
			Case String.Format(My.Resources.Resources.LevelX, 2)
				Level = 2
			Case String.Format(My.Resources.Resources.LevelX, 3)
				Level = 3
			Case String.Format(My.Resources.Resources.LevelX, 4)
				Level = 4
			Case String.Format(My.Resources.Resources.LevelX, 5)
				Level = 5
			Case String.Format(My.Resources.Resources.LevelX, 6)
				Level = 6
			Case String.Format(My.Resources.Resources.LevelX, 7)
				Level = 7
		End Select
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()

	End Sub
End Class
End Namespace
