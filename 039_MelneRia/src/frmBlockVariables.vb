''' <summary>
''' Chooses which variables are offered to Word documents. A merge source holds at most 256
''' columns (an Excel 97-2003 sheet), so when more variables exist the user keeps the ones needed.
''' The choice is stored in the estimate information "AllowedVariablesForWord" as a comma-separated
''' list; an empty list allows every variable.
''' </summary>
Public Class frmBlockVariables

    Private Const MaximumOfVariables As Integer = 256

    Private estimate As QDAPI.Estimate

    Public Sub New(estimate As QDAPI.Estimate, variablesWithValues As Dictionary(Of String, String), availableVariables As List(Of String))
        InitializeComponent()
        Me.estimate = estimate
        Me.Text = "Variables for Word documents"
        btnOK.Text = My.Resources.BUTTON_OK
        btnCancel.Text = My.Resources.BUTTON_CANCEL
        btnNonEmpty.Text = "Only variables with a value"
        For Each v As KeyValuePair(Of String, String) In variablesWithValues
            With lwVariables.Items.Add(v.Key)
                .SubItems.Add(v.Value)
                .Checked = availableVariables.Contains(v.Key)
            End With
        Next
        showCount()
    End Sub

    Private Function CheckedCount() As Integer
        Return lwVariables.CheckedItems.Count
    End Function

    Private Sub showCount()
        lblCount.Text = String.Format("{0} / {1} (at most {2})", CheckedCount(), lwVariables.Items.Count, MaximumOfVariables)
        lblCount.ForeColor = If(CheckedCount() > MaximumOfVariables, System.Drawing.Color.Red, System.Drawing.SystemColors.ControlText)
    End Sub

    Private Sub lwVariables_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lwVariables.ItemChecked
        showCount()
    End Sub

    Private Sub btnNonEmpty_Click(sender As Object, e As EventArgs) Handles btnNonEmpty.Click
        lwVariables.BeginUpdate()
        For Each itm As ListViewItem In lwVariables.Items
            itm.Checked = itm.SubItems(1).Text <> ""
        Next
        lwVariables.EndUpdate()
        showCount()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If CheckedCount() > MaximumOfVariables Then
            MsgBox(String.Format("At most {0} variables can be passed to a Word document.", MaximumOfVariables), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Exit Sub
        End If
        Dim allowed As New List(Of String)
        For Each itm As ListViewItem In lwVariables.CheckedItems
            allowed.Add(itm.Text)
        Next
        ' Every variable kept is stored as no restriction.
        Dim text As String = If(allowed.Count = lwVariables.Items.Count, "", String.Join(",", allowed))
        estimate.SetInformation("AllowedVariablesForWord", 0, text, False, False)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
