Namespace Quick_Devis.NET
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    Friend WithEvents ManualWithInstructionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AutomaticWithCurveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PropagateFormulaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents SetDistributionCurveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveDistributionCurveToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents GroupingOfRowsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CreateABranchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveBranchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ReportsToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem3 As ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem5 As ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem4 As ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem6 As ToolStripMenuItem
    Friend WithEvents InsertCashDataSheetToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FormulaEditorToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InsertReferenceToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Panel7 As Panel
    Friend WithEvents CreateLinkTimer As Timer
    Friend WithEvents WorkbookToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Panel1 As Panel
    Friend WithEvents TreeView2 As TreeView
    Friend WithEvents CopyToWholeEstimateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InsertReferenceFromEstimateToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PropertiesToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator41 As ToolStripSeparator
    Friend WithEvents MessageTimer As Timer
    Friend WithEvents ToolStripSeparator99 As ToolStripSeparator
    Friend WithEvents RemoveValuesAtBranchesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Gantt1 As KS.Gantt.Gantt
    Friend WithEvents GanttDataGrid1 As KS.Gantt.GanttDataGrid
    Friend WithEvents SaveColumnLayoutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LoadColumnLayoutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ResetColumnLayoutForUsersToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator52 As ToolStripSeparator
    Friend WithEvents NativeColumnTitlesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NativeColumnTitlesmultilanguageToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RibbonTimer As Timer
    Friend WithEvents ShapeTimer As Timer
End Class
End Namespace
