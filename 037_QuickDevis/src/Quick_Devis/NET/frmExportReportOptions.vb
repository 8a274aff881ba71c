' Dialog that asks whether to insert page breaks. OK stores the check box and returns OK, while
' Cancel returns Cancel and leaves PageBreaks unchanged.
Namespace Quick_Devis.NET
Public Class frmExportReportOptions
    ''' <summary>
    ''' PageBreaks stays True unless OK is pressed with the box unchecked.
    ''' </summary>
    Public PageBreaks As Boolean = True


    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        PageBreaks = chkPageBreaks.Checked
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
