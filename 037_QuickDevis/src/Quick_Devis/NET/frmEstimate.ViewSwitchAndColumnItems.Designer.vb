Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form

    Friend WithEvents OverheadSheetToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CutToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator43 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EraseToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator44 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SearchToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CondensedToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WBSToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GanttToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CondensedToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WBSToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GanttToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CondensedToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WBSToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GanttToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CondensedToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WBSToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GanttToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CondensedToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WBSToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GanttToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CondensedToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WBSToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GanttToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CondensedToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WBSToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GanttToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowSourceOfCellToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertRowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveRowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertFreeColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveColumnsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveColumnsRightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
