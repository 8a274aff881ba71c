''' <summary>
''' Lets the user pick where a new conditional rule goes, either at the end or before one of the
''' existing rules. The caller must set ExistingRuleNames before the form loads, because Load alone
''' copies those names into the list, selects the first one, checks the at-end option and disables
''' the list. Checking the before-rule option enables the list. OK stores -1 for at-end, or
''' otherwise the list's selected index, in InsertPosition, so an empty list also yields -1. Cancel
''' leaves InsertPosition unchanged, and any exception in the handlers is swallowed.
''' </summary>
Public Class InsertConditionalRuleDialog
	' where to insert
	Private _InsertPosition As Integer = -1
	Public ReadOnly Property InsertPosition() As Integer
		Get
			Return _InsertPosition
		End Get
	End Property

	' names of currently defined rules
	Private _ExistingRuleNames As IList(Of String) = Nothing
	Public Property ExistingRuleNames() As IList(Of String)
		Get
			Return _ExistingRuleNames
		End Get
		Set(ByVal value As IList(Of String))
			_ExistingRuleNames = value
		End Set
	End Property

	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
		Try
			If Me.rbAtEnd.Checked Then
				_InsertPosition = -1
			Else
				_InsertPosition = Me.ListBox1.SelectedIndex
			End If
			Me.DialogResult = Windows.Forms.DialogResult.OK
		Catch ex As Exception
		End Try
	End Sub

	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		Me.DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub

	Private Sub rbBeforeRule_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbBeforeRule.CheckedChanged
		Try
			Me.ListBox1.Enabled = Me.rbBeforeRule.Checked
		Catch ex As Exception
		End Try
	End Sub

	Private Sub InsertConditionalRuleDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			Me.ListBox1.Items.Clear()

			If Not (Me.ExistingRuleNames Is Nothing) Then
				For Each ruleName As String In Me.ExistingRuleNames
					Me.ListBox1.Items.Add(ruleName)
				Next
				If Me.ListBox1.Items.Count > 0 Then
					Me.ListBox1.SelectedIndex = 0
				End If
			End If

			Me.rbAtEnd.Checked = True
			Me.ListBox1.Enabled = False
		Catch ex As Exception

		End Try
	End Sub
End Class
