''' <summary>
''' A question with three answers whose captions the caller gives (for example Yes / No / All).
''' result tells the button clicked: 1 the first, 2 the second, 3 the third, 0 when the dialog was
''' closed otherwise.
''' </summary>
Public Class frmYesNoAll

    Public result As Integer = 0

    Public Sub New(yesText As String, noText As String, allText As String, title As String, message As String, image As Image)
        InitializeComponent()
        btnYes.Text = yesText
        btnNo.Text = noText
        btnAll.Text = allText
        Me.Text = title
        lblMessage.Text = message
        picIcon.Image = image
    End Sub

    Private Sub btnYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        result = 1
        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub btnNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
        result = 2
        Me.DialogResult = System.Windows.Forms.DialogResult.No
        Me.Close()
    End Sub

    Private Sub btnAll_Click(sender As Object, e As EventArgs) Handles btnAll.Click
        result = 3
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
