Partial Class WbsFieldManager
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WbsFieldManager))
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertBreakdownFieldToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertFreeFieldToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertFieldFromExpandedWBSToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertSpecialFieldToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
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
        Me.DeleteRowsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.FormulaEditorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MultilanguageEditorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetNativeNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.DisplayInConverterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.wbView = New MelneRia.MyWorkbookView()
        Me.FormulaBar1 = New SpreadsheetGear.Windows.Forms.FormulaBar()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnNew
        '
        resources.ApplyResources(Me.btnNew, "btnNew")
        Me.btnNew.Name = "btnNew"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'ContextMenuStrip1
        '
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.ToolStripSeparator1, Me.InsertBreakdownFieldToolStripMenuItem, Me.InsertFreeFieldToolStripMenuItem, Me.InsertFieldFromExpandedWBSToolStripMenuItem, Me.InsertSpecialFieldToolStripMenuItem, Me.DeleteRowsToolStripMenuItem, Me.ToolStripSeparator2, Me.FormulaEditorToolStripMenuItem, Me.MultilanguageEditorToolStripMenuItem, Me.ToolStripSeparator3, Me.SetNativeNameToolStripMenuItem, Me.ToolStripSeparator4, Me.DisplayInConverterToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'CopyToolStripMenuItem
        '
        resources.ApplyResources(Me.CopyToolStripMenuItem, "CopyToolStripMenuItem")
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        '
        'PasteToolStripMenuItem
        '
        resources.ApplyResources(Me.PasteToolStripMenuItem, "PasteToolStripMenuItem")
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'InsertBreakdownFieldToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertBreakdownFieldToolStripMenuItem, "InsertBreakdownFieldToolStripMenuItem")
        Me.InsertBreakdownFieldToolStripMenuItem.Name = "InsertBreakdownFieldToolStripMenuItem"
        '
        'InsertFreeFieldToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertFreeFieldToolStripMenuItem, "InsertFreeFieldToolStripMenuItem")
        Me.InsertFreeFieldToolStripMenuItem.Name = "InsertFreeFieldToolStripMenuItem"
        '
        'InsertFieldFromExpandedWBSToolStripMenuItem
        '
        Me.InsertFieldFromExpandedWBSToolStripMenuItem.Name = "InsertFieldFromExpandedWBSToolStripMenuItem"
        resources.ApplyResources(Me.InsertFieldFromExpandedWBSToolStripMenuItem, "InsertFieldFromExpandedWBSToolStripMenuItem")
        '
        'InsertSpecialFieldToolStripMenuItem
        '
        Me.InsertSpecialFieldToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SharingToolStripMenuItem1, Me.GanttToolStripMenuItem1, Me.TruePlanningToolStripMenuItem, Me.ToolStripSeparator51, Me.LanguagesToolStripMenuItem, Me.DocumentToolStripMenuItem, Me.WorkbookToolStripMenuItem, Me.WBSVariablesToolStripMenuItem, Me.WBSVariablesWorkbooksToolStripMenuItem})
        Me.InsertSpecialFieldToolStripMenuItem.Name = "InsertSpecialFieldToolStripMenuItem"
        resources.ApplyResources(Me.InsertSpecialFieldToolStripMenuItem, "InsertSpecialFieldToolStripMenuItem")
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
        'DeleteRowsToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteRowsToolStripMenuItem, "DeleteRowsToolStripMenuItem")
        Me.DeleteRowsToolStripMenuItem.Name = "DeleteRowsToolStripMenuItem"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'FormulaEditorToolStripMenuItem
        '
        Me.FormulaEditorToolStripMenuItem.Name = "FormulaEditorToolStripMenuItem"
        resources.ApplyResources(Me.FormulaEditorToolStripMenuItem, "FormulaEditorToolStripMenuItem")
        '
        'MultilanguageEditorToolStripMenuItem
        '
        Me.MultilanguageEditorToolStripMenuItem.Name = "MultilanguageEditorToolStripMenuItem"
        resources.ApplyResources(Me.MultilanguageEditorToolStripMenuItem, "MultilanguageEditorToolStripMenuItem")
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'SetNativeNameToolStripMenuItem
        '
        Me.SetNativeNameToolStripMenuItem.Name = "SetNativeNameToolStripMenuItem"
        resources.ApplyResources(Me.SetNativeNameToolStripMenuItem, "SetNativeNameToolStripMenuItem")
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'DisplayInConverterToolStripMenuItem
        '
        Me.DisplayInConverterToolStripMenuItem.CheckOnClick = True
        Me.DisplayInConverterToolStripMenuItem.Name = "DisplayInConverterToolStripMenuItem"
        resources.ApplyResources(Me.DisplayInConverterToolStripMenuItem, "DisplayInConverterToolStripMenuItem")
        '
        'btnApply
        '
        resources.ApplyResources(Me.btnApply, "btnApply")
        Me.btnApply.Name = "btnApply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.Panel2.Controls.Add(Me.Panel6)
        Me.Panel2.Controls.Add(Me.btnNew)
        Me.Panel2.Controls.Add(Me.btnDelete)
        Me.Panel2.Controls.Add(Me.btnExport)
        Me.Panel2.Controls.Add(Me.btnApply)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'Panel6
        '
        Me.Panel6.BackColor = System.Drawing.SystemColors.Window
        Me.Panel6.Controls.Add(Me.btnCancel)
        Me.Panel6.Controls.Add(Me.btnOK)
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Name = "Panel6"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnExport
        '
        resources.ApplyResources(Me.btnExport, "btnExport")
        Me.btnExport.Name = "btnExport"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Panel4
        '
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.wbView)
        Me.Panel5.Controls.Add(Me.FormulaBar1)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'wbView
        '
        Me.wbView.AllowChartExplorer = False
        Me.wbView.AllowEditCommands = False
        Me.wbView.AllowRangeExplorer = False
        Me.wbView.AllowShapeExplorer = False
        Me.wbView.AllowWorkbookDesigner = False
        Me.wbView.AllowWorkbookExplorer = False
        Me.wbView.ContextMenuStrip = Me.ContextMenuStrip1
        resources.ApplyResources(Me.wbView, "wbView")
        Me.wbView.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbView.FormulaBar = Me.FormulaBar1
        Me.wbView.Name = "wbView"
        Me.wbView.WorkbookSetState = resources.GetString("wbView.WorkbookSetState")
        '
        'FormulaBar1
        '
        resources.ApplyResources(Me.FormulaBar1, "FormulaBar1")
        Me.FormulaBar1.Name = "FormulaBar1"
        Me.FormulaBar1.TabStop = False
        '
        'WbsFieldManager
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel5)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.MinimizeBox = False
        Me.Name = "WbsFieldManager"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertBreakdownFieldToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteRowsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FormulaEditorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MultilanguageEditorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button

End Class
