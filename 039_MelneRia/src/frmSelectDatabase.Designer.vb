Partial Class frmSelectDatabase
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectDatabase))
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.btnPath = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lwDatabases = New System.Windows.Forms.ListView()
        Me.NameColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.DateColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.VersionColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FilenameColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.RebatesManufacturerCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnRemovePath = New System.Windows.Forms.Button()
        Me.btnRename = New System.Windows.Forms.Button()
        Me.ContextMenuExtenderProvider1 = New Elegant.Ui.ContextMenuExtenderProvider(Me.components)
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabDatabase = New System.Windows.Forms.TabPage()
        Me.BtnDownPath = New Elegant.Ui.Button()
        Me.cmbTypes = New Elegant.Ui.ComboBox()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.cmbPaths = New Elegant.Ui.ComboBox()
        Me.BtnUpPath = New Elegant.Ui.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblResearch = New System.Windows.Forms.Label()
        Me.TxbSearch = New System.Windows.Forms.TextBox()
        Me.btnInfo1 = New Elegant.Ui.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.TabPath = New System.Windows.Forms.TabPage()
        Me.lblText3 = New System.Windows.Forms.Label()
        Me.ddDatabase = New Elegant.Ui.DropDown()
        Me.PopupMenu1 = New Elegant.Ui.PopupMenu(Me.components)
        Me.btnSQLServer = New Elegant.Ui.Button()
        Me.btnOracle = New Elegant.Ui.Button()
        Me.btnWebServices = New System.Windows.Forms.Button()
        Me.btnRebatesEditor = New System.Windows.Forms.Button()
        Me.txtEnterPath = New System.Windows.Forms.TextBox()
        Me.btnInfo2 = New Elegant.Ui.Button()
        Me.lwPaths = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.TabFavorite = New System.Windows.Forms.TabPage()
        Me.lwFavorites = New System.Windows.Forms.ListView()
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FilenameColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnDown = New Elegant.Ui.Button()
        Me.btnOpenFavoriteDb = New System.Windows.Forms.Button()
        Me.btnUp = New Elegant.Ui.Button()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ShapeContainer6 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.TabPrefix = New System.Windows.Forms.TabPage()
        Me.cmbRemovePrefix = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BtnAddPrefix = New System.Windows.Forms.Button()
        Me.BtnInfoPrefix1 = New Elegant.Ui.Button()
        Me.lblText1 = New System.Windows.Forms.Label()
        Me.lblText = New System.Windows.Forms.Label()
        Me.BtnSavePrefix = New System.Windows.Forms.Button()
        Me.LwPrefix = New System.Windows.Forms.ListView()
        Me.ColumnHeader10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader11 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader12 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader13 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader14 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader15 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader16 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.BtnInfoPrefix = New Elegant.Ui.Button()
        Me.LblPrefix = New System.Windows.Forms.Label()
        Me.ShapeContainer5 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape7 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.TabSetsEditor = New System.Windows.Forms.TabPage()
        Me.chk999InArticles = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.chkBlankRowBetweenSets = New System.Windows.Forms.CheckBox()
        Me.chkInsert999 = New System.Windows.Forms.CheckBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkGeneral = New System.Windows.Forms.CheckBox()
        Me.chkDoNotBoldFaceTitlesOfSets = New System.Windows.Forms.CheckBox()
        Me.chkMarkImportedGroup = New System.Windows.Forms.CheckBox()
        Me.chkInsertSubGroupTitle = New System.Windows.Forms.CheckBox()
        Me.chkInsertAsSet = New System.Windows.Forms.CheckBox()
        Me.chkInsertGroupTitle = New System.Windows.Forms.CheckBox()
        Me.lblSetsEditor = New System.Windows.Forms.Label()
        Me.ShapeContainer4 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape4 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.TabControl.SuspendLayout()
        Me.TabDatabase.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabPath.SuspendLayout()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.TabFavorite.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.TabPrefix.SuspendLayout()
        Me.TabSetsEditor.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOpen
        '
        resources.ApplyResources(Me.btnOpen, "btnOpen")
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'btnPath
        '
        resources.ApplyResources(Me.btnPath, "btnPath")
        Me.btnPath.Name = "btnPath"
        Me.btnPath.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        resources.ApplyResources(Me.btnDelete, "btnDelete")
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnNew
        '
        resources.ApplyResources(Me.btnNew, "btnNew")
        Me.btnNew.Name = "btnNew"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lwDatabases
        '
        resources.ApplyResources(Me.lwDatabases, "lwDatabases")
        Me.lwDatabases.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lwDatabases.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.NameColumnHeader, Me.DateColumnHeader, Me.VersionColumnHeader, Me.FilenameColumnHeader, Me.RebatesManufacturerCode})
        Me.lwDatabases.FullRowSelect = True
        Me.lwDatabases.HideSelection = False
        Me.lwDatabases.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("lwDatabases.Items"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwDatabases.Items1"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwDatabases.Items2"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwDatabases.Items3"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwDatabases.Items4"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwDatabases.Items5"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwDatabases.Items6"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwDatabases.Items7"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwDatabases.Items8"), System.Windows.Forms.ListViewItem), CType(resources.GetObject("lwDatabases.Items9"), System.Windows.Forms.ListViewItem)})
        Me.lwDatabases.MultiSelect = False
        Me.lwDatabases.Name = "lwDatabases"
        Me.lwDatabases.SmallImageList = Me.ImageList1
        Me.lwDatabases.UseCompatibleStateImageBehavior = False
        Me.lwDatabases.View = System.Windows.Forms.View.Details
        '
        'NameColumnHeader
        '
        resources.ApplyResources(Me.NameColumnHeader, "NameColumnHeader")
        '
        'DateColumnHeader
        '
        resources.ApplyResources(Me.DateColumnHeader, "DateColumnHeader")
        '
        'VersionColumnHeader
        '
        resources.ApplyResources(Me.VersionColumnHeader, "VersionColumnHeader")
        '
        'FilenameColumnHeader
        '
        resources.ApplyResources(Me.FilenameColumnHeader, "FilenameColumnHeader")
        '
        'RebatesManufacturerCode
        '
        resources.ApplyResources(Me.RebatesManufacturerCode, "RebatesManufacturerCode")
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "dummy.png")
        Me.ImageList1.Images.SetKeyName(1, "articles_16.png")
        Me.ImageList1.Images.SetKeyName(2, "imgDBNet.png")
        Me.ImageList1.Images.SetKeyName(3, "groupe_16.png")
        Me.ImageList1.Images.SetKeyName(4, "police-base-16.png")
        '
        'btnRemovePath
        '
        resources.ApplyResources(Me.btnRemovePath, "btnRemovePath")
        Me.btnRemovePath.Name = "btnRemovePath"
        Me.btnRemovePath.UseVisualStyleBackColor = True
        '
        'btnRename
        '
        resources.ApplyResources(Me.btnRename, "btnRename")
        Me.btnRename.Name = "btnRename"
        Me.btnRename.UseVisualStyleBackColor = True
        '
        'TabControl
        '
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.TabControl.Controls.Add(Me.TabDatabase)
        Me.TabControl.Controls.Add(Me.TabPath)
        Me.TabControl.Controls.Add(Me.TabFavorite)
        Me.TabControl.Controls.Add(Me.TabPrefix)
        Me.TabControl.Controls.Add(Me.TabSetsEditor)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        '
        'TabDatabase
        '
        resources.ApplyResources(Me.TabDatabase, "TabDatabase")
        Me.TabDatabase.BackColor = System.Drawing.SystemColors.Control
        Me.TabDatabase.Controls.Add(Me.BtnDownPath)
        Me.TabDatabase.Controls.Add(Me.lwDatabases)
        Me.TabDatabase.Controls.Add(Me.cmbTypes)
        Me.TabDatabase.Controls.Add(Me.btnInfo)
        Me.TabDatabase.Controls.Add(Me.cmbPaths)
        Me.TabDatabase.Controls.Add(Me.BtnUpPath)
        Me.TabDatabase.Controls.Add(Me.btnDelete)
        Me.TabDatabase.Controls.Add(Me.btnRename)
        Me.TabDatabase.Controls.Add(Me.btnOpen)
        Me.TabDatabase.Controls.Add(Me.Panel1)
        Me.TabDatabase.Controls.Add(Me.btnNew)
        Me.TabDatabase.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TabDatabase.Name = "TabDatabase"
        '
        'BtnDownPath
        '
        resources.ApplyResources(Me.BtnDownPath, "BtnDownPath")
        Me.BtnDownPath.Id = "da737a9f-770a-4450-945e-19d1debdd9cd"
        Me.BtnDownPath.Name = "BtnDownPath"
        Me.BtnDownPath.ScreenTip.Caption = resources.GetString("BtnDownPath.ScreenTip.Caption")
        Me.BtnDownPath.ScreenTip.Text = resources.GetString("BtnDownPath.ScreenTip.Text")
        Me.BtnDownPath.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BtnDownPath.SmallImages.Images"), System.Drawing.Image))})
        '
        'cmbTypes
        '
        resources.ApplyResources(Me.cmbTypes, "cmbTypes")
        Me.cmbTypes.BackColor = System.Drawing.SystemColors.Window
        Me.cmbTypes.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.cmbTypes.Editable = False
        Me.cmbTypes.FormattingEnabled = False
        Me.cmbTypes.Id = "4e1dface-76b2-4099-8462-5ec1efe1d21e"
        Me.cmbTypes.Name = "cmbTypes"
        Me.cmbTypes.TextEditorWidth = 67
        Me.cmbTypes.UseVisualThemeForBackground = False
        Me.cmbTypes.UseVisualThemeForForeground = False
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "179a88ae-d846-4cb8-908d-99804703899a"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.ScreenTip.Caption = resources.GetString("btnInfo.ScreenTip.Caption")
        Me.btnInfo.ScreenTip.Text = resources.GetString("btnInfo.ScreenTip.Text")
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'cmbPaths
        '
        resources.ApplyResources(Me.cmbPaths, "cmbPaths")
        Me.cmbPaths.BackColor = System.Drawing.SystemColors.Window
        Me.cmbPaths.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.cmbPaths.Editable = False
        Me.cmbPaths.FormattingEnabled = False
        Me.cmbPaths.Id = "30007370-8406-4c45-a140-bacca7b3d14e"
        Me.cmbPaths.Name = "cmbPaths"
        Me.cmbPaths.TextEditorWidth = 271
        Me.cmbPaths.UseVisualThemeForBackground = False
        Me.cmbPaths.UseVisualThemeForForeground = False
        '
        'BtnUpPath
        '
        resources.ApplyResources(Me.BtnUpPath, "BtnUpPath")
        Me.BtnUpPath.Id = "2188209e-ba8f-42b4-8f03-3141c8e54037"
        Me.BtnUpPath.Name = "BtnUpPath"
        Me.BtnUpPath.ScreenTip.Caption = resources.GetString("BtnUpPath.ScreenTip.Caption")
        Me.BtnUpPath.ScreenTip.Text = resources.GetString("BtnUpPath.ScreenTip.Text")
        Me.BtnUpPath.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BtnUpPath.SmallImages.Images"), System.Drawing.Image))})
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.LblResearch)
        Me.Panel1.Controls.Add(Me.TxbSearch)
        Me.Panel1.Controls.Add(Me.btnInfo1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'LblResearch
        '
        resources.ApplyResources(Me.LblResearch, "LblResearch")
        Me.LblResearch.BackColor = System.Drawing.SystemColors.Window
        Me.LblResearch.Name = "LblResearch"
        '
        'TxbSearch
        '
        resources.ApplyResources(Me.TxbSearch, "TxbSearch")
        Me.TxbSearch.Name = "TxbSearch"
        '
        'btnInfo1
        '
        resources.ApplyResources(Me.btnInfo1, "btnInfo1")
        Me.btnInfo1.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo1.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo1.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo1.Id = "f000cb9c-8fce-4d03-8a0c-56c74fae309e"
        Me.btnInfo1.Name = "btnInfo1"
        Me.btnInfo1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo1.UseVisualThemeForBackground = False
        Me.btnInfo1.UseVisualThemeForForeground = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'TabPath
        '
        resources.ApplyResources(Me.TabPath, "TabPath")
        Me.TabPath.BackColor = System.Drawing.SystemColors.Control
        Me.TabPath.Controls.Add(Me.lblText3)
        Me.TabPath.Controls.Add(Me.ddDatabase)
        Me.TabPath.Controls.Add(Me.btnWebServices)
        Me.TabPath.Controls.Add(Me.btnRebatesEditor)
        Me.TabPath.Controls.Add(Me.txtEnterPath)
        Me.TabPath.Controls.Add(Me.btnInfo2)
        Me.TabPath.Controls.Add(Me.lwPaths)
        Me.TabPath.Controls.Add(Me.Panel2)
        Me.TabPath.Controls.Add(Me.btnRemovePath)
        Me.TabPath.Controls.Add(Me.btnPath)
        Me.TabPath.Name = "TabPath"
        '
        'lblText3
        '
        resources.ApplyResources(Me.lblText3, "lblText3")
        Me.lblText3.BackColor = System.Drawing.SystemColors.Info
        Me.lblText3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText3.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText3.Name = "lblText3"
        '
        'ddDatabase
        '
        resources.ApplyResources(Me.ddDatabase, "ddDatabase")
        Me.ddDatabase.Id = "7671be0c-9cde-47dc-992b-6f280c8bdef2"
        Me.ddDatabase.Name = "ddDatabase"
        Me.ddDatabase.Popup = Me.PopupMenu1
        Me.ddDatabase.UseVisualThemeForForeground = False
        '
        'PopupMenu1
        '
        Me.PopupMenu1.Items.AddRange(New System.Windows.Forms.Control() {Me.btnSQLServer, Me.btnOracle})
        Me.PopupMenu1.KeepPopupsWithOffsetPlacementWithinPlacementArea = False
        Me.PopupMenu1.PlacementMode = Elegant.Ui.PopupPlacementMode.BottomOrRight
        Me.PopupMenu1.Size = New System.Drawing.Size(100, 100)
        '
        'btnSQLServer
        '
        resources.ApplyResources(Me.btnSQLServer, "btnSQLServer")
        Me.btnSQLServer.Id = "4162d583-410c-45d9-b44e-8933476f4980"
        Me.btnSQLServer.Name = "btnSQLServer"
        '
        'btnOracle
        '
        resources.ApplyResources(Me.btnOracle, "btnOracle")
        Me.btnOracle.Id = "6c1c32ea-cb2e-4278-8bc2-ed9b56aba9a6"
        Me.btnOracle.Name = "btnOracle"
        '
        'btnWebServices
        '
        resources.ApplyResources(Me.btnWebServices, "btnWebServices")
        Me.btnWebServices.Name = "btnWebServices"
        Me.btnWebServices.UseVisualStyleBackColor = True
        '
        'btnRebatesEditor
        '
        resources.ApplyResources(Me.btnRebatesEditor, "btnRebatesEditor")
        Me.btnRebatesEditor.Name = "btnRebatesEditor"
        Me.btnRebatesEditor.UseVisualStyleBackColor = True
        '
        'txtEnterPath
        '
        resources.ApplyResources(Me.txtEnterPath, "txtEnterPath")
        Me.txtEnterPath.Name = "txtEnterPath"
        '
        'btnInfo2
        '
        resources.ApplyResources(Me.btnInfo2, "btnInfo2")
        Me.btnInfo2.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo2.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo2.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo2.Id = "e49b9b98-57a3-406e-ba01-8cbec668aeb4"
        Me.btnInfo2.Name = "btnInfo2"
        Me.btnInfo2.ScreenTip.Caption = resources.GetString("btnInfo2.ScreenTip.Caption")
        Me.btnInfo2.ScreenTip.Text = resources.GetString("btnInfo2.ScreenTip.Text")
        Me.btnInfo2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo2.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo2.UseVisualThemeForBackground = False
        Me.btnInfo2.UseVisualThemeForForeground = False
        '
        'lwPaths
        '
        resources.ApplyResources(Me.lwPaths, "lwPaths")
        Me.lwPaths.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lwPaths.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader1})
        Me.lwPaths.FullRowSelect = True
        Me.lwPaths.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lwPaths.HideSelection = False
        Me.lwPaths.MultiSelect = False
        Me.lwPaths.Name = "lwPaths"
        Me.lwPaths.SmallImageList = Me.ImageList2
        Me.lwPaths.UseCompatibleStateImageBehavior = False
        Me.lwPaths.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "SelectedFolder.png")
        Me.ImageList2.Images.SetKeyName(1, "network-16.png")
        Me.ImageList2.Images.SetKeyName(2, "App-network-16.png")
        Me.ImageList2.Images.SetKeyName(3, "articles_favoris_16.png")
        Me.ImageList2.Images.SetKeyName(4, "groupe_favoris_16.png")
        Me.ImageList2.Images.SetKeyName(5, "articles_favoris_grey_16.png")
        Me.ImageList2.Images.SetKeyName(6, "groupe_favoris_grey_16.png")
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.ShapeContainer2)
        Me.Panel2.Name = "Panel2"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'TabFavorite
        '
        resources.ApplyResources(Me.TabFavorite, "TabFavorite")
        Me.TabFavorite.BackColor = System.Drawing.SystemColors.Control
        Me.TabFavorite.Controls.Add(Me.lwFavorites)
        Me.TabFavorite.Controls.Add(Me.btnDown)
        Me.TabFavorite.Controls.Add(Me.btnOpenFavoriteDb)
        Me.TabFavorite.Controls.Add(Me.btnUp)
        Me.TabFavorite.Controls.Add(Me.btnAdd)
        Me.TabFavorite.Controls.Add(Me.btnRemove)
        Me.TabFavorite.Controls.Add(Me.Panel3)
        Me.TabFavorite.Name = "TabFavorite"
        '
        'lwFavorites
        '
        resources.ApplyResources(Me.lwFavorites, "lwFavorites")
        Me.lwFavorites.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lwFavorites.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader7, Me.ColumnHeader8, Me.ColumnHeader9, Me.FilenameColumnHeader2})
        Me.lwFavorites.FullRowSelect = True
        Me.lwFavorites.HideSelection = False
        Me.lwFavorites.MultiSelect = False
        Me.lwFavorites.Name = "lwFavorites"
        Me.lwFavorites.ShowGroups = False
        Me.lwFavorites.SmallImageList = Me.ImageList2
        Me.lwFavorites.UseCompatibleStateImageBehavior = False
        Me.lwFavorites.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader7
        '
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        '
        'ColumnHeader8
        '
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ColumnHeader9
        '
        resources.ApplyResources(Me.ColumnHeader9, "ColumnHeader9")
        '
        'FilenameColumnHeader2
        '
        resources.ApplyResources(Me.FilenameColumnHeader2, "FilenameColumnHeader2")
        '
        'btnDown
        '
        resources.ApplyResources(Me.btnDown, "btnDown")
        Me.btnDown.Id = "951c64ab-8be7-44f8-88ef-3eeb8b3ff149"
        Me.btnDown.Name = "btnDown"
        Me.btnDown.ScreenTip.Caption = resources.GetString("btnDown.ScreenTip.Caption")
        Me.btnDown.ScreenTip.Text = resources.GetString("btnDown.ScreenTip.Text")
        Me.btnDown.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnDown.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnOpenFavoriteDb
        '
        resources.ApplyResources(Me.btnOpenFavoriteDb, "btnOpenFavoriteDb")
        Me.btnOpenFavoriteDb.Name = "btnOpenFavoriteDb"
        Me.btnOpenFavoriteDb.UseVisualStyleBackColor = True
        '
        'btnUp
        '
        resources.ApplyResources(Me.btnUp, "btnUp")
        Me.btnUp.Id = "1a02f6f4-a888-4747-8dbe-8f1687b74802"
        Me.btnUp.Name = "btnUp"
        Me.btnUp.ScreenTip.Caption = resources.GetString("btnUp.ScreenTip.Caption")
        Me.btnUp.ScreenTip.Text = resources.GetString("btnUp.ScreenTip.Text")
        Me.btnUp.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnUp.SmallImages.Images"), System.Drawing.Image))})
        '
        'btnAdd
        '
        resources.ApplyResources(Me.btnAdd, "btnAdd")
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        resources.ApplyResources(Me.btnRemove, "btnRemove")
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.BackColor = System.Drawing.SystemColors.Window
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.Label3)
        Me.Panel3.Controls.Add(Me.ShapeContainer6)
        Me.Panel3.Name = "Panel3"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Name = "Label3"
        '
        'ShapeContainer6
        '
        resources.ApplyResources(Me.ShapeContainer6, "ShapeContainer6")
        Me.ShapeContainer6.Name = "ShapeContainer6"
        Me.ShapeContainer6.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape6})
        Me.ShapeContainer6.TabStop = False
        '
        'LineShape6
        '
        resources.ApplyResources(Me.LineShape6, "LineShape6")
        Me.LineShape6.Name = "LineShape6"
        '
        'TabPrefix
        '
        resources.ApplyResources(Me.TabPrefix, "TabPrefix")
        Me.TabPrefix.BackColor = System.Drawing.SystemColors.Control
        Me.TabPrefix.Controls.Add(Me.cmbRemovePrefix)
        Me.TabPrefix.Controls.Add(Me.Label5)
        Me.TabPrefix.Controls.Add(Me.BtnAddPrefix)
        Me.TabPrefix.Controls.Add(Me.BtnInfoPrefix1)
        Me.TabPrefix.Controls.Add(Me.lblText1)
        Me.TabPrefix.Controls.Add(Me.lblText)
        Me.TabPrefix.Controls.Add(Me.BtnSavePrefix)
        Me.TabPrefix.Controls.Add(Me.LwPrefix)
        Me.TabPrefix.Controls.Add(Me.BtnInfoPrefix)
        Me.TabPrefix.Controls.Add(Me.LblPrefix)
        Me.TabPrefix.Controls.Add(Me.ShapeContainer5)
        Me.TabPrefix.Controls.Add(Me.Panel4)
        Me.TabPrefix.Name = "TabPrefix"
        '
        'cmbRemovePrefix
        '
        resources.ApplyResources(Me.cmbRemovePrefix, "cmbRemovePrefix")
        Me.cmbRemovePrefix.FormattingEnabled = True
        Me.cmbRemovePrefix.Name = "cmbRemovePrefix"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.BackColor = System.Drawing.SystemColors.Window
        Me.Label5.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label5.Name = "Label5"
        '
        'BtnAddPrefix
        '
        resources.ApplyResources(Me.BtnAddPrefix, "BtnAddPrefix")
        Me.BtnAddPrefix.Name = "BtnAddPrefix"
        Me.BtnAddPrefix.UseVisualStyleBackColor = True
        '
        'BtnInfoPrefix1
        '
        resources.ApplyResources(Me.BtnInfoPrefix1, "BtnInfoPrefix1")
        Me.BtnInfoPrefix1.BackColor = System.Drawing.SystemColors.Window
        Me.BtnInfoPrefix1.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.BtnInfoPrefix1.ForeColor = System.Drawing.Color.SteelBlue
        Me.BtnInfoPrefix1.Id = "bafb69e2-89d2-4816-8cfe-30227eac87a1"
        Me.BtnInfoPrefix1.Name = "BtnInfoPrefix1"
        Me.BtnInfoPrefix1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BtnInfoPrefix1.SmallImages.Images"), System.Drawing.Image))})
        Me.BtnInfoPrefix1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInfoPrefix1.UseVisualThemeForBackground = False
        Me.BtnInfoPrefix1.UseVisualThemeForForeground = False
        '
        'lblText1
        '
        resources.ApplyResources(Me.lblText1, "lblText1")
        Me.lblText1.BackColor = System.Drawing.SystemColors.Info
        Me.lblText1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText1.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText1.Name = "lblText1"
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'BtnSavePrefix
        '
        resources.ApplyResources(Me.BtnSavePrefix, "BtnSavePrefix")
        Me.BtnSavePrefix.Name = "BtnSavePrefix"
        Me.BtnSavePrefix.UseVisualStyleBackColor = True
        '
        'LwPrefix
        '
        resources.ApplyResources(Me.LwPrefix, "LwPrefix")
        Me.LwPrefix.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LwPrefix.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader10, Me.ColumnHeader11, Me.ColumnHeader12, Me.ColumnHeader13, Me.ColumnHeader14, Me.ColumnHeader15, Me.ColumnHeader16})
        Me.LwPrefix.FullRowSelect = True
        Me.LwPrefix.HideSelection = False
        Me.LwPrefix.LabelEdit = True
        Me.LwPrefix.MultiSelect = False
        Me.LwPrefix.Name = "LwPrefix"
        Me.LwPrefix.UseCompatibleStateImageBehavior = False
        Me.LwPrefix.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader10
        '
        resources.ApplyResources(Me.ColumnHeader10, "ColumnHeader10")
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
        'ColumnHeader14
        '
        resources.ApplyResources(Me.ColumnHeader14, "ColumnHeader14")
        '
        'ColumnHeader15
        '
        resources.ApplyResources(Me.ColumnHeader15, "ColumnHeader15")
        '
        'ColumnHeader16
        '
        resources.ApplyResources(Me.ColumnHeader16, "ColumnHeader16")
        '
        'BtnInfoPrefix
        '
        resources.ApplyResources(Me.BtnInfoPrefix, "BtnInfoPrefix")
        Me.BtnInfoPrefix.BackColor = System.Drawing.SystemColors.Window
        Me.BtnInfoPrefix.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.BtnInfoPrefix.ForeColor = System.Drawing.Color.SteelBlue
        Me.BtnInfoPrefix.Id = "1cb1ef27-1e0e-4007-abaf-71311dbd6c9e"
        Me.BtnInfoPrefix.Name = "BtnInfoPrefix"
        Me.BtnInfoPrefix.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("BtnInfoPrefix.SmallImages.Images"), System.Drawing.Image))})
        Me.BtnInfoPrefix.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInfoPrefix.UseVisualThemeForBackground = False
        Me.BtnInfoPrefix.UseVisualThemeForForeground = False
        '
        'LblPrefix
        '
        resources.ApplyResources(Me.LblPrefix, "LblPrefix")
        Me.LblPrefix.BackColor = System.Drawing.SystemColors.Window
        Me.LblPrefix.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblPrefix.Name = "LblPrefix"
        '
        'ShapeContainer5
        '
        resources.ApplyResources(Me.ShapeContainer5, "ShapeContainer5")
        Me.ShapeContainer5.Name = "ShapeContainer5"
        Me.ShapeContainer5.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape7, Me.LineShape5})
        Me.ShapeContainer5.TabStop = False
        '
        'LineShape7
        '
        resources.ApplyResources(Me.LineShape7, "LineShape7")
        Me.LineShape7.Name = "LineShape7"
        '
        'LineShape5
        '
        resources.ApplyResources(Me.LineShape5, "LineShape5")
        Me.LineShape5.Name = "LineShape5"
        '
        'Panel4
        '
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.BackColor = System.Drawing.SystemColors.Window
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Name = "Panel4"
        '
        'TabSetsEditor
        '
        resources.ApplyResources(Me.TabSetsEditor, "TabSetsEditor")
        Me.TabSetsEditor.Controls.Add(Me.chk999InArticles)
        Me.TabSetsEditor.Controls.Add(Me.Label6)
        Me.TabSetsEditor.Controls.Add(Me.chkBlankRowBetweenSets)
        Me.TabSetsEditor.Controls.Add(Me.chkInsert999)
        Me.TabSetsEditor.Controls.Add(Me.Label4)
        Me.TabSetsEditor.Controls.Add(Me.chkGeneral)
        Me.TabSetsEditor.Controls.Add(Me.chkDoNotBoldFaceTitlesOfSets)
        Me.TabSetsEditor.Controls.Add(Me.chkMarkImportedGroup)
        Me.TabSetsEditor.Controls.Add(Me.chkInsertSubGroupTitle)
        Me.TabSetsEditor.Controls.Add(Me.chkInsertAsSet)
        Me.TabSetsEditor.Controls.Add(Me.chkInsertGroupTitle)
        Me.TabSetsEditor.Controls.Add(Me.lblSetsEditor)
        Me.TabSetsEditor.Controls.Add(Me.ShapeContainer4)
        Me.TabSetsEditor.Name = "TabSetsEditor"
        Me.TabSetsEditor.UseVisualStyleBackColor = True
        '
        'chk999InArticles
        '
        resources.ApplyResources(Me.chk999InArticles, "chk999InArticles")
        Me.chk999InArticles.Name = "chk999InArticles"
        Me.chk999InArticles.UseVisualStyleBackColor = True
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.BackColor = System.Drawing.SystemColors.Info
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.Label6.Name = "Label6"
        '
        'chkBlankRowBetweenSets
        '
        resources.ApplyResources(Me.chkBlankRowBetweenSets, "chkBlankRowBetweenSets")
        Me.chkBlankRowBetweenSets.Name = "chkBlankRowBetweenSets"
        Me.chkBlankRowBetweenSets.UseVisualStyleBackColor = True
        '
        'chkInsert999
        '
        resources.ApplyResources(Me.chkInsert999, "chkInsert999")
        Me.chkInsert999.Name = "chkInsert999"
        Me.chkInsert999.UseVisualStyleBackColor = True
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.Name = "Label4"
        '
        'chkGeneral
        '
        resources.ApplyResources(Me.chkGeneral, "chkGeneral")
        Me.chkGeneral.Name = "chkGeneral"
        Me.chkGeneral.UseVisualStyleBackColor = True
        '
        'chkDoNotBoldFaceTitlesOfSets
        '
        resources.ApplyResources(Me.chkDoNotBoldFaceTitlesOfSets, "chkDoNotBoldFaceTitlesOfSets")
        Me.chkDoNotBoldFaceTitlesOfSets.Name = "chkDoNotBoldFaceTitlesOfSets"
        Me.chkDoNotBoldFaceTitlesOfSets.UseVisualStyleBackColor = True
        '
        'chkMarkImportedGroup
        '
        resources.ApplyResources(Me.chkMarkImportedGroup, "chkMarkImportedGroup")
        Me.chkMarkImportedGroup.Checked = True
        Me.chkMarkImportedGroup.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMarkImportedGroup.Name = "chkMarkImportedGroup"
        Me.chkMarkImportedGroup.UseVisualStyleBackColor = True
        '
        'chkInsertSubGroupTitle
        '
        resources.ApplyResources(Me.chkInsertSubGroupTitle, "chkInsertSubGroupTitle")
        Me.chkInsertSubGroupTitle.Checked = True
        Me.chkInsertSubGroupTitle.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkInsertSubGroupTitle.Name = "chkInsertSubGroupTitle"
        Me.chkInsertSubGroupTitle.UseVisualStyleBackColor = True
        '
        'chkInsertAsSet
        '
        resources.ApplyResources(Me.chkInsertAsSet, "chkInsertAsSet")
        Me.chkInsertAsSet.Checked = True
        Me.chkInsertAsSet.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkInsertAsSet.Name = "chkInsertAsSet"
        Me.chkInsertAsSet.UseVisualStyleBackColor = True
        '
        'chkInsertGroupTitle
        '
        resources.ApplyResources(Me.chkInsertGroupTitle, "chkInsertGroupTitle")
        Me.chkInsertGroupTitle.Checked = True
        Me.chkInsertGroupTitle.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkInsertGroupTitle.Name = "chkInsertGroupTitle"
        Me.chkInsertGroupTitle.UseVisualStyleBackColor = True
        '
        'lblSetsEditor
        '
        resources.ApplyResources(Me.lblSetsEditor, "lblSetsEditor")
        Me.lblSetsEditor.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblSetsEditor.Name = "lblSetsEditor"
        '
        'ShapeContainer4
        '
        resources.ApplyResources(Me.ShapeContainer4, "ShapeContainer4")
        Me.ShapeContainer4.Name = "ShapeContainer4"
        Me.ShapeContainer4.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3, Me.LineShape4})
        Me.ShapeContainer4.TabStop = False
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'LineShape4
        '
        resources.ApplyResources(Me.LineShape4, "LineShape4")
        Me.LineShape4.Name = "LineShape4"
        '
        'Timer1
        '
        '
        'Timer2
        '
        '
        'frmSelectDatabase
        '
        Me.AcceptButton = Me.btnOpen
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.btnCancel)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectDatabase"
        Me.TabControl.ResumeLayout(False)
        Me.TabDatabase.ResumeLayout(False)
        Me.TabDatabase.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabPath.ResumeLayout(False)
        Me.TabPath.PerformLayout()
        CType(Me.PopupMenu1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabFavorite.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.TabPrefix.ResumeLayout(False)
        Me.TabPrefix.PerformLayout()
        Me.TabSetsEditor.ResumeLayout(False)
        Me.TabSetsEditor.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
