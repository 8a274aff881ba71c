''' <summary>
''' Modal picker of sheet names; the caller reads SelectedSheet when the dialog returns OK.
''' </summary>
Public Class frmUnhideSheet

    Private Sheets As List(Of String)
    Public SelectedSheet As String
    Public Sub New(ByVal Sheets As List(Of String))

        ' This call is required by the designer.
        Me.Sheets = Sheets
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub frmUnhideSheet_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        localize()
        ' Sorts the caller's own list in place, since the constructor keeps the same list
        ' reference.
        Sheets.Sort()
        Me.lstSheets.Items.AddRange(Sheets.ToArray)
    End Sub

    Private Sub localize()
        Me.btnOK.Text = My.Resources.General_OK
        Me.btnCancel.Text = My.Resources.General_Cancel
        Me.Text = My.Resources.Formatting_Unhide
        Me.lblUnhideSheet.Text = My.Resources.Formatting_UnhideSheet
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' OK with nothing selected yields Cancel and leaves SelectedSheet unset; setting
        ' DialogResult also closes the modal form.
        If Me.lstSheets.SelectedItem Is Nothing Then
            DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            SelectedSheet = Me.lstSheets.SelectedItem
            DialogResult = Windows.Forms.DialogResult.OK
        End If

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
