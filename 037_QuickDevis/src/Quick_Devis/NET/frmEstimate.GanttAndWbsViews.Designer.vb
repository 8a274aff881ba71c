Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form

    Friend WithEvents NomenclaturesToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OverheadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents formFrameSkinner As Elegant.Ui.FormFrameSkinner
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents wbViewGantt As MelneRia.MyWorkbookView
    Friend WithEvents ContextMenuGantt As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents EditTaskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator27 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CutTasksToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyTaskssToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteTaskssToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InsertTaskToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertGroupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteTaskOrGroupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FindToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FindToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FindNextToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator30 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InverseSelectionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator31 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ShowMinutesOfToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator32 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator33 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BoQToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MinutesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NomenclaturesToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OverheadToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator34 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SummaryToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents wbViewWBS As MelneRia.MyWorkbookView
End Class
End Namespace
