Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form

    Friend WithEvents TreeViewSplitter As SplitContainer
    Public WithEvents TreeView1 As TreeView
    Friend WithEvents DisplayFormTimer As Timer
    Friend WithEvents ContextMenuMinutes As ContextMenuStrip
    Friend WithEvents cmInsertRows As ToolStripMenuItem
    Friend WithEvents cmRemoveRows As ToolStripMenuItem
    Friend WithEvents cmCutRows As ToolStripMenuItem
    Friend WithEvents cmCopyRows As ToolStripMenuItem
    Friend WithEvents cmPasteRows As ToolStripMenuItem
    Friend WithEvents cmInsertBefore As ToolStripMenuItem
    Friend WithEvents cmCopyDown As ToolStripMenuItem
    Friend WithEvents cmCopyFirstRow As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparatorComments As ToolStripSeparator
    Friend WithEvents cmSelectAll As ToolStripMenuItem
    Friend WithEvents cmSearch As ToolStripMenuItem
    Friend WithEvents ContextMenuMinuteHeaders As ContextMenuStrip
    Friend WithEvents InsertColumnToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveColumnToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CutColumnToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ColumnWidthToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteColumnsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MoveColumnLeftToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MoveColumnRightToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DefaultColumnsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Panel2 As Panel
    Friend WithEvents VScrollBar1 As VScrollBar
    Friend WithEvents chkOverview As CheckBox
    Public WithEvents wbViewBoQ As MelneRia.MyWorkbookView
    Public WithEvents wbViewMinutesBottom As MelneRia.MyWorkbookView
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents cmCopyCell As ToolStripMenuItem
    Friend WithEvents cmPasteCell As ToolStripMenuItem
End Class
End Namespace
