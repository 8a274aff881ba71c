' Shows a web page's HTML with a detail label, or loads an authorisation-check page for the
' current Windows user while keeping the browser hidden. Closing the form disposes the browser and
' then the form.
Imports System.Threading

Public Class frmMessage

    Sub New(ByVal MessagefromWeb As String, ByVal MessageDetail As String)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.wbMessage.DocumentText = MessagefromWeb
        Me.lblDetails.Text = MessageDetail
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.wbMessage.Dispose()
        Me.Dispose()
    End Sub

    Public Sub VerifyOnTheWeb(ByVal ProductID As String)
        Dim aCurrentUserName As String = System.Security.Principal.WindowsIdentity.GetCurrent().Name
        Dim strURL As String = Nothing
        Try
            Me.wbMessage.Hide()
            strURL = "http://check.fabrikam.example/checkautorisation.aspx?Type=NAMEDUSER&ProductID=" & ProductID & "&UserLogin=" & aCurrentUserName
            ' junk is a deadline five seconds ahead, and the loop leaves the sub once it has
            ' passed.
            Dim junk As Date = Now.AddSeconds(5)
            Me.wbMessage.Navigate(strURL)
            ' Sleep plus DoEvents lets the browser process the page while waiting, and any
            ' exception is silently swallowed.
            Do Until Me.wbMessage.ReadyState = WebBrowserReadyState.Complete
                If Now > junk Then Exit Sub
                System.Threading.Thread.Sleep(1)
                System.Windows.Forms.Application.DoEvents()
            Loop
        Catch ex As Exception

        End Try
    End Sub

End Class
