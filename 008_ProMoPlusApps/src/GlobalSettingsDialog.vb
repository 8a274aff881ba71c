''' <summary>
''' Edits the global settings of ProMo+: the use of a master profile directory and its path. The
''' edited copy is read back through GlobalSettings when the dialog closes with OK.
''' </summary>
Public Class GlobalSettingsDialog
    Inherits System.Windows.Forms.Form

    Private ReadOnly _globalSettings As PMGlobalSettings
    Friend WithEvents chkUseMasterProfile As CheckBox
    Friend WithEvents txtMasterProfileDirectory As TextBox
    Friend WithEvents btnBrowse As Button
    Friend WithEvents OK_Button As Button
    Friend WithEvents Cancel_Button As Button

    Public Sub New(globalSettings As PMGlobalSettings)
        InitializeComponent()
        ' The caller's settings are copied so that Cancel leaves them untouched, and a Nothing
        ' directory becomes "" before it reaches the text box.
        _globalSettings = New PMGlobalSettings With {
            .UseMasterProfile = globalSettings.UseMasterProfile,
            .MasterProfileDirectory = If(globalSettings.MasterProfileDirectory, "")}
        chkUseMasterProfile.Checked = _globalSettings.UseMasterProfile
        txtMasterProfileDirectory.Text = _globalSettings.MasterProfileDirectory
        ' Checked starts False, so setting it False raises no CheckedChanged; this call sets the
        ' enabled state in that case too.
        UpdateEnabled()
    End Sub

    ''' <summary>
    ''' This is the copy, which holds the edited values only after OK; otherwise it keeps the values
    ''' read when the dialog was built.
    ''' </summary>
    Public ReadOnly Property GlobalSettings As PMGlobalSettings
        Get
            Return _globalSettings
        End Get
    End Property

    Private Sub InitializeComponent()
        chkUseMasterProfile = New CheckBox With {.Text = "Use a master profile directory", .Location = New Point(12, 12), .AutoSize = True}
        txtMasterProfileDirectory = New TextBox With {.Location = New Point(12, 40), .Width = 330}
        btnBrowse = New Button With {.Text = "...", .Location = New Point(348, 38), .Width = 30}
        OK_Button = New Button With {.Text = "OK", .Location = New Point(222, 76), .DialogResult = DialogResult.OK}
        Cancel_Button = New Button With {.Text = "Cancel", .Location = New Point(303, 76), .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {chkUseMasterProfile, txtMasterProfileDirectory, btnBrowse, OK_Button, Cancel_Button})
        Text = "Global settings"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(390, 111)
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
    End Sub

    Private Sub UpdateEnabled()
        ' The path box and the browse button are usable only while the check box is ticked.
        txtMasterProfileDirectory.Enabled = chkUseMasterProfile.Checked
        btnBrowse.Enabled = chkUseMasterProfile.Checked
    End Sub

    Private Sub chkUseMasterProfile_CheckedChanged(sender As Object, e As EventArgs) Handles chkUseMasterProfile.CheckedChanged
        UpdateEnabled()
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        ' The folder browser opens on the path currently typed.
        Using dlg As New FolderBrowserDialog With {.SelectedPath = txtMasterProfileDirectory.Text}
            If dlg.ShowDialog(Me) = DialogResult.OK Then txtMasterProfileDirectory.Text = dlg.SelectedPath
        End Using
    End Sub

    ''' <summary>
    ''' An empty directory turns the master profile off (it is saved as an empty path).
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        _globalSettings.UseMasterProfile = chkUseMasterProfile.Checked
        ' The path is trimmed, so " C:\Data " is saved as "C:\Data".
        _globalSettings.MasterProfileDirectory = If(chkUseMasterProfile.Checked, txtMasterProfileDirectory.Text.Trim(), "")
    End Sub

End Class
