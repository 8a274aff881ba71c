Namespace Quick_Devis.NET
Partial Class LoadSettings
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoadSettings))
        Me.NavigationBar = New Elegant.Ui.GroupedNavigationBar()
        Me.NavigationBarWBS = New Elegant.Ui.NavigationBarGroup()
        Me.PanelWBS = New Elegant.Ui.Panel()
        Me.ImgWarningAllViews3 = New System.Windows.Forms.PictureBox()
        Me.WBSRoundingsSP = New Elegant.Ui.CheckBox()
        Me.WBSDefGeneralFonts = New Elegant.Ui.CheckBox()
        Me.WBSFontsByLevels = New Elegant.Ui.CheckBox()
        Me.WBSTasksAndStructure = New Elegant.Ui.CheckBox()
        Me.WBSListOfUsers = New Elegant.Ui.CheckBox()
        Me.WBSColumnLayout = New Elegant.Ui.CheckBox()
        Me.NavigationBarBOQ = New Elegant.Ui.NavigationBarGroup()
        Me.PanelBOQ = New Elegant.Ui.Panel()
        Me.WholeBOQ = New Elegant.Ui.CheckBox()
        Me.NavigationBarMinutes = New Elegant.Ui.NavigationBarGroup()
        Me.PanelMinutes = New Elegant.Ui.Panel()
        Me.ImgWarningAllViews5 = New System.Windows.Forms.PictureBox()
        Me.ImgWarningAllViews1 = New System.Windows.Forms.PictureBox()
        Me.MinutesRoundingsSP = New Elegant.Ui.CheckBox()
        Me.MinutesContents = New Elegant.Ui.CheckBox()
        Me.MinutesHeaderRows = New Elegant.Ui.CheckBox()
        Me.MinutesBottomPanel = New Elegant.Ui.CheckBox()
        Me.MinutesColumnLayout = New Elegant.Ui.CheckBox()
        Me.NavigationBarNomenclatures = New Elegant.Ui.NavigationBarGroup()
        Me.PanelNomenclatures = New Elegant.Ui.Panel()
        Me.ImgWarningAllViews2 = New System.Windows.Forms.PictureBox()
        Me.NomenclaturesSortSettings = New Elegant.Ui.CheckBox()
        Me.NomenclaturesHeaderRows = New Elegant.Ui.CheckBox()
        Me.NomenclaturesBottomPanel = New Elegant.Ui.CheckBox()
        Me.NomenclaturesColumnLayout = New Elegant.Ui.CheckBox()
        Me.NavigationBarPlanner = New Elegant.Ui.NavigationBarGroup()
        Me.PanelPlanner = New Elegant.Ui.Panel()
        Me.PlannerResources = New Elegant.Ui.CheckBox()
        Me.PlannerData = New Elegant.Ui.CheckBox()
        Me.NavigationBarOverhead = New Elegant.Ui.NavigationBarGroup()
        Me.PanelOverhead = New Elegant.Ui.Panel()
        Me.ImgWarningAllViews4 = New System.Windows.Forms.PictureBox()
        Me.EntireOverheadWorkbook = New Elegant.Ui.CheckBox()
        Me.OverheadCurrencies = New Elegant.Ui.CheckBox()
        Me.NavigationBarMiscellaneous = New Elegant.Ui.NavigationBarGroup()
        Me.PanelMiscellaneous = New Elegant.Ui.Panel()
        Me.MiscellaneousEventMacro = New Elegant.Ui.CheckBox()
        Me.MiscellaneousRequests = New Elegant.Ui.CheckBox()
        Me.MiscellaneousMacros = New Elegant.Ui.CheckBox()
        Me.PermissionsOtherUsers = New Elegant.Ui.CheckBox()
        Me.PermissionsAdmin = New Elegant.Ui.CheckBox()
        Me.MiscellaneousGlobalVarsKeep = New Elegant.Ui.CheckBox()
        Me.MiscellaneousGlobalVariables = New Elegant.Ui.CheckBox()
        Me.MiscellaneousVATRate = New Elegant.Ui.CheckBox()
        Me.GroupedNavigationBar1 = New Elegant.Ui.GroupedNavigationBar()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.ImportButton = New System.Windows.Forms.Button()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.WaitMessage = New Elegant.Ui.Label()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.AddFile = New System.Windows.Forms.Button()
        Me.RemoveFile = New System.Windows.Forms.Button()
        Dim ThemeSelector1 As New Elegant.Ui.ThemeSelector(Me.components)
        CType(Me.NavigationBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelWBS.SuspendLayout()
        CType(Me.ImgWarningAllViews3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelBOQ.SuspendLayout()
        Me.PanelMinutes.SuspendLayout()
        CType(Me.ImgWarningAllViews5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImgWarningAllViews1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelNomenclatures.SuspendLayout()
        CType(Me.ImgWarningAllViews2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelPlanner.SuspendLayout()
        Me.PanelOverhead.SuspendLayout()
        CType(Me.ImgWarningAllViews4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelMiscellaneous.SuspendLayout()
        CType(Me.GroupedNavigationBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'NavigationBar
        Me.NavigationBar.CaptionFont = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NavigationBar.Groups.AddRange(New Elegant.Ui.NavigationBarGroup() {Me.NavigationBarWBS, Me.NavigationBarBOQ, Me.NavigationBarMinutes, Me.NavigationBarNomenclatures, Me.NavigationBarPlanner, Me.NavigationBarOverhead, Me.NavigationBarMiscellaneous})
        Me.NavigationBar.Id = "55c75555-f200-4b94-99f4-c3a174cb42cd"
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.VisibleOutlookGroupHeadersCount = 0
        'NavigationBarWBS
        Me.NavigationBarWBS.ContentControl = Me.PanelWBS
        Me.NavigationBarWBS.Title = "Extended WBS"
        'PanelWBS
        Me.PanelWBS.BackColor = System.Drawing.SystemColors.Window
        Me.PanelWBS.Controls.Add(Me.ImgWarningAllViews3)
        Me.PanelWBS.Controls.Add(Me.WBSRoundingsSP)
        Me.PanelWBS.Controls.Add(Me.WBSDefGeneralFonts)
        Me.PanelWBS.Controls.Add(Me.WBSFontsByLevels)
        Me.PanelWBS.Controls.Add(Me.WBSTasksAndStructure)
        Me.PanelWBS.Controls.Add(Me.WBSListOfUsers)
        Me.PanelWBS.Controls.Add(Me.WBSColumnLayout)
        resources.ApplyResources(Me.PanelWBS, "PanelWBS")
        Me.PanelWBS.Name = "PanelWBS"
        Me.PanelWBS.UseVisualThemeForBackground = False
        'ImgWarningAllViews3
        Me.ImgWarningAllViews3.Image = My.Resources.Resources.WarningEnabled
        resources.ApplyResources(Me.ImgWarningAllViews3, "ImgWarningAllViews3")
        Me.ImgWarningAllViews3.Name = "ImgWarningAllViews3"
        Me.ImgWarningAllViews3.TabStop = False
        'WBSRoundingsSP
        Me.WBSRoundingsSP.Id = "b24f5c7f-56be-407c-9849-751a7130fc9e"
        resources.ApplyResources(Me.WBSRoundingsSP, "WBSRoundingsSP")
        Me.WBSRoundingsSP.Name = "WBSRoundingsSP"
        Me.WBSRoundingsSP.ScreenTip.Image = My.Resources.Resources.info
        Me.WBSRoundingsSP.ScreenTip.Text = resources.GetString("WBSRoundingsSP.ScreenTip.Text")
        'WBSDefGeneralFonts
        Me.WBSDefGeneralFonts.Id = "9fa523fc-9074-4189-adc7-f1fd77022d4c"
        resources.ApplyResources(Me.WBSDefGeneralFonts, "WBSDefGeneralFonts")
        Me.WBSDefGeneralFonts.Name = "WBSDefGeneralFonts"
        Me.WBSDefGeneralFonts.ScreenTip.Image = My.Resources.Resources.info
        Me.WBSDefGeneralFonts.ScreenTip.Text = resources.GetString("WBSDefGeneralFonts.ScreenTip.Text")
        'WBSFontsByLevels
        Me.WBSFontsByLevels.Id = "563b9c2f-6e8e-4ffb-b65b-425c505cb085"
        resources.ApplyResources(Me.WBSFontsByLevels, "WBSFontsByLevels")
        Me.WBSFontsByLevels.Name = "WBSFontsByLevels"
        Me.WBSFontsByLevels.ScreenTip.Image = My.Resources.Resources.info
        Me.WBSFontsByLevels.ScreenTip.Text = resources.GetString("WBSFontsByLevels.ScreenTip.Text")
        'WBSTasksAndStructure
        Me.WBSTasksAndStructure.Id = "7d58625a-8dd4-4116-8fd2-7845a50d1ffa"
        resources.ApplyResources(Me.WBSTasksAndStructure, "WBSTasksAndStructure")
        Me.WBSTasksAndStructure.Name = "WBSTasksAndStructure"
        Me.WBSTasksAndStructure.ScreenTip.Image = My.Resources.Resources.info
        Me.WBSTasksAndStructure.ScreenTip.Text = resources.GetString("WBSTasksAndStructure.ScreenTip.Text")
        'WBSListOfUsers
        Me.WBSListOfUsers.Id = "7c050799-44b0-4ebd-be5e-9c4807986c57"
        resources.ApplyResources(Me.WBSListOfUsers, "WBSListOfUsers")
        Me.WBSListOfUsers.Name = "WBSListOfUsers"
        Me.WBSListOfUsers.ScreenTip.Image = My.Resources.Resources.info
        Me.WBSListOfUsers.ScreenTip.Text = resources.GetString("WBSListOfUsers.ScreenTip.Text")
        'WBSColumnLayout
        Me.WBSColumnLayout.Id = "0b492da8-ec05-415f-a025-11b933d4f90d"
        resources.ApplyResources(Me.WBSColumnLayout, "WBSColumnLayout")
        Me.WBSColumnLayout.Name = "WBSColumnLayout"
        Me.WBSColumnLayout.ScreenTip.Image = My.Resources.Resources.info
        Me.WBSColumnLayout.ScreenTip.Text = resources.GetString("WBSColumnLayout.ScreenTip.Text")
        'NavigationBarBOQ
        Me.NavigationBarBOQ.ContentControl = Me.PanelBOQ
        Me.NavigationBarBOQ.Title = "BOQ"
        'PanelBOQ
        Me.PanelBOQ.BackColor = System.Drawing.SystemColors.Window
        Me.PanelBOQ.Controls.Add(Me.WholeBOQ)
        resources.ApplyResources(Me.PanelBOQ, "PanelBOQ")
        Me.PanelBOQ.Name = "PanelBOQ"
        Me.PanelBOQ.UseVisualThemeForBackground = False
        'WholeBOQ
        Me.WholeBOQ.Id = "b9a03602-1bfc-44ab-966c-a5471c8ca742"
        resources.ApplyResources(Me.WholeBOQ, "WholeBOQ")
        Me.WholeBOQ.Name = "WholeBOQ"
        Me.WholeBOQ.ScreenTip.Image = My.Resources.Resources.info
        Me.WholeBOQ.ScreenTip.Text = resources.GetString("WholeBOQ.ScreenTip.Text")
        'NavigationBarMinutes
        Me.NavigationBarMinutes.ContentControl = Me.PanelMinutes
        Me.NavigationBarMinutes.Title = "Minutes"
        'PanelMinutes
        Me.PanelMinutes.BackColor = System.Drawing.SystemColors.Window
        Me.PanelMinutes.Controls.Add(Me.ImgWarningAllViews5)
        Me.PanelMinutes.Controls.Add(Me.ImgWarningAllViews1)
        Me.PanelMinutes.Controls.Add(Me.MinutesRoundingsSP)
        Me.PanelMinutes.Controls.Add(Me.MinutesContents)
        Me.PanelMinutes.Controls.Add(Me.MinutesHeaderRows)
        Me.PanelMinutes.Controls.Add(Me.MinutesBottomPanel)
        Me.PanelMinutes.Controls.Add(Me.MinutesColumnLayout)
        resources.ApplyResources(Me.PanelMinutes, "PanelMinutes")
        Me.PanelMinutes.Name = "PanelMinutes"
        Me.PanelMinutes.UseVisualThemeForBackground = False
        'ImgWarningAllViews5
        Me.ImgWarningAllViews5.Image = My.Resources.Resources.WarningEnabled
        resources.ApplyResources(Me.ImgWarningAllViews5, "ImgWarningAllViews5")
        Me.ImgWarningAllViews5.Name = "ImgWarningAllViews5"
        Me.ImgWarningAllViews5.TabStop = False
        'ImgWarningAllViews1
        resources.ApplyResources(Me.ImgWarningAllViews1, "ImgWarningAllViews1")
        Me.ImgWarningAllViews1.Image = My.Resources.Resources.WarningEnabled
        Me.ImgWarningAllViews1.Name = "ImgWarningAllViews1"
        Me.ImgWarningAllViews1.TabStop = False
        'MinutesRoundingsSP
        Me.MinutesRoundingsSP.Id = "2271edbf-44db-40c9-936f-c72322c280e9"
        resources.ApplyResources(Me.MinutesRoundingsSP, "MinutesRoundingsSP")
        Me.MinutesRoundingsSP.Name = "MinutesRoundingsSP"
        Me.MinutesRoundingsSP.ScreenTip.Image = My.Resources.Resources.info
        Me.MinutesRoundingsSP.ScreenTip.Text = resources.GetString("MinutesRoundingsSP.ScreenTip.Text")
        'MinutesContents
        Me.MinutesContents.Id = "7c57926a-e484-4182-87f8-fdccf9c16649"
        resources.ApplyResources(Me.MinutesContents, "MinutesContents")
        Me.MinutesContents.Name = "MinutesContents"
        Me.MinutesContents.ScreenTip.Image = My.Resources.Resources.info
        Me.MinutesContents.ScreenTip.Text = resources.GetString("MinutesContents.ScreenTip.Text")
        'MinutesHeaderRows
        Me.MinutesHeaderRows.Id = "7921bd2c-1b15-4fad-b844-42ce03128946"
        resources.ApplyResources(Me.MinutesHeaderRows, "MinutesHeaderRows")
        Me.MinutesHeaderRows.Name = "MinutesHeaderRows"
        Me.MinutesHeaderRows.ScreenTip.Image = My.Resources.Resources.info
        Me.MinutesHeaderRows.ScreenTip.Text = resources.GetString("MinutesHeaderRows.ScreenTip.Text")
        'MinutesBottomPanel
        Me.MinutesBottomPanel.Id = "2b22b0c1-e564-45b9-a3d9-e75f9dca3fb5"
        resources.ApplyResources(Me.MinutesBottomPanel, "MinutesBottomPanel")
        Me.MinutesBottomPanel.Name = "MinutesBottomPanel"
        Me.MinutesBottomPanel.ScreenTip.Image = My.Resources.Resources.info
        Me.MinutesBottomPanel.ScreenTip.Text = resources.GetString("MinutesBottomPanel.ScreenTip.Text")
        'MinutesColumnLayout
        Me.MinutesColumnLayout.Id = "27099e9a-d194-4208-88ea-87e3fcd78b5c"
        resources.ApplyResources(Me.MinutesColumnLayout, "MinutesColumnLayout")
        Me.MinutesColumnLayout.Name = "MinutesColumnLayout"
        Me.MinutesColumnLayout.ScreenTip.Image = My.Resources.Resources.info
        Me.MinutesColumnLayout.ScreenTip.Text = resources.GetString("MinutesColumnLayout.ScreenTip.Text")
        'NavigationBarNomenclatures
        Me.NavigationBarNomenclatures.ContentControl = Me.PanelNomenclatures
        Me.NavigationBarNomenclatures.Title = "Nomenclature"
        'PanelNomenclatures
        Me.PanelNomenclatures.BackColor = System.Drawing.SystemColors.Window
        Me.PanelNomenclatures.Controls.Add(Me.ImgWarningAllViews2)
        Me.PanelNomenclatures.Controls.Add(Me.NomenclaturesSortSettings)
        Me.PanelNomenclatures.Controls.Add(Me.NomenclaturesHeaderRows)
        Me.PanelNomenclatures.Controls.Add(Me.NomenclaturesBottomPanel)
        Me.PanelNomenclatures.Controls.Add(Me.NomenclaturesColumnLayout)
        resources.ApplyResources(Me.PanelNomenclatures, "PanelNomenclatures")
        Me.PanelNomenclatures.Name = "PanelNomenclatures"
        Me.PanelNomenclatures.UseVisualThemeForBackground = False
        'ImgWarningAllViews2
        Me.ImgWarningAllViews2.Image = My.Resources.Resources.WarningEnabled
        resources.ApplyResources(Me.ImgWarningAllViews2, "ImgWarningAllViews2")
        Me.ImgWarningAllViews2.Name = "ImgWarningAllViews2"
        Me.ImgWarningAllViews2.TabStop = False
        'NomenclaturesSortSettings
        Me.NomenclaturesSortSettings.Id = "521339f7-b774-41f3-b05d-72307fc6a2f5"
        resources.ApplyResources(Me.NomenclaturesSortSettings, "NomenclaturesSortSettings")
        Me.NomenclaturesSortSettings.Name = "NomenclaturesSortSettings"
        Me.NomenclaturesSortSettings.ScreenTip.Image = My.Resources.Resources.info
        Me.NomenclaturesSortSettings.ScreenTip.Text = resources.GetString("NomenclaturesSortSettings.ScreenTip.Text")
        'NomenclaturesHeaderRows
        Me.NomenclaturesHeaderRows.Id = "1d40a6a3-6d7d-4160-b4fb-83e1fd19bd38"
        resources.ApplyResources(Me.NomenclaturesHeaderRows, "NomenclaturesHeaderRows")
        Me.NomenclaturesHeaderRows.Name = "NomenclaturesHeaderRows"
        Me.NomenclaturesHeaderRows.ScreenTip.Image = My.Resources.Resources.info
        Me.NomenclaturesHeaderRows.ScreenTip.Text = resources.GetString("NomenclaturesHeaderRows.ScreenTip.Text")
        'NomenclaturesBottomPanel
        resources.ApplyResources(Me.NomenclaturesBottomPanel, "NomenclaturesBottomPanel")
        Me.NomenclaturesBottomPanel.Id = "3d14ffe3-3202-4bc1-8918-b240e1f0fb2c"
        Me.NomenclaturesBottomPanel.Name = "NomenclaturesBottomPanel"
        Me.NomenclaturesBottomPanel.ScreenTip.Image = My.Resources.Resources.info
        Me.NomenclaturesBottomPanel.ScreenTip.Text = resources.GetString("NomenclaturesBottomPanel.ScreenTip.Text")
        'NomenclaturesColumnLayout
        Me.NomenclaturesColumnLayout.Id = "257b7ae2-0f0c-4005-9529-5c4eb53d4026"
        resources.ApplyResources(Me.NomenclaturesColumnLayout, "NomenclaturesColumnLayout")
        Me.NomenclaturesColumnLayout.Name = "NomenclaturesColumnLayout"
        Me.NomenclaturesColumnLayout.ScreenTip.Image = My.Resources.Resources.info
        Me.NomenclaturesColumnLayout.ScreenTip.Text = resources.GetString("NomenclaturesColumnLayout.ScreenTip.Text")
        Me.NomenclaturesColumnLayout.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        'NavigationBarPlanner
        Me.NavigationBarPlanner.ContentControl = Me.PanelPlanner
        Me.NavigationBarPlanner.Title = "Planner"
        'PanelPlanner
        Me.PanelPlanner.BackColor = System.Drawing.SystemColors.Window
        Me.PanelPlanner.Controls.Add(Me.PlannerResources)
        Me.PanelPlanner.Controls.Add(Me.PlannerData)
        resources.ApplyResources(Me.PanelPlanner, "PanelPlanner")
        Me.PanelPlanner.Name = "PanelPlanner"
        Me.PanelPlanner.UseVisualThemeForBackground = False
        'PlannerResources
        Me.PlannerResources.Id = "92c46d12-8fee-43f5-ae69-db4655d2b67a"
        resources.ApplyResources(Me.PlannerResources, "PlannerResources")
        Me.PlannerResources.Name = "PlannerResources"
        Me.PlannerResources.ScreenTip.Image = My.Resources.Resources.info
        Me.PlannerResources.ScreenTip.Text = resources.GetString("PlannerResources.ScreenTip.Text")
        'PlannerData
        Me.PlannerData.Id = "c29c647e-9b0b-4168-8cac-77bf2069193c"
        resources.ApplyResources(Me.PlannerData, "PlannerData")
        Me.PlannerData.Name = "PlannerData"
        Me.PlannerData.ScreenTip.Image = My.Resources.Resources.info
        Me.PlannerData.ScreenTip.Text = resources.GetString("PlannerData.ScreenTip.Text")
        'NavigationBarOverhead
        Me.NavigationBarOverhead.ContentControl = Me.PanelOverhead
        Me.NavigationBarOverhead.Title = "Overhead"
        'PanelOverhead
        Me.PanelOverhead.BackColor = System.Drawing.SystemColors.Window
        Me.PanelOverhead.Controls.Add(Me.ImgWarningAllViews4)
        Me.PanelOverhead.Controls.Add(Me.EntireOverheadWorkbook)
        Me.PanelOverhead.Controls.Add(Me.OverheadCurrencies)
        resources.ApplyResources(Me.PanelOverhead, "PanelOverhead")
        Me.PanelOverhead.Name = "PanelOverhead"
        Me.PanelOverhead.UseVisualThemeForBackground = False
        'ImgWarningAllViews4
        resources.ApplyResources(Me.ImgWarningAllViews4, "ImgWarningAllViews4")
        Me.ImgWarningAllViews4.Image = My.Resources.Resources.WarningEnabled
        Me.ImgWarningAllViews4.Name = "ImgWarningAllViews4"
        Me.ImgWarningAllViews4.TabStop = False
        'EntireOverheadWorkbook
        Me.EntireOverheadWorkbook.Id = "a795084b-6245-4183-a919-1acf3faf6a25"
        resources.ApplyResources(Me.EntireOverheadWorkbook, "EntireOverheadWorkbook")
        Me.EntireOverheadWorkbook.Name = "EntireOverheadWorkbook"
        Me.EntireOverheadWorkbook.ScreenTip.Image = My.Resources.Resources.info
        Me.EntireOverheadWorkbook.ScreenTip.Text = resources.GetString("EntireOverheadWorkbook.ScreenTip.Text")
        'OverheadCurrencies
        Me.OverheadCurrencies.Id = "6da3f161-4646-4351-b7e1-41d6f0e4ce4d"
        resources.ApplyResources(Me.OverheadCurrencies, "OverheadCurrencies")
        Me.OverheadCurrencies.Name = "OverheadCurrencies"
        Me.OverheadCurrencies.ScreenTip.Image = My.Resources.Resources.info
        Me.OverheadCurrencies.ScreenTip.Text = resources.GetString("OverheadCurrencies.ScreenTip.Text")
        'NavigationBarMiscellaneous
        Me.NavigationBarMiscellaneous.ContentControl = Me.PanelMiscellaneous
        Me.NavigationBarMiscellaneous.Title = "Miscellaneous"
        'PanelMiscellaneous
        Me.PanelMiscellaneous.BackColor = System.Drawing.SystemColors.Window
        Me.PanelMiscellaneous.Controls.Add(Me.MiscellaneousEventMacro)
        Me.PanelMiscellaneous.Controls.Add(Me.MiscellaneousRequests)
        Me.PanelMiscellaneous.Controls.Add(Me.MiscellaneousMacros)
        Me.PanelMiscellaneous.Controls.Add(Me.PermissionsOtherUsers)
        Me.PanelMiscellaneous.Controls.Add(Me.PermissionsAdmin)
        Me.PanelMiscellaneous.Controls.Add(Me.MiscellaneousGlobalVarsKeep)
        Me.PanelMiscellaneous.Controls.Add(Me.MiscellaneousGlobalVariables)
        Me.PanelMiscellaneous.Controls.Add(Me.MiscellaneousVATRate)
        resources.ApplyResources(Me.PanelMiscellaneous, "PanelMiscellaneous")
        Me.PanelMiscellaneous.Name = "PanelMiscellaneous"
        Me.PanelMiscellaneous.UseVisualThemeForBackground = False
        'MiscellaneousEventMacro
        Me.MiscellaneousEventMacro.Id = "68289432-15a4-42d1-948d-812f70a7b941"
        resources.ApplyResources(Me.MiscellaneousEventMacro, "MiscellaneousEventMacro")
        Me.MiscellaneousEventMacro.Name = "MiscellaneousEventMacro"
        Me.MiscellaneousEventMacro.ScreenTip.Image = My.Resources.Resources.info
        Me.MiscellaneousEventMacro.ScreenTip.Text = resources.GetString("MiscellaneousEventMacro.ScreenTip.Text")
        'MiscellaneousRequests
        Me.MiscellaneousRequests.Id = "d032f69f-a64f-4493-a7b7-5bac855d4ac2"
        resources.ApplyResources(Me.MiscellaneousRequests, "MiscellaneousRequests")
        Me.MiscellaneousRequests.Name = "MiscellaneousRequests"
        Me.MiscellaneousRequests.ScreenTip.Image = My.Resources.Resources.info
        Me.MiscellaneousRequests.ScreenTip.Text = resources.GetString("MiscellaneousRequests.ScreenTip.Text")
        'MiscellaneousMacros
        Me.MiscellaneousMacros.Id = "602e0d0d-cf26-4f94-95fe-3e6418f9bb43"
        resources.ApplyResources(Me.MiscellaneousMacros, "MiscellaneousMacros")
        Me.MiscellaneousMacros.Name = "MiscellaneousMacros"
        Me.MiscellaneousMacros.ScreenTip.Image = My.Resources.Resources.info
        Me.MiscellaneousMacros.ScreenTip.Text = resources.GetString("MiscellaneousMacros.ScreenTip.Text")
        'PermissionsOtherUsers
        Me.PermissionsOtherUsers.Id = "8654d8a0-902b-42b1-86c0-08417f896342"
        resources.ApplyResources(Me.PermissionsOtherUsers, "PermissionsOtherUsers")
        Me.PermissionsOtherUsers.Name = "PermissionsOtherUsers"
        Me.PermissionsOtherUsers.ScreenTip.Image = My.Resources.Resources.info
        Me.PermissionsOtherUsers.ScreenTip.Text = resources.GetString("PermissionsOtherUsers.ScreenTip.Text")
        'PermissionsAdmin
        Me.PermissionsAdmin.Id = "b24b6872-4cd9-4782-bb4d-3f4346aa13d3"
        resources.ApplyResources(Me.PermissionsAdmin, "PermissionsAdmin")
        Me.PermissionsAdmin.Name = "PermissionsAdmin"
        Me.PermissionsAdmin.ScreenTip.Image = My.Resources.Resources.info
        Me.PermissionsAdmin.ScreenTip.Text = resources.GetString("PermissionsAdmin.ScreenTip.Text")
        'MiscellaneousGlobalVarsKeep
        Me.MiscellaneousGlobalVarsKeep.Id = "4551e0c2-6bda-4664-bf78-f9211617be25"
        resources.ApplyResources(Me.MiscellaneousGlobalVarsKeep, "MiscellaneousGlobalVarsKeep")
        Me.MiscellaneousGlobalVarsKeep.Name = "MiscellaneousGlobalVarsKeep"
        Me.MiscellaneousGlobalVarsKeep.ScreenTip.Image = My.Resources.Resources.info
        Me.MiscellaneousGlobalVarsKeep.ScreenTip.Text = resources.GetString("MiscellaneousGlobalVarsKeep.ScreenTip.Text")
        'MiscellaneousGlobalVariables
        Me.MiscellaneousGlobalVariables.Id = "aca4fdaf-125e-4d48-8766-33c0ad7ea403"
        resources.ApplyResources(Me.MiscellaneousGlobalVariables, "MiscellaneousGlobalVariables")
        Me.MiscellaneousGlobalVariables.Name = "MiscellaneousGlobalVariables"
        Me.MiscellaneousGlobalVariables.ScreenTip.Image = My.Resources.Resources.info
        Me.MiscellaneousGlobalVariables.ScreenTip.Text = resources.GetString("MiscellaneousGlobalVariables.ScreenTip.Text")
        'MiscellaneousVATRate
        Me.MiscellaneousVATRate.Id = "35bd1274-4d4f-459a-90d1-41350aa2b288"
        resources.ApplyResources(Me.MiscellaneousVATRate, "MiscellaneousVATRate")
        Me.MiscellaneousVATRate.Name = "MiscellaneousVATRate"
        Me.MiscellaneousVATRate.ScreenTip.Image = My.Resources.Resources.info
        Me.MiscellaneousVATRate.ScreenTip.Text = resources.GetString("MiscellaneousVATRate.ScreenTip.Text")
        'GroupedNavigationBar1
        Me.GroupedNavigationBar1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupedNavigationBar1.CaptionFont = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        resources.ApplyResources(Me.GroupedNavigationBar1, "GroupedNavigationBar1")
        Me.GroupedNavigationBar1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupedNavigationBar1.Id = "880cf652-e2de-4773-a395-319ae55e7d4b"
        Me.GroupedNavigationBar1.MinimizedTitleFont = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupedNavigationBar1.Name = "GroupedNavigationBar1"
        Me.GroupedNavigationBar1.VisibleOutlookGroupHeadersCount = 0
        'Panel5
        Me.Panel5.BackColor = System.Drawing.SystemColors.Control
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        'ImportButton
        Me.ImportButton.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.ImportButton, "ImportButton")
        Me.ImportButton.Name = "ImportButton"
        Me.ImportButton.UseVisualStyleBackColor = False
        'ListBox1
        Me.ListBox1.FormattingEnabled = True
        resources.ApplyResources(Me.ListBox1, "ListBox1")
        Me.ListBox1.Name = "ListBox1"
        'WaitMessage
        Me.WaitMessage.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.WaitMessage, "WaitMessage")
        Me.WaitMessage.Name = "WaitMessage"
        Me.WaitMessage.TextAlignment = System.Drawing.ContentAlignment.MiddleCenter
        'ButtonCancel
        Me.ButtonCancel.BackColor = System.Drawing.SystemColors.Control
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.ButtonCancel, "ButtonCancel")
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        'AddFile
        Me.AddFile.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.AddFile, "AddFile")
        Me.AddFile.Name = "AddFile"
        Me.AddFile.UseVisualStyleBackColor = False
        'RemoveFile
        Me.RemoveFile.BackColor = System.Drawing.SystemColors.Control
        resources.ApplyResources(Me.RemoveFile, "RemoveFile")
        Me.RemoveFile.Name = "RemoveFile"
        Me.RemoveFile.UseVisualStyleBackColor = False
        'LoadSettings
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.ButtonCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.WaitMessage)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.RemoveFile)
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.ButtonCancel)
        Me.Controls.Add(Me.AddFile)
        Me.Controls.Add(Me.ImportButton)
        Me.Controls.Add(Me.GroupedNavigationBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LoadSettings"
        CType(Me.NavigationBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelWBS.ResumeLayout(False)
        CType(Me.ImgWarningAllViews3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBOQ.ResumeLayout(False)
        Me.PanelMinutes.ResumeLayout(False)
        CType(Me.ImgWarningAllViews5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImgWarningAllViews1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelNomenclatures.ResumeLayout(False)
        CType(Me.ImgWarningAllViews2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelPlanner.ResumeLayout(False)
        Me.PanelOverhead.ResumeLayout(False)
        CType(Me.ImgWarningAllViews4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelMiscellaneous.ResumeLayout(False)
        CType(Me.GroupedNavigationBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
