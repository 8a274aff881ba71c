''' <summary>
''' Shows the failed validation messages in a text box, one per line, and closes with OK or Cancel
''' as the dialog result.
''' </summary>
Public Class dlgPMValidations

    Public Sub New(ByVal notPassedValidations As List(Of String))
        InitializeComponent()
        ' Each message is followed by a CR LF, so every message starts on its own line.
        For Each vStr As String In notPassedValidations
            txtPMValidations.AppendText(vStr)
            txtPMValidations.AppendText(vbCrLf)
        Next
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
