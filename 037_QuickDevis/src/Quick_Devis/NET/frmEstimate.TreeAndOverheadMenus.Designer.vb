Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form

    Friend WithEvents TimeUsedTimer As Timer
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents DataHandlingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FindCurrentRowInDatabaseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents RecordAriclesInDatabaseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UpdateArticlesInDatataToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UpdateRowsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Panel3 As Panel
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents Panel5 As Panel
    Friend WithEvents Panel6 As Panel
    Friend WithEvents FormulaBar2 As SpreadsheetGear.Windows.Forms.FormulaBar
    Friend WithEvents ContextMenuBoqHeaders As ContextMenuStrip
    Friend WithEvents ColumnWidthToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents TabPage5 As TabPage
    Friend WithEvents ContextMenuTree As ContextMenuStrip
    Friend WithEvents CutATaskOrABranchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyATaskOrABranchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteATaskOrABranchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents NewTaskToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NewSubTaskToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveTaskOrBranchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
    Friend WithEvents RenumberAllTasksToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
    Friend WithEvents SummaryToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContextMenuOverhead As ContextMenuStrip
    Friend WithEvents ContextMenuOverheadCut As ToolStripMenuItem
    Friend WithEvents ContextMenuOverheadCopy As ToolStripMenuItem
    Friend WithEvents ContextMenuOverheadPaste As ToolStripMenuItem
    Friend WithEvents ContextMenuOverheadErase As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator13 As ToolStripSeparator
    Friend WithEvents ExpandAllBranchesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CollapseAllBranchesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As ToolStripSeparator
    Friend WithEvents BoQF4ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DetailedViewToolStripMenuItem As ToolStripMenuItem
End Class
End Namespace
