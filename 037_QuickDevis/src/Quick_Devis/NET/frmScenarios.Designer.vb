Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmScenarios
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmScenarios))
        Me.FormulaBar1 = New SpreadsheetGear.Windows.Forms.FormulaBar()
        Me.WorkbookView1 = New MelneRia.MyWorkbookView()
        Me.TimerStart = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MergeCellsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnmergeCellsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteValuesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.CopyWholeColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearWholeColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertWBSColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertWBSColumnAfterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteWBSColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetDefaultColumnsLayoutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ApplyScenarioFromCurrentColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ZoomSliderScenarios = New Elegant.Ui.Slider()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TimerPropagateFormula = New System.Windows.Forms.Timer(Me.components)
        Me.TimerRemoveFormula = New System.Windows.Forms.Timer(Me.components)
        Me.TimerWarnOnAnything = New System.Windows.Forms.Timer(Me.components)
        Me.TimerProtect = New System.Windows.Forms.Timer(Me.components)
        Me.TimerSetValuesInBranches = New System.Windows.Forms.Timer(Me.components)
        Me.ClearCommentInQuantiyColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'FormulaBar1
        '
        resources.ApplyResources(Me.FormulaBar1, "FormulaBar1")
        Me.FormulaBar1.Name = "FormulaBar1"
        Me.FormulaBar1.TabStop = False
        '
        'WorkbookView1
        '
        Me.WorkbookView1.AllowChartExplorer = False
        Me.WorkbookView1.AllowEditCommands = False
        Me.WorkbookView1.AllowRangeExplorer = False
        Me.WorkbookView1.AllowShapeExplorer = False
        Me.WorkbookView1.AllowWorkbookDesigner = False
        Me.WorkbookView1.AllowWorkbookExplorer = False
        Me.WorkbookView1.BackgroundCalculation = False
        resources.ApplyResources(Me.WorkbookView1, "WorkbookView1")
        Me.WorkbookView1.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.WorkbookView1.FormulaBar = Me.FormulaBar1
        Me.WorkbookView1.Name = "WorkbookView1"
        Me.WorkbookView1.WorkbookSetState = resources.GetString("WorkbookView1.WorkbookSetState")
        '
        'TimerStart
        '
        Me.TimerStart.Enabled = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MergeCellsToolStripMenuItem, Me.UnmergeCellsToolStripMenuItem, Me.ToolStripSeparator1, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.PasteValuesToolStripMenuItem, Me.ClearToolStripMenuItem, Me.ToolStripSeparator2, Me.CopyWholeColumnToolStripMenuItem, Me.ClearWholeColumnToolStripMenuItem, Me.ToolStripSeparator3, Me.UndoToolStripMenuItem, Me.RedoToolStripMenuItem, Me.ToolStripSeparator4, Me.InsertWBSColumnToolStripMenuItem, Me.InsertWBSColumnAfterToolStripMenuItem, Me.DeleteWBSColumnToolStripMenuItem, Me.ResetDefaultColumnsLayoutToolStripMenuItem, Me.ToolStripSeparator5, Me.ApplyScenarioFromCurrentColumnToolStripMenuItem, Me.ClearCommentInQuantiyColumnToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'MergeCellsToolStripMenuItem
        '
        Me.MergeCellsToolStripMenuItem.Name = "MergeCellsToolStripMenuItem"
        resources.ApplyResources(Me.MergeCellsToolStripMenuItem, "MergeCellsToolStripMenuItem")
        '
        'UnmergeCellsToolStripMenuItem
        '
        Me.UnmergeCellsToolStripMenuItem.Name = "UnmergeCellsToolStripMenuItem"
        resources.ApplyResources(Me.UnmergeCellsToolStripMenuItem, "UnmergeCellsToolStripMenuItem")
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        resources.ApplyResources(Me.CopyToolStripMenuItem, "CopyToolStripMenuItem")
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        resources.ApplyResources(Me.PasteToolStripMenuItem, "PasteToolStripMenuItem")
        '
        'PasteValuesToolStripMenuItem
        '
        Me.PasteValuesToolStripMenuItem.Name = "PasteValuesToolStripMenuItem"
        resources.ApplyResources(Me.PasteValuesToolStripMenuItem, "PasteValuesToolStripMenuItem")
        '
        'ClearToolStripMenuItem
        '
        Me.ClearToolStripMenuItem.Name = "ClearToolStripMenuItem"
        resources.ApplyResources(Me.ClearToolStripMenuItem, "ClearToolStripMenuItem")
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'CopyWholeColumnToolStripMenuItem
        '
        Me.CopyWholeColumnToolStripMenuItem.Name = "CopyWholeColumnToolStripMenuItem"
        resources.ApplyResources(Me.CopyWholeColumnToolStripMenuItem, "CopyWholeColumnToolStripMenuItem")
        '
        'ClearWholeColumnToolStripMenuItem
        '
        Me.ClearWholeColumnToolStripMenuItem.Name = "ClearWholeColumnToolStripMenuItem"
        resources.ApplyResources(Me.ClearWholeColumnToolStripMenuItem, "ClearWholeColumnToolStripMenuItem")
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        resources.ApplyResources(Me.ToolStripSeparator3, "ToolStripSeparator3")
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        resources.ApplyResources(Me.UndoToolStripMenuItem, "UndoToolStripMenuItem")
        '
        'RedoToolStripMenuItem
        '
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        resources.ApplyResources(Me.RedoToolStripMenuItem, "RedoToolStripMenuItem")
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'InsertWBSColumnToolStripMenuItem
        '
        Me.InsertWBSColumnToolStripMenuItem.Name = "InsertWBSColumnToolStripMenuItem"
        resources.ApplyResources(Me.InsertWBSColumnToolStripMenuItem, "InsertWBSColumnToolStripMenuItem")
        '
        'InsertWBSColumnAfterToolStripMenuItem
        '
        Me.InsertWBSColumnAfterToolStripMenuItem.Name = "InsertWBSColumnAfterToolStripMenuItem"
        resources.ApplyResources(Me.InsertWBSColumnAfterToolStripMenuItem, "InsertWBSColumnAfterToolStripMenuItem")
        '
        'DeleteWBSColumnToolStripMenuItem
        '
        Me.DeleteWBSColumnToolStripMenuItem.Name = "DeleteWBSColumnToolStripMenuItem"
        resources.ApplyResources(Me.DeleteWBSColumnToolStripMenuItem, "DeleteWBSColumnToolStripMenuItem")
        '
        'ResetDefaultColumnsLayoutToolStripMenuItem
        '
        Me.ResetDefaultColumnsLayoutToolStripMenuItem.Name = "ResetDefaultColumnsLayoutToolStripMenuItem"
        resources.ApplyResources(Me.ResetDefaultColumnsLayoutToolStripMenuItem, "ResetDefaultColumnsLayoutToolStripMenuItem")
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        resources.ApplyResources(Me.ToolStripSeparator5, "ToolStripSeparator5")
        '
        'ApplyScenarioFromCurrentColumnToolStripMenuItem
        '
        Me.ApplyScenarioFromCurrentColumnToolStripMenuItem.Name = "ApplyScenarioFromCurrentColumnToolStripMenuItem"
        resources.ApplyResources(Me.ApplyScenarioFromCurrentColumnToolStripMenuItem, "ApplyScenarioFromCurrentColumnToolStripMenuItem")
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Panel2)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label1)
        Me.Panel3.Controls.Add(Me.ZoomSliderScenarios)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'ZoomSliderScenarios
        '
        Me.ZoomSliderScenarios.CommandName = ""
        Me.ZoomSliderScenarios.Id = "7b67c38b-ca71-44b1-bd76-ecc8f47e4792"
        Me.ZoomSliderScenarios.IsMoveToPointEnabled = True
        Me.ZoomSliderScenarios.IsSnapToTickEnabled = True
        resources.ApplyResources(Me.ZoomSliderScenarios, "ZoomSliderScenarios")
        Me.ZoomSliderScenarios.Maximum = 100
        Me.ZoomSliderScenarios.Name = "ZoomSliderScenarios"
        Me.ZoomSliderScenarios.ShowMinMaxTicks = False
        Me.ZoomSliderScenarios.TickFrequency = 50
        Me.ZoomSliderScenarios.Value = 50
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Button3)
        Me.Panel2.Controls.Add(Me.Button2)
        Me.Panel2.Controls.Add(Me.Button1)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'Button3
        '
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.Name = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TimerPropagateFormula
        '
        Me.TimerPropagateFormula.Interval = 200
        '
        'TimerRemoveFormula
        '
        Me.TimerRemoveFormula.Interval = 200
        '
        'TimerWarnOnAnything
        '
        Me.TimerWarnOnAnything.Interval = 200
        '
        'TimerProtect
        '
        Me.TimerProtect.Interval = 200
        '
        'ClearCommentInQuantiyColumnToolStripMenuItem
        '
        Me.ClearCommentInQuantiyColumnToolStripMenuItem.Name = "ClearCommentInQuantiyColumnToolStripMenuItem"
        resources.ApplyResources(Me.ClearCommentInQuantiyColumnToolStripMenuItem, "ClearCommentInQuantiyColumnToolStripMenuItem")
        '
        'frmScenarios
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.WorkbookView1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.FormulaBar1)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "frmScenarios"
        Me.ShowIcon = False
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FormulaBar1 As SpreadsheetGear.Windows.Forms.FormulaBar
    Friend WithEvents WorkbookView1 As MelneRia.MyWorkbookView
    Friend WithEvents TimerStart As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MergeCellsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UnmergeCellsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteValuesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CopyWholeColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearWholeColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UndoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RedoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TimerPropagateFormula As System.Windows.Forms.Timer
    Friend WithEvents TimerRemoveFormula As System.Windows.Forms.Timer
    Friend WithEvents TimerWarnOnAnything As System.Windows.Forms.Timer
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Private WithEvents ZoomSliderScenarios As Elegant.Ui.Slider
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TimerProtect As System.Windows.Forms.Timer
    Friend WithEvents InsertWBSColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteWBSColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InsertWBSColumnAfterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetDefaultColumnsLayoutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TimerSetValuesInBranches As System.Windows.Forms.Timer
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ApplyScenarioFromCurrentColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ClearCommentInQuantiyColumnToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
