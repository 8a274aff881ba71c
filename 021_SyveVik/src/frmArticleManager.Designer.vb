<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmArticleManager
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmArticleManager))
        Me.tw = New System.Windows.Forms.TreeView()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.lblPosition = New System.Windows.Forms.Label()
        Me.tlpDetails = New System.Windows.Forms.TableLayoutPanel()
        Me.flpFilter = New System.Windows.Forms.FlowLayoutPanel()
        Me.ContextMenuMinuteHeaders = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.InsertColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertSetOfFieldsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CutColumnToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColumnWidthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveColumnLeftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveColumnRightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefaultColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefaultColumnTitlesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SortToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.FormatCellsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator()
        Me.FieldManagerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.btnClearTreeFilters = New Elegant.Ui.Button()
        Me.chkEnableTreeMultiSelect = New System.Windows.Forms.CheckBox()
        Me.cmbTreeFilter = New Elegant.Ui.ComboBox()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.wbViewEmbedded = New MelneRia.MyWorkbookView()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel2 = New Elegant.Ui.Panel()
        Me.btnSimpleFilter = New Elegant.Ui.ToggleButton()
        Me.lblLang = New Elegant.Ui.Label()
        Me.cmbLanguages = New Elegant.Ui.ComboBox()
        Me.cmbFilter = New Elegant.Ui.ComboBox()
        Me.btnClearFilters = New Elegant.Ui.Button()
        Me.txtField = New Elegant.Ui.TextBox()
        Me.btnField = New Elegant.Ui.Button()
        Me.btnReducedView = New Elegant.Ui.Button()
        Me.btnStandardView = New Elegant.Ui.Button()
        Me.btnIns = New Elegant.Ui.Button()
        Me.btnCancelSelection = New Elegant.Ui.Button()
        Me.btnInsWithReplace = New Elegant.Ui.Button()
        Me.btnExport = New Elegant.Ui.Button()
        Me.btnSelectArtDB = New Elegant.Ui.Button()
        Me.btnEditingView = New Elegant.Ui.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextMenuMinuteHeaders.SuspendLayout
        Me.pnlLeft.SuspendLayout
        Me.pnlRight.SuspendLayout
        Me.Panel2.SuspendLayout
        Me.SuspendLayout
        '
        'tw
        '
        resources.ApplyResources(Me.tw, "tw")
        Me.tw.HideSelection = false
        Me.tw.Name = "tw"
        '
        'VScrollBar1
        '
        resources.ApplyResources(Me.VScrollBar1, "VScrollBar1")
        Me.VScrollBar1.Name = "VScrollBar1"
        '
        'lblPosition
        '
        resources.ApplyResources(Me.lblPosition, "lblPosition")
        Me.lblPosition.BackColor = System.Drawing.Color.Khaki
        Me.lblPosition.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPosition.Name = "lblPosition"
        '
        'tlpDetails
        '
        Me.tlpDetails.BackColor = System.Drawing.SystemColors.HighlightText
        resources.ApplyResources(Me.tlpDetails, "tlpDetails")
        Me.tlpDetails.Name = "tlpDetails"
        '
        'flpFilter
        '
        Me.flpFilter.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.flpFilter, "flpFilter")
        Me.flpFilter.Name = "flpFilter"
        '
        'ContextMenuMinuteHeaders
        '
        Me.ContextMenuMinuteHeaders.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InsertColumnToolStripMenuItem, Me.InsertSetOfFieldsToolStripMenuItem, Me.RemoveColumnToolStripMenuItem, Me.CutColumnToolStripMenuItem, Me.PasteColumnsToolStripMenuItem, Me.ColumnWidthToolStripMenuItem, Me.MoveColumnLeftToolStripMenuItem, Me.MoveColumnRightToolStripMenuItem, Me.DefaultColumnsToolStripMenuItem, Me.DefaultColumnTitlesToolStripMenuItem, Me.SortToolStripMenuItem, Me.ToolStripSeparator1, Me.FormatCellsToolStripMenuItem, Me.ToolStripSeparator21, Me.FieldManagerToolStripMenuItem})
        Me.ContextMenuMinuteHeaders.Name = "ContextMenuMinuteHeaders"
        resources.ApplyResources(Me.ContextMenuMinuteHeaders, "ContextMenuMinuteHeaders")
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
        'DefaultColumnsToolStripMenuItem
        '
        resources.ApplyResources(Me.DefaultColumnsToolStripMenuItem, "DefaultColumnsToolStripMenuItem")
        Me.DefaultColumnsToolStripMenuItem.Name = "DefaultColumnsToolStripMenuItem"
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
        'FieldManagerToolStripMenuItem
        '
        resources.ApplyResources(Me.FieldManagerToolStripMenuItem, "FieldManagerToolStripMenuItem")
        Me.FieldManagerToolStripMenuItem.Name = "FieldManagerToolStripMenuItem"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "double_arrow_right.png")
        Me.ImageList1.Images.SetKeyName(1, "double_arrow_left.png")
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.btnClearTreeFilters)
        Me.pnlLeft.Controls.Add(Me.chkEnableTreeMultiSelect)
        Me.pnlLeft.Controls.Add(Me.cmbTreeFilter)
        Me.pnlLeft.Controls.Add(Me.tw)
        resources.ApplyResources(Me.pnlLeft, "pnlLeft")
        Me.pnlLeft.Name = "pnlLeft"
        '
        'btnClearTreeFilters
        '
        resources.ApplyResources(Me.btnClearTreeFilters, "btnClearTreeFilters")
        Me.btnClearTreeFilters.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnClearTreeFilters.Id = "c6f596d7-017f-4545-a7ef-bfa5cee72d39"
        Me.btnClearTreeFilters.Name = "btnClearTreeFilters"
        Me.btnClearTreeFilters.ScreenTip.Caption = resources.GetString("btnClearTreeFilters.ScreenTip.Caption")
        Me.btnClearTreeFilters.ScreenTip.Text = resources.GetString("btnClearTreeFilters.ScreenTip.Text")
        Me.btnClearTreeFilters.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.eraser)})
        '
        'chkEnableTreeMultiSelect
        '
        resources.ApplyResources(Me.chkEnableTreeMultiSelect, "chkEnableTreeMultiSelect")
        Me.chkEnableTreeMultiSelect.Name = "chkEnableTreeMultiSelect"
        Me.ToolTip1.SetToolTip(Me.chkEnableTreeMultiSelect, resources.GetString("chkEnableTreeMultiSelect.ToolTip"))
        Me.chkEnableTreeMultiSelect.UseVisualStyleBackColor = true
        '
        'cmbTreeFilter
        '
        resources.ApplyResources(Me.cmbTreeFilter, "cmbTreeFilter")
        Me.cmbTreeFilter.FormattingEnabled = false
        Me.cmbTreeFilter.Id = "4699f860-c168-4dba-89bc-462dcc07aeb7"
        Me.cmbTreeFilter.Name = "cmbTreeFilter"
        Me.cmbTreeFilter.ScreenTip.Caption = resources.GetString("cmbTreeFilter.ScreenTip.Caption")
        Me.cmbTreeFilter.ScreenTip.Image = My.Resources.Resources.WarningEnabled
        Me.cmbTreeFilter.ScreenTip.Text = resources.GetString("cmbTreeFilter.ScreenTip.Text")
        Me.cmbTreeFilter.TextEditorWidth = 51
        '
        'Splitter1
        '
        resources.ApplyResources(Me.Splitter1, "Splitter1")
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.TabStop = false
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.lblPosition)
        Me.pnlRight.Controls.Add(Me.wbViewEmbedded)
        Me.pnlRight.Controls.Add(Me.VScrollBar1)
        Me.pnlRight.Controls.Add(Me.tlpDetails)
        Me.pnlRight.Controls.Add(Me.flpFilter)
        resources.ApplyResources(Me.pnlRight, "pnlRight")
        Me.pnlRight.Name = "pnlRight"
        '
        'wbViewEmbedded
        '
        Me.wbViewEmbedded.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.wbViewEmbedded.AllowChartExplorer = false
        Me.wbViewEmbedded.AllowEditCommands = false
        Me.wbViewEmbedded.AllowRangeExplorer = false
        Me.wbViewEmbedded.AllowShapeExplorer = false
        Me.wbViewEmbedded.AllowWorkbookDesigner = false
        Me.wbViewEmbedded.AllowWorkbookExplorer = false
        Me.wbViewEmbedded.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.wbViewEmbedded.FormulaBar = Nothing
        resources.ApplyResources(Me.wbViewEmbedded, "wbViewEmbedded")
        Me.wbViewEmbedded.Name = "wbViewEmbedded"
        Me.wbViewEmbedded.WorkbookSetState = resources.GetString("wbViewEmbedded.WorkbookSetState")
        '
        'Timer2
        '
        '
        'Panel2
        '
        Me.Panel2.CommandName = "C1"
        Me.Panel2.Controls.Add(Me.btnSimpleFilter)
        Me.Panel2.Controls.Add(Me.lblLang)
        Me.Panel2.Controls.Add(Me.cmbLanguages)
        Me.Panel2.Controls.Add(Me.cmbFilter)
        Me.Panel2.Controls.Add(Me.btnClearFilters)
        Me.Panel2.Controls.Add(Me.txtField)
        Me.Panel2.Controls.Add(Me.btnField)
        Me.Panel2.Controls.Add(Me.btnReducedView)
        Me.Panel2.Controls.Add(Me.btnStandardView)
        Me.Panel2.Controls.Add(Me.btnIns)
        Me.Panel2.Controls.Add(Me.btnCancelSelection)
        Me.Panel2.Controls.Add(Me.btnInsWithReplace)
        Me.Panel2.Controls.Add(Me.btnExport)
        Me.Panel2.Controls.Add(Me.btnSelectArtDB)
        Me.Panel2.Controls.Add(Me.btnEditingView)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'btnSimpleFilter
        '
        Me.btnSimpleFilter.CommandName = "C5"
        Me.btnSimpleFilter.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnSimpleFilter.Id = "b49de0db-2076-442c-89b4-15ddd470a79a"
        Me.btnSimpleFilter.ImageToTextSpace = 0
        Me.btnSimpleFilter.KeyTip = "3"
        resources.ApplyResources(Me.btnSimpleFilter, "btnSimpleFilter")
        Me.btnSimpleFilter.Name = "btnSimpleFilter"
        Me.btnSimpleFilter.ScreenTip.Caption = resources.GetString("btnSimpleFilter.ScreenTip.Caption")
        Me.btnSimpleFilter.ScreenTip.Text = resources.GetString("btnSimpleFilter.ScreenTip.Text")
        Me.btnSimpleFilter.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.WarningEnabled)})
        '
        'lblLang
        '
        resources.ApplyResources(Me.lblLang, "lblLang")
        Me.lblLang.Name = "lblLang"
        '
        'cmbLanguages
        '
        Me.cmbLanguages.Editable = false
        Me.cmbLanguages.FormattingEnabled = false
        Me.cmbLanguages.Id = "0d18bf11-fcdd-4f4d-a312-ad16bcadc2d4"
        resources.ApplyResources(Me.cmbLanguages, "cmbLanguages")
        Me.cmbLanguages.Name = "cmbLanguages"
        Me.cmbLanguages.TextEditorWidth = 126
        '
        'cmbFilter
        '
        Me.cmbFilter.FormattingEnabled = false
        Me.cmbFilter.Id = "83d6cdd8-6be0-43f6-8838-f542c275d4a5"
        resources.ApplyResources(Me.cmbFilter, "cmbFilter")
        Me.cmbFilter.Name = "cmbFilter"
        Me.cmbFilter.ScreenTip.Caption = resources.GetString("cmbFilter.ScreenTip.Caption")
        Me.cmbFilter.ScreenTip.Image = My.Resources.Resources.WarningEnabled
        Me.cmbFilter.ScreenTip.Text = resources.GetString("cmbFilter.ScreenTip.Text")
        Me.cmbFilter.TextEditorWidth = 126
        '
        'btnClearFilters
        '
        Me.btnClearFilters.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnClearFilters.Id = "d28ff5f8-4b9c-4206-996e-6fcfdb4ca10d"
        resources.ApplyResources(Me.btnClearFilters, "btnClearFilters")
        Me.btnClearFilters.Name = "btnClearFilters"
        Me.btnClearFilters.ScreenTip.Caption = resources.GetString("btnClearFilters.ScreenTip.Caption")
        Me.btnClearFilters.ScreenTip.Text = resources.GetString("btnClearFilters.ScreenTip.Text")
        '
        'txtField
        '
        Me.txtField.Id = "7fa58bfa-35b3-4b5f-8c07-2d60771c074c"
        resources.ApplyResources(Me.txtField, "txtField")
        Me.txtField.Name = "txtField"
        Me.txtField.TextEditorWidth = 311
        '
        'btnField
        '
        Me.btnField.BackColor = System.Drawing.SystemColors.Window
        Me.btnField.FlatStyle = Elegant.Ui.FlatStyle.Popup
        resources.ApplyResources(Me.btnField, "btnField")
        Me.btnField.Id = "606dfe2c-87a7-4f93-97bb-38c3936afbb4"
        Me.btnField.Name = "btnField"
        Me.btnField.ScreenTip.Caption = resources.GetString("btnField.ScreenTip.Caption")
        Me.btnField.ScreenTip.Text = resources.GetString("btnField.ScreenTip.Text")
        Me.btnField.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnReducedView
        '
        Me.btnReducedView.CommandName = "C5"
        Me.btnReducedView.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnReducedView.Id = "4c0a20da-e8ae-4485-8d30-08d6f4d8d80a"
        Me.btnReducedView.ImageToTextSpace = 0
        Me.btnReducedView.KeyTip = "3"
        resources.ApplyResources(Me.btnReducedView, "btnReducedView")
        Me.btnReducedView.Name = "btnReducedView"
        Me.btnReducedView.ScreenTip.Caption = resources.GetString("btnReducedView.ScreenTip.Caption")
        Me.btnReducedView.ScreenTip.Text = resources.GetString("btnReducedView.ScreenTip.Text")
        Me.btnReducedView.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.reduce)})
        '
        'btnStandardView
        '
        Me.btnStandardView.CommandName = "C5"
        Me.btnStandardView.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnStandardView.Id = "ab674c1e-3ba2-4c59-aeb2-42887b25a529"
        Me.btnStandardView.ImageToTextSpace = 0
        Me.btnStandardView.KeyTip = "3"
        resources.ApplyResources(Me.btnStandardView, "btnStandardView")
        Me.btnStandardView.Name = "btnStandardView"
        Me.btnStandardView.ScreenTip.Caption = resources.GetString("btnStandardView.ScreenTip.Caption")
        Me.btnStandardView.ScreenTip.Text = resources.GetString("btnStandardView.ScreenTip.Text")
        Me.btnStandardView.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", My.Resources.Resources.extended)})
        '
        'btnIns
        '
        Me.btnIns.CommandName = "C5"
        Me.btnIns.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnIns.Id = "eb1ac02a-ebd8-4eb6-8c0e-063b3e6363d6"
        Me.btnIns.ImageToTextSpace = 0
        Me.btnIns.KeyTip = "3"
        resources.ApplyResources(Me.btnIns, "btnIns")
        Me.btnIns.Name = "btnIns"
        Me.btnIns.ScreenTip.Caption = resources.GetString("btnIns.ScreenTip.Caption")
        Me.btnIns.ScreenTip.Text = resources.GetString("btnIns.ScreenTip.Text")
        Me.btnIns.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnIns.SmallImages.Images"),Image))})
        '
        'btnCancelSelection
        '
        Me.btnCancelSelection.CommandName = "C5"
        Me.btnCancelSelection.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnCancelSelection.Id = "3eca9ba1-7f6b-4945-acbc-611e3bc345ab"
        Me.btnCancelSelection.ImageToTextSpace = 0
        Me.btnCancelSelection.KeyTip = "3"
        resources.ApplyResources(Me.btnCancelSelection, "btnCancelSelection")
        Me.btnCancelSelection.Name = "btnCancelSelection"
        Me.btnCancelSelection.ScreenTip.Caption = resources.GetString("btnCancelSelection.ScreenTip.Caption")
        Me.btnCancelSelection.ScreenTip.Text = resources.GetString("btnCancelSelection.ScreenTip.Text")
        Me.btnCancelSelection.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnCancelSelection.SmallImages.Images"),Image))})
        '
        'btnInsWithReplace
        '
        Me.btnInsWithReplace.CommandName = "C5"
        Me.btnInsWithReplace.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnInsWithReplace.Id = "9be9a429-65ce-4fb1-ba2a-1ead5a336c01"
        Me.btnInsWithReplace.KeyTip = "3"
        resources.ApplyResources(Me.btnInsWithReplace, "btnInsWithReplace")
        Me.btnInsWithReplace.Name = "btnInsWithReplace"
        Me.btnInsWithReplace.ScreenTip.Caption = resources.GetString("btnInsWithReplace.ScreenTip.Caption")
        Me.btnInsWithReplace.ScreenTip.Text = resources.GetString("btnInsWithReplace.ScreenTip.Text")
        Me.btnInsWithReplace.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInsWithReplace.SmallImages.Images"),Image))})
        '
        'btnExport
        '
        Me.btnExport.CommandName = "C2"
        Me.btnExport.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnExport.Id = "220ec44e-f4e4-44db-baaa-cf0104650c7d"
        Me.btnExport.KeyTip = "2"
        resources.ApplyResources(Me.btnExport, "btnExport")
        Me.btnExport.Name = "btnExport"
        Me.btnExport.ScreenTip.Caption = resources.GetString("btnExport.ScreenTip.Caption")
        Me.btnExport.ScreenTip.Text = resources.GetString("btnExport.ScreenTip.Text")
        Me.btnExport.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnExport.SmallImages.Images"),Image))})
        '
        'btnSelectArtDB
        '
        Me.btnSelectArtDB.CommandName = "C7"
        Me.btnSelectArtDB.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnSelectArtDB.Id = "b3e4ead1-2965-42d8-b7cc-0fc7ecaf43b0"
        Me.btnSelectArtDB.KeyTip = "3"
        resources.ApplyResources(Me.btnSelectArtDB, "btnSelectArtDB")
        Me.btnSelectArtDB.Name = "btnSelectArtDB"
        Me.btnSelectArtDB.ScreenTip.Caption = resources.GetString("btnSelectArtDB.ScreenTip.Caption")
        Me.btnSelectArtDB.ScreenTip.Text = resources.GetString("btnSelectArtDB.ScreenTip.Text")
        Me.btnSelectArtDB.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnSelectArtDB.SmallImages.Images"),Image))})
        '
        'btnEditingView
        '
        Me.btnEditingView.CommandName = "C6"
        Me.btnEditingView.FlatStyle = Elegant.Ui.FlatStyle.Popup
        Me.btnEditingView.ForeColor = System.Drawing.SystemColors.Control
        Me.btnEditingView.Id = "50351628-bffd-4414-9c25-da626e6f27c1"
        Me.btnEditingView.ImageToTextSpace = 0
        Me.btnEditingView.KeyTip = "3"
        resources.ApplyResources(Me.btnEditingView, "btnEditingView")
        Me.btnEditingView.Name = "btnEditingView"
        Me.btnEditingView.ScreenTip.Caption = resources.GetString("btnEditingView.ScreenTip.Caption")
        Me.btnEditingView.ScreenTip.Text = resources.GetString("btnEditingView.ScreenTip.Text")
        Me.btnEditingView.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnEditingView.SmallImages.Images"),Image))})
        '
        'frmArticleManager
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.pnlRight)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.pnlLeft)
        Me.Controls.Add(Me.Panel2)
        Me.KeyPreview = true
        Me.Name = "frmArticleManager"
        Me.ContextMenuMinuteHeaders.ResumeLayout(false)
        Me.pnlLeft.ResumeLayout(false)
        Me.pnlLeft.PerformLayout
        Me.pnlRight.ResumeLayout(false)
        Me.pnlRight.PerformLayout
        Me.Panel2.ResumeLayout(false)
        Me.Panel2.PerformLayout
        Me.ResumeLayout(false)

