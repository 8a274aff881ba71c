Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form

    Friend WithEvents FormulaEditorToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertSlaveListToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowColumnWhenColumnsAreCollapsedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FormulaEditorFromWBSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FormatCellsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator53 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FormatCellsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowAllVersionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AutoFillTimer As System.Windows.Forms.Timer
    Friend WithEvents SaveTimer As System.Windows.Forms.Timer
    Friend WithEvents InsertColumnsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator54 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SetPrintAreaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearPrintAreaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertFreeColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AppendToAboveGroupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveFromGroupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RepaintReportTimer As System.Windows.Forms.Timer
    Friend WithEvents RemoveAllDerogationsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator55 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ActivateSheetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator56 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InsertCommentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditCommentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteCommentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuDataGrid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ConfigureColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteTasksBelowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteTasksAbovesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabRightResourceChart As System.Windows.Forms.TabPage
    Friend WithEvents TabRightResources As System.Windows.Forms.TabPage
    Friend WithEvents TabRightSkills As System.Windows.Forms.TabPage
    Friend WithEvents wbViewResources As MelneRia.MyWorkbookView
    Friend WithEvents ContextMenuResources As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddResourceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditResourceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteResourceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator57 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SortAscendingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
