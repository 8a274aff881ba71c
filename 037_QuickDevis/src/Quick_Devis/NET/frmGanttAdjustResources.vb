' Dialog that records a resource-adjustment choice, copying the radio button and check boxes into
' public fields only when OK is pressed.
Namespace Quick_Devis.NET
Public Class frmGanttAdjustResources

Public RemoveAll As Boolean
Public RemoveNotNeeded As Boolean
Public AdaptRates As Boolean
    
Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
    RemoveAll = rbCreateNew.Checked
    ' When creating new is chosen, the two option fields are not assigned and keep their earlier
    ' values.
    If RemoveAll = False Then
        RemoveNotNeeded = chkRemoveNotNeeded.Checked
        AdaptRates = chkAdaptRate.Checked
    End If
    DialogResult = DialogResult.OK
    Close()
End Sub

Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
    DialogResult = DialogResult.Cancel
    Close()
End Sub

Private Sub rbCreateNew_CheckedChanged(sender As Object, e As EventArgs) Handles rbCreateNew.CheckedChanged
    ' Choosing create new clears and disables both options, so they cannot be combined with it.
    If rbCreateNew.Checked = True Then
        chkAdaptRate.Checked = False
        chkRemoveNotNeeded.Checked = False
        chkAdaptRate.Enabled = False
        chkRemoveNotNeeded.Enabled = False
    Else
        chkAdaptRate.Enabled = True
        chkRemoveNotNeeded.Enabled = True
    End If
End Sub
End Class
End Namespace
