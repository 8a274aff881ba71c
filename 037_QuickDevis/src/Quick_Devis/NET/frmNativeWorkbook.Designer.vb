Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNativeWorkbook
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNativeWorkbook))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertCheckboxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertComboboxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShapeExplorerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.wbView = New MelneRia.MyWorkbookView()
        Me.FormulaBar1 = New SpreadsheetGear.Windows.Forms.FormulaBar()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.ToolStripSeparator1, Me.InsertCheckboxToolStripMenuItem, Me.InsertComboboxToolStripMenuItem, Me.ShapeExplorerToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        '
        'CutToolStripMenuItem
        '
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
        resources.ApplyResources(Me.CutToolStripMenuItem, "CutToolStripMenuItem")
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
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'InsertCheckboxToolStripMenuItem
        '
        Me.InsertCheckboxToolStripMenuItem.Name = "InsertCheckboxToolStripMenuItem"
        resources.ApplyResources(Me.InsertCheckboxToolStripMenuItem, "InsertCheckboxToolStripMenuItem")
        '
        'InsertComboboxToolStripMenuItem
        '
        Me.InsertComboboxToolStripMenuItem.Name = "InsertComboboxToolStripMenuItem"
        resources.ApplyResources(Me.InsertComboboxToolStripMenuItem, "InsertComboboxToolStripMenuItem")
        '
        'ShapeExplorerToolStripMenuItem
        '
        Me.ShapeExplorerToolStripMenuItem.Name = "ShapeExplorerToolStripMenuItem"
        resources.ApplyResources(Me.ShapeExplorerToolStripMenuItem, "ShapeExplorerToolStripMenuItem")
        '
        'wbView
        '
        Me.wbView.AllowChartExplorer = False
        Me.wbView.AllowEditCommands = False
        Me.wbView.AllowRangeExplorer = False
        Me.wbView.AllowShapeExplorer = False
        Me.wbView.AllowWorkbookDesigner = False
        Me.wbView.AllowWorkbookExplorer = False
        Me.wbView.BackgroundCalculation = False
        Me.wbView.ContextMenuStrip = Me.ContextMenuStrip1
        resources.ApplyResources(Me.wbView, "wbView")
        Me.wbView.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbView.Name = "wbView"
        Me.wbView.WorkbookSetState = resources.GetString("wbView.WorkbookSetState")
        '
        'FormulaBar1
        '
        resources.ApplyResources(Me.FormulaBar1, "FormulaBar1")
        Me.FormulaBar1.Name = "FormulaBar1"
        Me.FormulaBar1.TabStop = False
        '
        'frmNativeWorkbook
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.wbView)
        Me.Controls.Add(Me.FormulaBar1)
        Me.Name = "frmNativeWorkbook"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Sub frmNativeWorkbook_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed

    End Sub

    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents CutToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents InsertCheckboxToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InsertComboboxToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShapeExplorerToolStripMenuItem As ToolStripMenuItem

    Friend WithEvents wbView As MelneRia.MyWorkbookView
    Friend WithEvents FormulaBar1 As SpreadsheetGear.Windows.Forms.FormulaBar
End Class
End Namespace