End Sub
    Friend WithEvents tlpDetails As TableLayoutPanel
    Friend WithEvents flpFilter As FlowLayoutPanel
    Friend WithEvents tw As TreeView
    Friend WithEvents ContextMenuMinuteHeaders As ContextMenuStrip
    Friend WithEvents InsertColumnToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InsertSetOfFieldsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents RemoveColumnToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CutColumnToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteColumnsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ColumnWidthToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MoveColumnLeftToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MoveColumnRightToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DefaultColumnsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator21 As ToolStripSeparator
    Friend WithEvents FieldManagerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents lblPosition As Label
    Friend WithEvents VScrollBar1 As VScrollBar
    Friend WithEvents SortToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents pnlLeft As Panel
    Friend WithEvents Splitter1 As Splitter
    Friend WithEvents pnlRight As Panel
    Friend WithEvents Timer2 As Timer
    Friend WithEvents DefaultColumnTitlesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Panel2 As Elegant.Ui.Panel
    Private WithEvents btnExport As Elegant.Ui.Button
    Private WithEvents btnSelectArtDB As Elegant.Ui.Button
    Private WithEvents btnEditingView As Elegant.Ui.Button
    Private WithEvents btnCancelSelection As Elegant.Ui.Button
    Private WithEvents btnInsWithReplace As Elegant.Ui.Button
    Private WithEvents btnIns As Elegant.Ui.Button
    Private WithEvents btnReducedView As Elegant.Ui.Button
    Private WithEvents btnStandardView As Elegant.Ui.Button
    Friend WithEvents btnField As Elegant.Ui.Button
    Friend WithEvents txtField As Elegant.Ui.TextBox
    Friend WithEvents btnClearFilters As Elegant.Ui.Button
    Friend WithEvents cmbFilter As Elegant.Ui.ComboBox
    Friend WithEvents cmbLanguages As Elegant.Ui.ComboBox
    Friend WithEvents lblLang As Elegant.Ui.Label
    Friend WithEvents wbViewEmbedded As MelneRia.MyWorkbookView
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents FormatCellsToolStripMenuItem As ToolStripMenuItem
    Private WithEvents btnSimpleFilter As Elegant.Ui.ToggleButton
    Friend WithEvents chkEnableTreeMultiSelect As CheckBox
    Friend WithEvents cmbTreeFilter As Elegant.Ui.ComboBox
    Friend WithEvents btnClearTreeFilters As Elegant.Ui.Button
    Friend WithEvents ToolTip1 As ToolTip
End Class
