Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    Public WithEvents wbViewMinutes As MelneRia.MyWorkbookView
    Public WithEvents wbViewOverhead As MelneRia.MyWorkbookView

    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FieldManagerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertSetOfFieldsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartEditEndEditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertSingleColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertSingleColumnWithFactorsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertSetOfFieldsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteSelectedFieldsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InsertUserSheetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteUserSheetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RenameUserSheetToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator25 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ContextMenuNomen As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyDownToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BoQF4ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MinutesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
