''' <summary>
''' Chooses the collation of a new database on a database server: the server's own collation or
''' one of the collations the server lists (name and description).
''' </summary>
Public Class SelectDatabaseCollation

    ''' <summary>
    ''' Each collation becomes a list row with its name and description. The server's own collation,
    ''' if it is in the list, is preselected, so switching to the list option starts on it.
    ''' </summary>
    Public Sub New(collations As Dictionary(Of String, String), serverCollation As String)
        InitializeComponent()
        Me.Text = "Database collation"
        btnOK.Text = My.Resources.BUTTON_OK
        btnCancel.Text = My.Resources.BUTTON_CANCEL
        rbServerCollation.Text = "Server collation: " & serverCollation
        rbSelectedCollation.Text = "Collation:"
        ' With Nothing, the list stays empty, and OK can then be enabled only while the server
        ' option is checked.
        If collations IsNot Nothing Then
            For Each c As KeyValuePair(Of String, String) In collations
                With lwCollations.Items.Add(c.Key)
                    .SubItems.Add(c.Value)
                    If c.Key = serverCollation Then .Selected = True
                End With
            Next
        End If
        rbServerCollation.Checked = True
        ' setState is called directly so the list and OK button match the initial choice even if
        ' setting Checked raised no CheckedChanged event.
        setState()
    End Sub

    Public ReadOnly Property UseServerCollation As Boolean
        Get
            Return rbServerCollation.Checked
        End Get
    End Property

    ''' <summary>
    ''' The chosen collation; Nothing when none is selected.
    ''' </summary>
    Public ReadOnly Property SelectedCollationName As String
        Get
            If lwCollations.SelectedItems.Count = 0 Then Return Nothing
            Return lwCollations.SelectedItems(0).Text
        End Get
    End Property

    Private Sub setState()
        lwCollations.Enabled = rbSelectedCollation.Checked
        ' OK needs either the server option or a selected list item.
        btnOK.Enabled = rbServerCollation.Checked OrElse lwCollations.SelectedItems.Count > 0
    End Sub

    Private Sub rb_CheckedChanged(sender As Object, e As EventArgs) Handles rbServerCollation.CheckedChanged, rbSelectedCollation.CheckedChanged
        setState()
    End Sub

    Private Sub lwCollations_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lwCollations.SelectedIndexChanged
        setState()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' ShowDialog returns OK to the caller.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
