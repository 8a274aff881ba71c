Namespace Quick_Devis.NET
Partial Class frmEstimate
  Inherits System.Windows.Forms.Form
  Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

  Friend WithEvents MoveColumnsLeftToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ToolStripSeparator15 As ToolStripSeparator
  Friend WithEvents ToolStripSeparator45 As ToolStripSeparator
  Friend WithEvents HideColumnsToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents UnhideColumnsToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents TabControl1 As MelneRia.ColorTabControl
  Friend WithEvents wbViewEmbedded As MelneRia.MyWorkbookView
  Friend WithEvents InfoPanelTop As Panel
  Friend WithEvents lblInfoTop As Label
  Friend WithEvents ContextMenuOverheadPasteSpecial As ToolStripMenuItem
  Friend WithEvents PasteSpecialToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents TabPage8 As TabPage
  Friend WithEvents wbViewReports As MelneRia.MyWorkbookView
  Friend WithEvents InsertCashCurveToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ToolStripSeparator46 As ToolStripSeparator
  Friend WithEvents InsertSpecialColumnToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents InsertControlToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents CheckBoxToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ComboBoxToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ListBoxToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents SpinnerToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ShapeMenuStrip As ContextMenuStrip
  Friend WithEvents DeleteToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ShapeExplorerToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents RepartitionCurveToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ChartExplorerToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ToolStripSeparator47 As ToolStripSeparator
  Friend WithEvents ChartToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents LanguagesToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents PropertiesToolStripMenuItem1 As ToolStripMenuItem
  Friend WithEvents ToolStripSeparator48 As ToolStripSeparator
  Friend WithEvents DefaultColumnTitlesToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents DocumentToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents ContextMenuOverview As ContextMenuStrip
  Friend WithEvents ConfigureBottomPaneToolStripMenuItem As ToolStripMenuItem
  Public WithEvents wbViewNomenBottom As MelneRia.MyWorkbookView
  Public WithEvents wbViewGanttBottom As MelneRia.MyWorkbookView
  Public WithEvents wbViewWBSMinutesBottom As MelneRia.MyWorkbookView
  Friend WithEvents ImageList2 As ImageList
  Friend WithEvents DisconnectFromDatabaseOfEstimateToolStripMenuItem As ToolStripMenuItem
  Friend WithEvents SelectedRowsOnlyToolStripMenuItem As ToolStripMenuItem
End Class
End Namespace
