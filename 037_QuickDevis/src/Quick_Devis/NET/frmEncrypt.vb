Namespace Quick_Devis.NET
''' <summary>
''' Protects the estimate with a password, changes it, or removes it (an empty new password). When
''' the estimate already has a password, the current one must be entered first. With AskOnly the
''' dialog only asks the current password and tells whether it is right (PasswordIsValid).
''' </summary>
Public Class frmEncrypt
    Inherits System.Windows.Forms.Form

    Private ReadOnly estimate As QDAPI.Estimate
    Private ReadOnly AskOnly As Boolean

    Private lblMessage As New Label
    Private lblCurrent As New Label
    Private WithEvents txtCurrent As New TextBox
    Private lblNew As New Label
    Private WithEvents txtNew As New TextBox
    Private lblConfirm As New Label
    Private WithEvents txtConfirm As New TextBox
    Private lblRemark As New Label
    Private WithEvents btnOK As New Button
    Private WithEvents btnCancel As New Button

    ''' <summary>True once the current password was entered correctly (or the estimate has none).</summary>
    Public ReadOnly Property PasswordIsValid As Boolean
        Get
            Return _PasswordIsValid
        End Get
    End Property
    Private _PasswordIsValid As Boolean

    ''' <param name="estimate">The estimate whose password is set.</param>
    ''' <param name="AskOnly">Only the current password is asked and checked.</param>
    ''' <param name="Message">A text shown above the fields ("" for none).</param>
    Public Sub New(estimate As QDAPI.Estimate, AskOnly As Boolean, Message As String)
        Me.estimate = estimate
        Me.AskOnly = AskOnly
        InitializeComponent()
        lblMessage.Text = If(Message, "")
        Dim HasPassword As Boolean = estimate IsNot Nothing AndAlso estimate.PassWord <> ""
        _PasswordIsValid = Not HasPassword
        lblCurrent.Visible = HasPassword OrElse AskOnly
        txtCurrent.Visible = HasPassword OrElse AskOnly
        lblNew.Visible = Not AskOnly
        txtNew.Visible = Not AskOnly
        lblConfirm.Visible = Not AskOnly
        txtConfirm.Visible = Not AskOnly
        lblRemark.Visible = Not AskOnly AndAlso HasPassword
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        lblMessage.SetBounds(12, 8, 360, 32)
        lblCurrent.SetBounds(12, 46, 150, 20)
        txtCurrent.SetBounds(170, 44, 202, 22)
        txtCurrent.UseSystemPasswordChar = True
        lblNew.SetBounds(12, 76, 150, 20)
        txtNew.SetBounds(170, 74, 202, 22)
        txtNew.UseSystemPasswordChar = True
        lblConfirm.SetBounds(12, 106, 150, 20)
        txtConfirm.SetBounds(170, 104, 202, 22)
        txtConfirm.UseSystemPasswordChar = True
        lblRemark.SetBounds(12, 134, 360, 32)
        btnOK.SetBounds(196, 172, 85, 27)
        btnCancel.SetBounds(287, 172, 85, 27)
        btnCancel.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange({lblMessage, lblCurrent, txtCurrent, lblNew, txtNew, lblConfirm, txtConfirm, lblRemark, btnOK, btnCancel})
        Me.AcceptButton = btnOK
        Me.CancelButton = btnCancel
        Me.ClientSize = New Size(384, 211)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Name = "frmEncrypt"
        Me.ResumeLayout(False)
    End Sub

    Private Sub frmEncrypt_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = My.Resources.Resources.Encrypt_Caption
        lblCurrent.Text = My.Resources.Resources.Encrypt_CurrentPassword
        lblNew.Text = My.Resources.Resources.NewPassword
        lblConfirm.Text = My.Resources.Resources.ConfirmNewPassword
        lblRemark.Text = My.Resources.Resources.Encrypt_Remark
        btnOK.Text = My.Resources.Resources.General_OK
        btnCancel.Text = My.Resources.Resources.General_Cancel
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If txtCurrent.Visible Then
            If txtCurrent.Text <> estimate.PassWord Then
                MsgBox(My.Resources.Resources.InvalidPassword, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                txtCurrent.SelectAll()
                txtCurrent.Focus()
                Exit Sub
            End If
            _PasswordIsValid = True
        End If
        If Not AskOnly Then
            If txtNew.Text <> txtConfirm.Text Then
                MsgBox(My.Resources.Resources.NewPasswordDiffersFromConfirmation, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                txtConfirm.SelectAll()
                txtConfirm.Focus()
                Exit Sub
            End If
            ' Without a password before, an empty entry would change nothing: one is required.
            If txtNew.Text = "" AndAlso estimate.PassWord = "" Then
                MsgBox(My.Resources.Resources.PasswordIsRequired, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                txtNew.Focus()
                Exit Sub
            End If
            If txtNew.Text <> estimate.PassWord Then
                estimate.PassWord = txtNew.Text
                ' The estimate is saved with its new password (none when it was removed).
                estimate.mustrecord = True
            End If
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
