' Shows one row's fields as a single list item and reports the user's choice through DialogResult:
' OK, OK with RecordAll set to True, No, or Cancel. Each button hides the form instead of closing
' it, so the same instance can be shown again.
Imports System.Windows.Forms
Namespace Quick_Devis.NET
Public Class frmContractBuild
    Public Property RecordAll As Boolean
    ''' <summary>
    ''' The list is cleared first so that only this row shows. Reference, Description and Unit must
    ''' be in the dictionary or the lookup throws KeyNotFoundException. The price column is added
    ''' only when its key exists.
    ''' </summary>
    Public Sub ProcessRow(fields As Dictionary(Of String, Object))
        lwSet.Items.Clear()
        lwSet.Items.Add(fields("Reference"))
        lwSet.Items(0).SubItems.Add(fields("Description"))
        lwSet.Items(0).SubItems.Add(fields("Unit"))
        If fields.ContainsKey("SellingPriceBeforeCoeffPerUnit") Then
            lwSet.Items(0).SubItems.Add(fields("SellingPriceBeforeCoeffPerUnit"))
        End If
    End Sub

    Private Sub btnRecord_Click(sender As System.Object, e As System.EventArgs) Handles btnRecord.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub btnRecordAll_Click(sender As System.Object, e As System.EventArgs) Handles btnRecordAll.Click
        ' Nothing here sets RecordAll back to False, so it stays True for every later row shown by
        ' this instance.
        _RecordAll = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs) Handles btnNext.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.No
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub
End Class
End Namespace
