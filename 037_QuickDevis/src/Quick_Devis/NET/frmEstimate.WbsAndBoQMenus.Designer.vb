Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form

    Friend WithEvents ViewSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents BottomViewSplitter As System.Windows.Forms.SplitContainer
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents wbViewWBSMinutes As MelneRia.MyWorkbookView
    Friend WithEvents ContextMenuWBS As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ImportBoQToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveBoQAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator35 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ResetCellsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator36 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowMinutesOfCellF4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator37 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExpandedBoQToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MinutesToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NomenclaturesToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OverheadSheetToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuBoQ As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CutATaskOrABranchToolStripMenuItem1 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyATaskOrABranchToolStripMenuItem1 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteATaskOrABranchToolStripMenuItem1 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator38 As Windows.Forms.ToolStripSeparator
    Friend WithEvents NewTaskToolStripMenuItem1 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewSubTaskToolStripMenuItem1 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveTaskOrBranchToolStripMenuItem1 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator39 As Windows.Forms.ToolStripSeparator
    Friend WithEvents RenumberAllTasksToolStripMenuItem1 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator40 As Windows.Forms.ToolStripSeparator
    Friend WithEvents SummaryToolStripMenuItem2 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExpandAllBranchesToolStripMenuItem1 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents CollapseAllBranchesToolStripMenuItem1 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator42 As Windows.Forms.ToolStripSeparator
    Friend WithEvents BoQF4ToolStripMenuItem6 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetailedViewToolStripMenuItem6 As Windows.Forms.ToolStripMenuItem
    Friend WithEvents NomenclaturesToolStripMenuItem7 As Windows.Forms.ToolStripMenuItem
End Class
End Namespace
