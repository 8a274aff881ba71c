Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContextMenuReportPivot
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmContextMenuReportPivot))
        Me.ContextMenuHeader = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ConfigureAvailableColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConfigureReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SynchronizeFieldsWithEstimateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuHeader.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuHeader
        '
        resources.ApplyResources(Me.ContextMenuHeader, "ContextMenuHeader")
        Me.ContextMenuHeader.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SynchronizeFieldsWithEstimateToolStripMenuItem, Me.ConfigureAvailableColumnsToolStripMenuItem, Me.ConfigureReportToolStripMenuItem})
        Me.ContextMenuHeader.Name = "ContextMenuHeader"
        '
        'ConfigureAvailableColumnsToolStripMenuItem
        '
        Me.ConfigureAvailableColumnsToolStripMenuItem.Name = "ConfigureAvailableColumnsToolStripMenuItem"
        resources.ApplyResources(Me.ConfigureAvailableColumnsToolStripMenuItem, "ConfigureAvailableColumnsToolStripMenuItem")
        '
        'ConfigureReportToolStripMenuItem
        '
        Me.ConfigureReportToolStripMenuItem.Name = "ConfigureReportToolStripMenuItem"
        resources.ApplyResources(Me.ConfigureReportToolStripMenuItem, "ConfigureReportToolStripMenuItem")
        '
        'SynchronizeFieldsWithEstimateToolStripMenuItem
        '
        Me.SynchronizeFieldsWithEstimateToolStripMenuItem.Name = "SynchronizeFieldsWithEstimateToolStripMenuItem"
        resources.ApplyResources(Me.SynchronizeFieldsWithEstimateToolStripMenuItem, "SynchronizeFieldsWithEstimateToolStripMenuItem")
        '
        'frmContextMenuReportPivot
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Name = "frmContextMenuReportPivot"
        Me.ContextMenuHeader.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ContextMenuHeader As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ConfigureAvailableColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConfigureReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SynchronizeFieldsWithEstimateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
