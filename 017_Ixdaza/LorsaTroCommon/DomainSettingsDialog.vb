''' <summary>
''' Edits the DomainSettings: either the domain of the current user, or a given domain, container,
''' connection type and options, and the account used to read the directory. In shared mode the
''' settings are those of every user of the application, which the dialog says.
''' DomainSettings gives back the edited settings (texts encrypted) after OK.
''' </summary>
Public Class DomainSettingsDialog
    Inherits Form

    Private ReadOnly _sharedMode As Boolean
    ''' <summary>
    ''' Holds the settings given to the constructor until OK swaps in a fresh object from
    ''' EditedSettings, so after Cancel the DomainSettings property still returns the object it was
    ''' given.
    ''' </summary>
    Private _domainSettings As DomainSettings

    Private ReadOnly chkDefaultSettings As New CheckBox With {.Text = "Use the domain of the current user", .AutoSize = True}
    Private ReadOnly cmbContextType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly txtDomainName As New TextBox
    Private ReadOnly txtContainerName As New TextBox
    Private ReadOnly txtContextOptions As New TextBox
    Private ReadOnly txtUserName As New TextBox
    Private ReadOnly txtPassword As New TextBox With {.UseSystemPasswordChar = True}
    Private ReadOnly lblSharedMode As New Label With {.AutoSize = True, .Text = "These settings apply to every user of the application."}
    Private WithEvents btnTest As New Button With {.Text = "Test"}
    Private WithEvents btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' The connection types, in the order of System.DirectoryServices.AccountManagement.ContextType.
    ''' </summary>
    Private Shared ReadOnly ContextTypeNames As String() = {"Machine", "Domain", "Application directory"}

    Public Sub New(domainSettings As DomainSettings, sharedMode As Boolean)
        ' A Nothing argument becomes default settings: the current user's domain, ContextType 1
        ' (Domain) and empty texts.
        _domainSettings = If(domainSettings, New DomainSettings())
        ' Must be set before InitializeComponent, which reads it to decide whether lblSharedMode
        ' is visible.
        _sharedMode = sharedMode
        InitializeComponent()
        ' Must run after InitializeComponent, because setting SelectedIndex needs the combo box
        ' items added there.
        LoadSettings()
    End Sub

    ''' <summary>
    ''' The settings as edited (the ones given while the dialog was not confirmed).
    ''' </summary>
    Public ReadOnly Property DomainSettings As DomainSettings
        Get
            Return _domainSettings
        End Get
    End Property

    Private Sub InitializeComponent()
        Text = "Domain settings"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(440, 330)
        AcceptButton = btnOK
        CancelButton = btnCancel
        cmbContextType.Items.AddRange(ContextTypeNames)

        Dim y As Integer = 12
        chkDefaultSettings.Location = New Point(12, y)
        Controls.Add(chkDefaultSettings)
        y += 32
        For Each item In New List(Of KeyValuePair(Of String, Control)) From {
                New KeyValuePair(Of String, Control)("Connection type", cmbContextType),
                New KeyValuePair(Of String, Control)("Domain", txtDomainName),
                New KeyValuePair(Of String, Control)("Container", txtContainerName),
                New KeyValuePair(Of String, Control)("Options", txtContextOptions),
                New KeyValuePair(Of String, Control)("User name", txtUserName),
                New KeyValuePair(Of String, Control)("Password", txtPassword)}
            Controls.Add(New Label With {.Text = item.Key, .Location = New Point(12, y + 3), .AutoSize = True})
            item.Value.Location = New Point(140, y)
            item.Value.Width = 285
            Controls.Add(item.Value)
            y += 30
        Next
        lblSharedMode.Location = New Point(12, y + 4)
        lblSharedMode.Visible = _sharedMode
        Controls.Add(lblSharedMode)
        btnTest.Location = New Point(12, ClientSize.Height - 36)
        btnOK.Location = New Point(ClientSize.Width - 174, ClientSize.Height - 36)
        btnCancel.Location = New Point(ClientSize.Width - 90, ClientSize.Height - 36)
        Controls.AddRange(New Control() {btnTest, btnOK, btnCancel})
        AddHandler chkDefaultSettings.CheckedChanged, Sub() EnableFields()
    End Sub

    Private Sub LoadSettings()
        chkDefaultSettings.Checked = _domainSettings.DefaultSettings
        ' Clamps the stored value to 0..2, so a stored 5 selects "Application directory" and -1
        ' selects "Machine" instead of raising an exception.
        cmbContextType.SelectedIndex = Math.Max(0, Math.Min(ContextTypeNames.Length - 1, _domainSettings.ContextType))
        ' The stored texts are decrypted for editing here and encrypted again by EditedSettings.
        txtDomainName.Text = Crypto.DecryptData(_domainSettings.DomainName)
        txtContainerName.Text = Crypto.DecryptData(_domainSettings.ContainerName)
        txtContextOptions.Text = Crypto.DecryptData(_domainSettings.ContextOptions)
        txtUserName.Text = Crypto.DecryptData(_domainSettings.UserName)
        txtPassword.Text = Crypto.DecryptData(_domainSettings.Password)
        ' Called directly because setting Checked raises CheckedChanged only when the value
        ' changes, and a stored False equals the box's initial unchecked state.
        EnableFields()
    End Sub

    Private Sub EnableFields()
        For Each field As Control In New Control() {cmbContextType, txtDomainName, txtContainerName, txtContextOptions, txtUserName, txtPassword}
            ' When the current user's domain is used, all six fields are disabled, but
            ' EditedSettings still keeps and encrypts their values.
            field.Enabled = Not chkDefaultSettings.Checked
        Next
    End Sub

    Private Function EditedSettings() As DomainSettings
        Return New DomainSettings With {
            .Version = CByte(If(chkDefaultSettings.Checked, 1, 2)),
            .DefaultSettings = chkDefaultSettings.Checked,
            .ContextType = cmbContextType.SelectedIndex,
            .DomainName = Crypto.EncryptData(txtDomainName.Text.Trim()),
            .ContainerName = Crypto.EncryptData(txtContainerName.Text.Trim()),
            .ContextOptions = Crypto.EncryptData(txtContextOptions.Text.Trim()),
            .UserName = Crypto.EncryptData(txtUserName.Text.Trim()),
            .Password = Crypto.EncryptData(txtPassword.Text)}
    End Function

    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        Cursor = Cursors.WaitCursor
        ' Tests the values currently on screen without changing _domainSettings.
        Dim accessible As Boolean = ActiveDirectory.CheckIsDomainAccessible(EditedSettings())
        Cursor = Cursors.Default
        If accessible Then
            MessageBox.Show(Me, "The domain can be reached.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show(Me, "Domain is not accessible.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' Runs before the dialog closes through the button's OK DialogResult, so the
        ' DomainSettings property then returns the edited object.
        _domainSettings = EditedSettings()
    End Sub
End Class
