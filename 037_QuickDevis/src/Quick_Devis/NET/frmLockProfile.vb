' Edits a report's lock state, password and five permission flags, all kept in the report's
' ReportSettings. The constructor copies the settings into the controls, and btnOK writes them
' back, synchronizes through the report's MultiReport and closes with OK. The caption of
' btnChangePW serves as a mode flag: General_New means idle and General_Apply means a password
' change is open. Both btnChangePW_Click and btnOK_Click call ValidPassword to complete that
' change.
Namespace Quick_Devis.NET
Public Class frmLockProfile

    Dim clReport As clReportsBase 'le profil du rapport
    ''' <summary>
    ''' Holds the stored password when a change starts, and is replaced by the new one once
    ''' ValidPassword accepts it.
    ''' </summary>
    Dim CurrentPassword As String

    Private Sub frmLockProfile_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'on remplie les textes de boutons par les traductions
        btnChangePW.Text = My.Resources.Resources.General_New
        ' txtNew and txtConfirm open with prompt texts rather than empty values, and ValidPassword
        ' puts the same prompts back after each attempt.
        txtNew.Text = My.Resources.Resources.NewPassword
        txtConfirm.Text = My.Resources.Resources.ConfirmNewPassword


    End Sub

    ''' <summary>
    ''' Returns txtNew as typed, so it must be read before txtNew is reset to its prompt.
    ''' </summary>
    Public ReadOnly Property NewPassword As String
        Get
            NewPassword = txtNew.Text
        End Get

    End Property

    Public Sub New(clreport As clReportsBase, ByVal locked As Boolean)
        Me.clReport = clreport

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' The stored password is shown from the start, so btnOK saves it unchanged when no change
        ' is made.
        txtPassword.Text = clreport.ReportSettings.ReportPassWord
        chkLanguages.Checked = clreport.ReportSettings.ReportAllowLanguages
        chkShowHide.Checked = clreport.ReportSettings.ReportAllowShowHide
        chkMiscellaneous.Checked = clreport.ReportSettings.ReportAllowMiscellaneous
        chkExportColumns.Checked = clreport.ReportSettings.ReportAllowExportAllColumns
        chkExportFormulas.Checked = clreport.ReportSettings.ReportAllowExportFormulas
        ChkLockUnlock.Checked = locked

        If locked Then
            Me.Icon = My.Resources.Resources.safe_16

        Else
            Me.Icon = My.Resources.Resources.safe_open_16

        End If

    End Sub

#Region "Contrôles"

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'application des nouveaux droits en cas de changement à la feuille

        clReport.ReportSettings.ReportAllowLanguages = chkLanguages.Checked
        ' These flag writes, with the one above, come before the password checks, so they stay set
        ' on the report even when a check keeps the dialog open.
        clReport.ReportSettings.ReportAllowShowHide = chkShowHide.Checked
        clReport.ReportSettings.ReportAllowMiscellaneous = chkMiscellaneous.Checked
        clReport.ReportSettings.ReportAllowExportAllColumns = chkExportColumns.Checked
        clReport.ReportSettings.ReportAllowExportFormulas = chkExportFormulas.Checked

        ' A lock needs a password: with the box checked and txtPassword empty, the user is sent to
        ' btnChangePW and nothing below is saved.
        If txtPassword.Text = "" And ChkLockUnlock.Checked = True Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.PasswordIsRequired, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            btnChangePW.Focus()
            Exit Sub
        End If

        ' An open change is applied first so the password saved below is the confirmed new one. A
        ' change that is not confirmed stays open, and the dialog with it.
        ValidPassword()
        If btnChangePW.Text = My.Resources.Resources.General_Apply Then Exit Sub
        clReport.ReportSettings.ReportPassWord = txtPassword.Text
        clReport.ReportSettings.ReportLocked = ChkLockUnlock.Checked
        ' Runs after the password and lock state are written, so the sync uses their final values.
        clReport.MultiReport.SynchronizeCommonSettings(clReport.Guid, clMultiReports.ActionWhenChanged.None)
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    Private Sub btnChangePW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChangePW.Click


        ' In idle mode a click opens a change and locks txtPassword on the captured password. In
        ' Apply mode a click tries to complete the change.
        If btnChangePW.Text = My.Resources.Resources.General_New Then
            CurrentPassword = clReport.ReportSettings.ReportPassWord
            txtPassword.Text = CurrentPassword
            txtPassword.Enabled = False
            txtNew.Enabled = True
            txtNew.Text = ""
            txtConfirm.Enabled = True
            txtNew.Focus()
            btnChangePW.Text = My.Resources.Resources.General_Apply
        Else
            ValidPassword()
        End If

    End Sub

    Private Sub ValidPassword()

        ' Does nothing in idle mode, so btnOK can call it unconditionally. Both failure branches
        ' keep the Apply caption.
        If btnChangePW.Text = My.Resources.Resources.General_Apply Then
            If txtPassword.Text <> CurrentPassword Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.WrongPassword, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                txtNew.Text = ""
                txtConfirm.Text = My.Resources.Resources.ConfirmNewPassword
                txtNew.Focus()
            ElseIf txtNew.Text <> txtConfirm.Text Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.NewPasswordDiffersFromConfirmation, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                txtNew.Text = ""
                txtConfirm.Text = My.Resources.Resources.ConfirmNewPassword
                txtNew.Focus()
            Else
                txtPassword.Text = txtNew.Text
                ' This must run before txtNew is reset to its prompt two lines down.
                CurrentPassword = NewPassword
                txtPassword.Enabled = False
                txtNew.Text = My.Resources.Resources.NewPassword
                txtConfirm.Text = My.Resources.Resources.ConfirmNewPassword
                txtNew.Enabled = False
                txtConfirm.Enabled = False
                btnChangePW.Text = My.Resources.Resources.General_New
            End If
        End If
    End Sub

    Private Sub txtConfirm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtConfirm.GotFocus
        ' Runs on focus and clears the box only while it still holds the prompt, so a typed value
        ' survives refocusing.
        If txtConfirm.Text = My.Resources.Resources.ConfirmNewPassword Then txtConfirm.Text = ""
    End Sub

    Private Sub ChkLockUnlock_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkLockUnlock.CheckedChanged

        ' Keeps the icon in step with the checkbox, as the constructor does.
        If ChkLockUnlock.Checked = True Then
            Me.Icon = My.Resources.Resources.safe_16
        Else
            Me.Icon = My.Resources.Resources.safe_open_16
        End If

    End Sub

    Private Sub btnInfo_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInfo.MouseHover
        Dim pt As New Point

        ' calcul de la position du label
        pt.X = btnInfo.Location.X - lblText.Width - 3
        ' Puts the label's right edge 3 pixels left of btnInfo and 16 pixels below its top. For
        ' example, btnInfo at X 200 with a 150-wide label gives X 47.
        pt.Y = btnInfo.Location.Y + 16
        lblText.Location = pt

        lblText.Visible = True

    End Sub

#End Region

End Class
End Namespace
