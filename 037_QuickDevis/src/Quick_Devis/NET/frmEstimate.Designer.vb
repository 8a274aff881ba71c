Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEstimate
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEstimate))
        Dim ResourceItemComparerByName1 As KS.Gantt.ResourceItemComparerByName = New KS.Gantt.ResourceItemComparerByName()
        Me.TreeViewSplitter = New System.Windows.Forms.SplitContainer()
        Me.TreeView3 = New System.Windows.Forms.TreeView()
        Me.TreeView4 = New System.Windows.Forms.TreeView()
        Me.ContextMenuDbase = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditTreeStructureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExpandAllBranchesToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CollapseAllBranchesToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.TreeView1 = New System.Windows.Forms.TreeView()
        Me.ContextMenuTree = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CutATaskOrABranchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyATaskOrABranchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteATaskOrABranchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.NewTaskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewSubTaskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveTaskOrBranchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.RenumberAllTasksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.WBSVariablesToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SummaryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.TreeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Level0ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Level1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Level2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Level3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Level4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Level5ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Level6ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Level7ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExpandAllBranchesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CollapseAllBranchesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.TaskSelectionForNomenclatureMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator60 = New System.Windows.Forms.ToolStripSeparator()
        Me.CondensedToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoQF4ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.WBSToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DetailedViewToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GanttToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NomenclaturesToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OverheadSheetToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.pbxLevel8 = New System.Windows.Forms.PictureBox()
        Me.pbxLevel7 = New System.Windows.Forms.PictureBox()
        Me.pbxLevel6 = New System.Windows.Forms.PictureBox()
        Me.pbxLevel5 = New System.Windows.Forms.PictureBox()
        Me.pbxLevel4 = New System.Windows.Forms.PictureBox()
        Me.pbxLevel3 = New System.Windows.Forms.PictureBox()
        Me.pbxLevel2 = New System.Windows.Forms.PictureBox()
        Me.pbxLevel1 = New System.Windows.Forms.PictureBox()
        Me.TreeView2 = New System.Windows.Forms.TreeView()
        Me.GanttDataGrid1 = New KS.Gantt.GanttDataGrid()
        Me.ContextMenuDataGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ConfigureColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Gantt1 = New KS.Gantt.Gantt()
        Me.ContextMenuGantt = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditTaskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator27 = New System.Windows.Forms.ToolStripSeparator()
        Me.CutTasksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyTaskssToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteTaskssToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteTasksBelowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteTasksAbovesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator28 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertTaskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertGroupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteTaskOrGroupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator29 = New System.Windows.Forms.ToolStripSeparator()
        Me.FindToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FindNextToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator30 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InverseSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator31 = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowMinutesOfToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator34 = New System.Windows.Forms.ToolStripSeparator()
        Me.SummaryToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator33 = New System.Windows.Forms.ToolStripSeparator()
        Me.CondensedToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoQToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WBSToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MinutesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GanttToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NomenclaturesToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OverheadToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BottomViewSplitter = New System.Windows.Forms.SplitContainer()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.LabelToolTipLink = New System.Windows.Forms.Label()
        Me.PanelFloattingToolTip = New System.Windows.Forms.Panel()
        Me.LabelFloattingTooltip2 = New System.Windows.Forms.Label()
        Me.LabelFloattingTooltip = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.wbViewBoQ = New MelneRia.MyWorkbookView()
        Me.FormulaBar2 = New SpreadsheetGear.Windows.Forms.FormulaBar()
        Me.wbViewResources = New MelneRia.MyWorkbookView()
        Me.wbViewWBSMinutes = New MelneRia.MyWorkbookView()
        Me.wbViewMinutes = New MelneRia.MyWorkbookView()
        Me.wbViewNomen = New MelneRia.MyWorkbookView()
        Me.wbViewOverhead = New MelneRia.MyWorkbookView()
        Me.wbViewReports = New MelneRia.MyWorkbookView()
        Me.wbViewGantt = New MelneRia.MyWorkbookView()
        Me.wbViewEmbedded = New MelneRia.MyWorkbookView()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.Panel4 = New Elegant.Ui.Panel()
        Me.chkOverview = New System.Windows.Forms.CheckBox()
        Me.wbViewGanttBottom = New MelneRia.MyWorkbookView()
        Me.wbViewNomenBottom = New MelneRia.MyWorkbookView()
        Me.wbViewWBSMinutesBottom = New MelneRia.MyWorkbookView()
        Me.wbViewMinutesBottom = New MelneRia.MyWorkbookView()
        Me.InfoPanelTop = New System.Windows.Forms.Panel()
        Me.lblInfoTop = New System.Windows.Forms.Label()
        Me.ViewSplitter = New System.Windows.Forms.SplitContainer()
        Me.FormulaBarLeft = New SpreadsheetGear.Windows.Forms.FormulaBar()
        Me.LeftTabPanel = New System.Windows.Forms.Panel()
        Me.LeftTabControl = New MelneRia.ColorTabControl(Me.components)
        Me.TabLeftBoQ = New System.Windows.Forms.TabPage()
        Me.TabLeftMinutes = New System.Windows.Forms.TabPage()
        Me.wbViewWBS = New MelneRia.MyWorkbookView()
        Me.ContextMenuWBS = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ImportBoQToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveBoQAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator35 = New System.Windows.Forms.ToolStripSeparator()
        Me.FormulaEditorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormulaEditorFromWBSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetCellsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator36 = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowSourceOfCellToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowMinutesOfCellF4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator37 = New System.Windows.Forms.ToolStripSeparator()
        Me.CondensedToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExpandedBoQToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WBSToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MinutesToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GanttToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NomenclaturesToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OverheadSheetToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RightTabPanel = New System.Windows.Forms.Panel()
        Me.TabControlGanttPanel = New System.Windows.Forms.Panel()
        Me.TabControlPlanner = New MelneRia.ColorTabControl(Me.components)
        Me.TabRightPlanner = New System.Windows.Forms.TabPage()
        Me.TabRightResourceChart = New System.Windows.Forms.TabPage()
        Me.TabRightResources = New System.Windows.Forms.TabPage()
        Me.TabRightSkills = New System.Windows.Forms.TabPage()
        Me.TabRightPlannerMinutes = New System.Windows.Forms.TabPage()
        Me.RightTabControl = New MelneRia.ColorTabControl(Me.components)
        Me.TabRightWBS = New System.Windows.Forms.TabPage()
        Me.TabRightMinutes = New System.Windows.Forms.TabPage()
        Me.TabRightHat = New System.Windows.Forms.TabPage()
        Me.TabRightNomen = New System.Windows.Forms.TabPage()
        Me.TabRightOverhead = New System.Windows.Forms.TabPage()
        Me.ContextMenuMinutes = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmCutRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmCopyRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmPasteRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmInsertRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmRemoveRows = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmInsertBefore = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmCopyFirstRow = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToWholeEstimateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmCopyCell = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmPasteCell = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmCopyDown = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator56 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertCommentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditCommentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteCommentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator61 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditWBSVariablesMinutesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorComments = New System.Windows.Forms.ToolStripSeparator()
        Me.DocumentHandlingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportDocumentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportDocumentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenDocumentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteDocumentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorDocuments = New System.Windows.Forms.ToolStripSeparator()
        Me.GoToColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmSearch = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.DataHandlingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FindCurrentRowInDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertReferenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertReferenceFromEstimateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.RecordAriclesInDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateArticlesInDatataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RecordAGroupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveSelectedRowsToDatabaseOfTheEstimateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator25 = New System.Windows.Forms.ToolStripSeparator()
        Me.ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.GroupRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UngroupRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator()
        Me.HideShowGroupDetailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator()
        Me.CreateASetOrIncreaseLevelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveASetOrDecreaseLevelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisconnectFromDatabaseOfEstimateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectedRowsOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompleteEstimateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowAllVersionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator24 = New System.Windows.Forms.ToolStripSeparator()
        Me.CondensedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoQF4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WBSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DetailedViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GanttToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NomenclaturesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OverheadSheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisplayFormTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuMinuteHeaders = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PropertiesToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator41 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertSetOfFieldsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator49 = New System.Windows.Forms.ToolStripSeparator()
        Me.CutColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColumnWidthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveColumnLeftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveColumnRightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveColumnLayoutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadColumnLayoutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetColumnLayoutForUsersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefaultColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefaultColumnTitlesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator53 = New System.Windows.Forms.ToolStripSeparator()
        Me.FormatCellsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.FieldManagerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeUsedTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New MelneRia.ColorTabControl(Me.components)
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.ContextMenuBoqHeaders = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertFreeColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertColumnFromExpandedWBSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertSpecialColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SharingToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OwnerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MergeIdToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MergingDateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SourceFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GanttToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TaskInGanttToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DurationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartDateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EndDateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TruePlanningToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimeLaborToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CostLaborToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CostMaterialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TotalCostTopDownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator51 = New System.Windows.Forms.ToolStripSeparator()
        Me.LanguagesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DocumentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WorkbookToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WBSVariablesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WBSVariablesWorkbooksToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator99 = New System.Windows.Forms.ToolStripSeparator()
        Me.RemoveValuesAtBranchesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.MoveColumnsLeftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveColumnsRightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.ColumnWidthToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormatCellsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoqConditionalFormatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator45 = New System.Windows.Forms.ToolStripSeparator()
        Me.HideColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnhideColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator52 = New System.Windows.Forms.ToolStripSeparator()
        Me.NativeColumnTitlesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NativeColumnTitlesmultilanguageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator63 = New System.Windows.Forms.ToolStripSeparator()
        Me.ImportAllColumnValuesFromColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuOverhead = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PropertiesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator48 = New System.Windows.Forms.ToolStripSeparator()
        Me.ContextMenuOverheadCut = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuOverheadCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuOverheadPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuOverheadPasteSpecial = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuOverheadErase = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertRowsOVHToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteRowsOVHToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupingOfRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreateABranchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveBranchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AppendToAboveGroupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveFromGroupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ArrangeItemsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartEditEndEditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertSingleColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertFreeColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertSingleColumnWithFactorsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertSetOfFieldsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertSlaveListToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertColumnsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteSelectedFieldsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertUserSheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertCashDataSheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteUserSheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameUserSheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertControlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckBoxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComboBoxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListBoxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpinnerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ButtonWithFunctionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator47 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertCashCurveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutoManualSpreadingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FullyManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManualWithInstructionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AutomaticWithCurveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PropagateFormulaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RepartitionCurveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetDistributionCurveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveDistributionCurveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormulaEditorToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator54 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetPrintAreaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearPrintAreaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator55 = New System.Windows.Forms.ToolStripSeparator()
        Me.ActivateSheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator46 = New System.Windows.Forms.ToolStripSeparator()
        Me.CondensedToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoQF4ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.WBSToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DetailedViewToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GanttToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NomenclaturesToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OverheadSheetToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuNomen = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyDownToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator32 = New System.Windows.Forms.ToolStripSeparator()
        Me.GoToColumnToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator59 = New System.Windows.Forms.ToolStripSeparator()
        Me.CondensedToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoQF4ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.WBSToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MinutesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GanttToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NomenclaturesToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OverheadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.formFrameSkinner = New Elegant.Ui.FormFrameSkinner()
        Me.FindToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuBoQ = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CutATaskOrABranchToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyATaskOrABranchToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteATaskOrABranchToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator38 = New System.Windows.Forms.ToolStripSeparator()
        Me.NewTaskToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewSubTaskToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveTaskOrBranchToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator39 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator26 = New System.Windows.Forms.ToolStripSeparator()
        Me.RenumberAllTasksToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator40 = New System.Windows.Forms.ToolStripSeparator()
        Me.SummaryToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator62 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditWBSVariablesWBSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.GanttTaskToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveAllDerogationsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator50 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExpandAllBranchesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CollapseAllBranchesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator43 = New System.Windows.Forms.ToolStripSeparator()
        Me.CutToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteSpecialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EraseToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator44 = New System.Windows.Forms.ToolStripSeparator()
        Me.SearchToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator58 = New System.Windows.Forms.ToolStripSeparator()
        Me.ShowAllVersionsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator42 = New System.Windows.Forms.ToolStripSeparator()
        Me.CondensedToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoQF4ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.WBSToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DetailedViewToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GanttToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NomenclaturesToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OverheadSheetToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShapeMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShapeExplorerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChartExplorerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ButtonFunctionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuOverview = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ConfigureBottomPaneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextMenuResources = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddResourceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditResourceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteResourceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator57 = New System.Windows.Forms.ToolStripSeparator()
        Me.SortAscendingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortDescendingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuSkills = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddSkillToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveSkillToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.SortAscendingToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortDescendingToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreateLinkTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MessageTimer = New System.Windows.Forms.Timer(Me.components)
        Me.RibbonTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ShapeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.AutoFillTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SaveTimer = New System.Windows.Forms.Timer(Me.components)
        Me.RepaintReportTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SaveGanttTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SaveOverheadTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SaveWBSTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Treeview3Timer = New System.Windows.Forms.Timer(Me.components)
        Me.Treeview4Timer = New System.Windows.Forms.Timer(Me.components)
        Me.FloattingTooltipTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FloattingTooltipDelayStart = New System.Windows.Forms.Timer(Me.components)
        CType(Me.TreeViewSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TreeViewSplitter.Panel1.SuspendLayout()
        Me.TreeViewSplitter.Panel2.SuspendLayout()
        Me.TreeViewSplitter.SuspendLayout()
        Me.ContextMenuDbase.SuspendLayout()
        Me.ContextMenuTree.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel8.SuspendLayout()
        CType(Me.pbxLevel8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxLevel7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxLevel6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxLevel5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxLevel4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxLevel3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxLevel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxLevel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GanttDataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuDataGrid.SuspendLayout()
        CType(Me.Gantt1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuGantt.SuspendLayout()
        CType(Me.BottomViewSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomViewSplitter.Panel1.SuspendLayout()
        Me.BottomViewSplitter.Panel2.SuspendLayout()
        Me.BottomViewSplitter.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.PanelFloattingToolTip.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.InfoPanelTop.SuspendLayout()
        CType(Me.ViewSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ViewSplitter.Panel1.SuspendLayout()
        Me.ViewSplitter.Panel2.SuspendLayout()
        Me.ViewSplitter.SuspendLayout()
        Me.LeftTabPanel.SuspendLayout()
        Me.LeftTabControl.SuspendLayout()
        Me.ContextMenuWBS.SuspendLayout()
        Me.RightTabPanel.SuspendLayout()
        Me.TabControlGanttPanel.SuspendLayout()
        Me.TabControlPlanner.SuspendLayout()
        Me.RightTabControl.SuspendLayout()
        Me.ContextMenuMinutes.SuspendLayout()
        Me.ContextMenuMinuteHeaders.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.ContextMenuBoqHeaders.SuspendLayout()
        Me.ContextMenuOverhead.SuspendLayout()
        Me.ContextMenuNomen.SuspendLayout()
        Me.ContextMenuBoQ.SuspendLayout()
        Me.ShapeMenuStrip.SuspendLayout()
        Me.ContextMenuOverview.SuspendLayout()
        Me.ContextMenuResources.SuspendLayout()
        Me.ContextMenuSkills.SuspendLayout()
        Me.SuspendLayout()
        '
        'TreeViewSplitter
        '
        resources.ApplyResources(Me.TreeViewSplitter, "TreeViewSplitter")
        Me.TreeViewSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.TreeViewSplitter.Name = "TreeViewSplitter"
        '
        'TreeViewSplitter.Panel1
        '
        Me.TreeViewSplitter.Panel1.Controls.Add(Me.TreeView4)
        Me.TreeViewSplitter.Panel1.Controls.Add(Me.TreeView3)
        Me.TreeViewSplitter.Panel1.Controls.Add(Me.TreeView1)
        Me.TreeViewSplitter.Panel1.Controls.Add(Me.Panel1)
        Me.TreeViewSplitter.Panel1.Controls.Add(Me.GanttDataGrid1)
        '
        'TreeViewSplitter.Panel2
        '
        Me.TreeViewSplitter.Panel2.Controls.Add(Me.BottomViewSplitter)
        Me.TreeViewSplitter.Panel2.Controls.Add(Me.FormulaBar2)
        Me.TreeViewSplitter.Panel2.Controls.Add(Me.InfoPanelTop)
        '
        'TreeView3
        '
        Me.TreeView3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeView3.ContextMenuStrip = Me.ContextMenuDbase
        resources.ApplyResources(Me.TreeView3, "TreeView3")
        Me.TreeView3.ForeColor = System.Drawing.SystemColors.GrayText
        Me.TreeView3.FullRowSelect = True
        Me.TreeView3.ImageList = Me.ImageList2
        Me.TreeView3.ItemHeight = 17
        Me.TreeView3.Name = "TreeView3"
        '
        'TreeView4
        '
        Me.TreeView4.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.TreeView4, "TreeView3")
        Me.TreeView4.ForeColor = System.Drawing.SystemColors.GrayText
        Me.TreeView4.FullRowSelect = True
        Me.TreeView4.ImageList = Me.ImageList2
        Me.TreeView4.ItemHeight = 17
        Me.TreeView4.Name = "TreeView4"
        '
        'ContextMenuDbase
        '
        Me.ContextMenuDbase.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditTreeStructureToolStripMenuItem, Me.ExpandAllBranchesToolStripMenuItem2, Me.CollapseAllBranchesToolStripMenuItem2})
        Me.ContextMenuDbase.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuDbase, "ContextMenuDbase")
        '
        'EditTreeStructureToolStripMenuItem
        '
        Me.EditTreeStructureToolStripMenuItem.Name = "EditTreeStructureToolStripMenuItem"
        resources.ApplyResources(Me.EditTreeStructureToolStripMenuItem, "EditTreeStructureToolStripMenuItem")
        '
        'ExpandAllBranchesToolStripMenuItem2
        '
        Me.ExpandAllBranchesToolStripMenuItem2.Name = "ExpandAllBranchesToolStripMenuItem2"
        resources.ApplyResources(Me.ExpandAllBranchesToolStripMenuItem2, "ExpandAllBranchesToolStripMenuItem2")
        '
        'CollapseAllBranchesToolStripMenuItem2
        '
        Me.CollapseAllBranchesToolStripMenuItem2.Name = "CollapseAllBranchesToolStripMenuItem2"
        resources.ApplyResources(Me.CollapseAllBranchesToolStripMenuItem2, "CollapseAllBranchesToolStripMenuItem2")
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "Folder.png")
        Me.ImageList2.Images.SetKeyName(1, "SelectedFolder.png")
        Me.ImageList2.Images.SetKeyName(2, "minute.png")
        Me.ImageList2.Images.SetKeyName(3, "selectedminute.png")
        Me.ImageList2.Images.SetKeyName(4, "folderClose1.png")
        Me.ImageList2.Images.SetKeyName(5, "selectedfolderClose.png")
        Me.ImageList2.Images.SetKeyName(6, "FolderOption.png")
        Me.ImageList2.Images.SetKeyName(7, "SelectedFolderOption.png")
        Me.ImageList2.Images.SetKeyName(8, "minuteOption.png")
        Me.ImageList2.Images.SetKeyName(9, "selectedminuteOption.png")
        Me.ImageList2.Images.SetKeyName(10, "folderCloseOption.png")
        Me.ImageList2.Images.SetKeyName(11, "selectedfolderCloseOption.png")
        Me.ImageList2.Images.SetKeyName(12, "minuteTotal.png")
        Me.ImageList2.Images.SetKeyName(13, "selectedminuteTotal.png")
        Me.ImageList2.Images.SetKeyName(14, "minuteforce.png")
        Me.ImageList2.Images.SetKeyName(15, "selectedminuteForce.png")
        Me.ImageList2.Images.SetKeyName(16, "minuteForceTotal.png")
        Me.ImageList2.Images.SetKeyName(17, "selectedminuteTotalForce.png")
        Me.ImageList2.Images.SetKeyName(18, "minuteTotalOption.png")
        Me.ImageList2.Images.SetKeyName(19, "selectedminuteOptionTotal.png")
        Me.ImageList2.Images.SetKeyName(20, "minuteForceOption.png")
        Me.ImageList2.Images.SetKeyName(21, "selectedminuteEorceOption.png")
        Me.ImageList2.Images.SetKeyName(22, "minuteForceOptionTotal.png")
        Me.ImageList2.Images.SetKeyName(23, "selectedminuteforceOptionTotal.png")
        Me.ImageList2.Images.SetKeyName(24, "data_estimate_16.png")
        Me.ImageList2.Images.SetKeyName(25, "chapeau_minute_environnement_16.png")
        Me.ImageList2.Images.SetKeyName(26, "Database_Desable_Open_16.png")
        Me.ImageList2.Images.SetKeyName(27, "Database_Open_Selected_16.png")
        Me.ImageList2.Images.SetKeyName(28, "Database_Close_NoSelected_16.png")
        Me.ImageList2.Images.SetKeyName(29, "Database_Close_Selected_16.png")
        Me.ImageList2.Images.SetKeyName(30, "Articles_Gray_16.png")
        Me.ImageList2.Images.SetKeyName(31, "Articles_Color_16.png")
        Me.ImageList2.Images.SetKeyName(32, "groupe_Gray_16.png")
        Me.ImageList2.Images.SetKeyName(33, "groupe_16.png")
        '
        'TreeView1
        '
        Me.TreeView1.AllowDrop = True
        Me.TreeView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeView1.ContextMenuStrip = Me.ContextMenuTree
        resources.ApplyResources(Me.TreeView1, "TreeView1")
        Me.TreeView1.ForeColor = System.Drawing.SystemColors.GrayText
        Me.TreeView1.FullRowSelect = True
        Me.TreeView1.ImageList = Me.ImageList2
        Me.TreeView1.ItemHeight = 17
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.ShowNodeToolTips = True
        '
        'ContextMenuTree
        '
        resources.ApplyResources(Me.ContextMenuTree, "ContextMenuTree")
        Me.ContextMenuTree.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuTree.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CutATaskOrABranchToolStripMenuItem, Me.CopyATaskOrABranchToolStripMenuItem, Me.PasteATaskOrABranchToolStripMenuItem, Me.ToolStripSeparator8, Me.NewTaskToolStripMenuItem, Me.NewSubTaskToolStripMenuItem, Me.RemoveTaskOrBranchToolStripMenuItem, Me.ToolStripSeparator9, Me.RenumberAllTasksToolStripMenuItem, Me.ToolStripSeparator10, Me.WBSVariablesToolStripMenuItem3, Me.SummaryToolStripMenuItem, Me.ToolStripSeparator13, Me.TreeToolStripMenuItem, Me.ExpandAllBranchesToolStripMenuItem, Me.CollapseAllBranchesToolStripMenuItem, Me.ToolStripSeparator17, Me.TaskSelectionForNomenclatureMenuItem, Me.ToolStripSeparator60, Me.CondensedToolStripMenuItem3, Me.BoQF4ToolStripMenuItem3, Me.WBSToolStripMenuItem3, Me.DetailedViewToolStripMenuItem3, Me.GanttToolStripMenuItem3, Me.NomenclaturesToolStripMenuItem3, Me.OverheadSheetToolStripMenuItem3, Me.ReportsToolStripMenuItem3})
        Me.ContextMenuTree.Name = "ContextMenuTree"
        '
        'CutATaskOrABranchToolStripMenuItem
        '
        resources.ApplyResources(Me.CutATaskOrABranchToolStripMenuItem, "CutATaskOrABranchToolStripMenuItem")
        Me.CutATaskOrABranchToolStripMenuItem.Name = "CutATaskOrABranchToolStripMenuItem"
        '
        'CopyATaskOrABranchToolStripMenuItem
        '
        resources.ApplyResources(Me.CopyATaskOrABranchToolStripMenuItem, "CopyATaskOrABranchToolStripMenuItem")
        Me.CopyATaskOrABranchToolStripMenuItem.Name = "CopyATaskOrABranchToolStripMenuItem"
        '
        'PasteATaskOrABranchToolStripMenuItem
        '
        resources.ApplyResources(Me.PasteATaskOrABranchToolStripMenuItem, "PasteATaskOrABranchToolStripMenuItem")
        Me.PasteATaskOrABranchToolStripMenuItem.Name = "PasteATaskOrABranchToolStripMenuItem"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        resources.ApplyResources(Me.ToolStripSeparator8, "ToolStripSeparator8")
        '
        'NewTaskToolStripMenuItem
        '
        resources.ApplyResources(Me.NewTaskToolStripMenuItem, "NewTaskToolStripMenuItem")
        Me.NewTaskToolStripMenuItem.Name = "NewTaskToolStripMenuItem"
        '
        'NewSubTaskToolStripMenuItem
        '
        resources.ApplyResources(Me.NewSubTaskToolStripMenuItem, "NewSubTaskToolStripMenuItem")
        Me.NewSubTaskToolStripMenuItem.Name = "NewSubTaskToolStripMenuItem"
        '
        'RemoveTaskOrBranchToolStripMenuItem
        '
        resources.ApplyResources(Me.RemoveTaskOrBranchToolStripMenuItem, "RemoveTaskOrBranchToolStripMenuItem")
        Me.RemoveTaskOrBranchToolStripMenuItem.Name = "RemoveTaskOrBranchToolStripMenuItem"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        resources.ApplyResources(Me.ToolStripSeparator9, "ToolStripSeparator9")
        '
        'RenumberAllTasksToolStripMenuItem
        '
        resources.ApplyResources(Me.RenumberAllTasksToolStripMenuItem, "RenumberAllTasksToolStripMenuItem")
        Me.RenumberAllTasksToolStripMenuItem.Name = "RenumberAllTasksToolStripMenuItem"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        resources.ApplyResources(Me.ToolStripSeparator10, "ToolStripSeparator10")
        '
        'WBSVariablesToolStripMenuItem3
        '
        Me.WBSVariablesToolStripMenuItem3.Name = "WBSVariablesToolStripMenuItem3"
        resources.ApplyResources(Me.WBSVariablesToolStripMenuItem3, "WBSVariablesToolStripMenuItem3")
        '
        'SummaryToolStripMenuItem
        '
        resources.ApplyResources(Me.SummaryToolStripMenuItem, "SummaryToolStripMenuItem")
        Me.SummaryToolStripMenuItem.Name = "SummaryToolStripMenuItem"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        resources.ApplyResources(Me.ToolStripSeparator13, "ToolStripSeparator13")
        '
        'TreeToolStripMenuItem
        '
        Me.TreeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Level0ToolStripMenuItem, Me.Level1ToolStripMenuItem, Me.Level2ToolStripMenuItem, Me.Level3ToolStripMenuItem, Me.Level4ToolStripMenuItem, Me.Level5ToolStripMenuItem, Me.Level6ToolStripMenuItem, Me.Level7ToolStripMenuItem})
        resources.ApplyResources(Me.TreeToolStripMenuItem, "TreeToolStripMenuItem")
        Me.TreeToolStripMenuItem.Name = "TreeToolStripMenuItem"
        '
        'Level0ToolStripMenuItem
        '
        Me.Level0ToolStripMenuItem.Image = My.Resources.Resources._1_LightGrey_16x16
        Me.Level0ToolStripMenuItem.Name = "Level0ToolStripMenuItem"
        resources.ApplyResources(Me.Level0ToolStripMenuItem, "Level0ToolStripMenuItem")
        '
        'Level1ToolStripMenuItem
        '
        Me.Level1ToolStripMenuItem.Image = My.Resources.Resources._2_LightGrey_16x16
        Me.Level1ToolStripMenuItem.Name = "Level1ToolStripMenuItem"
        resources.ApplyResources(Me.Level1ToolStripMenuItem, "Level1ToolStripMenuItem")
        '
        'Level2ToolStripMenuItem
        '
        Me.Level2ToolStripMenuItem.Image = My.Resources.Resources._3_LightGrey_16x16
        Me.Level2ToolStripMenuItem.Name = "Level2ToolStripMenuItem"
        resources.ApplyResources(Me.Level2ToolStripMenuItem, "Level2ToolStripMenuItem")
        '
        'Level3ToolStripMenuItem
        '
        Me.Level3ToolStripMenuItem.Image = My.Resources.Resources._4_LightGrey_16x16
        Me.Level3ToolStripMenuItem.Name = "Level3ToolStripMenuItem"
        resources.ApplyResources(Me.Level3ToolStripMenuItem, "Level3ToolStripMenuItem")
        '
        'Level4ToolStripMenuItem
        '
        Me.Level4ToolStripMenuItem.Image = My.Resources.Resources._5_LightGrey_16x16
        Me.Level4ToolStripMenuItem.Name = "Level4ToolStripMenuItem"
        resources.ApplyResources(Me.Level4ToolStripMenuItem, "Level4ToolStripMenuItem")
        '
        'Level5ToolStripMenuItem
        '
        Me.Level5ToolStripMenuItem.Image = My.Resources.Resources._6_LightGrey_16x16
        Me.Level5ToolStripMenuItem.Name = "Level5ToolStripMenuItem"
        resources.ApplyResources(Me.Level5ToolStripMenuItem, "Level5ToolStripMenuItem")
        '
        'Level6ToolStripMenuItem
        '
        Me.Level6ToolStripMenuItem.Image = My.Resources.Resources._7_LightGrey_16x16
        Me.Level6ToolStripMenuItem.Name = "Level6ToolStripMenuItem"
        resources.ApplyResources(Me.Level6ToolStripMenuItem, "Level6ToolStripMenuItem")
        '
        'Level7ToolStripMenuItem
        '
        Me.Level7ToolStripMenuItem.Image = My.Resources.Resources._8_LightGrey_16x16
        Me.Level7ToolStripMenuItem.Name = "Level7ToolStripMenuItem"
        resources.ApplyResources(Me.Level7ToolStripMenuItem, "Level7ToolStripMenuItem")
        '
        'ExpandAllBranchesToolStripMenuItem
        '
        resources.ApplyResources(Me.ExpandAllBranchesToolStripMenuItem, "ExpandAllBranchesToolStripMenuItem")
        Me.ExpandAllBranchesToolStripMenuItem.Name = "ExpandAllBranchesToolStripMenuItem"
        '
        'CollapseAllBranchesToolStripMenuItem
        '
        resources.ApplyResources(Me.CollapseAllBranchesToolStripMenuItem, "CollapseAllBranchesToolStripMenuItem")
        Me.CollapseAllBranchesToolStripMenuItem.Name = "CollapseAllBranchesToolStripMenuItem"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        resources.ApplyResources(Me.ToolStripSeparator17, "ToolStripSeparator17")
        '
        'TaskSelectionForNomenclatureMenuItem
        '
        Me.TaskSelectionForNomenclatureMenuItem.Name = "TaskSelectionForNomenclatureMenuItem"
        resources.ApplyResources(Me.TaskSelectionForNomenclatureMenuItem, "TaskSelectionForNomenclatureMenuItem")
        '
        'ToolStripSeparator60
        '
        Me.ToolStripSeparator60.Name = "ToolStripSeparator60"
        resources.ApplyResources(Me.ToolStripSeparator60, "ToolStripSeparator60")
        '
        'CondensedToolStripMenuItem3
        '
        Me.CondensedToolStripMenuItem3.Name = "CondensedToolStripMenuItem3"
        resources.ApplyResources(Me.CondensedToolStripMenuItem3, "CondensedToolStripMenuItem3")
        '
        'BoQF4ToolStripMenuItem3
        '
        Me.BoQF4ToolStripMenuItem3.Name = "BoQF4ToolStripMenuItem3"
        resources.ApplyResources(Me.BoQF4ToolStripMenuItem3, "BoQF4ToolStripMenuItem3")
        '
        'WBSToolStripMenuItem3
        '
        Me.WBSToolStripMenuItem3.Name = "WBSToolStripMenuItem3"
        resources.ApplyResources(Me.WBSToolStripMenuItem3, "WBSToolStripMenuItem3")
        '
        'DetailedViewToolStripMenuItem3
        '
        Me.DetailedViewToolStripMenuItem3.Name = "DetailedViewToolStripMenuItem3"
        resources.ApplyResources(Me.DetailedViewToolStripMenuItem3, "DetailedViewToolStripMenuItem3")
        '
        'GanttToolStripMenuItem3
        '
        Me.GanttToolStripMenuItem3.Name = "GanttToolStripMenuItem3"
        resources.ApplyResources(Me.GanttToolStripMenuItem3, "GanttToolStripMenuItem3")
        '
        'NomenclaturesToolStripMenuItem3
        '
        Me.NomenclaturesToolStripMenuItem3.Name = "NomenclaturesToolStripMenuItem3"
        resources.ApplyResources(Me.NomenclaturesToolStripMenuItem3, "NomenclaturesToolStripMenuItem3")
        '
        'OverheadSheetToolStripMenuItem3
        '
        Me.OverheadSheetToolStripMenuItem3.Name = "OverheadSheetToolStripMenuItem3"
        resources.ApplyResources(Me.OverheadSheetToolStripMenuItem3, "OverheadSheetToolStripMenuItem3")
        '
        'ReportsToolStripMenuItem3
        '
        Me.ReportsToolStripMenuItem3.Name = "ReportsToolStripMenuItem3"
        resources.ApplyResources(Me.ReportsToolStripMenuItem3, "ReportsToolStripMenuItem3")
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.Controls.Add(Me.Panel8)
        Me.Panel1.Controls.Add(Me.TreeView2)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.pbxLevel8)
        Me.Panel8.Controls.Add(Me.pbxLevel7)
        Me.Panel8.Controls.Add(Me.pbxLevel6)
        Me.Panel8.Controls.Add(Me.pbxLevel5)
        Me.Panel8.Controls.Add(Me.pbxLevel4)
        Me.Panel8.Controls.Add(Me.pbxLevel3)
        Me.Panel8.Controls.Add(Me.pbxLevel2)
        Me.Panel8.Controls.Add(Me.pbxLevel1)
        resources.ApplyResources(Me.Panel8, "Panel8")
        Me.Panel8.Name = "Panel8"
        '
        'pbxLevel8
        '
        Me.pbxLevel8.Image = My.Resources.Resources._8_LightGrey_16x16
        resources.ApplyResources(Me.pbxLevel8, "pbxLevel8")
        Me.pbxLevel8.Name = "pbxLevel8"
        Me.pbxLevel8.TabStop = False
        '
        'pbxLevel7
        '
        Me.pbxLevel7.Image = My.Resources.Resources._7_LightGrey_16x16
        resources.ApplyResources(Me.pbxLevel7, "pbxLevel7")
        Me.pbxLevel7.Name = "pbxLevel7"
        Me.pbxLevel7.TabStop = False
        '
        'pbxLevel6
        '
        Me.pbxLevel6.Image = My.Resources.Resources._6_LightGrey_16x16
        resources.ApplyResources(Me.pbxLevel6, "pbxLevel6")
        Me.pbxLevel6.Name = "pbxLevel6"
        Me.pbxLevel6.TabStop = False
        '
        'pbxLevel5
        '
        Me.pbxLevel5.Image = My.Resources.Resources._5_LightGrey_16x16
        resources.ApplyResources(Me.pbxLevel5, "pbxLevel5")
        Me.pbxLevel5.Name = "pbxLevel5"
        Me.pbxLevel5.TabStop = False
        '
        'pbxLevel4
        '
        Me.pbxLevel4.Image = My.Resources.Resources._4_LightGrey_16x16
        resources.ApplyResources(Me.pbxLevel4, "pbxLevel4")
        Me.pbxLevel4.Name = "pbxLevel4"
        Me.pbxLevel4.TabStop = False
        '
        'pbxLevel3
        '
        Me.pbxLevel3.Image = My.Resources.Resources._3_LightGrey_16x16
        resources.ApplyResources(Me.pbxLevel3, "pbxLevel3")
        Me.pbxLevel3.Name = "pbxLevel3"
        Me.pbxLevel3.TabStop = False
        '
        'pbxLevel2
        '
        Me.pbxLevel2.Image = My.Resources.Resources._2_LightGrey_16x16
        resources.ApplyResources(Me.pbxLevel2, "pbxLevel2")
        Me.pbxLevel2.Name = "pbxLevel2"
        Me.pbxLevel2.TabStop = False
        '
        'pbxLevel1
        '
        Me.pbxLevel1.Image = My.Resources.Resources._1_LightGrey_16x16
        resources.ApplyResources(Me.pbxLevel1, "pbxLevel1")
        Me.pbxLevel1.Name = "pbxLevel1"
        Me.pbxLevel1.TabStop = False
        '
        'TreeView2
        '
        Me.TreeView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.TreeView2, "TreeView2")
        Me.TreeView2.ForeColor = System.Drawing.SystemColors.GrayText
        Me.TreeView2.Name = "TreeView2"
        Me.TreeView2.Scrollable = False
        '
        'GanttDataGrid1
        '
        Me.GanttDataGrid1.BackColor = System.Drawing.SystemColors.Window
        Me.GanttDataGrid1.ContextMenuStrip = Me.ContextMenuDataGrid
        resources.ApplyResources(Me.GanttDataGrid1, "GanttDataGrid1")
        Me.GanttDataGrid1.GanttControl = Me.Gantt1
        Me.GanttDataGrid1.Name = "GanttDataGrid1"
        Me.GanttDataGrid1.ResourceColumns = CType(resources.GetObject("GanttDataGrid1.ResourceColumns"), KS.Gantt.GanttDataColumnCollection)
        Me.GanttDataGrid1.TaskColumns = CType(resources.GetObject("GanttDataGrid1.TaskColumns"), KS.Gantt.GanttDataColumnCollection)
        '
        'ContextMenuDataGrid
        '
        Me.ContextMenuDataGrid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuDataGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConfigureColumnsToolStripMenuItem})
        Me.ContextMenuDataGrid.Name = "ContextMenuDataGrid"
        resources.ApplyResources(Me.ContextMenuDataGrid, "ContextMenuDataGrid")
        '
        'ConfigureColumnsToolStripMenuItem
        '
        Me.ConfigureColumnsToolStripMenuItem.Name = "ConfigureColumnsToolStripMenuItem"
        resources.ApplyResources(Me.ConfigureColumnsToolStripMenuItem, "ConfigureColumnsToolStripMenuItem")
        '
        'Gantt1
        '
        Me.Gantt1.BackColor = System.Drawing.SystemColors.Window
        Me.Gantt1.ContextMenuStrip = Me.ContextMenuGantt
        resources.ApplyResources(Me.Gantt1, "Gantt1")
        Me.Gantt1.Name = "Gantt1"
        Me.Gantt1.PercentBarDeflate = New System.Drawing.Size(0, 8)
        Me.Gantt1.ResourceViewItemComparer = ResourceItemComparerByName1
        '
        'ContextMenuGantt
        '
        resources.ApplyResources(Me.ContextMenuGantt, "ContextMenuGantt")
        Me.ContextMenuGantt.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuGantt.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditTaskToolStripMenuItem, Me.ToolStripSeparator27, Me.CutTasksToolStripMenuItem, Me.CopyTaskssToolStripMenuItem, Me.PasteTaskssToolStripMenuItem, Me.PasteTasksBelowsToolStripMenuItem, Me.PasteTasksAbovesToolStripMenuItem, Me.ToolStripSeparator28, Me.InsertTaskToolStripMenuItem, Me.InsertGroupToolStripMenuItem, Me.DeleteTaskOrGroupToolStripMenuItem, Me.ToolStripSeparator29, Me.FindToolStripMenuItem1, Me.FindNextToolStripMenuItem, Me.ToolStripSeparator30, Me.SelectAllToolStripMenuItem, Me.InverseSelectionToolStripMenuItem, Me.ToolStripSeparator31, Me.ShowMinutesOfToolStripMenuItem, Me.ToolStripSeparator34, Me.SummaryToolStripMenuItem1, Me.ToolStripSeparator33, Me.CondensedToolStripMenuItem6, Me.BoQToolStripMenuItem, Me.WBSToolStripMenuItem6, Me.MinutesToolStripMenuItem1, Me.GanttToolStripMenuItem6, Me.NomenclaturesToolStripMenuItem5, Me.OverheadToolStripMenuItem1, Me.ReportsToolStripMenuItem5})
        Me.ContextMenuGantt.Name = "ContextMenuGantt"
        '
        'EditTaskToolStripMenuItem
        '
        Me.EditTaskToolStripMenuItem.Name = "EditTaskToolStripMenuItem"
        resources.ApplyResources(Me.EditTaskToolStripMenuItem, "EditTaskToolStripMenuItem")
        '
        'ToolStripSeparator27
        '
        Me.ToolStripSeparator27.Name = "ToolStripSeparator27"
        resources.ApplyResources(Me.ToolStripSeparator27, "ToolStripSeparator27")
        '
        'CutTasksToolStripMenuItem
        '
        Me.CutTasksToolStripMenuItem.Name = "CutTasksToolStripMenuItem"
        resources.ApplyResources(Me.CutTasksToolStripMenuItem, "CutTasksToolStripMenuItem")
        '
        'CopyTaskssToolStripMenuItem
        '
        Me.CopyTaskssToolStripMenuItem.Name = "CopyTaskssToolStripMenuItem"
        resources.ApplyResources(Me.CopyTaskssToolStripMenuItem, "CopyTaskssToolStripMenuItem")
        '
        'PasteTaskssToolStripMenuItem
        '
        Me.PasteTaskssToolStripMenuItem.Name = "PasteTaskssToolStripMenuItem"
        resources.ApplyResources(Me.PasteTaskssToolStripMenuItem, "PasteTaskssToolStripMenuItem")
        '
        'PasteTasksBelowsToolStripMenuItem
        '
        Me.PasteTasksBelowsToolStripMenuItem.Name = "PasteTasksBelowsToolStripMenuItem"
        resources.ApplyResources(Me.PasteTasksBelowsToolStripMenuItem, "PasteTasksBelowsToolStripMenuItem")
        '
        'PasteTasksAbovesToolStripMenuItem
        '
        Me.PasteTasksAbovesToolStripMenuItem.Name = "PasteTasksAbovesToolStripMenuItem"
        resources.ApplyResources(Me.PasteTasksAbovesToolStripMenuItem, "PasteTasksAbovesToolStripMenuItem")
        '
        'ToolStripSeparator28
        '
        Me.ToolStripSeparator28.Name = "ToolStripSeparator28"
        resources.ApplyResources(Me.ToolStripSeparator28, "ToolStripSeparator28")
        '
        'InsertTaskToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertTaskToolStripMenuItem, "InsertTaskToolStripMenuItem")
        Me.InsertTaskToolStripMenuItem.Name = "InsertTaskToolStripMenuItem"
        '
        'InsertGroupToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertGroupToolStripMenuItem, "InsertGroupToolStripMenuItem")
        Me.InsertGroupToolStripMenuItem.Name = "InsertGroupToolStripMenuItem"
        '
        'DeleteTaskOrGroupToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteTaskOrGroupToolStripMenuItem, "DeleteTaskOrGroupToolStripMenuItem")
        Me.DeleteTaskOrGroupToolStripMenuItem.Name = "DeleteTaskOrGroupToolStripMenuItem"
        '
        'ToolStripSeparator29
        '
        Me.ToolStripSeparator29.Name = "ToolStripSeparator29"
        resources.ApplyResources(Me.ToolStripSeparator29, "ToolStripSeparator29")
        '
        'FindToolStripMenuItem1
        '
        resources.ApplyResources(Me.FindToolStripMenuItem1, "FindToolStripMenuItem1")
        Me.FindToolStripMenuItem1.Name = "FindToolStripMenuItem1"
        '
        'FindNextToolStripMenuItem
        '
        Me.FindNextToolStripMenuItem.Name = "FindNextToolStripMenuItem"
        resources.ApplyResources(Me.FindNextToolStripMenuItem, "FindNextToolStripMenuItem")
        '
        'ToolStripSeparator30
        '
        Me.ToolStripSeparator30.Name = "ToolStripSeparator30"
        resources.ApplyResources(Me.ToolStripSeparator30, "ToolStripSeparator30")
        '
        'SelectAllToolStripMenuItem
        '
        resources.ApplyResources(Me.SelectAllToolStripMenuItem, "SelectAllToolStripMenuItem")
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        '
        'InverseSelectionToolStripMenuItem
        '
        Me.InverseSelectionToolStripMenuItem.Name = "InverseSelectionToolStripMenuItem"
        resources.ApplyResources(Me.InverseSelectionToolStripMenuItem, "InverseSelectionToolStripMenuItem")
        '
        'ToolStripSeparator31
        '
        Me.ToolStripSeparator31.Name = "ToolStripSeparator31"
        resources.ApplyResources(Me.ToolStripSeparator31, "ToolStripSeparator31")
        '
        'ShowMinutesOfToolStripMenuItem
        '
        Me.ShowMinutesOfToolStripMenuItem.Name = "ShowMinutesOfToolStripMenuItem"
        resources.ApplyResources(Me.ShowMinutesOfToolStripMenuItem, "ShowMinutesOfToolStripMenuItem")
        '
        'ToolStripSeparator34
        '
        Me.ToolStripSeparator34.Name = "ToolStripSeparator34"
        resources.ApplyResources(Me.ToolStripSeparator34, "ToolStripSeparator34")
        '
        'SummaryToolStripMenuItem1
        '
        resources.ApplyResources(Me.SummaryToolStripMenuItem1, "SummaryToolStripMenuItem1")
        Me.SummaryToolStripMenuItem1.Name = "SummaryToolStripMenuItem1"
        '
        'ToolStripSeparator33
        '
        Me.ToolStripSeparator33.Name = "ToolStripSeparator33"
        resources.ApplyResources(Me.ToolStripSeparator33, "ToolStripSeparator33")
        '
        'CondensedToolStripMenuItem6
        '
        Me.CondensedToolStripMenuItem6.Name = "CondensedToolStripMenuItem6"
        resources.ApplyResources(Me.CondensedToolStripMenuItem6, "CondensedToolStripMenuItem6")
        '
        'BoQToolStripMenuItem
        '
        Me.BoQToolStripMenuItem.Name = "BoQToolStripMenuItem"
        resources.ApplyResources(Me.BoQToolStripMenuItem, "BoQToolStripMenuItem")
        '
        'WBSToolStripMenuItem6
        '
        Me.WBSToolStripMenuItem6.Name = "WBSToolStripMenuItem6"
        resources.ApplyResources(Me.WBSToolStripMenuItem6, "WBSToolStripMenuItem6")
        '
        'MinutesToolStripMenuItem1
        '
        Me.MinutesToolStripMenuItem1.Name = "MinutesToolStripMenuItem1"
        resources.ApplyResources(Me.MinutesToolStripMenuItem1, "MinutesToolStripMenuItem1")
        '
        'GanttToolStripMenuItem6
        '
        resources.ApplyResources(Me.GanttToolStripMenuItem6, "GanttToolStripMenuItem6")
        Me.GanttToolStripMenuItem6.Name = "GanttToolStripMenuItem6"
        '
        'NomenclaturesToolStripMenuItem5
        '
        Me.NomenclaturesToolStripMenuItem5.Name = "NomenclaturesToolStripMenuItem5"
        resources.ApplyResources(Me.NomenclaturesToolStripMenuItem5, "NomenclaturesToolStripMenuItem5")
        '
        'OverheadToolStripMenuItem1
        '
        Me.OverheadToolStripMenuItem1.Name = "OverheadToolStripMenuItem1"
        resources.ApplyResources(Me.OverheadToolStripMenuItem1, "OverheadToolStripMenuItem1")
        '
        'ReportsToolStripMenuItem5
        '
        Me.ReportsToolStripMenuItem5.Name = "ReportsToolStripMenuItem5"
        resources.ApplyResources(Me.ReportsToolStripMenuItem5, "ReportsToolStripMenuItem5")
        '
        'BottomViewSplitter
        '
        resources.ApplyResources(Me.BottomViewSplitter, "BottomViewSplitter")
        Me.BottomViewSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.BottomViewSplitter.Name = "BottomViewSplitter"
        '
        'BottomViewSplitter.Panel1
        '
        Me.BottomViewSplitter.Panel1.Controls.Add(Me.Panel7)
        Me.BottomViewSplitter.Panel1.Controls.Add(Me.Panel2)
        '
        'BottomViewSplitter.Panel2
        '
        Me.BottomViewSplitter.Panel2.Controls.Add(Me.wbViewGanttBottom)
        Me.BottomViewSplitter.Panel2.Controls.Add(Me.wbViewNomenBottom)
        Me.BottomViewSplitter.Panel2.Controls.Add(Me.wbViewWBSMinutesBottom)
        Me.BottomViewSplitter.Panel2.Controls.Add(Me.wbViewMinutesBottom)
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.LabelToolTipLink)
        Me.Panel7.Controls.Add(Me.PanelFloattingToolTip)
        Me.Panel7.Controls.Add((Me.Gantt1))
        Me.Panel7.Controls.Add(Me.Label2)
        Me.Panel7.Controls.Add((Me.wbViewBoQ))
        Me.Panel7.Controls.Add((Me.wbViewResources))
        Me.Panel7.Controls.Add((Me.wbViewWBSMinutes))
        Me.Panel7.Controls.Add((Me.wbViewMinutes))
        Me.Panel7.Controls.Add((Me.wbViewNomen))
        Me.Panel7.Controls.Add((Me.wbViewOverhead))
        Me.Panel7.Controls.Add((Me.wbViewReports))
        Me.Panel7.Controls.Add((Me.wbViewGantt))
        Me.Panel7.Controls.Add((Me.wbViewEmbedded))
        resources.ApplyResources(Me.Panel7, "Panel7")
        Me.Panel7.Name = "Panel7"
        '
        'LabelToolTipLink
        '
        Me.LabelToolTipLink.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.LabelToolTipLink.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelToolTipLink.ForeColor = System.Drawing.SystemColors.InfoText
        resources.ApplyResources(Me.LabelToolTipLink, "LabelToolTipLink")
        Me.LabelToolTipLink.Name = "LabelToolTipLink"
        '
        'PanelFloattingToolTip
        '
        Me.PanelFloattingToolTip.Controls.Add(Me.LabelFloattingTooltip2)
        Me.PanelFloattingToolTip.Controls.Add(Me.LabelFloattingTooltip)
        resources.ApplyResources(Me.PanelFloattingToolTip, "PanelFloattingToolTip")
        Me.PanelFloattingToolTip.Name = "PanelFloattingToolTip"
        '
        'LabelFloattingTooltip2
        '
        Me.LabelFloattingTooltip2.BackColor = System.Drawing.SystemColors.Info
        Me.LabelFloattingTooltip2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.LabelFloattingTooltip2, "LabelFloattingTooltip2")
        Me.LabelFloattingTooltip2.ForeColor = System.Drawing.SystemColors.InfoText
        Me.LabelFloattingTooltip2.Name = "LabelFloattingTooltip2"
        '
        'LabelFloattingTooltip
        '
        Me.LabelFloattingTooltip.BackColor = System.Drawing.SystemColors.Info
        Me.LabelFloattingTooltip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelFloattingTooltip.ForeColor = System.Drawing.SystemColors.InfoText
        resources.ApplyResources(Me.LabelFloattingTooltip, "LabelFloattingTooltip")
        Me.LabelFloattingTooltip.Name = "LabelFloattingTooltip"
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'wbViewBoQ
        '
        Me.wbViewBoQ.AllowChartExplorer = False
        Me.wbViewBoQ.AllowEditCommands = False
        Me.wbViewBoQ.AllowRangeExplorer = False
        Me.wbViewBoQ.AllowShapeExplorer = False
        Me.wbViewBoQ.AllowWorkbookDesigner = False
        Me.wbViewBoQ.AllowWorkbookExplorer = False
        Me.wbViewBoQ.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewBoQ.FormulaBar = Me.FormulaBar2
        resources.ApplyResources(Me.wbViewBoQ, "wbViewBoQ")
        Me.wbViewBoQ.Name = "wbViewBoQ"
        Me.wbViewBoQ.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'FormulaBar2
        '
        resources.ApplyResources(Me.FormulaBar2, "FormulaBar2")
        Me.FormulaBar2.Name = "FormulaBar2"
        Me.FormulaBar2.TabStop = False
        '
        'wbViewResources
        '
        Me.wbViewResources.AllowChartExplorer = False
        Me.wbViewResources.AllowEditCommands = False
        Me.wbViewResources.AllowRangeExplorer = False
        Me.wbViewResources.AllowShapeExplorer = False
        Me.wbViewResources.AllowWorkbookDesigner = False
        Me.wbViewResources.AllowWorkbookExplorer = False
        Me.wbViewResources.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewResources.FormulaBar = Me.FormulaBar2
        resources.ApplyResources(Me.wbViewResources, "wbViewResources")
        Me.wbViewResources.Name = "wbViewResources"
        Me.wbViewResources.WorkbookSetState = resources.GetString("wbViewResources.WorkbookSetState")
        '
        'wbViewWBSMinutes
        '
        Me.wbViewWBSMinutes.AllowChartExplorer = False
        Me.wbViewWBSMinutes.AllowEditCommands = False
        Me.wbViewWBSMinutes.AllowRangeExplorer = False
        Me.wbViewWBSMinutes.AllowShapeExplorer = False
        Me.wbViewWBSMinutes.AllowWorkbookDesigner = False
        Me.wbViewWBSMinutes.AllowWorkbookExplorer = False
        Me.wbViewWBSMinutes.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewWBSMinutes.FormulaBar = Me.FormulaBar2
        resources.ApplyResources(Me.wbViewWBSMinutes, "wbViewWBSMinutes")
        Me.wbViewWBSMinutes.Name = "wbViewWBSMinutes"
        Me.wbViewWBSMinutes.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'wbViewMinutes
        '
        Me.wbViewMinutes.AllowChartExplorer = False
        Me.wbViewMinutes.AllowEditCommands = False
        Me.wbViewMinutes.AllowRangeExplorer = False
        Me.wbViewMinutes.AllowShapeExplorer = False
        Me.wbViewMinutes.AllowWorkbookDesigner = False
        Me.wbViewMinutes.AllowWorkbookExplorer = False
        Me.wbViewMinutes.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewMinutes.FormulaBar = Me.FormulaBar2
        resources.ApplyResources(Me.wbViewMinutes, "wbViewMinutes")
        Me.wbViewMinutes.Name = "wbViewMinutes"
        Me.wbViewMinutes.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'wbViewNomen
        '
        Me.wbViewNomen.AllowChartExplorer = False
        Me.wbViewNomen.AllowEditCommands = False
        Me.wbViewNomen.AllowRangeExplorer = False
        Me.wbViewNomen.AllowShapeExplorer = False
        Me.wbViewNomen.AllowWorkbookDesigner = False
        Me.wbViewNomen.AllowWorkbookExplorer = False
        Me.wbViewNomen.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewNomen.FormulaBar = Me.FormulaBar2
        resources.ApplyResources(Me.wbViewNomen, "wbViewNomen")
        Me.wbViewNomen.Name = "wbViewNomen"
        Me.wbViewNomen.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'wbViewOverhead
        '
        Me.wbViewOverhead.AllowChartExplorer = False
        Me.wbViewOverhead.AllowEditCommands = False
        Me.wbViewOverhead.AllowRangeExplorer = False
        Me.wbViewOverhead.AllowShapeExplorer = False
        Me.wbViewOverhead.AllowWorkbookDesigner = False
        Me.wbViewOverhead.AllowWorkbookExplorer = False
        Me.wbViewOverhead.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewOverhead.FormulaBar = Me.FormulaBar2
        resources.ApplyResources(Me.wbViewOverhead, "wbViewOverhead")
        Me.wbViewOverhead.Name = "wbViewOverhead"
        Me.wbViewOverhead.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'wbViewReports
        '
        Me.wbViewReports.AllowChartExplorer = False
        Me.wbViewReports.AllowEditCommands = False
        Me.wbViewReports.AllowRangeExplorer = False
        Me.wbViewReports.AllowShapeExplorer = False
        Me.wbViewReports.AllowWorkbookDesigner = False
        Me.wbViewReports.AllowWorkbookExplorer = False
        Me.wbViewReports.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewReports.FormulaBar = Me.FormulaBar2
        resources.ApplyResources(Me.wbViewReports, "wbViewReports")
        Me.wbViewReports.Name = "wbViewReports"
        Me.wbViewReports.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'wbViewGantt
        '
        Me.wbViewGantt.AllowChartExplorer = False
        Me.wbViewGantt.AllowEditCommands = False
        Me.wbViewGantt.AllowRangeExplorer = False
        Me.wbViewGantt.AllowShapeExplorer = False
        Me.wbViewGantt.AllowWorkbookDesigner = False
        Me.wbViewGantt.AllowWorkbookExplorer = False
        Me.wbViewGantt.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewGantt.FormulaBar = Me.FormulaBar2
        resources.ApplyResources(Me.wbViewGantt, "wbViewGantt")
        Me.wbViewGantt.Name = "wbViewGantt"
        Me.wbViewGantt.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'wbViewEmbedded
        '
        Me.wbViewEmbedded.AllowChartExplorer = False
        Me.wbViewEmbedded.AllowEditCommands = False
        Me.wbViewEmbedded.AllowRangeExplorer = False
        Me.wbViewEmbedded.AllowShapeExplorer = False
        Me.wbViewEmbedded.AllowWorkbookDesigner = False
        Me.wbViewEmbedded.AllowWorkbookExplorer = False
        Me.wbViewEmbedded.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewEmbedded.FormulaBar = Me.FormulaBar2
        resources.ApplyResources(Me.wbViewEmbedded, "wbViewEmbedded")
        Me.wbViewEmbedded.Name = "wbViewEmbedded"
        Me.wbViewEmbedded.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.VScrollBar1)
        Me.Panel2.Controls.Add(Me.Panel4)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'VScrollBar1
        '
        resources.ApplyResources(Me.VScrollBar1, "VScrollBar1")
        Me.VScrollBar1.Name = "VScrollBar1"
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.chkOverview)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'chkOverview
        '
        resources.ApplyResources(Me.chkOverview, "chkOverview")
        Me.chkOverview.Checked = True
        Me.chkOverview.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOverview.Name = "chkOverview"
        Me.chkOverview.UseVisualStyleBackColor = True
        '
        'wbViewGanttBottom
        '
        Me.wbViewGanttBottom.AllowChartExplorer = False
        Me.wbViewGanttBottom.AllowEditCommands = False
        Me.wbViewGanttBottom.AllowRangeExplorer = False
        Me.wbViewGanttBottom.AllowShapeExplorer = False
        Me.wbViewGanttBottom.AllowWorkbookDesigner = False
        Me.wbViewGanttBottom.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.wbViewGanttBottom, "wbViewGanttBottom")
        Me.wbViewGanttBottom.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewGanttBottom.FormulaBar = Me.FormulaBar2
        Me.wbViewGanttBottom.Name = "wbViewGanttBottom"
        Me.wbViewGanttBottom.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'wbViewNomenBottom
        '
        Me.wbViewNomenBottom.AllowChartExplorer = False
        Me.wbViewNomenBottom.AllowEditCommands = False
        Me.wbViewNomenBottom.AllowRangeExplorer = False
        Me.wbViewNomenBottom.AllowShapeExplorer = False
        Me.wbViewNomenBottom.AllowWorkbookDesigner = False
        Me.wbViewNomenBottom.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.wbViewNomenBottom, "wbViewNomenBottom")
        Me.wbViewNomenBottom.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewNomenBottom.FormulaBar = Me.FormulaBar2
        Me.wbViewNomenBottom.Name = "wbViewNomenBottom"
        Me.wbViewNomenBottom.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'wbViewWBSMinutesBottom
        '
        Me.wbViewWBSMinutesBottom.AllowChartExplorer = False
        Me.wbViewWBSMinutesBottom.AllowEditCommands = False
        Me.wbViewWBSMinutesBottom.AllowRangeExplorer = False
        Me.wbViewWBSMinutesBottom.AllowShapeExplorer = False
        Me.wbViewWBSMinutesBottom.AllowWorkbookDesigner = False
        Me.wbViewWBSMinutesBottom.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.wbViewWBSMinutesBottom, "wbViewWBSMinutesBottom")
        Me.wbViewWBSMinutesBottom.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewWBSMinutesBottom.FormulaBar = Me.FormulaBar2
        Me.wbViewWBSMinutesBottom.Name = "wbViewWBSMinutesBottom"
        Me.wbViewWBSMinutesBottom.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'wbViewMinutesBottom
        '
        Me.wbViewMinutesBottom.AllowChartExplorer = False
        Me.wbViewMinutesBottom.AllowEditCommands = False
        Me.wbViewMinutesBottom.AllowRangeExplorer = False
        Me.wbViewMinutesBottom.AllowShapeExplorer = False
        Me.wbViewMinutesBottom.AllowWorkbookDesigner = False
        Me.wbViewMinutesBottom.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.wbViewMinutesBottom, "wbViewMinutesBottom")
        Me.wbViewMinutesBottom.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewMinutesBottom.FormulaBar = Me.FormulaBar2
        Me.wbViewMinutesBottom.Name = "wbViewMinutesBottom"
        Me.wbViewMinutesBottom.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'InfoPanelTop
        '
        Me.InfoPanelTop.Controls.Add(Me.lblInfoTop)
        resources.ApplyResources(Me.InfoPanelTop, "InfoPanelTop")
        Me.InfoPanelTop.Name = "InfoPanelTop"
        '
        'lblInfoTop
        '
        Me.lblInfoTop.BackColor = System.Drawing.Color.RoyalBlue
        resources.ApplyResources(Me.lblInfoTop, "lblInfoTop")
        Me.lblInfoTop.ForeColor = System.Drawing.Color.White
        Me.lblInfoTop.Name = "lblInfoTop"
        '
        'ViewSplitter
        '
        resources.ApplyResources(Me.ViewSplitter, "ViewSplitter")
        Me.ViewSplitter.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.ViewSplitter.Name = "ViewSplitter"
        '
        'ViewSplitter.Panel1
        '
        Me.ViewSplitter.Panel1.Controls.Add(Me.FormulaBarLeft)
        Me.ViewSplitter.Panel1.Controls.Add(Me.LeftTabPanel)
        Me.ViewSplitter.Panel1.Controls.Add((Me.wbViewWBS))
        Me.ViewSplitter.Panel1.Controls.Add(Me.Label1)
        '
        'ViewSplitter.Panel2
        '
        Me.ViewSplitter.Panel2.Controls.Add(Me.TreeViewSplitter)
        Me.ViewSplitter.Panel2.Controls.Add(Me.RightTabPanel)
        '
        'FormulaBarLeft
        '
        resources.ApplyResources(Me.FormulaBarLeft, "FormulaBarLeft")
        Me.FormulaBarLeft.Name = "FormulaBarLeft"
        Me.FormulaBarLeft.TabStop = False
        '
        'LeftTabPanel
        '
        Me.LeftTabPanel.Controls.Add(Me.LeftTabControl)
        resources.ApplyResources(Me.LeftTabPanel, "LeftTabPanel")
        Me.LeftTabPanel.Name = "LeftTabPanel"
        '
        'LeftTabControl
        '
        Me.LeftTabControl.ActiveBGColor = System.Drawing.Color.White
        Me.LeftTabControl.ActiveFGColor = System.Drawing.Color.RoyalBlue
        Me.LeftTabControl.ActiveTabFontStyle = New System.Drawing.Font("Calibri", 11.25!)
        resources.ApplyResources(Me.LeftTabControl, "LeftTabControl")
        Me.LeftTabControl.Controls.Add(Me.TabLeftBoQ)
        Me.LeftTabControl.Controls.Add(Me.TabLeftMinutes)
        Me.LeftTabControl.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.LeftTabControl.InactiveBGColor = System.Drawing.Color.RoyalBlue
        Me.LeftTabControl.InactiveFGColor = System.Drawing.Color.White
        Me.LeftTabControl.InactiveTabFontStyle = New System.Drawing.Font("Calibri", 11.25!)
        Me.LeftTabControl.Multiline = True
        Me.LeftTabControl.Name = "LeftTabControl"
        Me.LeftTabControl.SelectedIndex = 0
        '
        'TabLeftBoQ
        '
        Me.TabLeftBoQ.BackColor = System.Drawing.Color.MediumSeaGreen
        resources.ApplyResources(Me.TabLeftBoQ, "TabLeftBoQ")
        Me.TabLeftBoQ.Name = "TabLeftBoQ"
        '
        'TabLeftMinutes
        '
        Me.TabLeftMinutes.BackColor = System.Drawing.Color.PaleGreen
        resources.ApplyResources(Me.TabLeftMinutes, "TabLeftMinutes")
        Me.TabLeftMinutes.Name = "TabLeftMinutes"
        '
        'wbViewWBS
        '
        Me.wbViewWBS.AllowChartExplorer = False
        Me.wbViewWBS.AllowEditCommands = False
        Me.wbViewWBS.AllowShapeExplorer = False
        Me.wbViewWBS.ContextMenuStrip = Me.ContextMenuWBS
        Me.wbViewWBS.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewWBS.FormulaBar = Me.FormulaBarLeft
        resources.ApplyResources(Me.wbViewWBS, "wbViewWBS")
        Me.wbViewWBS.Name = "wbViewWBS"
        Me.wbViewWBS.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'ContextMenuWBS
        '
        resources.ApplyResources(Me.ContextMenuWBS, "ContextMenuWBS")
        Me.ContextMenuWBS.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuWBS.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportBoQToolStripMenuItem, Me.SaveBoQAsToolStripMenuItem, Me.ToolStripSeparator35, Me.FormulaEditorToolStripMenuItem, Me.FormulaEditorFromWBSToolStripMenuItem, Me.ResetCellsToolStripMenuItem, Me.ToolStripSeparator36, Me.ShowSourceOfCellToolStripMenuItem, Me.ShowMinutesOfCellF4ToolStripMenuItem, Me.ToolStripSeparator37, Me.CondensedToolStripMenuItem2, Me.ExpandedBoQToolStripMenuItem, Me.WBSToolStripMenuItem2, Me.MinutesToolStripMenuItem2, Me.GanttToolStripMenuItem2, Me.NomenclaturesToolStripMenuItem6, Me.OverheadSheetToolStripMenuItem4, Me.ReportsToolStripMenuItem2})
        Me.ContextMenuWBS.Name = "ContextMenuWBS"
        '
        'ImportBoQToolStripMenuItem
        '
        Me.ImportBoQToolStripMenuItem.Name = "ImportBoQToolStripMenuItem"
        resources.ApplyResources(Me.ImportBoQToolStripMenuItem, "ImportBoQToolStripMenuItem")
        '
        'SaveBoQAsToolStripMenuItem
        '
        Me.SaveBoQAsToolStripMenuItem.Name = "SaveBoQAsToolStripMenuItem"
        resources.ApplyResources(Me.SaveBoQAsToolStripMenuItem, "SaveBoQAsToolStripMenuItem")
        '
        'ToolStripSeparator35
        '
        Me.ToolStripSeparator35.Name = "ToolStripSeparator35"
        resources.ApplyResources(Me.ToolStripSeparator35, "ToolStripSeparator35")
        '
        'FormulaEditorToolStripMenuItem
        '
        Me.FormulaEditorToolStripMenuItem.Name = "FormulaEditorToolStripMenuItem"
        resources.ApplyResources(Me.FormulaEditorToolStripMenuItem, "FormulaEditorToolStripMenuItem")
        '
        'FormulaEditorFromWBSToolStripMenuItem
        '
        Me.FormulaEditorFromWBSToolStripMenuItem.Name = "FormulaEditorFromWBSToolStripMenuItem"
        resources.ApplyResources(Me.FormulaEditorFromWBSToolStripMenuItem, "FormulaEditorFromWBSToolStripMenuItem")
        '
        'ResetCellsToolStripMenuItem
        '
        Me.ResetCellsToolStripMenuItem.Name = "ResetCellsToolStripMenuItem"
        resources.ApplyResources(Me.ResetCellsToolStripMenuItem, "ResetCellsToolStripMenuItem")
        '
        'ToolStripSeparator36
        '
        Me.ToolStripSeparator36.Name = "ToolStripSeparator36"
        resources.ApplyResources(Me.ToolStripSeparator36, "ToolStripSeparator36")
        '
        'ShowSourceOfCellToolStripMenuItem
        '
        Me.ShowSourceOfCellToolStripMenuItem.Name = "ShowSourceOfCellToolStripMenuItem"
        resources.ApplyResources(Me.ShowSourceOfCellToolStripMenuItem, "ShowSourceOfCellToolStripMenuItem")
        '
        'ShowMinutesOfCellF4ToolStripMenuItem
        '
        Me.ShowMinutesOfCellF4ToolStripMenuItem.Name = "ShowMinutesOfCellF4ToolStripMenuItem"
        resources.ApplyResources(Me.ShowMinutesOfCellF4ToolStripMenuItem, "ShowMinutesOfCellF4ToolStripMenuItem")
        '
        'ToolStripSeparator37
        '
        Me.ToolStripSeparator37.Name = "ToolStripSeparator37"
        resources.ApplyResources(Me.ToolStripSeparator37, "ToolStripSeparator37")
        '
        'CondensedToolStripMenuItem2
        '
        Me.CondensedToolStripMenuItem2.Name = "CondensedToolStripMenuItem2"
        resources.ApplyResources(Me.CondensedToolStripMenuItem2, "CondensedToolStripMenuItem2")
        '
        'ExpandedBoQToolStripMenuItem
        '
        Me.ExpandedBoQToolStripMenuItem.Name = "ExpandedBoQToolStripMenuItem"
        resources.ApplyResources(Me.ExpandedBoQToolStripMenuItem, "ExpandedBoQToolStripMenuItem")
        '
        'WBSToolStripMenuItem2
        '
        resources.ApplyResources(Me.WBSToolStripMenuItem2, "WBSToolStripMenuItem2")
        Me.WBSToolStripMenuItem2.Name = "WBSToolStripMenuItem2"
        '
        'MinutesToolStripMenuItem2
        '
        Me.MinutesToolStripMenuItem2.Name = "MinutesToolStripMenuItem2"
        resources.ApplyResources(Me.MinutesToolStripMenuItem2, "MinutesToolStripMenuItem2")
        '
        'GanttToolStripMenuItem2
        '
        Me.GanttToolStripMenuItem2.Name = "GanttToolStripMenuItem2"
        resources.ApplyResources(Me.GanttToolStripMenuItem2, "GanttToolStripMenuItem2")
        '
        'NomenclaturesToolStripMenuItem6
        '
        Me.NomenclaturesToolStripMenuItem6.Name = "NomenclaturesToolStripMenuItem6"
        resources.ApplyResources(Me.NomenclaturesToolStripMenuItem6, "NomenclaturesToolStripMenuItem6")
        '
        'OverheadSheetToolStripMenuItem4
        '
        Me.OverheadSheetToolStripMenuItem4.Name = "OverheadSheetToolStripMenuItem4"
        resources.ApplyResources(Me.OverheadSheetToolStripMenuItem4, "OverheadSheetToolStripMenuItem4")
        '
        'ReportsToolStripMenuItem2
        '
        Me.ReportsToolStripMenuItem2.Name = "ReportsToolStripMenuItem2"
        resources.ApplyResources(Me.ReportsToolStripMenuItem2, "ReportsToolStripMenuItem2")
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'RightTabPanel
        '
        Me.RightTabPanel.Controls.Add(Me.TabControlGanttPanel)
        Me.RightTabPanel.Controls.Add(Me.RightTabControl)
        resources.ApplyResources(Me.RightTabPanel, "RightTabPanel")
        Me.RightTabPanel.Name = "RightTabPanel"
        '
        'TabControlGanttPanel
        '
        Me.TabControlGanttPanel.Controls.Add(Me.TabControlPlanner)
        resources.ApplyResources(Me.TabControlGanttPanel, "TabControlGanttPanel")
        Me.TabControlGanttPanel.Name = "TabControlGanttPanel"
        '
        'TabControlPlanner
        '
        Me.TabControlPlanner.ActiveBGColor = System.Drawing.Color.White
        Me.TabControlPlanner.ActiveFGColor = System.Drawing.Color.RoyalBlue
        Me.TabControlPlanner.ActiveTabFontStyle = New System.Drawing.Font("Calibri", 11.25!)
        resources.ApplyResources(Me.TabControlPlanner, "TabControlPlanner")
        Me.TabControlPlanner.Controls.Add(Me.TabRightPlanner)
        Me.TabControlPlanner.Controls.Add(Me.TabRightResourceChart)
        Me.TabControlPlanner.Controls.Add(Me.TabRightResources)
        Me.TabControlPlanner.Controls.Add(Me.TabRightSkills)
        Me.TabControlPlanner.Controls.Add(Me.TabRightPlannerMinutes)
        Me.TabControlPlanner.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabControlPlanner.InactiveBGColor = System.Drawing.Color.RoyalBlue
        Me.TabControlPlanner.InactiveFGColor = System.Drawing.Color.White
        Me.TabControlPlanner.InactiveTabFontStyle = New System.Drawing.Font("Calibri", 11.25!)
        Me.TabControlPlanner.Name = "TabControlPlanner"
        Me.TabControlPlanner.SelectedIndex = 0
        '
        'TabRightPlanner
        '
        Me.TabRightPlanner.BackColor = System.Drawing.Color.MediumOrchid
        resources.ApplyResources(Me.TabRightPlanner, "TabRightPlanner")
        Me.TabRightPlanner.Name = "TabRightPlanner"
        '
        'TabRightResourceChart
        '
        Me.TabRightResourceChart.BackColor = System.Drawing.Color.MediumOrchid
        resources.ApplyResources(Me.TabRightResourceChart, "TabRightResourceChart")
        Me.TabRightResourceChart.Name = "TabRightResourceChart"
        '
        'TabRightResources
        '
        Me.TabRightResources.BackColor = System.Drawing.Color.MediumOrchid
        resources.ApplyResources(Me.TabRightResources, "TabRightResources")
        Me.TabRightResources.Name = "TabRightResources"
        '
        'TabRightSkills
        '
        Me.TabRightSkills.BackColor = System.Drawing.Color.MediumOrchid
        resources.ApplyResources(Me.TabRightSkills, "TabRightSkills")
        Me.TabRightSkills.Name = "TabRightSkills"
        '
        'TabRightPlannerMinutes
        '
        Me.TabRightPlannerMinutes.BackColor = System.Drawing.Color.PaleTurquoise
        resources.ApplyResources(Me.TabRightPlannerMinutes, "TabRightPlannerMinutes")
        Me.TabRightPlannerMinutes.Name = "TabRightPlannerMinutes"
        '
        'RightTabControl
        '
        Me.RightTabControl.ActiveBGColor = System.Drawing.Color.White
        Me.RightTabControl.ActiveFGColor = System.Drawing.Color.RoyalBlue
        Me.RightTabControl.ActiveTabFontStyle = New System.Drawing.Font("Calibri", 11.25!)
        resources.ApplyResources(Me.RightTabControl, "RightTabControl")
        Me.RightTabControl.Controls.Add(Me.TabRightWBS)
        Me.RightTabControl.Controls.Add(Me.TabRightHat)
        Me.RightTabControl.Controls.Add(Me.TabRightMinutes)
        Me.RightTabControl.Controls.Add(Me.TabRightNomen)
        Me.RightTabControl.Controls.Add(Me.TabRightOverhead)
        Me.RightTabControl.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.RightTabControl.InactiveBGColor = System.Drawing.Color.RoyalBlue
        Me.RightTabControl.InactiveFGColor = System.Drawing.Color.White
        Me.RightTabControl.InactiveTabFontStyle = New System.Drawing.Font("Calibri", 11.25!)
        Me.RightTabControl.Name = "RightTabControl"
        Me.RightTabControl.SelectedIndex = 0
        '
        'TabRightWBS
        '
        Me.TabRightWBS.BackColor = System.Drawing.Color.PowderBlue
        resources.ApplyResources(Me.TabRightWBS, "TabRightWBS")
        Me.TabRightWBS.Name = "TabRightWBS"
        '
        'TabRightMinutes
        '
        Me.TabRightMinutes.BackColor = System.Drawing.Color.Gold
        resources.ApplyResources(Me.TabRightMinutes, "TabRightMinutes")
        Me.TabRightMinutes.Name = "TabRightMinutes"
        '
        'TabRightHat
        '
        Me.TabRightHat.BackColor = System.Drawing.Color.Gold
        resources.ApplyResources(Me.TabRightHat, "TabRightHat")
        Me.TabRightHat.Name = "TabRightHat"
        '
        'TabRightNomen
        '
        Me.TabRightNomen.BackColor = System.Drawing.Color.Pink
        resources.ApplyResources(Me.TabRightNomen, "TabRightNomen")
        Me.TabRightNomen.Name = "TabRightNomen"
        '
        'TabRightOverhead
        '
        Me.TabRightOverhead.BackColor = System.Drawing.Color.Orange
        resources.ApplyResources(Me.TabRightOverhead, "TabRightOverhead")
        Me.TabRightOverhead.Name = "TabRightOverhead"
        '
        'ContextMenuMinutes
        '
        resources.ApplyResources(Me.ContextMenuMinutes, "ContextMenuMinutes")
        Me.ContextMenuMinutes.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuMinutes.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmCutRows, Me.cmCopyRows, Me.cmPasteRows, Me.ToolStripSeparator1, Me.cmInsertRows, Me.cmRemoveRows, Me.cmInsertBefore, Me.cmCopyFirstRow, Me.CopyToWholeEstimateToolStripMenuItem, Me.ToolStripSeparator3, Me.cmCopyCell, Me.cmPasteCell, Me.cmCopyDown, Me.ToolStripSeparator56, Me.InsertCommentToolStripMenuItem, Me.EditCommentToolStripMenuItem, Me.DeleteCommentToolStripMenuItem, Me.ToolStripSeparator61, Me.EditWBSVariablesMinutesToolStripMenuItem, Me.ToolStripSeparatorComments, Me.DocumentHandlingToolStripMenuItem, Me.ToolStripSeparatorDocuments, Me.GoToColumnToolStripMenuItem, Me.cmSelectAll, Me.cmSearch, Me.ToolStripSeparator4, Me.DataHandlingToolStripMenuItem, Me.ToolStripSeparator14, Me.GroupRowsToolStripMenuItem, Me.UngroupRowsToolStripMenuItem, Me.ToolStripSeparator19, Me.HideShowGroupDetailsToolStripMenuItem, Me.ToolStripSeparator20, Me.CreateASetOrIncreaseLevelToolStripMenuItem, Me.RemoveASetOrDecreaseLevelToolStripMenuItem, Me.DisconnectFromDatabaseOfEstimateToolStripMenuItem, Me.ShowAllVersionsToolStripMenuItem, Me.ToolStripSeparator24, Me.CondensedToolStripMenuItem, Me.BoQF4ToolStripMenuItem, Me.WBSToolStripMenuItem, Me.DetailedViewToolStripMenuItem, Me.GanttToolStripMenuItem, Me.NomenclaturesToolStripMenuItem, Me.OverheadSheetToolStripMenuItem, Me.ReportsToolStripMenuItem1})
        Me.ContextMenuMinutes.Name = "ContextMenuStrip1"
        '
        'cmCutRows
        '
        resources.ApplyResources(Me.cmCutRows, "cmCutRows")
        Me.cmCutRows.Name = "cmCutRows"
        Me.cmCutRows.Tag = "CutRows"
        '
        'cmCopyRows
        '
        resources.ApplyResources(Me.cmCopyRows, "cmCopyRows")
        Me.cmCopyRows.Name = "cmCopyRows"
        Me.cmCopyRows.Tag = "CopyRows"
        '
        'cmPasteRows
        '
        resources.ApplyResources(Me.cmPasteRows, "cmPasteRows")
        Me.cmPasteRows.Name = "cmPasteRows"
        Me.cmPasteRows.Tag = "Paste Rows"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'cmInsertRows
        '
        resources.ApplyResources(Me.cmInsertRows, "cmInsertRows")
        Me.cmInsertRows.Name = "cmInsertRows"
        Me.cmInsertRows.Tag = "InsezrtRows"
        '
        'cmRemoveRows
        '
        resources.ApplyResources(Me.cmRemoveRows, "cmRemoveRows")
        Me.cmRemoveRows.Name = "cmRemoveRows"
        Me.cmRemoveRows.Tag = "RemoveRows"
        '
        'cmInsertBefore
        '
        resources.ApplyResources(Me.cmInsertBefore, "cmInsertBefore")
        Me.cmInsertBefore.Name = "cmInsertBefore"
        Me.cmInsertBefore.Tag = "InsertBefore"
        '
        'cmCopyFirstRow
        '
        resources.ApplyResources(Me.cmCopyFirstRow, "cmCopyFirstRow")
        Me.cmCopyFirstRow.Name = "cmCopyFirstRow"
        Me.cmCopyFirstRow.Tag = "CopyFirstRow"
        '
        'CopyToWholeEstimateToolStripMenuItem
        '
        resources.ApplyResources(Me.CopyToWholeEstimateToolStripMenuItem, "CopyToWholeEstimateToolStripMenuItem")
        Me.CopyToWholeEstimateToolStripMenuItem.Name = "CopyToWholeEstimateToolStripMenuItem"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'cmCopyCell
        '
        Me.cmCopyCell.Name = "cmCopyCell"
        resources.ApplyResources(Me.cmCopyCell, "cmCopyCell")
        '
        'cmPasteCell
        '
        Me.cmPasteCell.Name = "cmPasteCell"
        resources.ApplyResources(Me.cmPasteCell, "cmPasteCell")
        '
        'cmCopyDown
        '
        Me.cmCopyDown.Name = "cmCopyDown"
        resources.ApplyResources(Me.cmCopyDown, "cmCopyDown")
        Me.cmCopyDown.Tag = "CopyDown"
        '
        'ToolStripSeparator56
        '
        Me.ToolStripSeparator56.Name = "ToolStripSeparator56"
        resources.ApplyResources(Me.ToolStripSeparator56, "ToolStripSeparator56")
        '
        'InsertCommentToolStripMenuItem
        '
        Me.InsertCommentToolStripMenuItem.Name = "InsertCommentToolStripMenuItem"
        resources.ApplyResources(Me.InsertCommentToolStripMenuItem, "InsertCommentToolStripMenuItem")
        '
        'EditCommentToolStripMenuItem
        '
        Me.EditCommentToolStripMenuItem.Name = "EditCommentToolStripMenuItem"
        resources.ApplyResources(Me.EditCommentToolStripMenuItem, "EditCommentToolStripMenuItem")
        '
        'DeleteCommentToolStripMenuItem
        '
        Me.DeleteCommentToolStripMenuItem.Name = "DeleteCommentToolStripMenuItem"
        resources.ApplyResources(Me.DeleteCommentToolStripMenuItem, "DeleteCommentToolStripMenuItem")
        '
        'ToolStripSeparator61
        '
        Me.ToolStripSeparator61.Name = "ToolStripSeparator61"
        resources.ApplyResources(Me.ToolStripSeparator61, "ToolStripSeparator61")
        '
        'EditWBSVariablesMinutesToolStripMenuItem
        '
        Me.EditWBSVariablesMinutesToolStripMenuItem.Name = "EditWBSVariablesMinutesToolStripMenuItem"
        resources.ApplyResources(Me.EditWBSVariablesMinutesToolStripMenuItem, "EditWBSVariablesMinutesToolStripMenuItem")
        '
        'ToolStripSeparatorComments
        '
        Me.ToolStripSeparatorComments.Name = "ToolStripSeparatorComments"
        resources.ApplyResources(Me.ToolStripSeparatorComments, "ToolStripSeparatorComments")
        '
        'DocumentHandlingToolStripMenuItem
        '
        Me.DocumentHandlingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportDocumentToolStripMenuItem, Me.ExportDocumentToolStripMenuItem, Me.OpenDocumentToolStripMenuItem, Me.DeleteDocumentsToolStripMenuItem})
        Me.DocumentHandlingToolStripMenuItem.Name = "DocumentHandlingToolStripMenuItem"
        resources.ApplyResources(Me.DocumentHandlingToolStripMenuItem, "DocumentHandlingToolStripMenuItem")
        '
        'ImportDocumentToolStripMenuItem
        '
        Me.ImportDocumentToolStripMenuItem.Name = "ImportDocumentToolStripMenuItem"
        resources.ApplyResources(Me.ImportDocumentToolStripMenuItem, "ImportDocumentToolStripMenuItem")
        '
        'ExportDocumentToolStripMenuItem
        '
        Me.ExportDocumentToolStripMenuItem.Name = "ExportDocumentToolStripMenuItem"
        resources.ApplyResources(Me.ExportDocumentToolStripMenuItem, "ExportDocumentToolStripMenuItem")
        '
        'OpenDocumentToolStripMenuItem
        '
        Me.OpenDocumentToolStripMenuItem.Name = "OpenDocumentToolStripMenuItem"
        resources.ApplyResources(Me.OpenDocumentToolStripMenuItem, "OpenDocumentToolStripMenuItem")
        '
        'DeleteDocumentsToolStripMenuItem
        '
        Me.DeleteDocumentsToolStripMenuItem.Name = "DeleteDocumentsToolStripMenuItem"
        resources.ApplyResources(Me.DeleteDocumentsToolStripMenuItem, "DeleteDocumentsToolStripMenuItem")
        '
        'ToolStripSeparatorDocuments
        '
        Me.ToolStripSeparatorDocuments.Name = "ToolStripSeparatorDocuments"
        resources.ApplyResources(Me.ToolStripSeparatorDocuments, "ToolStripSeparatorDocuments")
        '
        'GoToColumnToolStripMenuItem
        '
        Me.GoToColumnToolStripMenuItem.Name = "GoToColumnToolStripMenuItem"
        resources.ApplyResources(Me.GoToColumnToolStripMenuItem, "GoToColumnToolStripMenuItem")
        '
        'cmSelectAll
        '
        resources.ApplyResources(Me.cmSelectAll, "cmSelectAll")
        Me.cmSelectAll.Name = "cmSelectAll"
        Me.cmSelectAll.Tag = "SelectAll"
        '
        'cmSearch
        '
        resources.ApplyResources(Me.cmSearch, "cmSearch")
        Me.cmSearch.Name = "cmSearch"
        Me.cmSearch.Tag = "Search"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'DataHandlingToolStripMenuItem
        '
        Me.DataHandlingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FindCurrentRowInDatabaseToolStripMenuItem, Me.ToolStripSeparator7, Me.InsertReferenceToolStripMenuItem, Me.ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem, Me.InsertReferenceFromEstimateToolStripMenuItem, Me.ToolStripSeparator5, Me.RecordAriclesInDatabaseToolStripMenuItem, Me.UpdateArticlesInDatataToolStripMenuItem, Me.UpdateRowsToolStripMenuItem, Me.RecordAGroupToolStripMenuItem, Me.MoveSelectedRowsToDatabaseOfTheEstimateToolStripMenuItem, Me.MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem, Me.ToolStripSeparator25, Me.ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem})
        Me.DataHandlingToolStripMenuItem.Name = "DataHandlingToolStripMenuItem"
        resources.ApplyResources(Me.DataHandlingToolStripMenuItem, "DataHandlingToolStripMenuItem")
        '
        'FindCurrentRowInDatabaseToolStripMenuItem
        '
        resources.ApplyResources(Me.FindCurrentRowInDatabaseToolStripMenuItem, "FindCurrentRowInDatabaseToolStripMenuItem")
        Me.FindCurrentRowInDatabaseToolStripMenuItem.Name = "FindCurrentRowInDatabaseToolStripMenuItem"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        resources.ApplyResources(Me.ToolStripSeparator7, "ToolStripSeparator7")
        '
        'InsertReferenceToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertReferenceToolStripMenuItem, "InsertReferenceToolStripMenuItem")
        Me.InsertReferenceToolStripMenuItem.Name = "InsertReferenceToolStripMenuItem"
        '
        'ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem
        '
        resources.ApplyResources(Me.ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem, "ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem")
        Me.ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem.Name = "ReplaceByTheArticleWhoseReferenceIsMentionedToolStripMenuItem"
        '
        'InsertReferenceFromEstimateToolStripMenuItem
        '
        Me.InsertReferenceFromEstimateToolStripMenuItem.Name = "InsertReferenceFromEstimateToolStripMenuItem"
        resources.ApplyResources(Me.InsertReferenceFromEstimateToolStripMenuItem, "InsertReferenceFromEstimateToolStripMenuItem")
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'RecordAriclesInDatabaseToolStripMenuItem
        '
        resources.ApplyResources(Me.RecordAriclesInDatabaseToolStripMenuItem, "RecordAriclesInDatabaseToolStripMenuItem")
        Me.RecordAriclesInDatabaseToolStripMenuItem.Name = "RecordAriclesInDatabaseToolStripMenuItem"
        '
        'UpdateArticlesInDatataToolStripMenuItem
        '
        resources.ApplyResources(Me.UpdateArticlesInDatataToolStripMenuItem, "UpdateArticlesInDatataToolStripMenuItem")
        Me.UpdateArticlesInDatataToolStripMenuItem.Name = "UpdateArticlesInDatataToolStripMenuItem"
        '
        'UpdateRowsToolStripMenuItem
        '
        resources.ApplyResources(Me.UpdateRowsToolStripMenuItem, "UpdateRowsToolStripMenuItem")
        Me.UpdateRowsToolStripMenuItem.Name = "UpdateRowsToolStripMenuItem"
        '
        'RecordAGroupToolStripMenuItem
        '
        resources.ApplyResources(Me.RecordAGroupToolStripMenuItem, "RecordAGroupToolStripMenuItem")
        Me.RecordAGroupToolStripMenuItem.Name = "RecordAGroupToolStripMenuItem"
        '
        'MoveSelectedRowsToDatabaseOfTheEstimateToolStripMenuItem
        '
        Me.MoveSelectedRowsToDatabaseOfTheEstimateToolStripMenuItem.Name = "MoveSelectedRowsToDatabaseOfTheEstimateToolStripMenuItem"
        resources.ApplyResources(Me.MoveSelectedRowsToDatabaseOfTheEstimateToolStripMenuItem, "MoveSelectedRowsToDatabaseOfTheEstimateToolStripMenuItem")
        '
        'MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem
        '
        Me.MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem.Name = "MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem"
        resources.ApplyResources(Me.MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem, "MoveWholeMinuteToDatabaseOfTheEstimateToolStripMenuItem")
        '
        'ToolStripSeparator25
        '
        Me.ToolStripSeparator25.Name = "ToolStripSeparator25"
        resources.ApplyResources(Me.ToolStripSeparator25, "ToolStripSeparator25")
        '
        'ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem
        '
        Me.ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem.Name = "ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem"
        resources.ApplyResources(Me.ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem, "ImposeEstimateColumnsToArticleDatabaseToolStripMenuItem")
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        resources.ApplyResources(Me.ToolStripSeparator14, "ToolStripSeparator14")
        '
        'GroupRowsToolStripMenuItem
        '
        Me.GroupRowsToolStripMenuItem.Name = "GroupRowsToolStripMenuItem"
        resources.ApplyResources(Me.GroupRowsToolStripMenuItem, "GroupRowsToolStripMenuItem")
        '
        'UngroupRowsToolStripMenuItem
        '
        Me.UngroupRowsToolStripMenuItem.Name = "UngroupRowsToolStripMenuItem"
        resources.ApplyResources(Me.UngroupRowsToolStripMenuItem, "UngroupRowsToolStripMenuItem")
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        resources.ApplyResources(Me.ToolStripSeparator19, "ToolStripSeparator19")
        '
        'HideShowGroupDetailsToolStripMenuItem
        '
        resources.ApplyResources(Me.HideShowGroupDetailsToolStripMenuItem, "HideShowGroupDetailsToolStripMenuItem")
        Me.HideShowGroupDetailsToolStripMenuItem.Name = "HideShowGroupDetailsToolStripMenuItem"
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        resources.ApplyResources(Me.ToolStripSeparator20, "ToolStripSeparator20")
        '
        'CreateASetOrIncreaseLevelToolStripMenuItem
        '
        Me.CreateASetOrIncreaseLevelToolStripMenuItem.Name = "CreateASetOrIncreaseLevelToolStripMenuItem"
        resources.ApplyResources(Me.CreateASetOrIncreaseLevelToolStripMenuItem, "CreateASetOrIncreaseLevelToolStripMenuItem")
        '
        'RemoveASetOrDecreaseLevelToolStripMenuItem
        '
        Me.RemoveASetOrDecreaseLevelToolStripMenuItem.Name = "RemoveASetOrDecreaseLevelToolStripMenuItem"
        resources.ApplyResources(Me.RemoveASetOrDecreaseLevelToolStripMenuItem, "RemoveASetOrDecreaseLevelToolStripMenuItem")
        '
        'DisconnectFromDatabaseOfEstimateToolStripMenuItem
        '
        Me.DisconnectFromDatabaseOfEstimateToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectedRowsOnlyToolStripMenuItem, Me.CompleteEstimateToolStripMenuItem})
        Me.DisconnectFromDatabaseOfEstimateToolStripMenuItem.Name = "DisconnectFromDatabaseOfEstimateToolStripMenuItem"
        resources.ApplyResources(Me.DisconnectFromDatabaseOfEstimateToolStripMenuItem, "DisconnectFromDatabaseOfEstimateToolStripMenuItem")
        '
        'SelectedRowsOnlyToolStripMenuItem
        '
        Me.SelectedRowsOnlyToolStripMenuItem.Name = "SelectedRowsOnlyToolStripMenuItem"
        resources.ApplyResources(Me.SelectedRowsOnlyToolStripMenuItem, "SelectedRowsOnlyToolStripMenuItem")
        '
        'CompleteEstimateToolStripMenuItem
        '
        Me.CompleteEstimateToolStripMenuItem.Name = "CompleteEstimateToolStripMenuItem"
        resources.ApplyResources(Me.CompleteEstimateToolStripMenuItem, "CompleteEstimateToolStripMenuItem")
        '
        'ShowAllVersionsToolStripMenuItem
        '
        Me.ShowAllVersionsToolStripMenuItem.Name = "ShowAllVersionsToolStripMenuItem"
        resources.ApplyResources(Me.ShowAllVersionsToolStripMenuItem, "ShowAllVersionsToolStripMenuItem")
        '
        'ToolStripSeparator24
        '
        Me.ToolStripSeparator24.Name = "ToolStripSeparator24"
        resources.ApplyResources(Me.ToolStripSeparator24, "ToolStripSeparator24")
        '
        'CondensedToolStripMenuItem
        '
        Me.CondensedToolStripMenuItem.Name = "CondensedToolStripMenuItem"
        resources.ApplyResources(Me.CondensedToolStripMenuItem, "CondensedToolStripMenuItem")
        '
        'BoQF4ToolStripMenuItem
        '
        Me.BoQF4ToolStripMenuItem.Name = "BoQF4ToolStripMenuItem"
        resources.ApplyResources(Me.BoQF4ToolStripMenuItem, "BoQF4ToolStripMenuItem")
        '
        'WBSToolStripMenuItem
        '
        Me.WBSToolStripMenuItem.Name = "WBSToolStripMenuItem"
        resources.ApplyResources(Me.WBSToolStripMenuItem, "WBSToolStripMenuItem")
        '
        'DetailedViewToolStripMenuItem
        '
        resources.ApplyResources(Me.DetailedViewToolStripMenuItem, "DetailedViewToolStripMenuItem")
        Me.DetailedViewToolStripMenuItem.Name = "DetailedViewToolStripMenuItem"
        '
        'GanttToolStripMenuItem
        '
        Me.GanttToolStripMenuItem.Name = "GanttToolStripMenuItem"
        resources.ApplyResources(Me.GanttToolStripMenuItem, "GanttToolStripMenuItem")
        '
        'NomenclaturesToolStripMenuItem
        '
        Me.NomenclaturesToolStripMenuItem.Name = "NomenclaturesToolStripMenuItem"
        resources.ApplyResources(Me.NomenclaturesToolStripMenuItem, "NomenclaturesToolStripMenuItem")
        '
        'OverheadSheetToolStripMenuItem
        '
        Me.OverheadSheetToolStripMenuItem.Name = "OverheadSheetToolStripMenuItem"
        resources.ApplyResources(Me.OverheadSheetToolStripMenuItem, "OverheadSheetToolStripMenuItem")
        '
        'ReportsToolStripMenuItem1
        '
        Me.ReportsToolStripMenuItem1.Name = "ReportsToolStripMenuItem1"
        resources.ApplyResources(Me.ReportsToolStripMenuItem1, "ReportsToolStripMenuItem1")
        '
        'DisplayFormTimer
        '
        Me.DisplayFormTimer.Interval = 500
        '
        'ContextMenuMinuteHeaders
        '
        resources.ApplyResources(Me.ContextMenuMinuteHeaders, "ContextMenuMinuteHeaders")
        Me.ContextMenuMinuteHeaders.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuMinuteHeaders.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PropertiesToolStripMenuItem2, Me.ToolStripSeparator41, Me.InsertColumnToolStripMenuItem, Me.InsertSetOfFieldsToolStripMenuItem, Me.RemoveColumnToolStripMenuItem, Me.ToolStripSeparator49, Me.CutColumnToolStripMenuItem, Me.PasteColumnsToolStripMenuItem, Me.ColumnWidthToolStripMenuItem, Me.MoveColumnLeftToolStripMenuItem, Me.MoveColumnRightToolStripMenuItem, Me.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem, Me.SaveColumnLayoutToolStripMenuItem, Me.LoadColumnLayoutToolStripMenuItem, Me.ResetColumnLayoutForUsersToolStripMenuItem, Me.DefaultColumnsToolStripMenuItem, Me.DefaultColumnTitlesToolStripMenuItem, Me.ToolStripSeparator53, Me.FormatCellsToolStripMenuItem1, Me.ToolStripSeparator21, Me.FieldManagerToolStripMenuItem})
        Me.ContextMenuMinuteHeaders.Name = "ContextMenuMinuteHeaders"
        '
        'PropertiesToolStripMenuItem2
        '
        resources.ApplyResources(Me.PropertiesToolStripMenuItem2, "PropertiesToolStripMenuItem2")
        Me.PropertiesToolStripMenuItem2.Name = "PropertiesToolStripMenuItem2"
        '
        'ToolStripSeparator41
        '
        Me.ToolStripSeparator41.Name = "ToolStripSeparator41"
        resources.ApplyResources(Me.ToolStripSeparator41, "ToolStripSeparator41")
        '
        'InsertColumnToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertColumnToolStripMenuItem, "InsertColumnToolStripMenuItem")
        Me.InsertColumnToolStripMenuItem.Name = "InsertColumnToolStripMenuItem"
        '
        'InsertSetOfFieldsToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertSetOfFieldsToolStripMenuItem, "InsertSetOfFieldsToolStripMenuItem")
        Me.InsertSetOfFieldsToolStripMenuItem.Name = "InsertSetOfFieldsToolStripMenuItem"
        '
        'RemoveColumnToolStripMenuItem
        '
        resources.ApplyResources(Me.RemoveColumnToolStripMenuItem, "RemoveColumnToolStripMenuItem")
        Me.RemoveColumnToolStripMenuItem.Name = "RemoveColumnToolStripMenuItem"
        '
        'ToolStripSeparator49
        '
        Me.ToolStripSeparator49.Name = "ToolStripSeparator49"
        resources.ApplyResources(Me.ToolStripSeparator49, "ToolStripSeparator49")
        '
        'CutColumnToolStripMenuItem
        '
        resources.ApplyResources(Me.CutColumnToolStripMenuItem, "CutColumnToolStripMenuItem")
        Me.CutColumnToolStripMenuItem.Name = "CutColumnToolStripMenuItem"
        '
        'PasteColumnsToolStripMenuItem
        '
        resources.ApplyResources(Me.PasteColumnsToolStripMenuItem, "PasteColumnsToolStripMenuItem")
        Me.PasteColumnsToolStripMenuItem.Name = "PasteColumnsToolStripMenuItem"
        '
        'ColumnWidthToolStripMenuItem
        '
        resources.ApplyResources(Me.ColumnWidthToolStripMenuItem, "ColumnWidthToolStripMenuItem")
        Me.ColumnWidthToolStripMenuItem.Name = "ColumnWidthToolStripMenuItem"
        '
        'MoveColumnLeftToolStripMenuItem
        '
        resources.ApplyResources(Me.MoveColumnLeftToolStripMenuItem, "MoveColumnLeftToolStripMenuItem")
        Me.MoveColumnLeftToolStripMenuItem.Name = "MoveColumnLeftToolStripMenuItem"
        '
        'MoveColumnRightToolStripMenuItem
        '
        resources.ApplyResources(Me.MoveColumnRightToolStripMenuItem, "MoveColumnRightToolStripMenuItem")
        Me.MoveColumnRightToolStripMenuItem.Name = "MoveColumnRightToolStripMenuItem"
        '
        'ShowColumnWhenColumnsAreCollapsedToolStripMenuItem
        '
        Me.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem.Name = "ShowColumnWhenColumnsAreCollapsedToolStripMenuItem"
        resources.ApplyResources(Me.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem, "ShowColumnWhenColumnsAreCollapsedToolStripMenuItem")
        '
        'SaveColumnLayoutToolStripMenuItem
        '
        resources.ApplyResources(Me.SaveColumnLayoutToolStripMenuItem, "SaveColumnLayoutToolStripMenuItem")
        Me.SaveColumnLayoutToolStripMenuItem.Name = "SaveColumnLayoutToolStripMenuItem"
        '
        'LoadColumnLayoutToolStripMenuItem
        '
        resources.ApplyResources(Me.LoadColumnLayoutToolStripMenuItem, "LoadColumnLayoutToolStripMenuItem")
        Me.LoadColumnLayoutToolStripMenuItem.Name = "LoadColumnLayoutToolStripMenuItem"
        '
        'ResetColumnLayoutForUsersToolStripMenuItem
        '
        Me.ResetColumnLayoutForUsersToolStripMenuItem.Name = "ResetColumnLayoutForUsersToolStripMenuItem"
        resources.ApplyResources(Me.ResetColumnLayoutForUsersToolStripMenuItem, "ResetColumnLayoutForUsersToolStripMenuItem")
        '
        'DefaultColumnsToolStripMenuItem
        '
        Me.DefaultColumnsToolStripMenuItem.Name = "DefaultColumnsToolStripMenuItem"
        resources.ApplyResources(Me.DefaultColumnsToolStripMenuItem, "DefaultColumnsToolStripMenuItem")
        '
        'DefaultColumnTitlesToolStripMenuItem
        '
        Me.DefaultColumnTitlesToolStripMenuItem.Name = "DefaultColumnTitlesToolStripMenuItem"
        resources.ApplyResources(Me.DefaultColumnTitlesToolStripMenuItem, "DefaultColumnTitlesToolStripMenuItem")
        '
        'ToolStripSeparator53
        '
        Me.ToolStripSeparator53.Name = "ToolStripSeparator53"
        resources.ApplyResources(Me.ToolStripSeparator53, "ToolStripSeparator53")
        '
        'FormatCellsToolStripMenuItem1
        '
        Me.FormatCellsToolStripMenuItem1.Name = "FormatCellsToolStripMenuItem1"
        resources.ApplyResources(Me.FormatCellsToolStripMenuItem1, "FormatCellsToolStripMenuItem1")
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        resources.ApplyResources(Me.ToolStripSeparator21, "ToolStripSeparator21")
        '
        'FieldManagerToolStripMenuItem
        '
        resources.ApplyResources(Me.FieldManagerToolStripMenuItem, "FieldManagerToolStripMenuItem")
        Me.FieldManagerToolStripMenuItem.Name = "FieldManagerToolStripMenuItem"
        '
        'TimeUsedTimer
        '
        Me.TimeUsedTimer.Interval = 60000
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Panel6)
        Me.Panel3.Controls.Add(Me.Panel5)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.ViewSplitter)
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Name = "Panel6"
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.PowderBlue
        Me.Panel5.Controls.Add(Me.TabControl1)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'TabControl1
        '
        Me.TabControl1.ActiveBGColor = System.Drawing.Color.White
        Me.TabControl1.ActiveFGColor = System.Drawing.Color.RoyalBlue
        Me.TabControl1.ActiveTabFontStyle = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage9)
        Me.TabControl1.Controls.Add(Me.TabPage10)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabControl1.InactiveBGColor = System.Drawing.Color.RoyalBlue
        Me.TabControl1.InactiveFGColor = System.Drawing.Color.White
        Me.TabControl1.InactiveTabFontStyle = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.BackColor = System.Drawing.Color.CornflowerBlue
        Me.TabPage1.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.ForeColor = System.Drawing.SystemColors.Window
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Tag = "A"
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.PowderBlue
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Tag = "B"
        '
        'TabPage6
        '
        Me.TabPage6.BackColor = System.Drawing.Color.MediumSeaGreen
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Tag = "C"
        '
        'TabPage9
        '
        Me.TabPage9.BackColor = System.Drawing.Color.Gold
        resources.ApplyResources(Me.TabPage9, "TabPage9")
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Tag = "D"
        '
        'TabPage10
        '
        Me.TabPage10.BackColor = System.Drawing.Color.Gold
        resources.ApplyResources(Me.TabPage10, "TabPage9")
        Me.TabPage10.Name = "TabPage10"
        Me.TabPage10.Tag = "H"
        '
        'TabPage3
        '
        Me.TabPage3.BackColor = System.Drawing.Color.Gold
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Tag = "M"
        '
        'TabPage7
        '
        Me.TabPage7.BackColor = System.Drawing.Color.MediumOrchid
        resources.ApplyResources(Me.TabPage7, "TabPage7")
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.Tag = "P"
        '
        'TabPage4
        '
        Me.TabPage4.BackColor = System.Drawing.Color.Pink
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Tag = "N"
        '
        'TabPage5
        '
        Me.TabPage5.BackColor = System.Drawing.Color.Orange
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Tag = "O"
        '
        'TabPage8
        '
        Me.TabPage8.BackColor = System.Drawing.Color.Salmon
        resources.ApplyResources(Me.TabPage8, "TabPage8")
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Tag = "R"
        '
        'ContextMenuBoqHeaders
        '
        resources.ApplyResources(Me.ContextMenuBoqHeaders, "ContextMenuBoqHeaders")
        Me.ContextMenuBoqHeaders.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuBoqHeaders.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PropertiesToolStripMenuItem, Me.ToolStripSeparator6, Me.InsertColumnsToolStripMenuItem, Me.InsertFreeColumnsToolStripMenuItem, Me.InsertColumnFromExpandedWBSToolStripMenuItem, Me.InsertSpecialColumnToolStripMenuItem, Me.RemoveColumnsToolStripMenuItem, Me.ToolStripSeparator99, Me.RemoveValuesAtBranchesToolStripMenuItem, Me.ToolStripSeparator12, Me.MoveColumnsLeftToolStripMenuItem, Me.MoveColumnsRightToolStripMenuItem, Me.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1, Me.ToolStripSeparator15, Me.ColumnWidthToolStripMenuItem1, Me.FormatCellsToolStripMenuItem, Me.BoqConditionalFormatToolStripMenuItem, Me.ToolStripSeparator45, Me.HideColumnsToolStripMenuItem, Me.UnhideColumnsToolStripMenuItem, Me.ToolStripSeparator52, Me.NativeColumnTitlesToolStripMenuItem, Me.NativeColumnTitlesmultilanguageToolStripMenuItem, Me.ToolStripSeparator63, Me.ImportAllColumnValuesFromColumnToolStripMenuItem})
        Me.ContextMenuBoqHeaders.Name = "ContextMenuBoqHeaders"
        '
        'PropertiesToolStripMenuItem
        '
        resources.ApplyResources(Me.PropertiesToolStripMenuItem, "PropertiesToolStripMenuItem")
        Me.PropertiesToolStripMenuItem.Name = "PropertiesToolStripMenuItem"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        '
        'InsertColumnsToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertColumnsToolStripMenuItem, "InsertColumnsToolStripMenuItem")
        Me.InsertColumnsToolStripMenuItem.Name = "InsertColumnsToolStripMenuItem"
        '
        'InsertFreeColumnsToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertFreeColumnsToolStripMenuItem, "InsertFreeColumnsToolStripMenuItem")
        Me.InsertFreeColumnsToolStripMenuItem.Name = "InsertFreeColumnsToolStripMenuItem"
        '
        'InsertColumnFromExpandedWBSToolStripMenuItem
        '
        Me.InsertColumnFromExpandedWBSToolStripMenuItem.Name = "InsertColumnFromExpandedWBSToolStripMenuItem"
        resources.ApplyResources(Me.InsertColumnFromExpandedWBSToolStripMenuItem, "InsertColumnFromExpandedWBSToolStripMenuItem")
        '
        'InsertSpecialColumnToolStripMenuItem
        '
        Me.InsertSpecialColumnToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SharingToolStripMenuItem1, Me.GanttToolStripMenuItem1, Me.TruePlanningToolStripMenuItem, Me.ToolStripSeparator51, Me.LanguagesToolStripMenuItem, Me.DocumentToolStripMenuItem, Me.WorkbookToolStripMenuItem, Me.WBSVariablesToolStripMenuItem, Me.WBSVariablesWorkbooksToolStripMenuItem})
        Me.InsertSpecialColumnToolStripMenuItem.Name = "InsertSpecialColumnToolStripMenuItem"
        resources.ApplyResources(Me.InsertSpecialColumnToolStripMenuItem, "InsertSpecialColumnToolStripMenuItem")
        '
        'SharingToolStripMenuItem1
        '
        Me.SharingToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OwnerToolStripMenuItem, Me.MergeIdToolStripMenuItem, Me.MergingDateToolStripMenuItem, Me.SourceFileToolStripMenuItem})
        Me.SharingToolStripMenuItem1.Name = "SharingToolStripMenuItem1"
        resources.ApplyResources(Me.SharingToolStripMenuItem1, "SharingToolStripMenuItem1")
        '
        'OwnerToolStripMenuItem
        '
        Me.OwnerToolStripMenuItem.Name = "OwnerToolStripMenuItem"
        resources.ApplyResources(Me.OwnerToolStripMenuItem, "OwnerToolStripMenuItem")
        '
        'MergeIdToolStripMenuItem
        '
        Me.MergeIdToolStripMenuItem.Name = "MergeIdToolStripMenuItem"
        resources.ApplyResources(Me.MergeIdToolStripMenuItem, "MergeIdToolStripMenuItem")
        '
        'MergingDateToolStripMenuItem
        '
        Me.MergingDateToolStripMenuItem.Name = "MergingDateToolStripMenuItem"
        resources.ApplyResources(Me.MergingDateToolStripMenuItem, "MergingDateToolStripMenuItem")
        '
        'SourceFileToolStripMenuItem
        '
        Me.SourceFileToolStripMenuItem.Name = "SourceFileToolStripMenuItem"
        resources.ApplyResources(Me.SourceFileToolStripMenuItem, "SourceFileToolStripMenuItem")
        '
        'GanttToolStripMenuItem1
        '
        Me.GanttToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TaskInGanttToolStripMenuItem, Me.DurationToolStripMenuItem, Me.StartDateToolStripMenuItem, Me.EndDateToolStripMenuItem})
        Me.GanttToolStripMenuItem1.Name = "GanttToolStripMenuItem1"
        resources.ApplyResources(Me.GanttToolStripMenuItem1, "GanttToolStripMenuItem1")
        '
        'TaskInGanttToolStripMenuItem
        '
        Me.TaskInGanttToolStripMenuItem.Name = "TaskInGanttToolStripMenuItem"
        resources.ApplyResources(Me.TaskInGanttToolStripMenuItem, "TaskInGanttToolStripMenuItem")
        '
        'DurationToolStripMenuItem
        '
        Me.DurationToolStripMenuItem.Name = "DurationToolStripMenuItem"
        resources.ApplyResources(Me.DurationToolStripMenuItem, "DurationToolStripMenuItem")
        '
        'StartDateToolStripMenuItem
        '
        Me.StartDateToolStripMenuItem.Name = "StartDateToolStripMenuItem"
        resources.ApplyResources(Me.StartDateToolStripMenuItem, "StartDateToolStripMenuItem")
        '
        'EndDateToolStripMenuItem
        '
        Me.EndDateToolStripMenuItem.Name = "EndDateToolStripMenuItem"
        resources.ApplyResources(Me.EndDateToolStripMenuItem, "EndDateToolStripMenuItem")
        '
        'TruePlanningToolStripMenuItem
        '
        Me.TruePlanningToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TimeLaborToolStripMenuItem, Me.CostLaborToolStripMenuItem, Me.CostMaterialToolStripMenuItem, Me.TotalCostTopDownToolStripMenuItem})
        Me.TruePlanningToolStripMenuItem.Name = "TruePlanningToolStripMenuItem"
        resources.ApplyResources(Me.TruePlanningToolStripMenuItem, "TruePlanningToolStripMenuItem")
        '
        'TimeLaborToolStripMenuItem
        '
        Me.TimeLaborToolStripMenuItem.Name = "TimeLaborToolStripMenuItem"
        resources.ApplyResources(Me.TimeLaborToolStripMenuItem, "TimeLaborToolStripMenuItem")
        '
        'CostLaborToolStripMenuItem
        '
        Me.CostLaborToolStripMenuItem.Name = "CostLaborToolStripMenuItem"
        resources.ApplyResources(Me.CostLaborToolStripMenuItem, "CostLaborToolStripMenuItem")
        '
        'CostMaterialToolStripMenuItem
        '
        Me.CostMaterialToolStripMenuItem.Name = "CostMaterialToolStripMenuItem"
        resources.ApplyResources(Me.CostMaterialToolStripMenuItem, "CostMaterialToolStripMenuItem")
        '
        'TotalCostTopDownToolStripMenuItem
        '
        Me.TotalCostTopDownToolStripMenuItem.Name = "TotalCostTopDownToolStripMenuItem"
        resources.ApplyResources(Me.TotalCostTopDownToolStripMenuItem, "TotalCostTopDownToolStripMenuItem")
        '
        'ToolStripSeparator51
        '
        Me.ToolStripSeparator51.Name = "ToolStripSeparator51"
        resources.ApplyResources(Me.ToolStripSeparator51, "ToolStripSeparator51")
        '
        'LanguagesToolStripMenuItem
        '
        Me.LanguagesToolStripMenuItem.Name = "LanguagesToolStripMenuItem"
        resources.ApplyResources(Me.LanguagesToolStripMenuItem, "LanguagesToolStripMenuItem")
        '
        'DocumentToolStripMenuItem
        '
        Me.DocumentToolStripMenuItem.Name = "DocumentToolStripMenuItem"
        resources.ApplyResources(Me.DocumentToolStripMenuItem, "DocumentToolStripMenuItem")
        '
        'WorkbookToolStripMenuItem
        '
        Me.WorkbookToolStripMenuItem.Name = "WorkbookToolStripMenuItem"
        resources.ApplyResources(Me.WorkbookToolStripMenuItem, "WorkbookToolStripMenuItem")
        '
        'WBSVariablesToolStripMenuItem
        '
        Me.WBSVariablesToolStripMenuItem.Name = "WBSVariablesToolStripMenuItem"
        resources.ApplyResources(Me.WBSVariablesToolStripMenuItem, "WBSVariablesToolStripMenuItem")
        '
        'WBSVariablesWorkbooksToolStripMenuItem
        '
        Me.WBSVariablesWorkbooksToolStripMenuItem.Name = "WBSVariablesWorkbooksToolStripMenuItem"
        resources.ApplyResources(Me.WBSVariablesWorkbooksToolStripMenuItem, "WBSVariablesWorkbooksToolStripMenuItem")
        '
        'RemoveColumnsToolStripMenuItem
        '
        resources.ApplyResources(Me.RemoveColumnsToolStripMenuItem, "RemoveColumnsToolStripMenuItem")
        Me.RemoveColumnsToolStripMenuItem.Name = "RemoveColumnsToolStripMenuItem"
        '
        'ToolStripSeparator99
        '
        Me.ToolStripSeparator99.Name = "ToolStripSeparator99"
        resources.ApplyResources(Me.ToolStripSeparator99, "ToolStripSeparator99")
        '
        'RemoveValuesAtBranchesToolStripMenuItem
        '
        Me.RemoveValuesAtBranchesToolStripMenuItem.Name = "RemoveValuesAtBranchesToolStripMenuItem"
        resources.ApplyResources(Me.RemoveValuesAtBranchesToolStripMenuItem, "RemoveValuesAtBranchesToolStripMenuItem")
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        resources.ApplyResources(Me.ToolStripSeparator12, "ToolStripSeparator12")
        '
        'MoveColumnsLeftToolStripMenuItem
        '
        resources.ApplyResources(Me.MoveColumnsLeftToolStripMenuItem, "MoveColumnsLeftToolStripMenuItem")
        Me.MoveColumnsLeftToolStripMenuItem.Name = "MoveColumnsLeftToolStripMenuItem"
        '
        'MoveColumnsRightToolStripMenuItem
        '
        resources.ApplyResources(Me.MoveColumnsRightToolStripMenuItem, "MoveColumnsRightToolStripMenuItem")
        Me.MoveColumnsRightToolStripMenuItem.Name = "MoveColumnsRightToolStripMenuItem"
        '
        'ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1
        '
        Me.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1.Name = "ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1"
        resources.ApplyResources(Me.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1, "ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1")
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        resources.ApplyResources(Me.ToolStripSeparator15, "ToolStripSeparator15")
        '
        'ColumnWidthToolStripMenuItem1
        '
        resources.ApplyResources(Me.ColumnWidthToolStripMenuItem1, "ColumnWidthToolStripMenuItem1")
        Me.ColumnWidthToolStripMenuItem1.Name = "ColumnWidthToolStripMenuItem1"
        '
        'FormatCellsToolStripMenuItem
        '
        Me.FormatCellsToolStripMenuItem.Name = "FormatCellsToolStripMenuItem"
        resources.ApplyResources(Me.FormatCellsToolStripMenuItem, "FormatCellsToolStripMenuItem")
        '
        'BoqConditionalFormatToolStripMenuItem
        '
        Me.BoqConditionalFormatToolStripMenuItem.Name = "BoqConditionalFormatToolStripMenuItem"
        resources.ApplyResources(Me.BoqConditionalFormatToolStripMenuItem, "BoqConditionalFormatToolStripMenuItem")
        '
        'ToolStripSeparator45
        '
        Me.ToolStripSeparator45.Name = "ToolStripSeparator45"
        resources.ApplyResources(Me.ToolStripSeparator45, "ToolStripSeparator45")
        '
        'HideColumnsToolStripMenuItem
        '
        Me.HideColumnsToolStripMenuItem.Name = "HideColumnsToolStripMenuItem"
        resources.ApplyResources(Me.HideColumnsToolStripMenuItem, "HideColumnsToolStripMenuItem")
        '
        'UnhideColumnsToolStripMenuItem
        '
        Me.UnhideColumnsToolStripMenuItem.Name = "UnhideColumnsToolStripMenuItem"
        resources.ApplyResources(Me.UnhideColumnsToolStripMenuItem, "UnhideColumnsToolStripMenuItem")
        '
        'ToolStripSeparator52
        '
        Me.ToolStripSeparator52.Name = "ToolStripSeparator52"
        resources.ApplyResources(Me.ToolStripSeparator52, "ToolStripSeparator52")
        '
        'NativeColumnTitlesToolStripMenuItem
        '
        Me.NativeColumnTitlesToolStripMenuItem.Name = "NativeColumnTitlesToolStripMenuItem"
        resources.ApplyResources(Me.NativeColumnTitlesToolStripMenuItem, "NativeColumnTitlesToolStripMenuItem")
        '
        'NativeColumnTitlesmultilanguageToolStripMenuItem
        '
        Me.NativeColumnTitlesmultilanguageToolStripMenuItem.Name = "NativeColumnTitlesmultilanguageToolStripMenuItem"
        resources.ApplyResources(Me.NativeColumnTitlesmultilanguageToolStripMenuItem, "NativeColumnTitlesmultilanguageToolStripMenuItem")
        '
        'ToolStripSeparator63
        '
        Me.ToolStripSeparator63.Name = "ToolStripSeparator63"
        resources.ApplyResources(Me.ToolStripSeparator63, "ToolStripSeparator63")
        '
        'ImportAllColumnValuesFromColumnToolStripMenuItem
        '
        Me.ImportAllColumnValuesFromColumnToolStripMenuItem.Name = "ImportAllColumnValuesFromColumnToolStripMenuItem"
        resources.ApplyResources(Me.ImportAllColumnValuesFromColumnToolStripMenuItem, "ImportAllColumnValuesFromColumnToolStripMenuItem")
        '
        'ContextMenuOverhead
        '
        resources.ApplyResources(Me.ContextMenuOverhead, "ContextMenuOverhead")
        Me.ContextMenuOverhead.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuOverhead.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PropertiesToolStripMenuItem1, Me.ToolStripSeparator48, Me.ContextMenuOverheadCut, Me.ContextMenuOverheadCopy, Me.ContextMenuOverheadPaste, Me.ContextMenuOverheadPasteSpecial, Me.ContextMenuOverheadErase, Me.ToolStripSeparator11, Me.InsertRowsOVHToolStripMenuItem, Me.DeleteRowsOVHToolStripMenuItem, Me.GroupingOfRowsToolStripMenuItem, Me.StartEditEndEditToolStripMenuItem, Me.ToolStripSeparator22, Me.InsertSingleColumnToolStripMenuItem, Me.InsertFreeColumnToolStripMenuItem, Me.InsertSingleColumnWithFactorsToolStripMenuItem, Me.InsertSetOfFieldsToolStripMenuItem1, Me.InsertSlaveListToolStripMenuItem, Me.InsertColumnsToolStripMenuItem1, Me.DeleteSelectedFieldsToolStripMenuItem, Me.ToolStripSeparator23, Me.InsertUserSheetToolStripMenuItem, Me.InsertCashDataSheetToolStripMenuItem, Me.DeleteUserSheetToolStripMenuItem, Me.RenameUserSheetToolStripMenuItem, Me.ToolStripSeparator16, Me.InsertControlToolStripMenuItem, Me.InsertCashCurveToolStripMenuItem, Me.AutoManualSpreadingToolStripMenuItem, Me.RepartitionCurveToolStripMenuItem, Me.FormulaEditorToolStripMenuItem1, Me.ToolStripSeparator54, Me.SetPrintAreaToolStripMenuItem, Me.ClearPrintAreaToolStripMenuItem, Me.ToolStripSeparator55, Me.ActivateSheetToolStripMenuItem, Me.ToolStripSeparator46, Me.CondensedToolStripMenuItem4, Me.BoQF4ToolStripMenuItem2, Me.WBSToolStripMenuItem4, Me.DetailedViewToolStripMenuItem2, Me.GanttToolStripMenuItem4, Me.NomenclaturesToolStripMenuItem2, Me.OverheadSheetToolStripMenuItem2, Me.ReportsToolStripMenuItem})
        Me.ContextMenuOverhead.Name = "ContextMenuBoq"
        '
        'PropertiesToolStripMenuItem1
        '
        Me.PropertiesToolStripMenuItem1.Name = "PropertiesToolStripMenuItem1"
        resources.ApplyResources(Me.PropertiesToolStripMenuItem1, "PropertiesToolStripMenuItem1")
        '
        'ToolStripSeparator48
        '
        Me.ToolStripSeparator48.Name = "ToolStripSeparator48"
        resources.ApplyResources(Me.ToolStripSeparator48, "ToolStripSeparator48")
        '
        'ContextMenuOverheadCut
        '
        resources.ApplyResources(Me.ContextMenuOverheadCut, "ContextMenuOverheadCut")
        Me.ContextMenuOverheadCut.Name = "ContextMenuOverheadCut"
        '
        'ContextMenuOverheadCopy
        '
        resources.ApplyResources(Me.ContextMenuOverheadCopy, "ContextMenuOverheadCopy")
        Me.ContextMenuOverheadCopy.Name = "ContextMenuOverheadCopy"
        '
        'ContextMenuOverheadPaste
        '
        resources.ApplyResources(Me.ContextMenuOverheadPaste, "ContextMenuOverheadPaste")
        Me.ContextMenuOverheadPaste.Name = "ContextMenuOverheadPaste"
        '
        'ContextMenuOverheadPasteSpecial
        '
        resources.ApplyResources(Me.ContextMenuOverheadPasteSpecial, "ContextMenuOverheadPasteSpecial")
        Me.ContextMenuOverheadPasteSpecial.Name = "ContextMenuOverheadPasteSpecial"
        '
        'ContextMenuOverheadErase
        '
        resources.ApplyResources(Me.ContextMenuOverheadErase, "ContextMenuOverheadErase")
        Me.ContextMenuOverheadErase.Name = "ContextMenuOverheadErase"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        resources.ApplyResources(Me.ToolStripSeparator11, "ToolStripSeparator11")
        '
        'InsertRowsOVHToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertRowsOVHToolStripMenuItem, "InsertRowsOVHToolStripMenuItem")
        Me.InsertRowsOVHToolStripMenuItem.Name = "InsertRowsOVHToolStripMenuItem"
        '
        'DeleteRowsOVHToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteRowsOVHToolStripMenuItem, "DeleteRowsOVHToolStripMenuItem")
        Me.DeleteRowsOVHToolStripMenuItem.Name = "DeleteRowsOVHToolStripMenuItem"
        '
        'GroupingOfRowsToolStripMenuItem
        '
        Me.GroupingOfRowsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreateABranchToolStripMenuItem, Me.RemoveBranchToolStripMenuItem, Me.AppendToAboveGroupToolStripMenuItem, Me.RemoveFromGroupToolStripMenuItem, Me.ArrangeItemsToolStripMenuItem})
        Me.GroupingOfRowsToolStripMenuItem.Name = "GroupingOfRowsToolStripMenuItem"
        resources.ApplyResources(Me.GroupingOfRowsToolStripMenuItem, "GroupingOfRowsToolStripMenuItem")
        '
        'CreateABranchToolStripMenuItem
        '
        resources.ApplyResources(Me.CreateABranchToolStripMenuItem, "CreateABranchToolStripMenuItem")
        Me.CreateABranchToolStripMenuItem.Name = "CreateABranchToolStripMenuItem"
        '
        'RemoveBranchToolStripMenuItem
        '
        resources.ApplyResources(Me.RemoveBranchToolStripMenuItem, "RemoveBranchToolStripMenuItem")
        Me.RemoveBranchToolStripMenuItem.Name = "RemoveBranchToolStripMenuItem"
        '
        'AppendToAboveGroupToolStripMenuItem
        '
        Me.AppendToAboveGroupToolStripMenuItem.Name = "AppendToAboveGroupToolStripMenuItem"
        resources.ApplyResources(Me.AppendToAboveGroupToolStripMenuItem, "AppendToAboveGroupToolStripMenuItem")
        '
        'RemoveFromGroupToolStripMenuItem
        '
        Me.RemoveFromGroupToolStripMenuItem.Name = "RemoveFromGroupToolStripMenuItem"
        resources.ApplyResources(Me.RemoveFromGroupToolStripMenuItem, "RemoveFromGroupToolStripMenuItem")
        '
        'ArrangeItemsToolStripMenuItem
        '
        Me.ArrangeItemsToolStripMenuItem.Name = "ArrangeItemsToolStripMenuItem"
        resources.ApplyResources(Me.ArrangeItemsToolStripMenuItem, "ArrangeItemsToolStripMenuItem")
        '
        'StartEditEndEditToolStripMenuItem
        '
        Me.StartEditEndEditToolStripMenuItem.Name = "StartEditEndEditToolStripMenuItem"
        resources.ApplyResources(Me.StartEditEndEditToolStripMenuItem, "StartEditEndEditToolStripMenuItem")
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        resources.ApplyResources(Me.ToolStripSeparator22, "ToolStripSeparator22")
        '
        'InsertSingleColumnToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertSingleColumnToolStripMenuItem, "InsertSingleColumnToolStripMenuItem")
        Me.InsertSingleColumnToolStripMenuItem.Name = "InsertSingleColumnToolStripMenuItem"
        '
        'InsertFreeColumnToolStripMenuItem
        '
        Me.InsertFreeColumnToolStripMenuItem.Name = "InsertFreeColumnToolStripMenuItem"
        resources.ApplyResources(Me.InsertFreeColumnToolStripMenuItem, "InsertFreeColumnToolStripMenuItem")
        '
        'InsertSingleColumnWithFactorsToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertSingleColumnWithFactorsToolStripMenuItem, "InsertSingleColumnWithFactorsToolStripMenuItem")
        Me.InsertSingleColumnWithFactorsToolStripMenuItem.Name = "InsertSingleColumnWithFactorsToolStripMenuItem"
        '
        'InsertSetOfFieldsToolStripMenuItem1
        '
        resources.ApplyResources(Me.InsertSetOfFieldsToolStripMenuItem1, "InsertSetOfFieldsToolStripMenuItem1")
        Me.InsertSetOfFieldsToolStripMenuItem1.Name = "InsertSetOfFieldsToolStripMenuItem1"
        '
        'InsertSlaveListToolStripMenuItem
        '
        Me.InsertSlaveListToolStripMenuItem.Name = "InsertSlaveListToolStripMenuItem"
        resources.ApplyResources(Me.InsertSlaveListToolStripMenuItem, "InsertSlaveListToolStripMenuItem")
        '
        'InsertColumnsToolStripMenuItem1
        '
        Me.InsertColumnsToolStripMenuItem1.Name = "InsertColumnsToolStripMenuItem1"
        resources.ApplyResources(Me.InsertColumnsToolStripMenuItem1, "InsertColumnsToolStripMenuItem1")
        '
        'DeleteSelectedFieldsToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteSelectedFieldsToolStripMenuItem, "DeleteSelectedFieldsToolStripMenuItem")
        Me.DeleteSelectedFieldsToolStripMenuItem.Name = "DeleteSelectedFieldsToolStripMenuItem"
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        resources.ApplyResources(Me.ToolStripSeparator23, "ToolStripSeparator23")
        '
        'InsertUserSheetToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertUserSheetToolStripMenuItem, "InsertUserSheetToolStripMenuItem")
        Me.InsertUserSheetToolStripMenuItem.Name = "InsertUserSheetToolStripMenuItem"
        '
        'InsertCashDataSheetToolStripMenuItem
        '
        Me.InsertCashDataSheetToolStripMenuItem.Name = "InsertCashDataSheetToolStripMenuItem"
        resources.ApplyResources(Me.InsertCashDataSheetToolStripMenuItem, "InsertCashDataSheetToolStripMenuItem")
        '
        'DeleteUserSheetToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteUserSheetToolStripMenuItem, "DeleteUserSheetToolStripMenuItem")
        Me.DeleteUserSheetToolStripMenuItem.Name = "DeleteUserSheetToolStripMenuItem"
        '
        'RenameUserSheetToolStripMenuItem
        '
        resources.ApplyResources(Me.RenameUserSheetToolStripMenuItem, "RenameUserSheetToolStripMenuItem")
        Me.RenameUserSheetToolStripMenuItem.Name = "RenameUserSheetToolStripMenuItem"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        resources.ApplyResources(Me.ToolStripSeparator16, "ToolStripSeparator16")
        '
        'InsertControlToolStripMenuItem
        '
        Me.InsertControlToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckBoxToolStripMenuItem, Me.ComboBoxToolStripMenuItem, Me.ListBoxToolStripMenuItem, Me.SpinnerToolStripMenuItem, Me.ButtonWithFunctionToolStripMenuItem, Me.ToolStripSeparator47, Me.ChartToolStripMenuItem})
        Me.InsertControlToolStripMenuItem.Name = "InsertControlToolStripMenuItem"
        resources.ApplyResources(Me.InsertControlToolStripMenuItem, "InsertControlToolStripMenuItem")
        '
        'CheckBoxToolStripMenuItem
        '
        Me.CheckBoxToolStripMenuItem.Name = "CheckBoxToolStripMenuItem"
        resources.ApplyResources(Me.CheckBoxToolStripMenuItem, "CheckBoxToolStripMenuItem")
        '
        'ComboBoxToolStripMenuItem
        '
        Me.ComboBoxToolStripMenuItem.Name = "ComboBoxToolStripMenuItem"
        resources.ApplyResources(Me.ComboBoxToolStripMenuItem, "ComboBoxToolStripMenuItem")
        '
        'ListBoxToolStripMenuItem
        '
        Me.ListBoxToolStripMenuItem.Name = "ListBoxToolStripMenuItem"
        resources.ApplyResources(Me.ListBoxToolStripMenuItem, "ListBoxToolStripMenuItem")
        '
        'SpinnerToolStripMenuItem
        '
        Me.SpinnerToolStripMenuItem.Name = "SpinnerToolStripMenuItem"
        resources.ApplyResources(Me.SpinnerToolStripMenuItem, "SpinnerToolStripMenuItem")
        '
        'ButtonWithFunctionToolStripMenuItem
        '
        resources.ApplyResources(Me.ButtonWithFunctionToolStripMenuItem, "ButtonWithFunctionToolStripMenuItem")
        Me.ButtonWithFunctionToolStripMenuItem.Name = "ButtonWithFunctionToolStripMenuItem"
        '
        'ToolStripSeparator47
        '
        Me.ToolStripSeparator47.Name = "ToolStripSeparator47"
        resources.ApplyResources(Me.ToolStripSeparator47, "ToolStripSeparator47")
        '
        'ChartToolStripMenuItem
        '
        Me.ChartToolStripMenuItem.Name = "ChartToolStripMenuItem"
        resources.ApplyResources(Me.ChartToolStripMenuItem, "ChartToolStripMenuItem")
        '
        'InsertCashCurveToolStripMenuItem
        '
        Me.InsertCashCurveToolStripMenuItem.Name = "InsertCashCurveToolStripMenuItem"
        resources.ApplyResources(Me.InsertCashCurveToolStripMenuItem, "InsertCashCurveToolStripMenuItem")
        '
        'AutoManualSpreadingToolStripMenuItem
        '
        Me.AutoManualSpreadingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FullyManualToolStripMenuItem, Me.ManualWithInstructionToolStripMenuItem, Me.AutomaticWithCurveToolStripMenuItem, Me.PropagateFormulaToolStripMenuItem})
        Me.AutoManualSpreadingToolStripMenuItem.Name = "AutoManualSpreadingToolStripMenuItem"
        resources.ApplyResources(Me.AutoManualSpreadingToolStripMenuItem, "AutoManualSpreadingToolStripMenuItem")
        '
        'FullyManualToolStripMenuItem
        '
        resources.ApplyResources(Me.FullyManualToolStripMenuItem, "FullyManualToolStripMenuItem")
        Me.FullyManualToolStripMenuItem.Name = "FullyManualToolStripMenuItem"
        '
        'ManualWithInstructionToolStripMenuItem
        '
        resources.ApplyResources(Me.ManualWithInstructionToolStripMenuItem, "ManualWithInstructionToolStripMenuItem")
        Me.ManualWithInstructionToolStripMenuItem.Name = "ManualWithInstructionToolStripMenuItem"
        '
        'AutomaticWithCurveToolStripMenuItem
        '
        resources.ApplyResources(Me.AutomaticWithCurveToolStripMenuItem, "AutomaticWithCurveToolStripMenuItem")
        Me.AutomaticWithCurveToolStripMenuItem.Name = "AutomaticWithCurveToolStripMenuItem"
        '
        'PropagateFormulaToolStripMenuItem
        '
        resources.ApplyResources(Me.PropagateFormulaToolStripMenuItem, "PropagateFormulaToolStripMenuItem")
        Me.PropagateFormulaToolStripMenuItem.Name = "PropagateFormulaToolStripMenuItem"
        '
        'RepartitionCurveToolStripMenuItem
        '
        Me.RepartitionCurveToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetDistributionCurveToolStripMenuItem, Me.RemoveDistributionCurveToolStripMenuItem})
        Me.RepartitionCurveToolStripMenuItem.Name = "RepartitionCurveToolStripMenuItem"
        resources.ApplyResources(Me.RepartitionCurveToolStripMenuItem, "RepartitionCurveToolStripMenuItem")
        '
        'SetDistributionCurveToolStripMenuItem
        '
        resources.ApplyResources(Me.SetDistributionCurveToolStripMenuItem, "SetDistributionCurveToolStripMenuItem")
        Me.SetDistributionCurveToolStripMenuItem.Name = "SetDistributionCurveToolStripMenuItem"
        '
        'RemoveDistributionCurveToolStripMenuItem
        '
        resources.ApplyResources(Me.RemoveDistributionCurveToolStripMenuItem, "RemoveDistributionCurveToolStripMenuItem")
        Me.RemoveDistributionCurveToolStripMenuItem.Name = "RemoveDistributionCurveToolStripMenuItem"
        '
        'FormulaEditorToolStripMenuItem1
        '
        Me.FormulaEditorToolStripMenuItem1.Name = "FormulaEditorToolStripMenuItem1"
        resources.ApplyResources(Me.FormulaEditorToolStripMenuItem1, "FormulaEditorToolStripMenuItem1")
        '
        'ToolStripSeparator54
        '
        Me.ToolStripSeparator54.Name = "ToolStripSeparator54"
        resources.ApplyResources(Me.ToolStripSeparator54, "ToolStripSeparator54")
        '
        'SetPrintAreaToolStripMenuItem
        '
        Me.SetPrintAreaToolStripMenuItem.Name = "SetPrintAreaToolStripMenuItem"
        resources.ApplyResources(Me.SetPrintAreaToolStripMenuItem, "SetPrintAreaToolStripMenuItem")
        '
        'ClearPrintAreaToolStripMenuItem
        '
        Me.ClearPrintAreaToolStripMenuItem.Name = "ClearPrintAreaToolStripMenuItem"
        resources.ApplyResources(Me.ClearPrintAreaToolStripMenuItem, "ClearPrintAreaToolStripMenuItem")
        '
        'ToolStripSeparator55
        '
        Me.ToolStripSeparator55.Name = "ToolStripSeparator55"
        resources.ApplyResources(Me.ToolStripSeparator55, "ToolStripSeparator55")
        '
        'ActivateSheetToolStripMenuItem
        '
        Me.ActivateSheetToolStripMenuItem.Name = "ActivateSheetToolStripMenuItem"
        resources.ApplyResources(Me.ActivateSheetToolStripMenuItem, "ActivateSheetToolStripMenuItem")
        '
        'ToolStripSeparator46
        '
        Me.ToolStripSeparator46.Name = "ToolStripSeparator46"
        resources.ApplyResources(Me.ToolStripSeparator46, "ToolStripSeparator46")
        '
        'CondensedToolStripMenuItem4
        '
        Me.CondensedToolStripMenuItem4.Name = "CondensedToolStripMenuItem4"
        resources.ApplyResources(Me.CondensedToolStripMenuItem4, "CondensedToolStripMenuItem4")
        '
        'BoQF4ToolStripMenuItem2
        '
        Me.BoQF4ToolStripMenuItem2.Name = "BoQF4ToolStripMenuItem2"
        resources.ApplyResources(Me.BoQF4ToolStripMenuItem2, "BoQF4ToolStripMenuItem2")
        '
        'WBSToolStripMenuItem4
        '
        Me.WBSToolStripMenuItem4.Name = "WBSToolStripMenuItem4"
        resources.ApplyResources(Me.WBSToolStripMenuItem4, "WBSToolStripMenuItem4")
        '
        'DetailedViewToolStripMenuItem2
        '
        Me.DetailedViewToolStripMenuItem2.Name = "DetailedViewToolStripMenuItem2"
        resources.ApplyResources(Me.DetailedViewToolStripMenuItem2, "DetailedViewToolStripMenuItem2")
        '
        'GanttToolStripMenuItem4
        '
        Me.GanttToolStripMenuItem4.Name = "GanttToolStripMenuItem4"
        resources.ApplyResources(Me.GanttToolStripMenuItem4, "GanttToolStripMenuItem4")
        '
        'NomenclaturesToolStripMenuItem2
        '
        Me.NomenclaturesToolStripMenuItem2.Name = "NomenclaturesToolStripMenuItem2"
        resources.ApplyResources(Me.NomenclaturesToolStripMenuItem2, "NomenclaturesToolStripMenuItem2")
        '
        'OverheadSheetToolStripMenuItem2
        '
        resources.ApplyResources(Me.OverheadSheetToolStripMenuItem2, "OverheadSheetToolStripMenuItem2")
        Me.OverheadSheetToolStripMenuItem2.Name = "OverheadSheetToolStripMenuItem2"
        '
        'ReportsToolStripMenuItem
        '
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        resources.ApplyResources(Me.ReportsToolStripMenuItem, "ReportsToolStripMenuItem")
        '
        'ContextMenuNomen
        '
        resources.ApplyResources(Me.ContextMenuNomen, "ContextMenuNomen")
        Me.ContextMenuNomen.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuNomen.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem1, Me.PasteToolStripMenuItem1, Me.CopyDownToolStripMenuItem, Me.ToolStripSeparator32, Me.GoToColumnToolStripMenuItem1, Me.ToolStripSeparator59, Me.CondensedToolStripMenuItem5, Me.BoQF4ToolStripMenuItem4, Me.WBSToolStripMenuItem5, Me.MinutesToolStripMenuItem, Me.GanttToolStripMenuItem5, Me.NomenclaturesToolStripMenuItem4, Me.OverheadToolStripMenuItem, Me.ReportsToolStripMenuItem4})
        Me.ContextMenuNomen.Name = "ContextMenuNomen"
        '
        'CopyToolStripMenuItem1
        '
        resources.ApplyResources(Me.CopyToolStripMenuItem1, "CopyToolStripMenuItem1")
        Me.CopyToolStripMenuItem1.Name = "CopyToolStripMenuItem1"
        '
        'PasteToolStripMenuItem1
        '
        resources.ApplyResources(Me.PasteToolStripMenuItem1, "PasteToolStripMenuItem1")
        Me.PasteToolStripMenuItem1.Name = "PasteToolStripMenuItem1"
        '
        'CopyDownToolStripMenuItem
        '
        Me.CopyDownToolStripMenuItem.Name = "CopyDownToolStripMenuItem"
        resources.ApplyResources(Me.CopyDownToolStripMenuItem, "CopyDownToolStripMenuItem")
        '
        'ToolStripSeparator32
        '
        Me.ToolStripSeparator32.Name = "ToolStripSeparator32"
        resources.ApplyResources(Me.ToolStripSeparator32, "ToolStripSeparator32")
        '
        'GoToColumnToolStripMenuItem1
        '
        Me.GoToColumnToolStripMenuItem1.Name = "GoToColumnToolStripMenuItem1"
        resources.ApplyResources(Me.GoToColumnToolStripMenuItem1, "GoToColumnToolStripMenuItem1")
        '
        'ToolStripSeparator59
        '
        Me.ToolStripSeparator59.Name = "ToolStripSeparator59"
        resources.ApplyResources(Me.ToolStripSeparator59, "ToolStripSeparator59")
        '
        'CondensedToolStripMenuItem5
        '
        Me.CondensedToolStripMenuItem5.Name = "CondensedToolStripMenuItem5"
        resources.ApplyResources(Me.CondensedToolStripMenuItem5, "CondensedToolStripMenuItem5")
        '
        'BoQF4ToolStripMenuItem4
        '
        Me.BoQF4ToolStripMenuItem4.Name = "BoQF4ToolStripMenuItem4"
        resources.ApplyResources(Me.BoQF4ToolStripMenuItem4, "BoQF4ToolStripMenuItem4")
        '
        'WBSToolStripMenuItem5
        '
        Me.WBSToolStripMenuItem5.Name = "WBSToolStripMenuItem5"
        resources.ApplyResources(Me.WBSToolStripMenuItem5, "WBSToolStripMenuItem5")
        '
        'MinutesToolStripMenuItem
        '
        Me.MinutesToolStripMenuItem.Name = "MinutesToolStripMenuItem"
        resources.ApplyResources(Me.MinutesToolStripMenuItem, "MinutesToolStripMenuItem")
        '
        'GanttToolStripMenuItem5
        '
        Me.GanttToolStripMenuItem5.Name = "GanttToolStripMenuItem5"
        resources.ApplyResources(Me.GanttToolStripMenuItem5, "GanttToolStripMenuItem5")
        '
        'NomenclaturesToolStripMenuItem4
        '
        resources.ApplyResources(Me.NomenclaturesToolStripMenuItem4, "NomenclaturesToolStripMenuItem4")
        Me.NomenclaturesToolStripMenuItem4.Name = "NomenclaturesToolStripMenuItem4"
        '
        'OverheadToolStripMenuItem
        '
        Me.OverheadToolStripMenuItem.Name = "OverheadToolStripMenuItem"
        resources.ApplyResources(Me.OverheadToolStripMenuItem, "OverheadToolStripMenuItem")
        '
        'ReportsToolStripMenuItem4
        '
        Me.ReportsToolStripMenuItem4.Name = "ReportsToolStripMenuItem4"
        resources.ApplyResources(Me.ReportsToolStripMenuItem4, "ReportsToolStripMenuItem4")
        '
        'formFrameSkinner
        '
        Me.formFrameSkinner.Form = Me
        '
        'FindToolStripMenuItem
        '
        Me.FindToolStripMenuItem.Name = "FindToolStripMenuItem"
        resources.ApplyResources(Me.FindToolStripMenuItem, "FindToolStripMenuItem")
        '
        'ContextMenuBoQ
        '
        resources.ApplyResources(Me.ContextMenuBoQ, "ContextMenuBoQ")
        Me.ContextMenuBoQ.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuBoQ.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CutATaskOrABranchToolStripMenuItem1, Me.CopyATaskOrABranchToolStripMenuItem1, Me.PasteATaskOrABranchToolStripMenuItem1, Me.ToolStripSeparator38, Me.NewTaskToolStripMenuItem1, Me.NewSubTaskToolStripMenuItem1, Me.RemoveTaskOrBranchToolStripMenuItem1, Me.ToolStripSeparator39, Me.InsertRowsToolStripMenuItem, Me.RemoveRowsToolStripMenuItem, Me.ToolStripSeparator26, Me.RenumberAllTasksToolStripMenuItem1, Me.ToolStripSeparator40, Me.SummaryToolStripMenuItem2, Me.ToolStripSeparator62, Me.EditWBSVariablesWBSToolStripMenuItem, Me.ToolStripSeparator18, Me.GanttTaskToolStripMenuItem, Me.RemoveAllDerogationsToolStripMenuItem, Me.ToolStripSeparator50, Me.ExpandAllBranchesToolStripMenuItem1, Me.CollapseAllBranchesToolStripMenuItem1, Me.ToolStripSeparator43, Me.CutToolStripMenuItem1, Me.CopyToolStripMenuItem2, Me.PasteToolStripMenuItem2, Me.PasteSpecialToolStripMenuItem, Me.EraseToolStripMenuItem1, Me.ToolStripSeparator44, Me.SearchToolStripMenuItem1, Me.ToolStripSeparator58, Me.ShowAllVersionsToolStripMenuItem1, Me.ToolStripSeparator42, Me.CondensedToolStripMenuItem7, Me.BoQF4ToolStripMenuItem6, Me.WBSToolStripMenuItem7, Me.DetailedViewToolStripMenuItem6, Me.GanttToolStripMenuItem7, Me.NomenclaturesToolStripMenuItem7, Me.OverheadSheetToolStripMenuItem6, Me.ReportsToolStripMenuItem6})
        Me.ContextMenuBoQ.Name = "ContextMenuTree"
        '
        'CutATaskOrABranchToolStripMenuItem1
        '
        resources.ApplyResources(Me.CutATaskOrABranchToolStripMenuItem1, "CutATaskOrABranchToolStripMenuItem1")
        Me.CutATaskOrABranchToolStripMenuItem1.Name = "CutATaskOrABranchToolStripMenuItem1"
        '
        'CopyATaskOrABranchToolStripMenuItem1
        '
        resources.ApplyResources(Me.CopyATaskOrABranchToolStripMenuItem1, "CopyATaskOrABranchToolStripMenuItem1")
        Me.CopyATaskOrABranchToolStripMenuItem1.Name = "CopyATaskOrABranchToolStripMenuItem1"
        '
        'PasteATaskOrABranchToolStripMenuItem1
        '
        resources.ApplyResources(Me.PasteATaskOrABranchToolStripMenuItem1, "PasteATaskOrABranchToolStripMenuItem1")
        Me.PasteATaskOrABranchToolStripMenuItem1.Name = "PasteATaskOrABranchToolStripMenuItem1"
        '
        'ToolStripSeparator38
        '
        Me.ToolStripSeparator38.Name = "ToolStripSeparator38"
        resources.ApplyResources(Me.ToolStripSeparator38, "ToolStripSeparator38")
        '
        'NewTaskToolStripMenuItem1
        '
        Me.NewTaskToolStripMenuItem1.Image = My.Resources.Resources.creer_poste_16
        Me.NewTaskToolStripMenuItem1.Name = "NewTaskToolStripMenuItem1"
        resources.ApplyResources(Me.NewTaskToolStripMenuItem1, "NewTaskToolStripMenuItem1")
        '
        'NewSubTaskToolStripMenuItem1
        '
        resources.ApplyResources(Me.NewSubTaskToolStripMenuItem1, "NewSubTaskToolStripMenuItem1")
        Me.NewSubTaskToolStripMenuItem1.Name = "NewSubTaskToolStripMenuItem1"
        '
        'RemoveTaskOrBranchToolStripMenuItem1
        '
        resources.ApplyResources(Me.RemoveTaskOrBranchToolStripMenuItem1, "RemoveTaskOrBranchToolStripMenuItem1")
        Me.RemoveTaskOrBranchToolStripMenuItem1.Name = "RemoveTaskOrBranchToolStripMenuItem1"
        '
        'ToolStripSeparator39
        '
        Me.ToolStripSeparator39.Name = "ToolStripSeparator39"
        resources.ApplyResources(Me.ToolStripSeparator39, "ToolStripSeparator39")
        '
        'InsertRowsToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertRowsToolStripMenuItem, "InsertRowsToolStripMenuItem")
        Me.InsertRowsToolStripMenuItem.Name = "InsertRowsToolStripMenuItem"
        '
        'RemoveRowsToolStripMenuItem
        '
        resources.ApplyResources(Me.RemoveRowsToolStripMenuItem, "RemoveRowsToolStripMenuItem")
        Me.RemoveRowsToolStripMenuItem.Name = "RemoveRowsToolStripMenuItem"
        '
        'ToolStripSeparator26
        '
        Me.ToolStripSeparator26.Name = "ToolStripSeparator26"
        resources.ApplyResources(Me.ToolStripSeparator26, "ToolStripSeparator26")
        '
        'RenumberAllTasksToolStripMenuItem1
        '
        resources.ApplyResources(Me.RenumberAllTasksToolStripMenuItem1, "RenumberAllTasksToolStripMenuItem1")
        Me.RenumberAllTasksToolStripMenuItem1.Name = "RenumberAllTasksToolStripMenuItem1"
        '
        'ToolStripSeparator40
        '
        Me.ToolStripSeparator40.Name = "ToolStripSeparator40"
        resources.ApplyResources(Me.ToolStripSeparator40, "ToolStripSeparator40")
        '
        'SummaryToolStripMenuItem2
        '
        resources.ApplyResources(Me.SummaryToolStripMenuItem2, "SummaryToolStripMenuItem2")
        Me.SummaryToolStripMenuItem2.Name = "SummaryToolStripMenuItem2"
        '
        'ToolStripSeparator62
        '
        Me.ToolStripSeparator62.Name = "ToolStripSeparator62"
        resources.ApplyResources(Me.ToolStripSeparator62, "ToolStripSeparator62")
        '
        'EditWBSVariablesWBSToolStripMenuItem
        '
        Me.EditWBSVariablesWBSToolStripMenuItem.Name = "EditWBSVariablesWBSToolStripMenuItem"
        resources.ApplyResources(Me.EditWBSVariablesWBSToolStripMenuItem, "EditWBSVariablesWBSToolStripMenuItem")
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        resources.ApplyResources(Me.ToolStripSeparator18, "ToolStripSeparator18")
        '
        'GanttTaskToolStripMenuItem
        '
        Me.GanttTaskToolStripMenuItem.Name = "GanttTaskToolStripMenuItem"
        resources.ApplyResources(Me.GanttTaskToolStripMenuItem, "GanttTaskToolStripMenuItem")
        '
        'RemoveAllDerogationsToolStripMenuItem
        '
        Me.RemoveAllDerogationsToolStripMenuItem.Name = "RemoveAllDerogationsToolStripMenuItem"
        resources.ApplyResources(Me.RemoveAllDerogationsToolStripMenuItem, "RemoveAllDerogationsToolStripMenuItem")
        '
        'ToolStripSeparator50
        '
        Me.ToolStripSeparator50.Name = "ToolStripSeparator50"
        resources.ApplyResources(Me.ToolStripSeparator50, "ToolStripSeparator50")
        '
        'ExpandAllBranchesToolStripMenuItem1
        '
        resources.ApplyResources(Me.ExpandAllBranchesToolStripMenuItem1, "ExpandAllBranchesToolStripMenuItem1")
        Me.ExpandAllBranchesToolStripMenuItem1.Name = "ExpandAllBranchesToolStripMenuItem1"
        '
        'CollapseAllBranchesToolStripMenuItem1
        '
        resources.ApplyResources(Me.CollapseAllBranchesToolStripMenuItem1, "CollapseAllBranchesToolStripMenuItem1")
        Me.CollapseAllBranchesToolStripMenuItem1.Name = "CollapseAllBranchesToolStripMenuItem1"
        '
        'ToolStripSeparator43
        '
        Me.ToolStripSeparator43.Name = "ToolStripSeparator43"
        resources.ApplyResources(Me.ToolStripSeparator43, "ToolStripSeparator43")
        '
        'CutToolStripMenuItem1
        '
        resources.ApplyResources(Me.CutToolStripMenuItem1, "CutToolStripMenuItem1")
        Me.CutToolStripMenuItem1.Name = "CutToolStripMenuItem1"
        '
        'CopyToolStripMenuItem2
        '
        resources.ApplyResources(Me.CopyToolStripMenuItem2, "CopyToolStripMenuItem2")
        Me.CopyToolStripMenuItem2.Name = "CopyToolStripMenuItem2"
        '
        'PasteToolStripMenuItem2
        '
        resources.ApplyResources(Me.PasteToolStripMenuItem2, "PasteToolStripMenuItem2")
        Me.PasteToolStripMenuItem2.Name = "PasteToolStripMenuItem2"
        '
        'PasteSpecialToolStripMenuItem
        '
        resources.ApplyResources(Me.PasteSpecialToolStripMenuItem, "PasteSpecialToolStripMenuItem")
        Me.PasteSpecialToolStripMenuItem.Name = "PasteSpecialToolStripMenuItem"
        '
        'EraseToolStripMenuItem1
        '
        resources.ApplyResources(Me.EraseToolStripMenuItem1, "EraseToolStripMenuItem1")
        Me.EraseToolStripMenuItem1.Name = "EraseToolStripMenuItem1"
        '
        'ToolStripSeparator44
        '
        Me.ToolStripSeparator44.Name = "ToolStripSeparator44"
        resources.ApplyResources(Me.ToolStripSeparator44, "ToolStripSeparator44")
        '
        'SearchToolStripMenuItem1
        '
        resources.ApplyResources(Me.SearchToolStripMenuItem1, "SearchToolStripMenuItem1")
        Me.SearchToolStripMenuItem1.Name = "SearchToolStripMenuItem1"
        '
        'ToolStripSeparator58
        '
        Me.ToolStripSeparator58.Name = "ToolStripSeparator58"
        resources.ApplyResources(Me.ToolStripSeparator58, "ToolStripSeparator58")
        '
        'ShowAllVersionsToolStripMenuItem1
        '
        Me.ShowAllVersionsToolStripMenuItem1.Name = "ShowAllVersionsToolStripMenuItem1"
        resources.ApplyResources(Me.ShowAllVersionsToolStripMenuItem1, "ShowAllVersionsToolStripMenuItem1")
        '
        'ToolStripSeparator42
        '
        Me.ToolStripSeparator42.Name = "ToolStripSeparator42"
        resources.ApplyResources(Me.ToolStripSeparator42, "ToolStripSeparator42")
        '
        'CondensedToolStripMenuItem7
        '
        resources.ApplyResources(Me.CondensedToolStripMenuItem7, "CondensedToolStripMenuItem7")
        Me.CondensedToolStripMenuItem7.Name = "CondensedToolStripMenuItem7"
        '
        'BoQF4ToolStripMenuItem6
        '
        Me.BoQF4ToolStripMenuItem6.Name = "BoQF4ToolStripMenuItem6"
        resources.ApplyResources(Me.BoQF4ToolStripMenuItem6, "BoQF4ToolStripMenuItem6")
        '
        'WBSToolStripMenuItem7
        '
        Me.WBSToolStripMenuItem7.Name = "WBSToolStripMenuItem7"
        resources.ApplyResources(Me.WBSToolStripMenuItem7, "WBSToolStripMenuItem7")
        '
        'DetailedViewToolStripMenuItem6
        '
        Me.DetailedViewToolStripMenuItem6.Name = "DetailedViewToolStripMenuItem6"
        resources.ApplyResources(Me.DetailedViewToolStripMenuItem6, "DetailedViewToolStripMenuItem6")
        '
        'GanttToolStripMenuItem7
        '
        Me.GanttToolStripMenuItem7.Name = "GanttToolStripMenuItem7"
        resources.ApplyResources(Me.GanttToolStripMenuItem7, "GanttToolStripMenuItem7")
        '
        'NomenclaturesToolStripMenuItem7
        '
        Me.NomenclaturesToolStripMenuItem7.Name = "NomenclaturesToolStripMenuItem7"
        resources.ApplyResources(Me.NomenclaturesToolStripMenuItem7, "NomenclaturesToolStripMenuItem7")
        '
        'OverheadSheetToolStripMenuItem6
        '
        Me.OverheadSheetToolStripMenuItem6.Name = "OverheadSheetToolStripMenuItem6"
        resources.ApplyResources(Me.OverheadSheetToolStripMenuItem6, "OverheadSheetToolStripMenuItem6")
        '
        'ReportsToolStripMenuItem6
        '
        Me.ReportsToolStripMenuItem6.Name = "ReportsToolStripMenuItem6"
        resources.ApplyResources(Me.ReportsToolStripMenuItem6, "ReportsToolStripMenuItem6")
        '
        'ShapeMenuStrip
        '
        resources.ApplyResources(Me.ShapeMenuStrip, "ShapeMenuStrip")
        Me.ShapeMenuStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ShapeMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteToolStripMenuItem, Me.ShapeExplorerToolStripMenuItem, Me.ChartExplorerToolStripMenuItem, Me.ButtonFunctionsToolStripMenuItem})
        Me.ShapeMenuStrip.Name = "ShapeMenuStrip"
        '
        'DeleteToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteToolStripMenuItem, "DeleteToolStripMenuItem")
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        '
        'ShapeExplorerToolStripMenuItem
        '
        Me.ShapeExplorerToolStripMenuItem.Name = "ShapeExplorerToolStripMenuItem"
        resources.ApplyResources(Me.ShapeExplorerToolStripMenuItem, "ShapeExplorerToolStripMenuItem")
        '
        'ChartExplorerToolStripMenuItem
        '
        Me.ChartExplorerToolStripMenuItem.Name = "ChartExplorerToolStripMenuItem"
        resources.ApplyResources(Me.ChartExplorerToolStripMenuItem, "ChartExplorerToolStripMenuItem")
        '
        'ButtonFunctionsToolStripMenuItem
        '
        resources.ApplyResources(Me.ButtonFunctionsToolStripMenuItem, "ButtonFunctionsToolStripMenuItem")
        Me.ButtonFunctionsToolStripMenuItem.Name = "ButtonFunctionsToolStripMenuItem"
        '
        'ContextMenuOverview
        '
        resources.ApplyResources(Me.ContextMenuOverview, "ContextMenuOverview")
        Me.ContextMenuOverview.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuOverview.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConfigureBottomPaneToolStripMenuItem})
        Me.ContextMenuOverview.Name = "ContextMenuOverview"
        '
        'ConfigureBottomPaneToolStripMenuItem
        '
        Me.ConfigureBottomPaneToolStripMenuItem.Name = "ConfigureBottomPaneToolStripMenuItem"
        resources.ApplyResources(Me.ConfigureBottomPaneToolStripMenuItem, "ConfigureBottomPaneToolStripMenuItem")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "data_estimate_16.png")
        Me.ImageList1.Images.SetKeyName(1, "data_estimate_enabled_16.png")
        Me.ImageList1.Images.SetKeyName(2, "chapeau_minute_environnement_16.png")
        Me.ImageList1.Images.SetKeyName(3, "chapeau_minute_environnement_enabled_16.png")
        '
        'ToolTip1
        '
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "Information"
        '
        'ContextMenuResources
        '
        Me.ContextMenuResources.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuResources.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddResourceToolStripMenuItem, Me.EditResourceToolStripMenuItem, Me.DeleteResourceToolStripMenuItem, Me.ToolStripSeparator57, Me.SortAscendingToolStripMenuItem, Me.SortDescendingToolStripMenuItem})
        Me.ContextMenuResources.Name = "ContextMenuResources"
        resources.ApplyResources(Me.ContextMenuResources, "ContextMenuResources")
        '
        'AddResourceToolStripMenuItem
        '
        Me.AddResourceToolStripMenuItem.Name = "AddResourceToolStripMenuItem"
        resources.ApplyResources(Me.AddResourceToolStripMenuItem, "AddResourceToolStripMenuItem")
        '
        'EditResourceToolStripMenuItem
        '
        Me.EditResourceToolStripMenuItem.Name = "EditResourceToolStripMenuItem"
        resources.ApplyResources(Me.EditResourceToolStripMenuItem, "EditResourceToolStripMenuItem")
        '
        'DeleteResourceToolStripMenuItem
        '
        Me.DeleteResourceToolStripMenuItem.Name = "DeleteResourceToolStripMenuItem"
        resources.ApplyResources(Me.DeleteResourceToolStripMenuItem, "DeleteResourceToolStripMenuItem")
        '
        'ToolStripSeparator57
        '
        Me.ToolStripSeparator57.Name = "ToolStripSeparator57"
        resources.ApplyResources(Me.ToolStripSeparator57, "ToolStripSeparator57")
        '
        'SortAscendingToolStripMenuItem
        '
        Me.SortAscendingToolStripMenuItem.Name = "SortAscendingToolStripMenuItem"
        resources.ApplyResources(Me.SortAscendingToolStripMenuItem, "SortAscendingToolStripMenuItem")
        '
        'SortDescendingToolStripMenuItem
        '
        Me.SortDescendingToolStripMenuItem.Name = "SortDescendingToolStripMenuItem"
        resources.ApplyResources(Me.SortDescendingToolStripMenuItem, "SortDescendingToolStripMenuItem")
        '
        'ContextMenuSkills
        '
        Me.ContextMenuSkills.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuSkills.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddSkillToolStripMenuItem, Me.RemoveSkillToolStripMenuItem, Me.ToolStripSeparator2, Me.SortAscendingToolStripMenuItem1, Me.SortDescendingToolStripMenuItem1})
        Me.ContextMenuSkills.Name = "ContextMenuSkills"
        resources.ApplyResources(Me.ContextMenuSkills, "ContextMenuSkills")
        '
        'AddSkillToolStripMenuItem
        '
        Me.AddSkillToolStripMenuItem.Name = "AddSkillToolStripMenuItem"
        resources.ApplyResources(Me.AddSkillToolStripMenuItem, "AddSkillToolStripMenuItem")
        '
        'RemoveSkillToolStripMenuItem
        '
        Me.RemoveSkillToolStripMenuItem.Name = "RemoveSkillToolStripMenuItem"
        resources.ApplyResources(Me.RemoveSkillToolStripMenuItem, "RemoveSkillToolStripMenuItem")
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'SortAscendingToolStripMenuItem1
        '
        Me.SortAscendingToolStripMenuItem1.Name = "SortAscendingToolStripMenuItem1"
        resources.ApplyResources(Me.SortAscendingToolStripMenuItem1, "SortAscendingToolStripMenuItem1")
        '
        'SortDescendingToolStripMenuItem1
        '
        Me.SortDescendingToolStripMenuItem1.Name = "SortDescendingToolStripMenuItem1"
        resources.ApplyResources(Me.SortDescendingToolStripMenuItem1, "SortDescendingToolStripMenuItem1")
        '
        'FloattingTooltipTimer
        '
        Me.FloattingTooltipTimer.Interval = 1000
        '
        'FloattingTooltipDelayStart
        '
        Me.FloattingTooltipDelayStart.Interval = 250
        '
        'frmEstimate
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel3)
        Me.KeyPreview = True
        Me.Name = "frmEstimate"
        Me.TreeViewSplitter.Panel1.ResumeLayout(False)
        Me.TreeViewSplitter.Panel2.ResumeLayout(False)
        CType(Me.TreeViewSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TreeViewSplitter.ResumeLayout(False)
        Me.ContextMenuDbase.ResumeLayout(False)
        Me.ContextMenuTree.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        CType(Me.pbxLevel8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxLevel7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxLevel6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxLevel5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxLevel4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxLevel3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxLevel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxLevel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GanttDataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuDataGrid.ResumeLayout(False)
        CType(Me.Gantt1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuGantt.ResumeLayout(False)
        Me.BottomViewSplitter.Panel1.ResumeLayout(False)
        Me.BottomViewSplitter.Panel2.ResumeLayout(False)
        CType(Me.BottomViewSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomViewSplitter.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.PanelFloattingToolTip.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.InfoPanelTop.ResumeLayout(False)
        Me.ViewSplitter.Panel1.ResumeLayout(False)
        Me.ViewSplitter.Panel2.ResumeLayout(False)
        CType(Me.ViewSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ViewSplitter.ResumeLayout(False)
        Me.LeftTabPanel.ResumeLayout(False)
        Me.LeftTabControl.ResumeLayout(False)
        Me.ContextMenuWBS.ResumeLayout(False)
        Me.RightTabPanel.ResumeLayout(False)
        Me.TabControlGanttPanel.ResumeLayout(False)
        Me.TabControlPlanner.ResumeLayout(False)
        Me.RightTabControl.ResumeLayout(False)
        Me.ContextMenuMinutes.ResumeLayout(False)
        Me.ContextMenuMinuteHeaders.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.ContextMenuBoqHeaders.ResumeLayout(False)
        Me.ContextMenuOverhead.ResumeLayout(False)
        Me.ContextMenuNomen.ResumeLayout(False)
        Me.ContextMenuBoQ.ResumeLayout(False)
        Me.ShapeMenuStrip.ResumeLayout(False)
        Me.ContextMenuOverview.ResumeLayout(False)
        Me.ContextMenuResources.ResumeLayout(False)
        Me.ContextMenuSkills.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
