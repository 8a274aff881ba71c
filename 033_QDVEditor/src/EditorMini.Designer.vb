Partial Class EditorMini
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditorMini))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.TreeView2 = New System.Windows.Forms.TreeView()
        Me.trScope = New System.Windows.Forms.TreeView()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ShapeContainer7 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape8 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LstEvents = New System.Windows.Forms.ListBox()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.LblVerbs = New System.Windows.Forms.Label()
        Me.ShapeContainer8 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape9 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LstVerbs = New System.Windows.Forms.ListBox()
        Me.cmEditors = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.imageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ProjImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlCenter = New System.Windows.Forms.Panel()
        Me.pnlEditor = New System.Windows.Forms.Panel()
        Me.EditEN = New Veldevik.Editor.SyntaxEdit(Me.components)
        Me.pnlUp = New System.Windows.Forms.Panel()
        Me.RequestOrEventNameLbl = New System.Windows.Forms.Label()
        Me.progTick = New System.Windows.Forms.ProgressBar()
        Me.btnProceed = New System.Windows.Forms.Button()
        Me.Splitter2 = New System.Windows.Forms.Splitter()
        Me.lvErrors = New System.Windows.Forms.ListView()
        Me.columnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.columnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.columnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.cmNewRequests = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmNewRequest = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmSaveRequest = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveInEstimateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveInFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmImportRequest = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmLoadRequest = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmDeleteRequest = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmRenameRequest = New System.Windows.Forms.ToolStripMenuItem()
        Me.Parser1 = New Veldevik.Syntax.Parser()
        Me.cmMacroFile = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mmuItmDeleteFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlBottom = New System.Windows.Forms.Panel()
        Me.ButtonStopRequest = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ButtonRunRequest = New System.Windows.Forms.Button()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.BtnExport = New System.Windows.Forms.Button()
        Me.btnImport = New System.Windows.Forms.Button()
        Me.btnNewRequests = New System.Windows.Forms.Button()
        Me.btnSaveRequests = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ShapeContainer6 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape7 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.tbTabs = New System.Windows.Forms.TabControl()
        Me.TabFiles = New System.Windows.Forms.TabPage()
        Me.Panel8 = New System.Windows.Forms.Panel()
        Me.LstFiles = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader()
        Me.ImlFiles = New System.Windows.Forms.ImageList(Me.components)
        Me.TabEvents = New System.Windows.Forms.TabPage()
        Me.TabMacros = New System.Windows.Forms.TabPage()
        Me.LstMacros = New System.Windows.Forms.ListView()
        Me.ColumnHeader15 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader18 = New System.Windows.Forms.ColumnHeader()
        Me.TabConditions = New System.Windows.Forms.TabPage()
        Me.PnlBottomTab1 = New System.Windows.Forms.Panel()
        Me.lstConditions = New System.Windows.Forms.ListBox()
        Me.PnlTopTab1 = New System.Windows.Forms.Panel()
        Me.LblConditions = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.TabVerbs = New System.Windows.Forms.TabPage()
        Me.TabFields = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.LstFields = New System.Windows.Forms.ListView()
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader10 = New System.Windows.Forms.ColumnHeader()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.TabVariables = New System.Windows.Forms.TabPage()
        Me.LstGlobalVariables = New System.Windows.Forms.ListView()
        Me.ColumnHeader11 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader12 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader13 = New System.Windows.Forms.ColumnHeader()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer4 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.TabScope = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.LblScope = New System.Windows.Forms.Label()
        Me.LblBlueScope = New System.Windows.Forms.Label()
        Me.ShapeContainer5 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.tsClassDeclaration = New Veldevik.Editor.TextSource.TextSource(Me.components)
        Me.tsClassEnd = New Veldevik.Editor.TextSource.TextSource(Me.components)
        Me.tsMethodBody = New Veldevik.Editor.TextSource.TextSource(Me.components)
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.NavigationBarGroupItemsContainer1 = New Elegant.Ui.NavigationBarGroupItemsContainer()
        Me.NavigationBarItem1 = New Elegant.Ui.NavigationBarItem()
        Me.NavigationBarItem2 = New Elegant.Ui.NavigationBarItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Dim themeSelector1 As New Elegant.Ui.ThemeSelector(Me.components)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.pnlCenter.SuspendLayout()
        Me.pnlEditor.SuspendLayout()
        Me.pnlUp.SuspendLayout()
        Me.cmNewRequests.SuspendLayout()
        Me.cmMacroFile.SuspendLayout()
        Me.pnlBottom.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.tbTabs.SuspendLayout()
        Me.TabFiles.SuspendLayout()
        Me.Panel8.SuspendLayout()
        Me.TabEvents.SuspendLayout()
        Me.TabMacros.SuspendLayout()
        Me.TabConditions.SuspendLayout()
        Me.PnlBottomTab1.SuspendLayout()
        Me.PnlTopTab1.SuspendLayout()
        Me.TabVerbs.SuspendLayout()
        Me.TabFields.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabVariables.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.TabScope.SuspendLayout()
        Me.Panel4.SuspendLayout()
        CType(Me.NavigationBarGroupItemsContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NavigationBarGroupItemsContainer1, System.Windows.Forms.Control).SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        resources.ApplyResources(Me.SplitContainer1, "SplitContainer1")
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.TreeView2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.trScope)
        '
        'TreeView2
        '
        Me.TreeView2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeView2.CheckBoxes = True
        resources.ApplyResources(Me.TreeView2, "TreeView2")
        Me.TreeView2.Name = "TreeView2"
        '
        'trScope
        '
        Me.trScope.BorderStyle = System.Windows.Forms.BorderStyle.None
        resources.ApplyResources(Me.trScope, "trScope")
        Me.trScope.ImageList = Me.ImageList2
        Me.trScope.Name = "trScope"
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
        '
        'SplitContainer2
        '
        resources.ApplyResources(Me.SplitContainer2, "SplitContainer2")
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.Panel3)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.LstEvents)
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Label4)
        Me.Panel3.Controls.Add(Me.ShapeContainer7)
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.Name = "Panel3"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.Name = "Label4"
        '
        'ShapeContainer7
        '
        resources.ApplyResources(Me.ShapeContainer7, "ShapeContainer7")
        Me.ShapeContainer7.Name = "ShapeContainer7"
        Me.ShapeContainer7.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape8})
        Me.ShapeContainer7.TabStop = False
        '
        'LineShape8
        '
        resources.ApplyResources(Me.LineShape8, "LineShape8")
        Me.LineShape8.Name = "LineShape8"
        '
        'LstEvents
        '
        resources.ApplyResources(Me.LstEvents, "LstEvents")
        Me.LstEvents.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.LstEvents.FormattingEnabled = True
        Me.LstEvents.Name = "LstEvents"
        Me.LstEvents.Sorted = True
        '
        'SplitContainer3
        '
        resources.ApplyResources(Me.SplitContainer3, "SplitContainer3")
        Me.SplitContainer3.Name = "SplitContainer3"
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.Panel6)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.LstVerbs)
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.LblVerbs)
        Me.Panel6.Controls.Add(Me.ShapeContainer8)
        resources.ApplyResources(Me.Panel6, "Panel6")
        Me.Panel6.Name = "Panel6"
        '
        'LblVerbs
        '
        resources.ApplyResources(Me.LblVerbs, "LblVerbs")
        Me.LblVerbs.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblVerbs.Name = "LblVerbs"
        '
        'ShapeContainer8
        '
        resources.ApplyResources(Me.ShapeContainer8, "ShapeContainer8")
        Me.ShapeContainer8.Name = "ShapeContainer8"
        Me.ShapeContainer8.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape9})
        Me.ShapeContainer8.TabStop = False
        '
        'LineShape9
        '
        resources.ApplyResources(Me.LineShape9, "LineShape9")
        Me.LineShape9.Name = "LineShape1"
        '
        'LstVerbs
        '
        Me.LstVerbs.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.LstVerbs, "LstVerbs")
        Me.LstVerbs.FormattingEnabled = True
        Me.LstVerbs.Name = "LstVerbs"
        Me.LstVerbs.Sorted = True
        '
        'cmEditors
        '
        Me.cmEditors.Name = "cmEditors"
        resources.ApplyResources(Me.cmEditors, "cmEditors")
        '
        'imageList
        '
        Me.imageList.ImageStream = CType(resources.GetObject("imageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageList.TransparentColor = System.Drawing.Color.Transparent
        Me.imageList.Images.SetKeyName(0, "Unit.bmp")
        Me.imageList.Images.SetKeyName(1, "")
        Me.imageList.Images.SetKeyName(2, "")
        Me.imageList.Images.SetKeyName(3, "")
        Me.imageList.Images.SetKeyName(4, "")
        Me.imageList.Images.SetKeyName(5, "")
        Me.imageList.Images.SetKeyName(6, "")
        Me.imageList.Images.SetKeyName(7, "")
        Me.imageList.Images.SetKeyName(8, "")
        Me.imageList.Images.SetKeyName(9, "")
        Me.imageList.Images.SetKeyName(10, "")
        Me.imageList.Images.SetKeyName(11, "")
        Me.imageList.Images.SetKeyName(12, "")
        Me.imageList.Images.SetKeyName(13, "")
        Me.imageList.Images.SetKeyName(14, "")
        Me.imageList.Images.SetKeyName(15, "")
        Me.imageList.Images.SetKeyName(16, "")
        Me.imageList.Images.SetKeyName(17, "")
        Me.imageList.Images.SetKeyName(18, "")
        Me.imageList.Images.SetKeyName(19, "")
        Me.imageList.Images.SetKeyName(20, "")
        Me.imageList.Images.SetKeyName(21, "")
        Me.imageList.Images.SetKeyName(22, "")
        Me.imageList.Images.SetKeyName(23, "")
        Me.imageList.Images.SetKeyName(24, "")
        Me.imageList.Images.SetKeyName(25, "")
        Me.imageList.Images.SetKeyName(26, "")
        Me.imageList.Images.SetKeyName(27, "")
        Me.imageList.Images.SetKeyName(28, "")
        Me.imageList.Images.SetKeyName(29, "")
        Me.imageList.Images.SetKeyName(30, "")
        Me.imageList.Images.SetKeyName(31, "")
        Me.imageList.Images.SetKeyName(32, "")
        Me.imageList.Images.SetKeyName(33, "")
        Me.imageList.Images.SetKeyName(34, "")
        Me.imageList.Images.SetKeyName(35, "")
        Me.imageList.Images.SetKeyName(36, "")
        Me.imageList.Images.SetKeyName(37, "")
        Me.imageList.Images.SetKeyName(38, "")
        Me.imageList.Images.SetKeyName(39, "")
        Me.imageList.Images.SetKeyName(40, "")
        Me.imageList.Images.SetKeyName(41, "")
        Me.imageList.Images.SetKeyName(42, "")
        Me.imageList.Images.SetKeyName(43, "error.bmp")
        Me.imageList.Images.SetKeyName(44, "")
        Me.imageList.Images.SetKeyName(45, "CompileProject.bmp")
        '
        'ProjImageList
        '
        Me.ProjImageList.ImageStream = CType(resources.GetObject("ProjImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ProjImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ProjImageList.Images.SetKeyName(0, "ProjectIcon.png")
        Me.ProjImageList.Images.SetKeyName(1, "FolderIcon.png")
        Me.ProjImageList.Images.SetKeyName(2, "ModuleIcon.png")
        Me.ProjImageList.Images.SetKeyName(3, "ClassIcon.png")
        Me.ProjImageList.Images.SetKeyName(4, "FormIcon.png")
        Me.ProjImageList.Images.SetKeyName(5, "ReportIcon.png")
        Me.ProjImageList.Images.SetKeyName(6, "CompileProject.png")
        '
        'pnlCenter
        '
        Me.pnlCenter.Controls.Add(Me.pnlEditor)
        Me.pnlCenter.Controls.Add(Me.pnlUp)
        Me.pnlCenter.Controls.Add(Me.Splitter2)
        Me.pnlCenter.Controls.Add(Me.lvErrors)
        resources.ApplyResources(Me.pnlCenter, "pnlCenter")
        Me.pnlCenter.Name = "pnlCenter"
        '
        'pnlEditor
        '
        Me.pnlEditor.BackColor = System.Drawing.SystemColors.Control
        Me.pnlEditor.Controls.Add(Me.EditEN)
        resources.ApplyResources(Me.pnlEditor, "pnlEditor")
        Me.pnlEditor.Name = "pnlEditor"
        '
        'EditEN
        '
        Me.EditEN.BackColor = System.Drawing.SystemColors.Window
        Me.EditEN.Cursor = System.Windows.Forms.Cursors.IBeam
        resources.ApplyResources(Me.EditEN, "EditEN")
        Me.EditEN.Name = "EditEN"
        '
        'pnlUp
        '
        Me.pnlUp.BackColor = System.Drawing.SystemColors.Control
        Me.pnlUp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlUp.Controls.Add(Me.RequestOrEventNameLbl)
        Me.pnlUp.Controls.Add(Me.progTick)
        Me.pnlUp.Controls.Add(Me.btnProceed)
        resources.ApplyResources(Me.pnlUp, "pnlUp")
        Me.pnlUp.Name = "pnlUp"
        '
        'RequestOrEventNameLbl
        '
        resources.ApplyResources(Me.RequestOrEventNameLbl, "RequestOrEventNameLbl")
        Me.RequestOrEventNameLbl.ForeColor = System.Drawing.Color.SteelBlue
        Me.RequestOrEventNameLbl.Name = "RequestOrEventNameLbl"
        '
        'progTick
        '
        resources.ApplyResources(Me.progTick, "progTick")
        Me.progTick.Name = "progTick"
        '
        'btnProceed
        '
        resources.ApplyResources(Me.btnProceed, "btnProceed")
        Me.btnProceed.Name = "btnProceed"
        Me.btnProceed.UseVisualStyleBackColor = True
        '
        'Splitter2
        '
        resources.ApplyResources(Me.Splitter2, "Splitter2")
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.TabStop = False
        '
        'lvErrors
        '
        Me.lvErrors.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.columnHeader1, Me.columnHeader2, Me.columnHeader3, Me.ColumnHeader4})
        resources.ApplyResources(Me.lvErrors, "lvErrors")
        Me.lvErrors.FullRowSelect = True
        Me.lvErrors.GridLines = True
        Me.lvErrors.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvErrors.MultiSelect = False
        Me.lvErrors.Name = "lvErrors"
        Me.lvErrors.SmallImageList = Me.imageList
        Me.lvErrors.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvErrors.UseCompatibleStateImageBehavior = False
        Me.lvErrors.View = System.Windows.Forms.View.Details
        '
        'columnHeader1
        '
        resources.ApplyResources(Me.columnHeader1, "columnHeader1")
        '
        'columnHeader2
        '
        resources.ApplyResources(Me.columnHeader2, "columnHeader2")
        '
        'columnHeader3
        '
        resources.ApplyResources(Me.columnHeader3, "columnHeader3")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'cmNewRequests
        '
        resources.ApplyResources(Me.cmNewRequests, "cmNewRequests")
        Me.cmNewRequests.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmNewRequest, Me.cmSaveRequest, Me.cmImportRequest, Me.cmLoadRequest, Me.cmDeleteRequest, Me.ToolStripSeparator1, Me.cmRenameRequest})
        Me.cmNewRequests.Name = "cmProjectVersion"
        '
        'cmNewRequest
        '
        Me.cmNewRequest.Image = Global.QDV_Editor.My.Resources.Resources.Requete_New_16
        Me.cmNewRequest.Name = "cmNewRequest"
        resources.ApplyResources(Me.cmNewRequest, "cmNewRequest")
        '
        'cmSaveRequest
        '
        Me.cmSaveRequest.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveInEstimateToolStripMenuItem, Me.SaveInFileToolStripMenuItem})
        Me.cmSaveRequest.Name = "cmSaveRequest"
        resources.ApplyResources(Me.cmSaveRequest, "cmSaveRequest")
        '
        'SaveInEstimateToolStripMenuItem
        '
        Me.SaveInEstimateToolStripMenuItem.Image = Global.QDV_Editor.My.Resources.Resources.Requete_save_16
        Me.SaveInEstimateToolStripMenuItem.Name = "SaveInEstimateToolStripMenuItem"
        resources.ApplyResources(Me.SaveInEstimateToolStripMenuItem, "SaveInEstimateToolStripMenuItem")
        '
        'SaveInFileToolStripMenuItem
        '
        Me.SaveInFileToolStripMenuItem.Image = Global.QDV_Editor.My.Resources.Resources.Requete_Save_out_16
        Me.SaveInFileToolStripMenuItem.Name = "SaveInFileToolStripMenuItem"
        resources.ApplyResources(Me.SaveInFileToolStripMenuItem, "SaveInFileToolStripMenuItem")
        '
        'cmImportRequest
        '
        Me.cmImportRequest.Image = Global.QDV_Editor.My.Resources.Resources.Requete_out_16
        Me.cmImportRequest.Name = "cmImportRequest"
        resources.ApplyResources(Me.cmImportRequest, "cmImportRequest")
        '
        'cmLoadRequest
        '
        Me.cmLoadRequest.Image = Global.QDV_Editor.My.Resources.Resources.Requete_Load_16
        Me.cmLoadRequest.Name = "cmLoadRequest"
        resources.ApplyResources(Me.cmLoadRequest, "cmLoadRequest")
        '
        'cmDeleteRequest
        '
        Me.cmDeleteRequest.Image = Global.QDV_Editor.My.Resources.Resources.Requete_delete_16
        Me.cmDeleteRequest.Name = "cmDeleteRequest"
        resources.ApplyResources(Me.cmDeleteRequest, "cmDeleteRequest")
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        resources.ApplyResources(Me.ToolStripSeparator1, "ToolStripSeparator1")
        '
        'cmRenameRequest
        '
        Me.cmRenameRequest.Name = "cmRenameRequest"
        resources.ApplyResources(Me.cmRenameRequest, "cmRenameRequest")
        '
        'Parser1
        '
        Me.Parser1.XmlScheme = "<?xml version=""1.0"" encoding=""utf-16""?>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<LexScheme xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xml" &
    "ns:xsd=""http://www.w3.org/2001/XMLSchema"">" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  <Version>1.5</Version>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "</Lex" &
    "Scheme>"
        '
        'cmMacroFile
        '
        Me.cmMacroFile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mmuItmDeleteFile})
        Me.cmMacroFile.Name = "cmMacroFile"
        resources.ApplyResources(Me.cmMacroFile, "cmMacroFile")
        '
        'mmuItmDeleteFile
        '
        Me.mmuItmDeleteFile.Name = "mmuItmDeleteFile"
        resources.ApplyResources(Me.mmuItmDeleteFile, "mmuItmDeleteFile")
        '
        'pnlBottom
        '
        Me.pnlBottom.Controls.Add(Me.ButtonStopRequest)
        Me.pnlBottom.Controls.Add(Me.ProgressBar1)
        Me.pnlBottom.Controls.Add(Me.ButtonRunRequest)
        Me.pnlBottom.Controls.Add(Me.Panel9)
        Me.pnlBottom.Controls.Add(Me.btnCancel)
        resources.ApplyResources(Me.pnlBottom, "pnlBottom")
        Me.pnlBottom.Name = "pnlBottom"
        '
        'ButtonStopRequest
        '
        resources.ApplyResources(Me.ButtonStopRequest, "ButtonStopRequest")
        Me.ButtonStopRequest.Name = "ButtonStopRequest"
        Me.ButtonStopRequest.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        resources.ApplyResources(Me.ProgressBar1, "ProgressBar1")
        Me.ProgressBar1.Name = "ProgressBar1"
        '
        'ButtonRunRequest
        '
        resources.ApplyResources(Me.ButtonRunRequest, "ButtonRunRequest")
        Me.ButtonRunRequest.Name = "ButtonRunRequest"
        Me.ButtonRunRequest.UseVisualStyleBackColor = True
        '
        'Panel9
        '
        Me.Panel9.BackColor = System.Drawing.SystemColors.Window
        Me.Panel9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel9.Controls.Add(Me.btnOpen)
        Me.Panel9.Controls.Add(Me.BtnExport)
        Me.Panel9.Controls.Add(Me.btnImport)
        Me.Panel9.Controls.Add(Me.btnNewRequests)
        Me.Panel9.Controls.Add(Me.btnSaveRequests)
        Me.Panel9.Controls.Add(Me.Label7)
        Me.Panel9.Controls.Add(Me.ShapeContainer6)
        resources.ApplyResources(Me.Panel9, "Panel9")
        Me.Panel9.Name = "Panel9"
        '
        'btnOpen
        '
        resources.ApplyResources(Me.btnOpen, "btnOpen")
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'BtnExport
        '
        resources.ApplyResources(Me.BtnExport, "BtnExport")
        Me.BtnExport.Name = "BtnExport"
        Me.BtnExport.UseVisualStyleBackColor = True
        '
        'btnImport
        '
        resources.ApplyResources(Me.btnImport, "btnImport")
        Me.btnImport.Name = "btnImport"
        Me.btnImport.UseVisualStyleBackColor = True
        '
        'btnNewRequests
        '
        resources.ApplyResources(Me.btnNewRequests, "btnNewRequests")
        Me.btnNewRequests.Name = "btnNewRequests"
        Me.btnNewRequests.UseVisualStyleBackColor = True
        '
        'btnSaveRequests
        '
        resources.ApplyResources(Me.btnSaveRequests, "btnSaveRequests")
        Me.btnSaveRequests.Name = "btnSaveRequests"
        Me.btnSaveRequests.UseVisualStyleBackColor = True
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label7.Name = "Label7"
        '
        'ShapeContainer6
        '
        resources.ApplyResources(Me.ShapeContainer6, "ShapeContainer6")
        Me.ShapeContainer6.Name = "ShapeContainer6"
        Me.ShapeContainer6.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape7})
        Me.ShapeContainer6.TabStop = False
        '
        'LineShape7
        '
        resources.ApplyResources(Me.LineShape7, "LineShape7")
        Me.LineShape7.Name = "LineShape7"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.Panel5)
        Me.pnlLeft.Controls.Add(Me.Panel4)
        resources.ApplyResources(Me.pnlLeft, "pnlLeft")
        Me.pnlLeft.Name = "pnlLeft"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.tbTabs)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'tbTabs
        '
        Me.tbTabs.Controls.Add(Me.TabFiles)
        Me.tbTabs.Controls.Add(Me.TabEvents)
        Me.tbTabs.Controls.Add(Me.TabMacros)
        Me.tbTabs.Controls.Add(Me.TabConditions)
        Me.tbTabs.Controls.Add(Me.TabVerbs)
        Me.tbTabs.Controls.Add(Me.TabFields)
        Me.tbTabs.Controls.Add(Me.TabVariables)
        Me.tbTabs.Controls.Add(Me.TabScope)
        resources.ApplyResources(Me.tbTabs, "tbTabs")
        Me.tbTabs.Name = "tbTabs"
        Me.tbTabs.SelectedIndex = 0
        '
        'TabFiles
        '
        Me.TabFiles.Controls.Add(Me.Panel8)
        resources.ApplyResources(Me.TabFiles, "TabFiles")
        Me.TabFiles.Name = "TabFiles"
        Me.TabFiles.UseVisualStyleBackColor = True
        '
        'Panel8
        '
        Me.Panel8.Controls.Add(Me.LstFiles)
        resources.ApplyResources(Me.Panel8, "Panel8")
        Me.Panel8.Name = "Panel8"
        '
        'LstFiles
        '
        Me.LstFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5, Me.ColumnHeader6})
        Me.LstFiles.ContextMenuStrip = Me.cmNewRequests
        resources.ApplyResources(Me.LstFiles, "LstFiles")
        Me.LstFiles.FullRowSelect = True
        Me.LstFiles.HideSelection = False
        Me.LstFiles.LabelEdit = True
        Me.LstFiles.MultiSelect = False
        Me.LstFiles.Name = "LstFiles"
        Me.LstFiles.SmallImageList = Me.ImlFiles
        Me.LstFiles.UseCompatibleStateImageBehavior = False
        Me.LstFiles.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'ImlFiles
        '
        Me.ImlFiles.ImageStream = CType(resources.GetObject("ImlFiles.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImlFiles.TransparentColor = System.Drawing.Color.Transparent
        Me.ImlFiles.Images.SetKeyName(0, "language_de_requete_16.png")
        Me.ImlFiles.Images.SetKeyName(1, "Requete_Alias_16.png")
        Me.ImlFiles.Images.SetKeyName(2, "Requete_out_16.png")
        Me.ImlFiles.Images.SetKeyName(3, "macros_16.png")
        '
        'TabEvents
        '
        Me.TabEvents.Controls.Add(Me.SplitContainer2)
        resources.ApplyResources(Me.TabEvents, "TabEvents")
        Me.TabEvents.Name = "TabEvents"
        '
        'TabMacros
        '
        Me.TabMacros.Controls.Add(Me.LstMacros)
        resources.ApplyResources(Me.TabMacros, "TabMacros")
        Me.TabMacros.Name = "TabMacros"
        Me.TabMacros.UseVisualStyleBackColor = True
        '
        'LstMacros
        '
        Me.LstMacros.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader15, Me.ColumnHeader18})
        resources.ApplyResources(Me.LstMacros, "LstMacros")
        Me.LstMacros.FullRowSelect = True
        Me.LstMacros.HideSelection = False
        Me.LstMacros.LabelEdit = True
        Me.LstMacros.MultiSelect = False
        Me.LstMacros.Name = "LstMacros"
        Me.LstMacros.SmallImageList = Me.ImlFiles
        Me.LstMacros.UseCompatibleStateImageBehavior = False
        Me.LstMacros.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader15
        '
        resources.ApplyResources(Me.ColumnHeader15, "ColumnHeader15")
        '
        'ColumnHeader18
        '
        resources.ApplyResources(Me.ColumnHeader18, "ColumnHeader18")
        '
        'TabConditions
        '
        Me.TabConditions.Controls.Add(Me.PnlBottomTab1)
        Me.TabConditions.Controls.Add(Me.PnlTopTab1)
        resources.ApplyResources(Me.TabConditions, "TabConditions")
        Me.TabConditions.Name = "TabConditions"
        Me.TabConditions.UseVisualStyleBackColor = True
        '
        'PnlBottomTab1
        '
        Me.PnlBottomTab1.Controls.Add(Me.lstConditions)
        resources.ApplyResources(Me.PnlBottomTab1, "PnlBottomTab1")
        Me.PnlBottomTab1.Name = "PnlBottomTab1"
        '
        'lstConditions
        '
        Me.lstConditions.BackColor = System.Drawing.SystemColors.Window
        resources.ApplyResources(Me.lstConditions, "lstConditions")
        Me.lstConditions.FormattingEnabled = True
        Me.lstConditions.Name = "lstConditions"
        Me.lstConditions.Sorted = True
        '
        'PnlTopTab1
        '
        Me.PnlTopTab1.Controls.Add(Me.LblConditions)
        Me.PnlTopTab1.Controls.Add(Me.ShapeContainer2)
        resources.ApplyResources(Me.PnlTopTab1, "PnlTopTab1")
        Me.PnlTopTab1.Name = "PnlTopTab1"
        '
        'LblConditions
        '
        resources.ApplyResources(Me.LblConditions, "LblConditions")
        Me.LblConditions.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblConditions.Name = "LblConditions"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'TabVerbs
        '
        Me.TabVerbs.Controls.Add(Me.SplitContainer3)
        resources.ApplyResources(Me.TabVerbs, "TabVerbs")
        Me.TabVerbs.Name = "TabVerbs"
        Me.TabVerbs.UseVisualStyleBackColor = True
        '
        'TabFields
        '
        Me.TabFields.Controls.Add(Me.Panel2)
        Me.TabFields.Controls.Add(Me.Panel1)
        resources.ApplyResources(Me.TabFields, "TabFields")
        Me.TabFields.Name = "TabFields"
        Me.TabFields.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LstFields)
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.Name = "Panel2"
        '
        'LstFields
        '
        Me.LstFields.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader8, Me.ColumnHeader9, Me.ColumnHeader10})
        resources.ApplyResources(Me.LstFields, "LstFields")
        Me.LstFields.FullRowSelect = True
        Me.LstFields.HideSelection = False
        Me.LstFields.LabelEdit = True
        Me.LstFields.MultiSelect = False
        Me.LstFields.Name = "LstFields"
        Me.LstFields.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.LstFields.UseCompatibleStateImageBehavior = False
        Me.LstFields.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader8
        '
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'ColumnHeader10
        '
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.ShapeContainer3)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Name = "Label3"
        '
        'ShapeContainer3
        '
        resources.ApplyResources(Me.ShapeContainer3, "ShapeContainer3")
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3})
        Me.ShapeContainer3.TabStop = False
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape1"
        '
        'TabVariables
        '
        Me.TabVariables.Controls.Add(Me.LstGlobalVariables)
        Me.TabVariables.Controls.Add(Me.Panel7)
        resources.ApplyResources(Me.TabVariables, "TabVariables")
        Me.TabVariables.Name = "TabVariables"
        Me.TabVariables.UseVisualStyleBackColor = True
        '
        'LstGlobalVariables
        '
        Me.LstGlobalVariables.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader11, Me.ColumnHeader12, Me.ColumnHeader13})
        resources.ApplyResources(Me.LstGlobalVariables, "LstGlobalVariables")
        Me.LstGlobalVariables.FullRowSelect = True
        Me.LstGlobalVariables.HideSelection = False
        Me.LstGlobalVariables.LabelEdit = True
        Me.LstGlobalVariables.MultiSelect = False
        Me.LstGlobalVariables.Name = "LstGlobalVariables"
        Me.LstGlobalVariables.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.LstGlobalVariables.UseCompatibleStateImageBehavior = False
        Me.LstGlobalVariables.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader11
        '
        resources.ApplyResources(Me.ColumnHeader11, "ColumnHeader11")
        '
        'ColumnHeader12
        '
        resources.ApplyResources(Me.ColumnHeader12, "ColumnHeader12")
        '
        'ColumnHeader13
        '
        resources.ApplyResources(Me.ColumnHeader13, "ColumnHeader13")
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.Label1)
        Me.Panel7.Controls.Add(Me.ShapeContainer4)
        resources.ApplyResources(Me.Panel7, "Panel7")
        Me.Panel7.Name = "Panel7"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'ShapeContainer4
        '
        resources.ApplyResources(Me.ShapeContainer4, "ShapeContainer4")
        Me.ShapeContainer4.Name = "ShapeContainer4"
        Me.ShapeContainer4.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape4})
        Me.ShapeContainer4.TabStop = False
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape1"
        '
        'TabScope
        '
        Me.TabScope.Controls.Add(Me.SplitContainer1)
        resources.ApplyResources(Me.TabScope, "TabScope")
        Me.TabScope.Name = "TabScope"
        Me.TabScope.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.SystemColors.Window
        Me.Panel4.Controls.Add(Me.LblScope)
        Me.Panel4.Controls.Add(Me.LblBlueScope)
        Me.Panel4.Controls.Add(Me.ShapeContainer5)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'LblScope
        '
        resources.ApplyResources(Me.LblScope, "LblScope")
        Me.LblScope.Name = "LblScope"
        '
        'LblBlueScope
        '
        resources.ApplyResources(Me.LblBlueScope, "LblBlueScope")
        Me.LblBlueScope.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblBlueScope.Name = "LblBlueScope"
        '
        'ShapeContainer5
        '
        resources.ApplyResources(Me.ShapeContainer5, "ShapeContainer5")
        Me.ShapeContainer5.Name = "ShapeContainer5"
        Me.ShapeContainer5.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape5})
        Me.ShapeContainer5.TabStop = False
        '
        'LineShape5
        '
        resources.ApplyResources(Me.LineShape5, "LineShape5")
        Me.LineShape5.Name = "LineShape5"
        '
        'Splitter1
        '
        resources.ApplyResources(Me.Splitter1, "Splitter1")
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.TabStop = False
        '
        'tsClassDeclaration
        '
        Me.tsClassDeclaration.OptimizedForMemory = False
        Me.tsClassDeclaration.ReadOnly = True
        '
        'tsClassEnd
        '
        Me.tsClassEnd.OptimizedForMemory = False
        Me.tsClassEnd.ReadOnly = True
        '
        'tsMethodBody
        '
        Me.tsMethodBody.OptimizedForMemory = False
        '
        'LineShape6
        '
        resources.ApplyResources(Me.LineShape6, "LineShape6")
        Me.LineShape6.Name = "LineShape6"
        '
        'NavigationBarGroupItemsContainer1
        '
        Me.NavigationBarGroupItemsContainer1.ForeColor = System.Drawing.SystemColors.Window
        Me.NavigationBarGroupItemsContainer1.Id = "1d73d3a3-970a-4e0d-a150-1fb61f6371e4"
        Me.NavigationBarGroupItemsContainer1.Items.AddRange(New Elegant.Ui.NavigationBarItem() {Me.NavigationBarItem1, Me.NavigationBarItem2})
        resources.ApplyResources(Me.NavigationBarGroupItemsContainer1, "NavigationBarGroupItemsContainer1")
        Me.NavigationBarGroupItemsContainer1.Name = "NavigationBarGroupItemsContainer1"
        Me.NavigationBarGroupItemsContainer1.UseVisualThemeForBackground = False
        Me.NavigationBarGroupItemsContainer1.UseVisualThemeForForeground = False
        '
        'NavigationBarItem1
        '
        Me.NavigationBarItem1.Id = "7a6f1154-8419-4ce4-96c6-36832ad0f1d6"
        resources.ApplyResources(Me.NavigationBarItem1, "NavigationBarItem1")
        Me.NavigationBarItem1.Name = "NavigationBarItem1"
        Me.NavigationBarItem1.UseVisualThemeForBackground = False
        Me.NavigationBarItem1.UseVisualThemeForForeground = False
        '
        'NavigationBarItem2
        '
        Me.NavigationBarItem2.Id = "475b3321-aff9-47dc-ba3f-5730aa8fd9dd"
        resources.ApplyResources(Me.NavigationBarItem2, "NavigationBarItem2")
        Me.NavigationBarItem2.Name = "NavigationBarItem2"
        Me.NavigationBarItem2.UseVisualThemeForBackground = False
        Me.NavigationBarItem2.UseVisualThemeForForeground = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 250
        '
        'EditorMini
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.pnlCenter)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.pnlLeft)
        Me.Controls.Add(Me.pnlBottom)
        Me.MinimizeBox = False
        Me.Name = "EditorMini"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel6.PerformLayout()
        Me.pnlCenter.ResumeLayout(False)
        Me.pnlEditor.ResumeLayout(False)
        Me.pnlUp.ResumeLayout(False)
        Me.pnlUp.PerformLayout()
        Me.cmNewRequests.ResumeLayout(False)
        Me.cmMacroFile.ResumeLayout(False)
        Me.pnlBottom.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.pnlLeft.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.tbTabs.ResumeLayout(False)
        Me.TabFiles.ResumeLayout(False)
        Me.Panel8.ResumeLayout(False)
        Me.TabEvents.ResumeLayout(False)
        Me.TabMacros.ResumeLayout(False)
        Me.TabConditions.ResumeLayout(False)
        Me.PnlBottomTab1.ResumeLayout(False)
        Me.PnlTopTab1.ResumeLayout(False)
        Me.PnlTopTab1.PerformLayout()
        Me.TabVerbs.ResumeLayout(False)
        Me.TabFields.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabVariables.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.TabScope.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        CType(Me.NavigationBarGroupItemsContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NavigationBarGroupItemsContainer1, System.Windows.Forms.Control).ResumeLayout(False)
        Me.NavigationBarGroupItemsContainer1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
