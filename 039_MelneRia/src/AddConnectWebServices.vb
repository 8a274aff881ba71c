' Dialog that gathers a server, database, optional credentials and an optional proxy for a
' web-service connection; its properties read and write the text boxes directly, so a caller can
' fill them before showing the form and read them back afterwards. Both the OK and Test buttons
' check the values through Utility.TestConnection, using the provider name and progress notifier
' given to the constructor. Turning the proxy option on or off resizes the form and moves a fixed
' group of controls by the same offset in opposite directions, so each shift down must be matched
' by one shift up. When the form is first shown it forces the no-proxy layout, then switches the
' proxy layout back on only if a proxy text was already set.
Imports System.ComponentModel
Imports Microsoft.VisualBasic.PowerPacks

Public Class AddConnectWebServices

    Dim _providerName As String
    Dim _waitingBar As QDAPI.INotifyProgress
    Dim _qdvAPI As QDAPI.Common

    Public Sub New(ByVal providerName As String, ByVal waitingBar As QDAPI.INotifyProgress, ByVal qdvAPI As QDAPI.Common)

        ' Cet appel est requis par le concepteur.
        InitializeComponent()

        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        _providerName = providerName
        _waitingBar = waitingBar
        _qdvAPI = qdvAPI
    End Sub

    Public Property ServerName As String
        Get
            Return txtServerName.Text
        End Get
        Set(ByVal Value As String)
            txtServerName.Text = Value
        End Set
    End Property

    Public Property DatabaseName As String
        Get
            Return txtDbName.Text
        End Get
        Set(ByVal Value As String)
            txtDbName.Text = Value
        End Set
    End Property

    Public Property UserName As String
        Get
            Return txtUserName.Text
        End Get
        Set(ByVal Value As String)
            txtUserName.Text = Value
        End Set
    End Property

    Public Property Password As String
        Get
            Return txtPassword.Text
        End Get
        Set(ByVal Value As String)
            txtPassword.Text = Value
        End Set
    End Property

    Public Property Proxy As String
        Get
            ' An address typed while the box is unchecked is never returned, so callers and
            ' TestConnection get "" whenever no proxy is chosen.
            If (chkUseProxy.Checked) Then
                Return txtProxy.Text
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ' The setter writes even when the box is unchecked; the Shown handler later decides
            ' from this text whether to check it.
            txtProxy.Text = Value
        End Set
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The dialog closes with OK only if the test succeeds; on failure it stays open so the
        ' user can correct the values.
        If (Me.TestConnection(txtDbName.Text, True)) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub

    Private Sub btnTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestConnection.Click
        Me.TestConnection(txtDbName.Text, False)
    End Sub

    ''' <summary>
    ''' The flag is True from OK and False from the Test button, which is the only difference
    ''' between the two calls.
    ''' </summary>
    Private Function TestConnection(ByVal databaseName As String, ByVal suppressOkMes As Boolean) As Boolean
        Return Utility.TestConnection(_providerName, txtServerName.Text, Me.Proxy, databaseName, _
                                      txtUserName.Text, txtPassword.Text, False, suppressOkMes, "TEST", _waitingBar)
    End Function

    Private Sub chkPassword_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPassword.CheckedChanged
        txtUserName.Enabled = chkPassword.Checked
        txtPassword.Enabled = chkPassword.Checked
    End Sub

    Private Sub chkUseProxy_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUseProxy.CheckedChanged
        Me.useProxy(chkUseProxy.Checked)
    End Sub

    Public Sub useProxy(ByVal useproxy As Boolean)
        ' Every entry that is not a Control must be a LineShape, because the loop below casts
        ' everything else to LineShape.
        Dim c = New List(Of Component)({chkPassword, lblLogonserver, lblUserName, txtUserName, lblPassword, txtPassword, btnTestConnection, LineShape4})

        If (useproxy) Then
            Me.Height = 410
            lblProxy.Visible = True
            txtProxy.Visible = True
            lblTroughProxy.Visible = True
            LineShape7.Visible = True
        Else
            ' Clearing here means the Shown handler must save the proxy text before calling this
            ' method and put it back afterwards.
            txtProxy.Text = ""

            Me.Height = 340
            lblProxy.Visible = False
            txtProxy.Visible = False
            lblTroughProxy.Visible = False
            LineShape7.Visible = False
        End If

        ' Example: a control at Y=150 moves to 218 when the proxy is switched on and back to 150
        ' when it is switched off.
        Dim offset As Integer = 68
        For Each c_ In c
            If (useproxy) Then
                If (TypeOf (c_) Is Control) Then
                    Dim cc = DirectCast(c_, Control)
                    cc.Location = New Point(cc.Location.X, cc.Location.Y + offset)
                Else
                    Dim cc = DirectCast(c_, LineShape)
                    cc.Y1 = cc.Y1 + offset
                    cc.Y2 = cc.Y2 + offset
                End If
            Else
                If (TypeOf (c_) Is Control) Then
                    Dim cc = DirectCast(c_, Control)
                    cc.Location = New Point(cc.Location.X, cc.Location.Y - offset)
                Else
                    Dim cc = DirectCast(c_, LineShape)
                    cc.Y1 = cc.Y1 - offset
                    cc.Y2 = cc.Y2 - offset
                End If
            End If
        Next
    End Sub

    Private Sub AddConnectWebServices_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.Height = 340
        ' Enables the credential boxes when values were preset, since chkPassword may not raise
        ' CheckedChanged.
        If (UserName <> "" Or Password <> "") Then
            chkPassword.Checked = True
            txtUserName.Enabled = True
            txtPassword.Enabled = True
        End If

        LineShape5.Visible = False
        LineShape6.Visible = False
        LineShape7.Visible = False
        LineShape4.Y1 = 210
        LineShape4.Y2 = 210

        Dim proxytext = txtProxy.Text
        ' Moves the group up by 68 once. Setting the checkbox to True on the next line raises
        ' CheckedChanged, which moves the group back down; with empty proxy text the box stays
        ' unchecked and the group keeps the raised position.
        Me.useProxy(False)

        chkUseProxy.Checked = (proxytext <> "")
        txtProxy.Text = proxytext
    End Sub
End Class
