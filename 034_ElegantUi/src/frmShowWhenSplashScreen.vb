' A form whose only button disposes the form itself.
Imports System.Windows.Forms
Imports LorsaTro.Common
Public Class frmShowWhenSplashScreen

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Once disposed, this form instance cannot be shown again.
        MyBase.Dispose()
    End Sub
End Class
