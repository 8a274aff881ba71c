''' <summary>
''' Asks for the password of a protected workbook; the message names the file.
''' </summary>
Public Class frmEnterPassword

    ''' <summary>
    ''' The typed password, set when OK is clicked.
    ''' </summary>
    Public password As String = ""

    Public Sub New(message As String)
        InitializeComponent()
        Me.Text = My.Resources.General_Password
        lblMessage.Text = message
        btnOK.Text = My.Resources.BUTTON_OK
        btnCancel.Text = My.Resources.BUTTON_CANCEL
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        password = txtPassword.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmEnterPassword_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        txtPassword.Select()
    End Sub

End Class
