Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form

    Friend WithEvents TabPage9 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage10 As System.Windows.Forms.TabPage
    Friend WithEvents TreeView3 As System.Windows.Forms.TreeView
    Friend WithEvents TreeView4 As System.Windows.Forms.TreeView
    Friend WithEvents ToolStripSeparator61 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditWBSVariablesMinutesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator62 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditWBSVariablesWBSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WBSVariablesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Treeview3Timer As System.Windows.Forms.Timer
    Friend WithEvents Treeview4Timer As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuDbase As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditTreeStructureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpandAllBranchesToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CollapseAllBranchesToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanelFloattingToolTip As System.Windows.Forms.Panel
    Friend WithEvents LabelFloattingTooltip As System.Windows.Forms.Label
    Friend WithEvents FloattingTooltipTimer As System.Windows.Forms.Timer
    Friend WithEvents LabelFloattingTooltip2 As System.Windows.Forms.Label
    Friend WithEvents FloattingTooltipDelayStart As System.Windows.Forms.Timer
    Friend WithEvents MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveSelectedRowsToDatabaseOfTheEstimateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WBSVariablesToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WBSVariablesWorkbooksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator63 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImportAllColumnValuesFromColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LabelToolTipLink As System.Windows.Forms.Label
End Class
End Namespace
