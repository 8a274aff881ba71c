''' <summary>
''' Dialog that returns the typed text in Password, or leaves the sentinel "#~Canceled~#" when
''' closed without Button1.
''' </summary>
Public Class GetMenuPassword
    Public Password As String = "#~Canceled~#"

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Password = TextBox1.Text
        Close()
    End Sub
End Class
