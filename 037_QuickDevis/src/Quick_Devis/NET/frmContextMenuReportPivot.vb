' Holds a context menu that is put on and taken off the report's workbook view, and sends each
' menu item's click to the matching clReportsPivot method. The report is stored before
' InitializeComponent runs, so the handlers reach it.
Imports SpreadsheetGear.Windows.Forms
Namespace Quick_Devis.NET
Public Partial Class frmContextMenuReportPivot
    Private clReport As clReportsPivot
    Public Sub New(clReport As clReportsPivot)
        Me.clReport = clReport
        InitializeComponent()
    End Sub
    Public Sub AttachContextMenu()
        ' The menu is disposed with this form, not on detach.
        clReport.wbView.ContextMenuStrip = Me.ContextMenuHeader
    End Sub
    Public Sub DetachContextMenu()
        ' Setting the property to Nothing leaves the view with no context menu; it does not bring
        ' back an earlier one.
        clReport.wbView.ContextMenuStrip = Nothing
    End Sub

    Private Sub ConfigureAvailableColumnsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ConfigureAvailableColumnsToolStripMenuItem.Click
        clReport.ConfigureAvailableColumns()
    End Sub
    Private Sub ConfigureReportToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ConfigureReportToolStripMenuItem.Click
        clReport.ConfigureReport()
    End Sub

    Public Sub EnableAccordingToRibbon()
    End Sub

    Private Sub SynchronizeFieldsWithEstimateToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SynchronizeFieldsWithEstimateToolStripMenuItem.Click
        clReport.SynchronizeFields()
    End Sub
End Class
End Namespace
