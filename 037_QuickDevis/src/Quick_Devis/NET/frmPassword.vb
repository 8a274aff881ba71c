Namespace Quick_Devis.NET
Public Class frmPassword
    Private CurrentPassword As String

    Private Sub frmPassword_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.txtPassword.Select()
        Me.txtPassword.Focus()
    End Sub

    Public Sub New(ByVal CurrentPassword As String)
        Me.CurrentPassword = CurrentPassword

        'Cet appel est requis par le concepteur.
        InitializeComponent()

    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If txtPassword.Text = Me.CurrentPassword Then
            ' Only a matching entry sets OK; after a wrong one the dialog stays open for another try.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Exit Sub
        End If
        MdlCommonQDV.MsgBox(My.Resources.Resources.WrongPassword, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
        ' Select the whole rejected entry so the next typing replaces it.
        Me.txtPassword.Select(0, Me.txtPassword.Text.Length)
        Me.txtPassword.Focus()
    End Sub
End Class
End Namespace
