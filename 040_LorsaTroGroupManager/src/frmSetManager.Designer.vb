Partial Class frmSetManager
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetManager))
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.lblPanel1Top = New System.Windows.Forms.Label()
        Me.treeView = New System.Windows.Forms.TreeView()
        Me.SplitContainer6 = New System.Windows.Forms.SplitContainer()
        Me.lblPanel2Top = New System.Windows.Forms.Label()
        Me.lblQuantity = New System.Windows.Forms.Label()
        Me.wbView1 = New MelneRia.MyWorkbookView()
        Me.SplitContainer4 = New System.Windows.Forms.SplitContainer()
        Me.lblPanel3Top = New System.Windows.Forms.Label()
        Me.SplitContainer5 = New System.Windows.Forms.SplitContainer()
        Me.wbViewEmbedded = New MelneRia.MyWorkbookView()
        Me.FormulaBar1 = New SpreadsheetGear.Windows.Forms.FormulaBar()
        Me.wbView2 = New MelneRia.MyWorkbookView()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.SetMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertNewSetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloneSelectedSetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteSelectedSetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.FieldManagerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.OpenSourceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.PasteNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ArticlesMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CutToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteSpecialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteSelectedArticlesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertVirtualArticleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertControlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertCheckboxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertComboboxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListboxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpinnerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ButtonWithFunctionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddFieldsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertSheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteSheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameSheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveSheetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetVisibleAreaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.DefineNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ManageFieldsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefineAsInputFieldToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefineAsOutputFieldToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UndefineAsInputFieldToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.FormatCellsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShapeMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShapeExplorerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChartExplorerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ButtonFunctionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuSetsHeaders = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.InsertColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CutColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColumnWidthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QtyColumnWidthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveColumnLeftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveColumnRightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefaultColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefaultColumnTitlesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.FormatCellsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.FieldManagerMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel4 = New Elegant.Ui.Panel()
        Me.lblLang = New Elegant.Ui.Label()
        Me.cmbLanguages = New Elegant.Ui.ComboBox()
        Me.cmbFilter = New Elegant.Ui.ComboBox()
        Me.btnFilter = New Elegant.Ui.Button()
        Me.txtInput = New Elegant.Ui.TextBox()
        Me.btnInput = New Elegant.Ui.Button()
        Me.btnReducedView = New Elegant.Ui.Button()
        Me.btnStandardView = New Elegant.Ui.Button()
        Me.btnFindInDbase = New Elegant.Ui.Button()
        Me.btnIns = New Elegant.Ui.Button()
        Me.btnCancelSelection = New Elegant.Ui.Button()
        Me.btnInsWithReplace = New Elegant.Ui.Button()
        Me.btnExport = New Elegant.Ui.Button()
        Me.btnSelectArtDB = New Elegant.Ui.Button()
        Me.btnEditingView = New Elegant.Ui.Button()
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        CType(Me.SplitContainer6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer6.Panel1.SuspendLayout()
        Me.SplitContainer6.Panel2.SuspendLayout()
        Me.SplitContainer6.SuspendLayout()
        CType(Me.SplitContainer4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer4.Panel1.SuspendLayout()
        Me.SplitContainer4.Panel2.SuspendLayout()
        Me.SplitContainer4.SuspendLayout()
        CType(Me.SplitContainer5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer5.Panel1.SuspendLayout()
        Me.SplitContainer5.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SetMenuStrip.SuspendLayout()
        Me.ArticlesMenuStrip.SuspendLayout()
        Me.ShapeMenuStrip.SuspendLayout()
        Me.ContextMenuSetsHeaders.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer3
        '
        resources.ApplyResources(Me.SplitContainer3, "SplitContainer3")
        Me.SplitContainer3.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer3.Name = "SplitContainer3"
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.lblPanel1Top)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.treeView)
        '
        'lblPanel1Top
        '
        Me.lblPanel1Top.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblPanel1Top.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblPanel1Top, "lblPanel1Top")
        Me.lblPanel1Top.ForeColor = System.Drawing.Color.White
        Me.lblPanel1Top.Name = "lblPanel1Top"
        '
        'treeView
        '
        resources.ApplyResources(Me.treeView, "treeView")
        Me.treeView.Name = "treeView"
        '
        'SplitContainer6
        '
        resources.ApplyResources(Me.SplitContainer6, "SplitContainer6")
        Me.SplitContainer6.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer6.Name = "SplitContainer6"
        '
        'SplitContainer6.Panel1
        '
        Me.SplitContainer6.Panel1.Controls.Add(Me.lblPanel2Top)
        Me.SplitContainer6.Panel1.Controls.Add(Me.lblQuantity)
        '
        'SplitContainer6.Panel2
        '
        Me.SplitContainer6.Panel2.Controls.Add(Me.wbView1)
        '
        'lblPanel2Top
        '
        Me.lblPanel2Top.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblPanel2Top.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblPanel2Top, "lblPanel2Top")
        Me.lblPanel2Top.ForeColor = System.Drawing.Color.White
        Me.lblPanel2Top.Name = "lblPanel2Top"
        '
        'lblQuantity
        '
        Me.lblQuantity.BackColor = System.Drawing.Color.Black
        Me.lblQuantity.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblQuantity.ForeColor = System.Drawing.Color.White
        resources.ApplyResources(Me.lblQuantity, "lblQuantity")
        Me.lblQuantity.Name = "lblQuantity"
        '
        'wbView1
        '
        Me.wbView1.AllowChartExplorer = False
        Me.wbView1.AllowEditCommands = False
        Me.wbView1.AllowRangeExplorer = False
        Me.wbView1.AllowShapeExplorer = False
        Me.wbView1.AllowWorkbookDesigner = False
        Me.wbView1.AllowWorkbookExplorer = False
        resources.ApplyResources(Me.wbView1, "wbView1")
        Me.wbView1.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbView1.FormulaBar = Nothing
        Me.wbView1.Name = "wbView1"
        Me.wbView1.WorkbookSetState = resources.GetString("wbView1.WorkbookSetState")
        '
        'SplitContainer4
        '
        resources.ApplyResources(Me.SplitContainer4, "SplitContainer4")
        Me.SplitContainer4.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer4.Name = "SplitContainer4"
        '
        'SplitContainer4.Panel1
        '
        Me.SplitContainer4.Panel1.Controls.Add(Me.lblPanel3Top)
        '
        'SplitContainer4.Panel2
        '
        Me.SplitContainer4.Panel2.Controls.Add(Me.SplitContainer5)
        '
        'lblPanel3Top
        '
        Me.lblPanel3Top.BackColor = System.Drawing.Color.RoyalBlue
        Me.lblPanel3Top.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblPanel3Top, "lblPanel3Top")
        Me.lblPanel3Top.ForeColor = System.Drawing.Color.White
        Me.lblPanel3Top.Name = "lblPanel3Top"
        '
        'SplitContainer5
        '
        resources.ApplyResources(Me.SplitContainer5, "SplitContainer5")
        Me.SplitContainer5.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer5.Name = "SplitContainer5"
        '
        'SplitContainer5.Panel1
        '
        Me.SplitContainer5.Panel1.Controls.Add(Me.wbViewEmbedded)
        Me.SplitContainer5.Panel1.Controls.Add(Me.wbView2)
        Me.SplitContainer5.Panel1.Controls.Add(Me.FormulaBar1)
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
        Me.wbViewEmbedded.FormulaBar = Me.FormulaBar1
        resources.ApplyResources(Me.wbViewEmbedded, "wbViewEmbedded")
        Me.wbViewEmbedded.Name = "wbViewEmbedded"
        Me.wbViewEmbedded.WorkbookSetState = "Y2BgYGBhgABmKA0A"
        '
        'FormulaBar1
        '
        resources.ApplyResources(Me.FormulaBar1, "FormulaBar1")
        Me.FormulaBar1.Name = "FormulaBar1"
        Me.FormulaBar1.TabStop = False
        '
        'wbView2
        '
        Me.wbView2.AllowChartExplorer = False
        Me.wbView2.AllowEditCommands = False
        Me.wbView2.AllowRangeExplorer = False
        Me.wbView2.AllowWorkbookDesigner = False
        Me.wbView2.AllowWorkbookExplorer = False
        Me.wbView2.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbView2.FormulaBar = Me.FormulaBar1
        resources.ApplyResources(Me.wbView2, "wbView2")
        Me.wbView2.Name = "wbView2"
        Me.wbView2.WorkbookSetState = resources.GetString("wbView2.WorkbookSetState")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "double_arrow_right.png")
        Me.ImageList1.Images.SetKeyName(1, "double_arrow_left.png")
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.SplitContainer3)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.SplitContainer6)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.SplitContainer4)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Splitter1
        '
        resources.ApplyResources(Me.Splitter1, "Splitter1")
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.TabStop = False
        '
        'Splitter2
        '
        resources.ApplyResources(Me.Splitter2, "Splitter2")
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.TabStop = False
        '
        'SetMenuStrip
        '
        Me.SetMenuStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.SetMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CutToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.ToolStripSeparator4, Me.InsertNewSetToolStripMenuItem, Me.CloneSelectedSetToolStripMenuItem, Me.DeleteSelectedSetToolStripMenuItem, Me.ToolStripSeparator11, Me.FieldManagerToolStripMenuItem})
        Me.SetMenuStrip.Name = "SetMenuStrip"
        resources.ApplyResources(Me.SetMenuStrip, "SetMenuStrip")
        '
        'CutToolStripMenuItem
        '
        resources.ApplyResources(Me.CutToolStripMenuItem, "CutToolStripMenuItem")
        Me.CutToolStripMenuItem.Name = "CutToolStripMenuItem"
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
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        '
        'InsertNewSetToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertNewSetToolStripMenuItem, "InsertNewSetToolStripMenuItem")
        Me.InsertNewSetToolStripMenuItem.Name = "InsertNewSetToolStripMenuItem"
        '
        'CloneSelectedSetToolStripMenuItem
        '
        resources.ApplyResources(Me.CloneSelectedSetToolStripMenuItem, "CloneSelectedSetToolStripMenuItem")
        Me.CloneSelectedSetToolStripMenuItem.Name = "CloneSelectedSetToolStripMenuItem"
        '
        'DeleteSelectedSetToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteSelectedSetToolStripMenuItem, "DeleteSelectedSetToolStripMenuItem")
        Me.DeleteSelectedSetToolStripMenuItem.Name = "DeleteSelectedSetToolStripMenuItem"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        resources.ApplyResources(Me.ToolStripSeparator11, "ToolStripSeparator11")
        '
        'FieldManagerToolStripMenuItem
        '
        resources.ApplyResources(Me.FieldManagerToolStripMenuItem, "FieldManagerToolStripMenuItem")
        Me.FieldManagerToolStripMenuItem.Name = "FieldManagerToolStripMenuItem"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        resources.ApplyResources(Me.ToolStripSeparator6, "ToolStripSeparator6")
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        resources.ApplyResources(Me.ToolStripSeparator7, "ToolStripSeparator7")
        '
        'OpenSourceToolStripMenuItem
        '
        resources.ApplyResources(Me.OpenSourceToolStripMenuItem, "OpenSourceToolStripMenuItem")
        Me.OpenSourceToolStripMenuItem.Name = "OpenSourceToolStripMenuItem"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        resources.ApplyResources(Me.ToolStripSeparator8, "ToolStripSeparator8")
        '
        'PasteNameToolStripMenuItem
        '
        resources.ApplyResources(Me.PasteNameToolStripMenuItem, "PasteNameToolStripMenuItem")
        Me.PasteNameToolStripMenuItem.Name = "PasteNameToolStripMenuItem"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        resources.ApplyResources(Me.ToolStripSeparator9, "ToolStripSeparator9")
        '
        'ArticlesMenuStrip
        '
        Me.ArticlesMenuStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ArticlesMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CutToolStripMenuItem1, Me.CopyToolStripMenuItem1, Me.PasteToolStripMenuItem1, Me.PasteSpecialToolStripMenuItem, Me.ToolStripSeparator6, Me.DeleteSelectedArticlesToolStripMenuItem, Me.InsertVirtualArticleToolStripMenuItem, Me.InsertControlToolStripMenuItem, Me.AddFieldsToolStripMenuItem, Me.ToolStripSeparator7, Me.OpenSourceToolStripMenuItem, Me.ToolStripSeparator8, Me.InsertSheetToolStripMenuItem, Me.DeleteSheetToolStripMenuItem, Me.RenameSheetToolStripMenuItem, Me.MoveSheetToolStripMenuItem, Me.ToolStripSeparator14, Me.SetVisibleAreaToolStripMenuItem, Me.ToolStripSeparator13, Me.DefineNameToolStripMenuItem, Me.PasteNameToolStripMenuItem, Me.ManageFieldsToolStripMenuItem, Me.ToolStripSeparator9, Me.DefineAsInputFieldToolStripMenuItem, Me.DefineAsOutputFieldToolStripMenuItem, Me.UndefineAsInputFieldToolStripMenuItem, Me.ToolStripSeparator2, Me.FormatCellsToolStripMenuItem1})
        Me.ArticlesMenuStrip.Name = "ArticlesMenuStrip"
        resources.ApplyResources(Me.ArticlesMenuStrip, "ArticlesMenuStrip")
        '
        'CutToolStripMenuItem1
        '
        resources.ApplyResources(Me.CutToolStripMenuItem1, "CutToolStripMenuItem1")
        Me.CutToolStripMenuItem1.Name = "CutToolStripMenuItem1"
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
        'PasteSpecialToolStripMenuItem
        '
        resources.ApplyResources(Me.PasteSpecialToolStripMenuItem, "PasteSpecialToolStripMenuItem")
        Me.PasteSpecialToolStripMenuItem.Name = "PasteSpecialToolStripMenuItem"
        '
        'DeleteSelectedArticlesToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteSelectedArticlesToolStripMenuItem, "DeleteSelectedArticlesToolStripMenuItem")
        Me.DeleteSelectedArticlesToolStripMenuItem.Name = "DeleteSelectedArticlesToolStripMenuItem"
        '
        'InsertVirtualArticleToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertVirtualArticleToolStripMenuItem, "InsertVirtualArticleToolStripMenuItem")
        Me.InsertVirtualArticleToolStripMenuItem.Name = "InsertVirtualArticleToolStripMenuItem"
        '
        'InsertControlToolStripMenuItem
        '
        Me.InsertControlToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsertCheckboxToolStripMenuItem, Me.InsertComboboxToolStripMenuItem, Me.ListboxToolStripMenuItem, Me.SpinnerToolStripMenuItem, Me.ButtonWithFunctionToolStripMenuItem, Me.ToolStripSeparator12, Me.ChartToolStripMenuItem})
        resources.ApplyResources(Me.InsertControlToolStripMenuItem, "InsertControlToolStripMenuItem")
        Me.InsertControlToolStripMenuItem.Name = "InsertControlToolStripMenuItem"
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
        'ListboxToolStripMenuItem
        '
        Me.ListboxToolStripMenuItem.Name = "ListboxToolStripMenuItem"
        resources.ApplyResources(Me.ListboxToolStripMenuItem, "ListboxToolStripMenuItem")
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
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        resources.ApplyResources(Me.ToolStripSeparator12, "ToolStripSeparator12")
        '
        'ChartToolStripMenuItem
        '
        Me.ChartToolStripMenuItem.Name = "ChartToolStripMenuItem"
        resources.ApplyResources(Me.ChartToolStripMenuItem, "ChartToolStripMenuItem")
        '
        'AddFieldsToolStripMenuItem
        '
        resources.ApplyResources(Me.AddFieldsToolStripMenuItem, "AddFieldsToolStripMenuItem")
        Me.AddFieldsToolStripMenuItem.Name = "AddFieldsToolStripMenuItem"
        '
        'InsertSheetToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertSheetToolStripMenuItem, "InsertSheetToolStripMenuItem")
        Me.InsertSheetToolStripMenuItem.Name = "InsertSheetToolStripMenuItem"
        '
        'DeleteSheetToolStripMenuItem
        '
        resources.ApplyResources(Me.DeleteSheetToolStripMenuItem, "DeleteSheetToolStripMenuItem")
        Me.DeleteSheetToolStripMenuItem.Name = "DeleteSheetToolStripMenuItem"
        '
        'RenameSheetToolStripMenuItem
        '
        resources.ApplyResources(Me.RenameSheetToolStripMenuItem, "RenameSheetToolStripMenuItem")
        Me.RenameSheetToolStripMenuItem.Name = "RenameSheetToolStripMenuItem"
        '
        'MoveSheetToolStripMenuItem
        '
        Me.MoveSheetToolStripMenuItem.Name = "MoveSheetToolStripMenuItem"
        resources.ApplyResources(Me.MoveSheetToolStripMenuItem, "MoveSheetToolStripMenuItem")
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        resources.ApplyResources(Me.ToolStripSeparator14, "ToolStripSeparator14")
        '
        'SetVisibleAreaToolStripMenuItem
        '
        resources.ApplyResources(Me.SetVisibleAreaToolStripMenuItem, "SetVisibleAreaToolStripMenuItem")
        Me.SetVisibleAreaToolStripMenuItem.Name = "SetVisibleAreaToolStripMenuItem"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        resources.ApplyResources(Me.ToolStripSeparator13, "ToolStripSeparator13")
        '
        'DefineNameToolStripMenuItem
        '
        Me.DefineNameToolStripMenuItem.Name = "DefineNameToolStripMenuItem"
        resources.ApplyResources(Me.DefineNameToolStripMenuItem, "DefineNameToolStripMenuItem")
        '
        'ManageFieldsToolStripMenuItem
        '
        resources.ApplyResources(Me.ManageFieldsToolStripMenuItem, "ManageFieldsToolStripMenuItem")
        Me.ManageFieldsToolStripMenuItem.Name = "ManageFieldsToolStripMenuItem"
        '
        'DefineAsInputFieldToolStripMenuItem
        '
        Me.DefineAsInputFieldToolStripMenuItem.Name = "DefineAsInputFieldToolStripMenuItem"
        resources.ApplyResources(Me.DefineAsInputFieldToolStripMenuItem, "DefineAsInputFieldToolStripMenuItem")
        '
        'DefineAsOutputFieldToolStripMenuItem
        '
        Me.DefineAsOutputFieldToolStripMenuItem.Name = "DefineAsOutputFieldToolStripMenuItem"
        resources.ApplyResources(Me.DefineAsOutputFieldToolStripMenuItem, "DefineAsOutputFieldToolStripMenuItem")
        '
        'UndefineAsInputFieldToolStripMenuItem
        '
        Me.UndefineAsInputFieldToolStripMenuItem.Name = "UndefineAsInputFieldToolStripMenuItem"
        resources.ApplyResources(Me.UndefineAsInputFieldToolStripMenuItem, "UndefineAsInputFieldToolStripMenuItem")
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        resources.ApplyResources(Me.ToolStripSeparator2, "ToolStripSeparator2")
        '
        'FormatCellsToolStripMenuItem1
        '
        Me.FormatCellsToolStripMenuItem1.Name = "FormatCellsToolStripMenuItem1"
        resources.ApplyResources(Me.FormatCellsToolStripMenuItem1, "FormatCellsToolStripMenuItem1")
        '
        'ShapeMenuStrip
        '
        Me.ShapeMenuStrip.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ShapeMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteToolStripMenuItem, Me.ShapeExplorerToolStripMenuItem, Me.ChartExplorerToolStripMenuItem, Me.ButtonFunctionsToolStripMenuItem})
        Me.ShapeMenuStrip.Name = "ShapeMenuStrip"
        resources.ApplyResources(Me.ShapeMenuStrip, "ShapeMenuStrip")
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        resources.ApplyResources(Me.DeleteToolStripMenuItem, "DeleteToolStripMenuItem")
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
        'ContextMenuSetsHeaders
        '
        Me.ContextMenuSetsHeaders.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuSetsHeaders.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsertColumnToolStripMenuItem, Me.RemoveColumnToolStripMenuItem, Me.CutColumnToolStripMenuItem, Me.PasteColumnsToolStripMenuItem, Me.ColumnWidthToolStripMenuItem, Me.QtyColumnWidthToolStripMenuItem, Me.MoveColumnLeftToolStripMenuItem, Me.MoveColumnRightToolStripMenuItem, Me.DefaultColumnsToolStripMenuItem, Me.DefaultColumnTitlesToolStripMenuItem, Me.SortToolStripMenuItem, Me.ToolStripSeparator1, Me.FormatCellsToolStripMenuItem, Me.ToolStripSeparator21, Me.FieldManagerMenuItem1})
        Me.ContextMenuSetsHeaders.Name = "ContextMenuMinuteHeaders"
        resources.ApplyResources(Me.ContextMenuSetsHeaders, "ContextMenuSetsHeaders")
        '
        'InsertColumnToolStripMenuItem
        '
        resources.ApplyResources(Me.InsertColumnToolStripMenuItem, "InsertColumnToolStripMenuItem")
        Me.InsertColumnToolStripMenuItem.Name = "InsertColumnToolStripMenuItem"
        '
        'RemoveColumnToolStripMenuItem
        '
        resources.ApplyResources(Me.RemoveColumnToolStripMenuItem, "RemoveColumnToolStripMenuItem")
        Me.RemoveColumnToolStripMenuItem.Name = "RemoveColumnToolStripMenuItem"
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
        'QtyColumnWidthToolStripMenuItem
        '
        resources.ApplyResources(Me.QtyColumnWidthToolStripMenuItem, "QtyColumnWidthToolStripMenuItem")
        Me.QtyColumnWidthToolStripMenuItem.Name = "QtyColumnWidthToolStripMenuItem"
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
        'SortToolStripMenuItem
        '
        resources.ApplyResources(Me.SortToolStripMenuItem, "SortToolStripMenuItem")
        Me.SortToolStripMenuItem.Name = "SortToolStripMenuItem"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'FormatCellsToolStripMenuItem
        '
        Me.FormatCellsToolStripMenuItem.Name = "FormatCellsToolStripMenuItem"
        resources.ApplyResources(Me.FormatCellsToolStripMenuItem, "FormatCellsToolStripMenuItem")
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        resources.ApplyResources(Me.ToolStripSeparator21, "ToolStripSeparator21")
        '
        'FieldManagerMenuItem1
        '
        resources.ApplyResources(Me.FieldManagerMenuItem1, "FieldManagerMenuItem1")
        Me.FieldManagerMenuItem1.Name = "FieldManagerMenuItem1"
        '
        'Panel4
        '
        Me.Panel4.CommandName = "C1"
        Me.Panel4.Controls.Add(Me.lblLang)
        Me.Panel4.Controls.Add(Me.cmbLanguages)
        Me.Panel4.Controls.Add(Me.cmbFilter)
        Me.Panel4.Controls.Add(Me.btnFilter)
        Me.Panel4.Controls.Add(Me.txtInput)
        Me.Panel4.Controls.Add(Me.btnInput)
        Me.Panel4.Controls.Add(Me.btnReducedView)
        Me.Panel4.Controls.Add(Me.btnStandardView)
        Me.Panel4.Controls.Add(Me.btnFindInDbase)
        Me.Panel4.Controls.Add(Me.btnIns)
        Me.Panel4.Controls.Add(Me.btnCancelSelection)
        Me.Panel4.Controls.Add(Me.btnInsWithReplace)
        Me.Panel4.Controls.Add(Me.btnExport)
        Me.Panel4.Controls.Add(Me.btnSelectArtDB)
        Me.Panel4.Controls.Add(Me.btnEditingView)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'lblLang
        '
        resources.ApplyResources(Me.lblLang, "lblLang")
        Me.lblLang.Name = "lblLang"
        '
        'cmbLanguages
        '
        Me.cmbLanguages.Editable = False
        Me.cmbLanguages.FormattingEnabled = False
        Me.cmbLanguages.Id = "69a6c069-cbd2-4d13-8d11-5cd54c68aaa9"
        resources.ApplyResources(Me.cmbLanguages, "cmbLanguages")
        Me.cmbLanguages.Name = "cmbLanguages"
        Me.cmbLanguages.TextEditorWidth = 126
        '
        'cmbFilter
        '
        Me.cmbFilter.FormattingEnabled = False
        Me.cmbFilter.Id = "c1b45255-0d53-400c-991e-72c66cee9994"
        resources.ApplyResources(Me.cmbFilter, "cmbFilter")
        Me.cmbFilter.Name = "cmbFilter"
        Me.cmbFilter.ScreenTip.Caption = resources.GetString("cmbFilter.ScreenTip.Caption")
        Me.cmbFilter.ScreenTip.Image = Global.LorsaTroGroupManager.My.Resources.Resources.WarningEnabled
        Me.cmbFilter.ScreenTip.Text = resources.GetString("cmbFilter.ScreenTip.Text")
        Me.cmbFilter.TextEditorWidth = 126
        '
        'btnFilter
        '
        Me.btnFilter.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnFilter.Id = "637f5c06-be31-4eb0-addb-1c92e195dc9e"
        resources.ApplyResources(Me.btnFilter, "btnFilter")
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.ScreenTip.Caption = resources.GetString("btnFilter.ScreenTip.Caption")
        Me.btnFilter.ScreenTip.Text = resources.GetString("btnFilter.ScreenTip.Text")
        '
        'txtInput
        '
        Me.txtInput.Id = "1b22bc30-0519-42df-8110-5430d7576cef"
        resources.ApplyResources(Me.txtInput, "txtInput")
        Me.txtInput.Name = "txtInput"
        Me.txtInput.TextEditorWidth = 311
        '
        'btnInput
        '
        Me.btnInput.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        resources.ApplyResources(Me.btnInput, "btnInput")
        Me.btnInput.Id = "8f4de661-c937-4053-8b5c-4d319e8c64f7"
        Me.btnInput.Name = "btnInput"
        Me.btnInput.ScreenTip.Caption = resources.GetString("btnInput.ScreenTip.Caption")
        Me.btnInput.ScreenTip.Text = resources.GetString("btnInput.ScreenTip.Text")
        Me.btnInput.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnReducedView
        '
        Me.btnReducedView.CommandName = "C5"
        Me.btnReducedView.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnReducedView.Id = "2f6e0e9a-7e1c-48d9-90ca-f6db47c2a79b"
        Me.btnReducedView.ImageToTextSpace = 0
        Me.btnReducedView.KeyTip = "3"
        resources.ApplyResources(Me.btnReducedView, "btnReducedView")
        Me.btnReducedView.Name = "btnReducedView"
        Me.btnReducedView.ScreenTip.Caption = resources.GetString("btnReducedView.ScreenTip.Caption")
        Me.btnReducedView.ScreenTip.Text = resources.GetString("btnReducedView.ScreenTip.Text")
        Me.btnReducedView.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", Global.LorsaTroGroupManager.My.Resources.Resources.reduce)})
        '
        'btnStandardView
        '
        Me.btnStandardView.CommandName = "C5"
        Me.btnStandardView.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnStandardView.Id = "063d7b67-c07f-4bfa-9e59-ba04151233d9"
        Me.btnStandardView.ImageToTextSpace = 0
        Me.btnStandardView.KeyTip = "3"
        resources.ApplyResources(Me.btnStandardView, "btnStandardView")
        Me.btnStandardView.Name = "btnStandardView"
        Me.btnStandardView.ScreenTip.Caption = resources.GetString("btnStandardView.ScreenTip.Caption")
        Me.btnStandardView.ScreenTip.Text = resources.GetString("btnStandardView.ScreenTip.Text")
        Me.btnStandardView.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", Global.LorsaTroGroupManager.My.Resources.Resources.extended)})
        '
        'btnFindInDbase
        '
        Me.btnFindInDbase.CommandName = "C6"
        Me.btnFindInDbase.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnFindInDbase.ForeColor = System.Drawing.SystemColors.Control
        Me.btnFindInDbase.Id = "9a8cef8f-b2d7-490e-bd29-b53aa085ec00"
        Me.btnFindInDbase.KeyTip = "3"
        resources.ApplyResources(Me.btnFindInDbase, "btnFindInDbase")
        Me.btnFindInDbase.Name = "btnFindInDbase"
        Me.btnFindInDbase.ScreenTip.Caption = resources.GetString("btnFindInDbase.ScreenTip.Caption")
        Me.btnFindInDbase.ScreenTip.Text = resources.GetString("btnFindInDbase.ScreenTip.Text")
        Me.btnFindInDbase.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnFindInDbase.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnIns
        '
        Me.btnIns.CommandName = "C5"
        Me.btnIns.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnIns.Id = "f08b7ec8-bb46-47f8-a605-98a04c213ffb"
        Me.btnIns.KeyTip = "3"
        resources.ApplyResources(Me.btnIns, "btnIns")
        Me.btnIns.Name = "btnIns"
        Me.btnIns.ScreenTip.Caption = resources.GetString("btnIns.ScreenTip.Caption")
        Me.btnIns.ScreenTip.Text = resources.GetString("btnIns.ScreenTip.Text")
        Me.btnIns.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnIns.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnCancelSelection
        '
        Me.btnCancelSelection.CommandName = "C5"
        Me.btnCancelSelection.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnCancelSelection.Id = "8b9d063a-411f-4ee5-a286-307c577c5858"
        Me.btnCancelSelection.KeyTip = "3"
        resources.ApplyResources(Me.btnCancelSelection, "btnCancelSelection")
        Me.btnCancelSelection.Name = "btnCancelSelection"
        Me.btnCancelSelection.ScreenTip.Caption = resources.GetString("btnCancelSelection.ScreenTip.Caption")
        Me.btnCancelSelection.ScreenTip.Text = resources.GetString("btnCancelSelection.ScreenTip.Text")
        Me.btnCancelSelection.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnCancelSelection.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnInsWithReplace
        '
        Me.btnInsWithReplace.CommandName = "C5"
        Me.btnInsWithReplace.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnInsWithReplace.Id = "31afa7a9-e4bd-4ca2-9f7a-e8d6766fb090"
        Me.btnInsWithReplace.KeyTip = "4"
        resources.ApplyResources(Me.btnInsWithReplace, "btnInsWithReplace")
        Me.btnInsWithReplace.Name = "btnInsWithReplace"
        Me.btnInsWithReplace.ScreenTip.Caption = resources.GetString("btnInsWithReplace.ScreenTip.Caption")
        Me.btnInsWithReplace.ScreenTip.Text = resources.GetString("btnInsWithReplace.ScreenTip.Text")
        Me.btnInsWithReplace.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInsWithReplace.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnExport
        '
        Me.btnExport.CommandName = "C2"
        Me.btnExport.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnExport.Id = "5d3797aa-fb4b-4f51-a3fe-93650b81d89b"
        Me.btnExport.KeyTip = "2"
        resources.ApplyResources(Me.btnExport, "btnExport")
        Me.btnExport.Name = "btnExport"
        Me.btnExport.ScreenTip.Caption = resources.GetString("btnExport.ScreenTip.Caption")
        Me.btnExport.ScreenTip.Text = resources.GetString("btnExport.ScreenTip.Text")
        Me.btnExport.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnExport.SmallImages.Images"), System.Drawing.Image))})
        Me.btnExport.Tag = ""
        '
        'btnSelectArtDB
        '
        Me.btnSelectArtDB.CommandName = "C7"
        Me.btnSelectArtDB.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnSelectArtDB.Id = "5da7244b-7c44-4b44-864b-d86bb62a4c77"
        Me.btnSelectArtDB.KeyTip = "3"
        resources.ApplyResources(Me.btnSelectArtDB, "btnSelectArtDB")
        Me.btnSelectArtDB.Name = "btnSelectArtDB"
        Me.btnSelectArtDB.ScreenTip.Caption = resources.GetString("btnSelectArtDB.ScreenTip.Caption")
        Me.btnSelectArtDB.ScreenTip.Text = resources.GetString("btnSelectArtDB.ScreenTip.Text")
        Me.btnSelectArtDB.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnSelectArtDB.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnEditingView
        '
        Me.btnEditingView.CommandName = "C6"
        Me.btnEditingView.FlatStyle = CType(1, Elegant.Ui.FlatStyle)
        Me.btnEditingView.ForeColor = System.Drawing.SystemColors.Control
        Me.btnEditingView.Id = "01a591fc-1b2d-4437-85a3-72a3d3293d45"
        Me.btnEditingView.ImageToTextSpace = 0
        Me.btnEditingView.KeyTip = "3"
        resources.ApplyResources(Me.btnEditingView, "btnEditingView")
        Me.btnEditingView.Name = "btnEditingView"
        Me.btnEditingView.ScreenTip.Caption = resources.GetString("btnEditingView.ScreenTip.Caption")
        Me.btnEditingView.ScreenTip.Text = resources.GetString("btnEditingView.ScreenTip.Text")
        Me.btnEditingView.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnEditingView.SmallImages.Images"), System.Drawing.Image))})
        '
        'frmSetManager
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Splitter2)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel4)
        Me.KeyPreview = True
        Me.Name = "frmSetManager"
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.ResumeLayout(False)
        Me.SplitContainer6.Panel1.ResumeLayout(False)
        Me.SplitContainer6.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer6.ResumeLayout(False)
        Me.SplitContainer4.Panel1.ResumeLayout(False)
        Me.SplitContainer4.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer4.ResumeLayout(False)
        Me.SplitContainer5.Panel1.ResumeLayout(False)
        CType(Me.SplitContainer5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer5.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.SetMenuStrip.ResumeLayout(False)
        Me.ArticlesMenuStrip.ResumeLayout(False)
        Me.ShapeMenuStrip.ResumeLayout(False)
        Me.ContextMenuSetsHeaders.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
