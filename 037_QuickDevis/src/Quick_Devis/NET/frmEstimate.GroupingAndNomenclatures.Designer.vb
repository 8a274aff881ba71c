Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    Friend WithEvents NomenclaturesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents OverheadSheetToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BoQF4ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents DetailedViewToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As ToolStripSeparator
    Friend WithEvents NomenclaturesToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents OverheadSheetToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents BoQF4ToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As ToolStripSeparator
    Friend WithEvents DetailedViewToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents NomenclaturesToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents OverheadSheetToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents RecordAGroupToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GroupRowsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UngroupRowsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HideShowGroupDetailsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As ToolStripSeparator
    Friend WithEvents CreateASetOrIncreaseLevelToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveASetOrDecreaseLevelToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator20 As ToolStripSeparator
    Public WithEvents wbViewNomen As MelneRia.MyWorkbookView
End Class
End Namespace
