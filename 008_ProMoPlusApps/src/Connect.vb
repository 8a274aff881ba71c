' A dialog that edits two connection configurations: the main database connection and a separate
' licensing database connection. It also edits an application name and optional domain settings.
' The constructor stores the config objects and flags, and Load decrypts their stored values into
' the controls. OK validates the input, encrypts the control values back into both configs, and
' closes with DialogResult.OK so the caller can read them. While the user edits, main-server
' entries prefill empty licensing fields, and main authentication choices are mirrored onto the
' licensing radios.
Imports ProMoPlus.Common
Imports LorsaTro.Common

Public Class Connect

    Private _userSettings As PMUserSettings
    ''' <summary>
    ''' Both configs hold their address, database, login and password encrypted; Load decrypts them
    ''' and the OK handler encrypts them again.
    ''' </summary>
    Private ConnectionConfig As PMConfig
    Private LicensingConfig As PMConfig
    Private _domainSettings As LorsaTro.Common.DomainSettings

    Private _allowPMappNameEdit As Boolean
    ''' <summary>
    ''' Selects the user's own settings over the common ones. It gates credential loading, input
    ''' validation and whether DomainSettings is exposed, and the two settings radios keep it in
    ''' sync.
    ''' </summary>
    Private _useMySettings As Boolean

    ''' <summary>
    ''' The Windows-auth defaults set here are provisional, because Load later overwrites both auth
    ''' radios from the stored configs.
    ''' </summary>
    Public Sub New(ByVal pmAppName As String, ByVal connectionConfig As PMConfig, ByVal licensingConfig As PMConfig, ByVal allowPMappNameEdit As Boolean, ByVal useMySettings As Boolean, ByVal domainSettings As LorsaTro.Common.DomainSettings)
        MyBase.New()
        InitializeComponent()
        gbServer.Text = My.Resources.ServeurUnique

        txtPMappName.Text = pmAppName
        Me.ConnectionConfig = connectionConfig
        Me.LicensingConfig = licensingConfig
        _domainSettings = domainSettings
        _allowPMappNameEdit = allowPMappNameEdit
        txtPMappName.Enabled = allowPMappNameEdit
        If allowPMappNameEdit Then
            ' Focus goes to the name box only when it can be edited.
            txtPMappName.Select()
        End If

        ' by default use win authentification
        rbWinAuth.Checked = True
        rbWinAuthLic.Checked = True

        _useMySettings = useMySettings

    End Sub

    Public ReadOnly Property PMappName() As String
        Get
            Return txtPMappName.Text
        End Get
    End Property

    ''' <summary>
    ''' The edited domain settings reach the caller only while own settings are in use; with common
    ''' settings this returns Nothing, even if the domain dialog changed them.
    ''' </summary>
    Public ReadOnly Property DomainSettings() As LorsaTro.Common.DomainSettings
        Get
            If UseMySettings Then
                Return _domainSettings
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private Sub Connect_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        With ConnectionConfig
            ' Login and password are decrypted only for own settings, so with common settings
            ' those boxes start empty.
            server.Text = Crypto.DecryptData(.Remote_Address)
            BaseName.Text = Crypto.DecryptData(.Remote_Database)
            ' Setting these radios fires rbAuth_CheckedChanged, which copies the choice onto the
            ' licensing radios; the licensing block below runs afterwards so its own stored choice
            ' is applied last.
            rbWinAuth.Checked = .WindowsAuthentication
            rbSQLServerAuth.Checked = Not .WindowsAuthentication
            If _useMySettings Then
                login.Text = Crypto.DecryptData(.Remote_Login)
                password.Text = Crypto.DecryptData(.Remote_Password)
            End If
            chkAutoConnect.Checked = .Remote_AutoLoad

            ' This fires cmbDbType_SelectedIndexChanged: any index other than 0 disables Windows
            ' auth and forces SQL Server auth on both connections.
            cmbDbType.SelectedIndex = .DatabaseType

            ' These assignments fire the settings-radio handlers, which enable or disable the
            ' server groups and the type combo.
            rbUseCommonSettings.Checked = Not _useMySettings
            rbUseMySettings.Checked = _useMySettings
        End With

        With LicensingConfig
            txtLicensingServer.Text = Crypto.DecryptData(.Remote_Address)
            txtLicensingDBName.Text = Crypto.DecryptData(.Remote_Database)
            rbWinAuthLic.Checked = .WindowsAuthentication
            rbSQLServerAuthLic.Checked = Not .WindowsAuthentication
            If _useMySettings Then
                txtLicensingUserName.Text = Crypto.DecryptData(.Remote_Login)
                txtLicensingPassword.Text = Crypto.DecryptData(.Remote_Password)
            End If

        End With

    End Sub

    Private Sub okbutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okbutton.Click
        Try
            ' Validation stops at the first empty required field, because CheckInputIsEmpty
            ' returns True there. The name is checked only when editable, and the connection
            ' fields only for own settings.
            If _allowPMappNameEdit Then
                If CheckInputIsEmpty(txtPMappName, My.Resources.MsgBoxPMappNameIsEmpty, "PMapp") Then
                    Exit Sub
                End If
                ' The existence check uses the trimmed name, while PMappName returns the text as
                ' typed.
                If PMApplication.PMappExists(txtPMappName.Text.Trim) Then
                    MessageBox.Show(String.Format(My.Resources.MsgBoxPMappNameAlreadyExists, txtPMappName.Text.Trim))
                    Exit Sub
                End If
            End If

            If _useMySettings Then
                If CheckInputIsEmpty(server, My.Resources.EntrezLeCheminDuServeurSVP, My.Resources.PasDeServeur) Then
                    Exit Sub
                End If
                If CheckInputIsEmpty(BaseName, My.Resources.EntrezLeNomDeLaBaseSVP, My.Resources.PasDeNomDeBase) Then
                    Exit Sub
                End If
                ' Credentials are required only under SQL Server auth. For example, a database
                ' type index of 1 forces SQL Server auth, so login and password must be filled.
                If rbSQLServerAuth.Checked Then
                    If CheckInputIsEmpty(login, My.Resources.EntrezVotreNomDUtilisateurSVP, My.Resources.PasDeNomDUtilisateur) Then
                        Exit Sub
                    End If
                    If CheckInputIsEmpty(password, My.Resources.EntrezVotreMotDePasseSVP, My.Resources.PasDeMotDePasse) Then
                        Exit Sub
                    End If
                End If

                If CheckInputIsEmpty(txtLicensingServer, My.Resources.MsgBoxLicensingServerIsEmpty, My.Resources.PasDeServeur) Then
                    Exit Sub
                End If

                If CheckInputIsEmpty(txtLicensingDBName, My.Resources.MsgBoxLicensingDatabaseIsEmpty, My.Resources.PasDeNomDeBase) Then
                    Exit Sub
                End If

                If rbSQLServerAuthLic.Checked Then
                    If CheckInputIsEmpty(txtLicensingUserName, My.Resources.MsgBoxLicensingUserNameIsEmpty, My.Resources.PasDeNomDUtilisateur) Then
                        Exit Sub
                    End If
                    If CheckInputIsEmpty(txtLicensingPassword, My.Resources.MsgBoxLicensingPasswordIsEmpty, My.Resources.PasDeMotDePasse) Then
                        Exit Sub
                    End If
                End If
            End If

            ' Both configs are rewritten from the controls even when common settings are chosen
            ' and no validation ran.
            With ConnectionConfig
                .Remote_Address = Crypto.EncryptData(server.Text)
                .Remote_Login = Crypto.EncryptData(login.Text)
                .Remote_Password = Crypto.EncryptData(password.Text)
                .Remote_Database = Crypto.EncryptData(BaseName.Text)
                .WindowsAuthentication = rbWinAuth.Checked
                .Remote_AutoLoad = chkAutoConnect.Checked
                .DatabaseType = cmbDbType.SelectedIndex
            End With

            With LicensingConfig
                .Remote_Address = Crypto.EncryptData(txtLicensingServer.Text)
                .Remote_Database = Crypto.EncryptData(txtLicensingDBName.Text)
                .Remote_Login = Crypto.EncryptData(txtLicensingUserName.Text)
                .Remote_Password = Crypto.EncryptData(txtLicensingPassword.Text)
                .WindowsAuthentication = rbWinAuthLic.Checked
            End With

            ' OK is set only after both configs are written; an exception skips this and leaves
            ' the dialog open.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            HandleGeneralError(ex, True, "")
        End Try

    End Sub

    Private Sub cabutton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cabutton.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles both radios, so one switch runs it twice; both runs end in the same state. The
    ''' mirroring overrides any earlier licensing choice, but the licensing radios can still be
    ''' changed afterwards because their handler does not write back.
    ''' </summary>
    Private Sub rbAuth_CheckedChanged(sender As Object, e As EventArgs) Handles rbSQLServerAuth.CheckedChanged, rbWinAuth.CheckedChanged
        login.Enabled = rbSQLServerAuth.Checked
        password.Enabled = rbSQLServerAuth.Checked

        rbSQLServerAuthLic.Checked = rbSQLServerAuth.Checked
        rbWinAuthLic.Checked = rbWinAuth.Checked
    End Sub

    Private Sub rbAuthLic_CheckedChanged(sender As Object, e As EventArgs) Handles rbSQLServerAuthLic.CheckedChanged, rbWinAuthLic.CheckedChanged
        txtLicensingUserName.Enabled = rbSQLServerAuthLic.Checked
        txtLicensingPassword.Enabled = rbSQLServerAuthLic.Checked
    End Sub

    Private Sub cmbDbType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDbType.SelectedIndexChanged
        ' Index 0 is the only database type that allows Windows authentication on either
        ' connection.
        Dim bWinAuth As Boolean = (cmbDbType.SelectedIndex = 0)
        rbWinAuth.Enabled = bWinAuth
        rbWinAuthLic.Enabled = bWinAuth
        If Not bWinAuth Then
            rbSQLServerAuth.Checked = True
            rbSQLServerAuthLic.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' These Leave handlers copy a main value only into an empty licensing field, so licensing
    ''' values the user already typed are never overwritten.
    ''' </summary>
    Private Sub server_Leave(sender As Object, e As EventArgs) Handles server.Leave
        If Not String.IsNullOrEmpty(server.Text) AndAlso String.IsNullOrEmpty(txtLicensingServer.Text) Then
            txtLicensingServer.Text = server.Text
        End If
    End Sub

    Private Sub BaseName_Leave(sender As Object, e As EventArgs) Handles BaseName.Leave
        If Not String.IsNullOrEmpty(BaseName.Text) AndAlso String.IsNullOrEmpty(txtLicensingDBName.Text) Then
            txtLicensingDBName.Text = BaseName.Text
        End If
    End Sub

    Private Sub login_Leave(sender As Object, e As EventArgs) Handles login.Leave
        If Not String.IsNullOrEmpty(login.Text) AndAlso String.IsNullOrEmpty(txtLicensingUserName.Text) Then
            txtLicensingUserName.Text = login.Text
        End If
    End Sub

    Private Sub password_Leave(sender As Object, e As EventArgs) Handles password.Leave
        If Not String.IsNullOrEmpty(password.Text) AndAlso String.IsNullOrEmpty(txtLicensingPassword.Text) Then
            txtLicensingPassword.Text = password.Text
        End If
    End Sub

    ''' <summary>
    ''' Locks the server groups and the type combo so common settings can't be edited here. The flag
    ''' is read from the sibling radio rather than set directly.
    ''' </summary>
    Private Sub rbUseCommonSettings_CheckedChanged(sender As Object, e As EventArgs) Handles rbUseCommonSettings.CheckedChanged
        If rbUseCommonSettings.Checked Then
            gbServer.Enabled = False
            gbLicensingServer.Enabled = False
            cmbDbType.Enabled = False
            _useMySettings = rbUseMySettings.Checked
        End If
    End Sub

    Private Sub rbUseMySettings_CheckedChanged(sender As Object, e As EventArgs) Handles rbUseMySettings.CheckedChanged
        If rbUseMySettings.Checked Then
            gbServer.Enabled = True
            gbLicensingServer.Enabled = True
            cmbDbType.Enabled = True
            _useMySettings = rbUseMySettings.Checked
        End If
    End Sub

    ''' <summary>
    ''' The setter changes only the flag; the radios and enabled states are not updated.
    ''' </summary>
    Public Property UseMySettings() As Boolean
        Get
            Return _useMySettings
        End Get
        Set(ByVal value As Boolean)
            _useMySettings = value
        End Set
    End Property

    Private Sub btnDomainSettings_Click(sender As Object, e As EventArgs) Handles btnDomainSettings.Click
        Try
            ' The second argument tells the domain dialog whether common settings are in use. Its
            ' result replaces the stored domain settings only when that dialog returns OK.
            Dim dlg As New DomainSettingsDialog(_domainSettings, Not UseMySettings)
            If dlg.ShowDialog() = DialogResult.OK Then
                _domainSettings = dlg.DomainSettings
            End If
        Catch ex As Exception
            HandleGeneralError(ex, True, "")
        End Try
    End Sub
End Class
