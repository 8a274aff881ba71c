Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    Friend WithEvents CompleteEstimateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator49 As ToolStripSeparator
    Friend WithEvents LeftTabPanel As Panel
    Friend WithEvents LeftTabControl As MelneRia.ColorTabControl
    Friend WithEvents TabLeftBoQ As TabPage
    Friend WithEvents TabLeftMinutes As TabPage
    Friend WithEvents FormulaBarLeft As SpreadsheetGear.Windows.Forms.FormulaBar
    Friend WithEvents RightTabPanel As Panel
    Friend WithEvents Panel4 As Elegant.Ui.Panel
    Friend WithEvents TabControlPlanner As MelneRia.ColorTabControl
    Friend WithEvents TabRightPlanner As TabPage
    Friend WithEvents TabRightPlannerMinutes As TabPage
    Friend WithEvents RightTabControl As MelneRia.ColorTabControl
    Friend WithEvents TabRightWBS As TabPage
    Friend WithEvents TabRightMinutes As TabPage
    Friend WithEvents TabRightHat As TabPage
    Friend WithEvents TabRightNomen As TabPage
    Friend WithEvents TabRightOverhead As TabPage
    Friend WithEvents TabControlGanttPanel As Panel
    Friend WithEvents ToolStripSeparator50 As ToolStripSeparator
    Friend WithEvents ButtonWithFunctionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ButtonFunctionsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents InsertColumnFromExpandedWBSToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TruePlanningToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CostMaterialToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TimeLaborToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CostLaborToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TotalCostTopDownToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator51 As ToolStripSeparator
    Friend WithEvents SharingToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents OwnerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MergeIdToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MergingDateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SourceFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As ToolStripSeparator
    Friend WithEvents GanttTaskToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GanttToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents TaskInGanttToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DurationToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents StartDateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EndDateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AutoManualSpreadingToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InsertRowsOVHToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DeleteRowsOVHToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FullyManualToolStripMenuItem As ToolStripMenuItem
End Class
End Namespace
