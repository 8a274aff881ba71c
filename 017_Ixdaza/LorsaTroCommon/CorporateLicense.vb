''' <summary>
''' Shows a corporate licence: company, logo, edition and end of validity. Opened to import a
''' licence (viewOnly False), it offers to install it: MustInstall tells the caller the user chose
''' so. installedForCurrentUserOnly tells, for an installed licence, where it is installed.
''' </summary>
Public Class CorporateLicense
    Inherits Form

    ''' <summary>
    ''' Nothing is allowed here: the form then shows only a notice and hides Install.
    ''' </summary>
    Private ReadOnly _license As LicenseVersion.CorporateLicense
    Private ReadOnly _viewOnly As Boolean
    Private ReadOnly _installedForCurrentUserOnly As Boolean

    Private ReadOnly picLogo As New PictureBox With {.SizeMode = PictureBoxSizeMode.Zoom, .BorderStyle = BorderStyle.FixedSingle}
    Private ReadOnly lblDetails As New Label With {.AutoSize = False}
    Private WithEvents btnInstall As New Button With {.Text = "Install"}
    ''' <summary>
    ''' Cancel, also reached with Escape through CancelButton, closes the form with MustInstall left
    ''' False.
    ''' </summary>
    Private ReadOnly btnClose As New Button With {.Text = "Close", .DialogResult = DialogResult.Cancel}

    ''' <summary>
    ''' Set when the user chose to install the licence shown.
    ''' </summary>
    Public Property MustInstall As Boolean = False

    Public Sub New(license As LicenseVersion.CorporateLicense, viewOnly As Boolean, installedForCurrentUserOnly As Boolean)
        ' The fields are set before InitializeComponent runs, because it reads them to decide
        ' whether Install is visible and what text is shown.
        _license = license
        _viewOnly = viewOnly
        _installedForCurrentUserOnly = installedForCurrentUserOnly
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Text = "Corporate licence"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(460, 220)
        CancelButton = btnClose

        picLogo.Bounds = New Rectangle(12, 12, 128, 128)
        lblDetails.Bounds = New Rectangle(152, 12, 296, 150)
        btnInstall.Location = New Point(ClientSize.Width - 174, ClientSize.Height - 36)
        btnClose.Location = New Point(ClientSize.Width - 90, ClientSize.Height - 36)
        btnInstall.Visible = Not _viewOnly AndAlso _license IsNot Nothing
        Controls.AddRange(New Control() {picLogo, lblDetails, btnInstall, btnClose})

        If _license Is Nothing Then
            lblDetails.Text = "No valid corporate licence."
            Exit Sub
        End If
        picLogo.Image = _license.Logo
        Dim details As New Text.StringBuilder
        details.AppendLine(_license.CompanyName)
        details.AppendLine()
        details.AppendLine(_license.Edition)
        details.AppendLine("Valid until " & _license.LimitDate.ToLocalTime().ToLongDateString() & " " & _license.LimitDate.ToLocalTime().ToLongTimeString())
        If _viewOnly Then
            details.AppendLine()
            details.AppendLine(If(_installedForCurrentUserOnly, "Installed for the current user only.", "Installed for all users."))
        End If
        lblDetails.Text = details.ToString()
    End Sub

    Private Sub btnInstall_Click(sender As Object, e As EventArgs) Handles btnInstall.Click
        MustInstall = True
        ' A caller using ShowDialog gets OK here and then reads MustInstall.
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
