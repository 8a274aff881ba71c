Namespace Quick_Devis.NET
Partial Class frmExcelMacrosSettings
    Inherits System.Windows.Forms.Form

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExcelMacrosSettings))
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lblText = New System.Windows.Forms.Label()
        Me.tbFields = New System.Windows.Forms.TabControl()
        Me.TabWBS = New System.Windows.Forms.TabPage()
        Me.PanelWBS = New System.Windows.Forms.Panel()
        Me.PanelInsideWBS = New System.Windows.Forms.Panel()
        Me.ButtonTestWBS = New Elegant.Ui.Button()
        Me.ButtonBrowseWBS = New Elegant.Ui.Button()
        Me.TextBoxWhereWBS = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PanelWBSSelectView = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RadioButtonBothWBSs = New System.Windows.Forms.RadioButton()
        Me.RadioButtonExpandedWBS = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCondensedWBS = New System.Windows.Forms.RadioButton()
        Me.CheckBoxExportWBS = New System.Windows.Forms.CheckBox()
        Me.TabBOQ = New System.Windows.Forms.TabPage()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.PanelBOQWhere = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.RadioButtonFinalBOQ = New System.Windows.Forms.RadioButton()
        Me.RadioButtonRawBOQ = New System.Windows.Forms.RadioButton()
        Me.ButtonTestBOQ = New Elegant.Ui.Button()
        Me.ButtonBrowseBOQ = New Elegant.Ui.Button()
        Me.TextBoxBOQExportTo = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CheckBoxExportBOQ = New System.Windows.Forms.CheckBox()
        Me.TabMinute = New System.Windows.Forms.TabPage()
        Me.PanelMin = New System.Windows.Forms.Panel()
        Me.PanelMinInside = New System.Windows.Forms.Panel()
        Me.ButtonTestMinutes = New Elegant.Ui.Button()
        Me.ButtonMinuteWhere = New Elegant.Ui.Button()
        Me.TextBoxExportFileMinutes = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.PanelMinuteWhat = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.RadioButtonVisibleColsMin = New System.Windows.Forms.RadioButton()
        Me.RadioButtonAllColsMin = New System.Windows.Forms.RadioButton()
        Me.CheckBoxExportMinute = New System.Windows.Forms.CheckBox()
        Me.tabNomenclatures = New System.Windows.Forms.TabPage()
        Me.Panel9 = New System.Windows.Forms.Panel()
        Me.PanelNomenclaturesWhere = New System.Windows.Forms.Panel()
        Me.ButtonTestNomenclatures = New Elegant.Ui.Button()
        Me.ButtonNomenclaturesWhere = New Elegant.Ui.Button()
        Me.TextBoxNomenclaturesWhere = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PanelNomenclaturesWhat = New System.Windows.Forms.Panel()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.ComboBoxNomenclaturesMode = New System.Windows.Forms.ComboBox()
        Me.CheckBoxNomenclaturesIncludeOverhead = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ComboBoxNomenclaturesColor = New System.Windows.Forms.ComboBox()
        Me.ComboBoxNomenclaturesScope = New System.Windows.Forms.ComboBox()
        Me.ComboBoxNomenclaturesFilter = New System.Windows.Forms.ComboBox()
        Me.ComboBoxNomenclaturesSortBy = New System.Windows.Forms.ComboBox()
        Me.ComboBoxNomenclaturesGroupBy = New System.Windows.Forms.ComboBox()
        Me.CheckBoxExportNomenclatures = New System.Windows.Forms.CheckBox()
        Me.TabPlanner = New System.Windows.Forms.TabPage()
        Me.Panel15 = New System.Windows.Forms.Panel()
        Me.PanelPlannerWhere = New System.Windows.Forms.Panel()
        Me.ButtonTestPlanner = New Elegant.Ui.Button()
        Me.ButtonPlannerWhere = New Elegant.Ui.Button()
        Me.TextBoxPlannerWhere = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.PanelPlannerWhat = New System.Windows.Forms.Panel()
        Me.CheckBoxPlannerAutoSchedule = New System.Windows.Forms.CheckBox()
        Me.CheckBoxPlannerConstraints = New System.Windows.Forms.CheckBox()
        Me.CheckBoxPlannerCalendar = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.CheckBoxExportPlanner = New System.Windows.Forms.CheckBox()
        Me.tabOverhead = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.PanelOverheadWhere = New System.Windows.Forms.Panel()
        Me.ButtonTestOverhead = New Elegant.Ui.Button()
        Me.ButtonOverheadWhere = New Elegant.Ui.Button()
        Me.TextBoxOverheadWhere = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PanelOverheadWhat = New System.Windows.Forms.Panel()
        Me.CheckedListBoxOverheadSheets = New System.Windows.Forms.CheckedListBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.RadioButtonOverheadThisSheet = New System.Windows.Forms.RadioButton()
        Me.RadioButtonOverheadAllSheets = New System.Windows.Forms.RadioButton()
        Me.CheckBoxExportOverhead = New System.Windows.Forms.CheckBox()
        Me.tabReports = New System.Windows.Forms.TabPage()
        Me.Panel17 = New System.Windows.Forms.Panel()
        Me.PanelReportsWhere = New System.Windows.Forms.Panel()
        Me.RadioButtonReportWithFmla = New System.Windows.Forms.RadioButton()
        Me.RadioButtonReportWithoutFmla = New System.Windows.Forms.RadioButton()
        Me.ExportThisReport = New System.Windows.Forms.CheckBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.ListBoxReports = New System.Windows.Forms.ListBox()
        Me.ButtonTestReport = New Elegant.Ui.Button()
        Me.ButtonReportProfile = New Elegant.Ui.Button()
        Me.TextBoxReportProfile = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.ButtonReportsWhere = New Elegant.Ui.Button()
        Me.TextBoxReportsWhere = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.CheckBoxExportReports = New System.Windows.Forms.CheckBox()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.PanelGlobalVariables = New System.Windows.Forms.Panel()
        Me.ButtonTestGlobalVariables = New Elegant.Ui.Button()
        Me.ButtonBrowseGlobalVariables = New Elegant.Ui.Button()
        Me.TextBoxExportToGlobalVariables = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.CheckBoxExportGlobalVariables = New System.Windows.Forms.CheckBox()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.LblBlueScope = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ListFile = New Elegant.Ui.ListBox()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.PanelFiles = New System.Windows.Forms.Panel()
        Me.RadioButtonShowProcessAtEnding = New System.Windows.Forms.RadioButton()
        Me.RadioButtonDisplayProcessAtStartup = New System.Windows.Forms.RadioButton()
        Me.RadioButtonHideProcess = New System.Windows.Forms.RadioButton()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TextBoxMacroToRun = New System.Windows.Forms.TextBox()
        Me.CheckBoxUseTempFile = New System.Windows.Forms.CheckBox()
        Me.CheckBoxOpenResultFrom = New System.Windows.Forms.CheckBox()
        Me.ButtonBrowseResultingFile = New Elegant.Ui.Button()
        Me.TextBoxResultingFile = New System.Windows.Forms.TextBox()
        Me.CheckBoxCopyMacroTo = New System.Windows.Forms.CheckBox()
        Me.ButtonBrowseFileToCopyTo = New Elegant.Ui.Button()
        Me.TextBoxFileToCopyMacroTo = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.ButtonBroseFileMacro = New Elegant.Ui.Button()
        Me.TextBoxFileContainingMacro = New System.Windows.Forms.TextBox()
        Me.ButtonSave = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.Panel4.SuspendLayout()
        Me.tbFields.SuspendLayout()
        Me.TabWBS.SuspendLayout()
        Me.PanelWBS.SuspendLayout()
        Me.PanelInsideWBS.SuspendLayout()
        Me.PanelWBSSelectView.SuspendLayout()
        Me.TabBOQ.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.PanelBOQWhere.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabMinute.SuspendLayout()
        Me.PanelMin.SuspendLayout()
        Me.PanelMinInside.SuspendLayout()
        Me.PanelMinuteWhat.SuspendLayout()
        Me.tabNomenclatures.SuspendLayout()
        Me.Panel9.SuspendLayout()
        Me.PanelNomenclaturesWhere.SuspendLayout()
        Me.PanelNomenclaturesWhat.SuspendLayout()
        Me.TabPlanner.SuspendLayout()
        Me.Panel15.SuspendLayout()
        Me.PanelPlannerWhere.SuspendLayout()
        Me.PanelPlannerWhat.SuspendLayout()
        Me.tabOverhead.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.PanelOverheadWhere.SuspendLayout()
        Me.PanelOverheadWhat.SuspendLayout()
        Me.tabReports.SuspendLayout()
        Me.Panel17.SuspendLayout()
        Me.PanelReportsWhere.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.PanelGlobalVariables.SuspendLayout()
        CType(Me.ListFile, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelFiles.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.lblText)
        Me.Panel4.Controls.Add(Me.tbFields)
        Me.Panel4.Controls.Add(Me.btnInfo)
        Me.Panel4.Controls.Add(Me.LblBlueScope)
        Me.Panel4.Controls.Add(Me.ShapeContainer1)
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.Name = "Panel4"
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'tbFields
        '
        Me.tbFields.Controls.Add(Me.TabWBS)
        Me.tbFields.Controls.Add(Me.TabBOQ)
        Me.tbFields.Controls.Add(Me.TabMinute)
        Me.tbFields.Controls.Add(Me.tabNomenclatures)
        Me.tbFields.Controls.Add(Me.TabPlanner)
        Me.tbFields.Controls.Add(Me.tabOverhead)
        Me.tbFields.Controls.Add(Me.tabReports)
        Me.tbFields.Controls.Add(Me.TabPage1)
        resources.ApplyResources(Me.tbFields, "tbFields")
        Me.tbFields.Name = "tbFields"
        Me.tbFields.SelectedIndex = 0
        '
        'TabWBS
        '
        Me.TabWBS.Controls.Add(Me.PanelWBS)
        resources.ApplyResources(Me.TabWBS, "TabWBS")
        Me.TabWBS.Name = "TabWBS"
        Me.TabWBS.UseVisualStyleBackColor = True
        '
        'PanelWBS
        '
        Me.PanelWBS.Controls.Add(Me.PanelInsideWBS)
        Me.PanelWBS.Controls.Add(Me.CheckBoxExportWBS)
        resources.ApplyResources(Me.PanelWBS, "PanelWBS")
        Me.PanelWBS.Name = "PanelWBS"
        '
        'PanelInsideWBS
        '
        Me.PanelInsideWBS.Controls.Add(Me.ButtonTestWBS)
        Me.PanelInsideWBS.Controls.Add(Me.ButtonBrowseWBS)
        Me.PanelInsideWBS.Controls.Add(Me.TextBoxWhereWBS)
        Me.PanelInsideWBS.Controls.Add(Me.Label2)
        Me.PanelInsideWBS.Controls.Add(Me.PanelWBSSelectView)
        resources.ApplyResources(Me.PanelInsideWBS, "PanelInsideWBS")
        Me.PanelInsideWBS.Name = "PanelInsideWBS"
        '
        'ButtonTestWBS
        '
        resources.ApplyResources(Me.ButtonTestWBS, "ButtonTestWBS")
        Me.ButtonTestWBS.Id = "bbcf14e8-7e5b-4dd9-acfa-eaa73b27da93"
        Me.ButtonTestWBS.Name = "ButtonTestWBS"
        '
        'ButtonBrowseWBS
        '
        resources.ApplyResources(Me.ButtonBrowseWBS, "ButtonBrowseWBS")
        Me.ButtonBrowseWBS.Id = "a7115a51-d735-465c-a168-4fd354176468"
        Me.ButtonBrowseWBS.Name = "ButtonBrowseWBS"
        '
        'TextBoxWhereWBS
        '
        resources.ApplyResources(Me.TextBoxWhereWBS, "TextBoxWhereWBS")
        Me.TextBoxWhereWBS.Name = "TextBoxWhereWBS"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'PanelWBSSelectView
        '
        Me.PanelWBSSelectView.Controls.Add(Me.Label1)
        Me.PanelWBSSelectView.Controls.Add(Me.RadioButtonBothWBSs)
        Me.PanelWBSSelectView.Controls.Add(Me.RadioButtonExpandedWBS)
        Me.PanelWBSSelectView.Controls.Add(Me.RadioButtonCondensedWBS)
        resources.ApplyResources(Me.PanelWBSSelectView, "PanelWBSSelectView")
        Me.PanelWBSSelectView.Name = "PanelWBSSelectView"
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'RadioButtonBothWBSs
        '
        resources.ApplyResources(Me.RadioButtonBothWBSs, "RadioButtonBothWBSs")
        Me.RadioButtonBothWBSs.Checked = True
        Me.RadioButtonBothWBSs.Name = "RadioButtonBothWBSs"
        Me.RadioButtonBothWBSs.TabStop = True
        Me.RadioButtonBothWBSs.UseVisualStyleBackColor = True
        '
        'RadioButtonExpandedWBS
        '
        resources.ApplyResources(Me.RadioButtonExpandedWBS, "RadioButtonExpandedWBS")
        Me.RadioButtonExpandedWBS.Name = "RadioButtonExpandedWBS"
        Me.RadioButtonExpandedWBS.UseVisualStyleBackColor = True
        '
        'RadioButtonCondensedWBS
        '
        resources.ApplyResources(Me.RadioButtonCondensedWBS, "RadioButtonCondensedWBS")
        Me.RadioButtonCondensedWBS.Name = "RadioButtonCondensedWBS"
        Me.RadioButtonCondensedWBS.UseVisualStyleBackColor = True
        '
        'CheckBoxExportWBS
        '
        resources.ApplyResources(Me.CheckBoxExportWBS, "CheckBoxExportWBS")
        Me.CheckBoxExportWBS.Name = "CheckBoxExportWBS"
        Me.CheckBoxExportWBS.UseVisualStyleBackColor = True
        '
        'TabBOQ
        '
        Me.TabBOQ.Controls.Add(Me.Panel7)
        resources.ApplyResources(Me.TabBOQ, "TabBOQ")
        Me.TabBOQ.Name = "TabBOQ"
        Me.TabBOQ.UseVisualStyleBackColor = True
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.PanelBOQWhere)
        Me.Panel7.Controls.Add(Me.CheckBoxExportBOQ)
        resources.ApplyResources(Me.Panel7, "Panel7")
        Me.Panel7.Name = "Panel7"
        '
        'PanelBOQWhere
        '
        Me.PanelBOQWhere.Controls.Add(Me.Panel5)
        Me.PanelBOQWhere.Controls.Add(Me.ButtonTestBOQ)
        Me.PanelBOQWhere.Controls.Add(Me.ButtonBrowseBOQ)
        Me.PanelBOQWhere.Controls.Add(Me.TextBoxBOQExportTo)
        Me.PanelBOQWhere.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.PanelBOQWhere, "PanelBOQWhere")
        Me.PanelBOQWhere.Name = "PanelBOQWhere"
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.RadioButtonFinalBOQ)
        Me.Panel5.Controls.Add(Me.RadioButtonRawBOQ)
        resources.ApplyResources(Me.Panel5, "Panel5")
        Me.Panel5.Name = "Panel5"
        '
        'RadioButtonFinalBOQ
        '
        resources.ApplyResources(Me.RadioButtonFinalBOQ, "RadioButtonFinalBOQ")
        Me.RadioButtonFinalBOQ.Checked = True
        Me.RadioButtonFinalBOQ.Name = "RadioButtonFinalBOQ"
        Me.RadioButtonFinalBOQ.TabStop = True
        Me.RadioButtonFinalBOQ.UseVisualStyleBackColor = True
        '
        'RadioButtonRawBOQ
        '
        resources.ApplyResources(Me.RadioButtonRawBOQ, "RadioButtonRawBOQ")
        Me.RadioButtonRawBOQ.Name = "RadioButtonRawBOQ"
        Me.RadioButtonRawBOQ.UseVisualStyleBackColor = True
        '
        'ButtonTestBOQ
        '
        resources.ApplyResources(Me.ButtonTestBOQ, "ButtonTestBOQ")
        Me.ButtonTestBOQ.Id = "34a3c9dc-4b2a-4ca3-ab37-6077ad839e60"
        Me.ButtonTestBOQ.Name = "ButtonTestBOQ"
        '
        'ButtonBrowseBOQ
        '
        resources.ApplyResources(Me.ButtonBrowseBOQ, "ButtonBrowseBOQ")
        Me.ButtonBrowseBOQ.Id = "5b9c0edd-b774-4695-9d0c-5d4f583c4b57"
        Me.ButtonBrowseBOQ.Name = "ButtonBrowseBOQ"
        '
        'TextBoxBOQExportTo
        '
        resources.ApplyResources(Me.TextBoxBOQExportTo, "TextBoxBOQExportTo")
        Me.TextBoxBOQExportTo.Name = "TextBoxBOQExportTo"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.Name = "Label4"
        '
        'CheckBoxExportBOQ
        '
        resources.ApplyResources(Me.CheckBoxExportBOQ, "CheckBoxExportBOQ")
        Me.CheckBoxExportBOQ.Name = "CheckBoxExportBOQ"
        Me.CheckBoxExportBOQ.UseVisualStyleBackColor = True
        '
        'TabMinute
        '
        Me.TabMinute.Controls.Add(Me.PanelMin)
        resources.ApplyResources(Me.TabMinute, "TabMinute")
        Me.TabMinute.Name = "TabMinute"
        Me.TabMinute.UseVisualStyleBackColor = True
        '
        'PanelMin
        '
        Me.PanelMin.Controls.Add(Me.PanelMinInside)
        Me.PanelMin.Controls.Add(Me.CheckBoxExportMinute)
        resources.ApplyResources(Me.PanelMin, "PanelMin")
        Me.PanelMin.Name = "PanelMin"
        '
        'PanelMinInside
        '
        Me.PanelMinInside.Controls.Add(Me.ButtonTestMinutes)
        Me.PanelMinInside.Controls.Add(Me.ButtonMinuteWhere)
        Me.PanelMinInside.Controls.Add(Me.TextBoxExportFileMinutes)
        Me.PanelMinInside.Controls.Add(Me.Label19)
        Me.PanelMinInside.Controls.Add(Me.PanelMinuteWhat)
        resources.ApplyResources(Me.PanelMinInside, "PanelMinInside")
        Me.PanelMinInside.Name = "PanelMinInside"
        '
        'ButtonTestMinutes
        '
        resources.ApplyResources(Me.ButtonTestMinutes, "ButtonTestMinutes")
        Me.ButtonTestMinutes.Id = "23b4555c-79cd-4a78-a5bd-b724c7646dec"
        Me.ButtonTestMinutes.Name = "ButtonTestMinutes"
        '
        'ButtonMinuteWhere
        '
        resources.ApplyResources(Me.ButtonMinuteWhere, "ButtonMinuteWhere")
        Me.ButtonMinuteWhere.Id = "9487356d-ece2-4c44-9593-f01e9743fab9"
        Me.ButtonMinuteWhere.Name = "ButtonMinuteWhere"
        '
        'TextBoxExportFileMinutes
        '
        resources.ApplyResources(Me.TextBoxExportFileMinutes, "TextBoxExportFileMinutes")
        Me.TextBoxExportFileMinutes.Name = "TextBoxExportFileMinutes"
        '
        'Label19
        '
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label19.Name = "Label19"
        '
        'PanelMinuteWhat
        '
        Me.PanelMinuteWhat.Controls.Add(Me.Label20)
        Me.PanelMinuteWhat.Controls.Add(Me.RadioButtonVisibleColsMin)
        Me.PanelMinuteWhat.Controls.Add(Me.RadioButtonAllColsMin)
        resources.ApplyResources(Me.PanelMinuteWhat, "PanelMinuteWhat")
        Me.PanelMinuteWhat.Name = "PanelMinuteWhat"
        '
        'Label20
        '
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label20.Name = "Label20"
        '
        'RadioButtonVisibleColsMin
        '
        resources.ApplyResources(Me.RadioButtonVisibleColsMin, "RadioButtonVisibleColsMin")
        Me.RadioButtonVisibleColsMin.Name = "RadioButtonVisibleColsMin"
        Me.RadioButtonVisibleColsMin.UseVisualStyleBackColor = True
        '
        'RadioButtonAllColsMin
        '
        resources.ApplyResources(Me.RadioButtonAllColsMin, "RadioButtonAllColsMin")
        Me.RadioButtonAllColsMin.Checked = True
        Me.RadioButtonAllColsMin.Name = "RadioButtonAllColsMin"
        Me.RadioButtonAllColsMin.TabStop = True
        Me.RadioButtonAllColsMin.UseVisualStyleBackColor = True
        '
        'CheckBoxExportMinute
        '
        resources.ApplyResources(Me.CheckBoxExportMinute, "CheckBoxExportMinute")
        Me.CheckBoxExportMinute.Name = "CheckBoxExportMinute"
        Me.CheckBoxExportMinute.UseVisualStyleBackColor = True
        '
        'tabNomenclatures
        '
        Me.tabNomenclatures.Controls.Add(Me.Panel9)
        resources.ApplyResources(Me.tabNomenclatures, "tabNomenclatures")
        Me.tabNomenclatures.Name = "tabNomenclatures"
        Me.tabNomenclatures.UseVisualStyleBackColor = True
        '
        'Panel9
        '
        Me.Panel9.Controls.Add(Me.PanelNomenclaturesWhere)
        Me.Panel9.Controls.Add(Me.CheckBoxExportNomenclatures)
        resources.ApplyResources(Me.Panel9, "Panel9")
        Me.Panel9.Name = "Panel9"
        '
        'PanelNomenclaturesWhere
        '
        Me.PanelNomenclaturesWhere.Controls.Add(Me.ButtonTestNomenclatures)
        Me.PanelNomenclaturesWhere.Controls.Add(Me.ButtonNomenclaturesWhere)
        Me.PanelNomenclaturesWhere.Controls.Add(Me.TextBoxNomenclaturesWhere)
        Me.PanelNomenclaturesWhere.Controls.Add(Me.Label5)
        Me.PanelNomenclaturesWhere.Controls.Add(Me.PanelNomenclaturesWhat)
        resources.ApplyResources(Me.PanelNomenclaturesWhere, "PanelNomenclaturesWhere")
        Me.PanelNomenclaturesWhere.Name = "PanelNomenclaturesWhere"
        '
        'ButtonTestNomenclatures
        '
        resources.ApplyResources(Me.ButtonTestNomenclatures, "ButtonTestNomenclatures")
        Me.ButtonTestNomenclatures.Id = "a28e5a52-b84f-4d99-a858-b8906f22c161"
        Me.ButtonTestNomenclatures.Name = "ButtonTestNomenclatures"
        '
        'ButtonNomenclaturesWhere
        '
        resources.ApplyResources(Me.ButtonNomenclaturesWhere, "ButtonNomenclaturesWhere")
        Me.ButtonNomenclaturesWhere.Id = "70c4d83c-79fc-4e2b-9af6-4b45bd52f941"
        Me.ButtonNomenclaturesWhere.Name = "ButtonNomenclaturesWhere"
        '
        'TextBoxNomenclaturesWhere
        '
        resources.ApplyResources(Me.TextBoxNomenclaturesWhere, "TextBoxNomenclaturesWhere")
        Me.TextBoxNomenclaturesWhere.Name = "TextBoxNomenclaturesWhere"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label5.Name = "Label5"
        '
        'PanelNomenclaturesWhat
        '
        Me.PanelNomenclaturesWhat.Controls.Add(Me.Label24)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.ComboBoxNomenclaturesMode)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.CheckBoxNomenclaturesIncludeOverhead)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.Label11)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.Label10)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.Label9)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.Label8)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.Label7)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.Label6)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.ComboBoxNomenclaturesColor)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.ComboBoxNomenclaturesScope)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.ComboBoxNomenclaturesFilter)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.ComboBoxNomenclaturesSortBy)
        Me.PanelNomenclaturesWhat.Controls.Add(Me.ComboBoxNomenclaturesGroupBy)
        resources.ApplyResources(Me.PanelNomenclaturesWhat, "PanelNomenclaturesWhat")
        Me.PanelNomenclaturesWhat.Name = "PanelNomenclaturesWhat"
        '
        'Label24
        '
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Name = "Label24"
        '
        'ComboBoxNomenclaturesMode
        '
        Me.ComboBoxNomenclaturesMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxNomenclaturesMode.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxNomenclaturesMode, "ComboBoxNomenclaturesMode")
        Me.ComboBoxNomenclaturesMode.Name = "ComboBoxNomenclaturesMode"
        '
        'CheckBoxNomenclaturesIncludeOverhead
        '
        resources.ApplyResources(Me.CheckBoxNomenclaturesIncludeOverhead, "CheckBoxNomenclaturesIncludeOverhead")
        Me.CheckBoxNomenclaturesIncludeOverhead.Name = "CheckBoxNomenclaturesIncludeOverhead"
        Me.CheckBoxNomenclaturesIncludeOverhead.UseVisualStyleBackColor = True
        '
        'Label11
        '
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Name = "Label11"
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Name = "Label10"
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Name = "Label9"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Name = "Label8"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label6.Name = "Label6"
        '
        'ComboBoxNomenclaturesColor
        '
        Me.ComboBoxNomenclaturesColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxNomenclaturesColor.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxNomenclaturesColor, "ComboBoxNomenclaturesColor")
        Me.ComboBoxNomenclaturesColor.Name = "ComboBoxNomenclaturesColor"
        '
        'ComboBoxNomenclaturesScope
        '
        Me.ComboBoxNomenclaturesScope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxNomenclaturesScope.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxNomenclaturesScope, "ComboBoxNomenclaturesScope")
        Me.ComboBoxNomenclaturesScope.Name = "ComboBoxNomenclaturesScope"
        '
        'ComboBoxNomenclaturesFilter
        '
        Me.ComboBoxNomenclaturesFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxNomenclaturesFilter.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxNomenclaturesFilter, "ComboBoxNomenclaturesFilter")
        Me.ComboBoxNomenclaturesFilter.Name = "ComboBoxNomenclaturesFilter"
        '
        'ComboBoxNomenclaturesSortBy
        '
        Me.ComboBoxNomenclaturesSortBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxNomenclaturesSortBy.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxNomenclaturesSortBy, "ComboBoxNomenclaturesSortBy")
        Me.ComboBoxNomenclaturesSortBy.Name = "ComboBoxNomenclaturesSortBy"
        '
        'ComboBoxNomenclaturesGroupBy
        '
        Me.ComboBoxNomenclaturesGroupBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxNomenclaturesGroupBy.FormattingEnabled = True
        resources.ApplyResources(Me.ComboBoxNomenclaturesGroupBy, "ComboBoxNomenclaturesGroupBy")
        Me.ComboBoxNomenclaturesGroupBy.Name = "ComboBoxNomenclaturesGroupBy"
        '
        'CheckBoxExportNomenclatures
        '
        resources.ApplyResources(Me.CheckBoxExportNomenclatures, "CheckBoxExportNomenclatures")
        Me.CheckBoxExportNomenclatures.Name = "CheckBoxExportNomenclatures"
        Me.CheckBoxExportNomenclatures.UseVisualStyleBackColor = True
        '
        'TabPlanner
        '
        Me.TabPlanner.Controls.Add(Me.Panel15)
        resources.ApplyResources(Me.TabPlanner, "TabPlanner")
        Me.TabPlanner.Name = "TabPlanner"
        Me.TabPlanner.UseVisualStyleBackColor = True
        '
        'Panel15
        '
        Me.Panel15.Controls.Add(Me.PanelPlannerWhere)
        Me.Panel15.Controls.Add(Me.CheckBoxExportPlanner)
        resources.ApplyResources(Me.Panel15, "Panel15")
        Me.Panel15.Name = "Panel15"
        '
        'PanelPlannerWhere
        '
        Me.PanelPlannerWhere.Controls.Add(Me.ButtonTestPlanner)
        Me.PanelPlannerWhere.Controls.Add(Me.ButtonPlannerWhere)
        Me.PanelPlannerWhere.Controls.Add(Me.TextBoxPlannerWhere)
        Me.PanelPlannerWhere.Controls.Add(Me.Label12)
        Me.PanelPlannerWhere.Controls.Add(Me.PanelPlannerWhat)
        resources.ApplyResources(Me.PanelPlannerWhere, "PanelPlannerWhere")
        Me.PanelPlannerWhere.Name = "PanelPlannerWhere"
        '
        'ButtonTestPlanner
        '
        resources.ApplyResources(Me.ButtonTestPlanner, "ButtonTestPlanner")
        Me.ButtonTestPlanner.Id = "ca4569c1-7c4e-4f0d-8b62-f6dbc43ee3f0"
        Me.ButtonTestPlanner.Name = "ButtonTestPlanner"
        '
        'ButtonPlannerWhere
        '
        resources.ApplyResources(Me.ButtonPlannerWhere, "ButtonPlannerWhere")
        Me.ButtonPlannerWhere.Id = "e53d6714-2de1-4923-8a28-25e2d1933c89"
        Me.ButtonPlannerWhere.Name = "ButtonPlannerWhere"
        '
        'TextBoxPlannerWhere
        '
        resources.ApplyResources(Me.TextBoxPlannerWhere, "TextBoxPlannerWhere")
        Me.TextBoxPlannerWhere.Name = "TextBoxPlannerWhere"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label12.Name = "Label12"
        '
        'PanelPlannerWhat
        '
        Me.PanelPlannerWhat.Controls.Add(Me.CheckBoxPlannerAutoSchedule)
        Me.PanelPlannerWhat.Controls.Add(Me.CheckBoxPlannerConstraints)
        Me.PanelPlannerWhat.Controls.Add(Me.CheckBoxPlannerCalendar)
        Me.PanelPlannerWhat.Controls.Add(Me.Label13)
        resources.ApplyResources(Me.PanelPlannerWhat, "PanelPlannerWhat")
        Me.PanelPlannerWhat.Name = "PanelPlannerWhat"
        '
        'CheckBoxPlannerAutoSchedule
        '
        resources.ApplyResources(Me.CheckBoxPlannerAutoSchedule, "CheckBoxPlannerAutoSchedule")
        Me.CheckBoxPlannerAutoSchedule.Checked = True
        Me.CheckBoxPlannerAutoSchedule.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxPlannerAutoSchedule.Name = "CheckBoxPlannerAutoSchedule"
        Me.CheckBoxPlannerAutoSchedule.UseVisualStyleBackColor = True
        '
        'CheckBoxPlannerConstraints
        '
        resources.ApplyResources(Me.CheckBoxPlannerConstraints, "CheckBoxPlannerConstraints")
        Me.CheckBoxPlannerConstraints.Checked = True
        Me.CheckBoxPlannerConstraints.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxPlannerConstraints.Name = "CheckBoxPlannerConstraints"
        Me.CheckBoxPlannerConstraints.UseVisualStyleBackColor = True
        '
        'CheckBoxPlannerCalendar
        '
        resources.ApplyResources(Me.CheckBoxPlannerCalendar, "CheckBoxPlannerCalendar")
        Me.CheckBoxPlannerCalendar.Checked = True
        Me.CheckBoxPlannerCalendar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxPlannerCalendar.Name = "CheckBoxPlannerCalendar"
        Me.CheckBoxPlannerCalendar.UseVisualStyleBackColor = True
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label13.Name = "Label13"
        '
        'CheckBoxExportPlanner
        '
        resources.ApplyResources(Me.CheckBoxExportPlanner, "CheckBoxExportPlanner")
        Me.CheckBoxExportPlanner.Name = "CheckBoxExportPlanner"
        Me.CheckBoxExportPlanner.UseVisualStyleBackColor = True
        '
        'tabOverhead
        '
        Me.tabOverhead.Controls.Add(Me.Panel1)
        resources.ApplyResources(Me.tabOverhead, "tabOverhead")
        Me.tabOverhead.Name = "tabOverhead"
        Me.tabOverhead.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.PanelOverheadWhere)
        Me.Panel1.Controls.Add(Me.CheckBoxExportOverhead)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'PanelOverheadWhere
        '
        Me.PanelOverheadWhere.Controls.Add(Me.ButtonTestOverhead)
        Me.PanelOverheadWhere.Controls.Add(Me.ButtonOverheadWhere)
        Me.PanelOverheadWhere.Controls.Add(Me.TextBoxOverheadWhere)
        Me.PanelOverheadWhere.Controls.Add(Me.Label3)
        Me.PanelOverheadWhere.Controls.Add(Me.PanelOverheadWhat)
        resources.ApplyResources(Me.PanelOverheadWhere, "PanelOverheadWhere")
        Me.PanelOverheadWhere.Name = "PanelOverheadWhere"
        '
        'ButtonTestOverhead
        '
        resources.ApplyResources(Me.ButtonTestOverhead, "ButtonTestOverhead")
        Me.ButtonTestOverhead.Id = "683d1c03-6ae6-470e-a364-3230aed8dd2d"
        Me.ButtonTestOverhead.Name = "ButtonTestOverhead"
        '
        'ButtonOverheadWhere
        '
        resources.ApplyResources(Me.ButtonOverheadWhere, "ButtonOverheadWhere")
        Me.ButtonOverheadWhere.Id = "a855a14e-6cf3-45e5-843e-d7aaf6905d1d"
        Me.ButtonOverheadWhere.Name = "ButtonOverheadWhere"
        '
        'TextBoxOverheadWhere
        '
        resources.ApplyResources(Me.TextBoxOverheadWhere, "TextBoxOverheadWhere")
        Me.TextBoxOverheadWhere.Name = "TextBoxOverheadWhere"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Name = "Label3"
        '
        'PanelOverheadWhat
        '
        Me.PanelOverheadWhat.Controls.Add(Me.CheckedListBoxOverheadSheets)
        Me.PanelOverheadWhat.Controls.Add(Me.Label14)
        Me.PanelOverheadWhat.Controls.Add(Me.RadioButtonOverheadThisSheet)
        Me.PanelOverheadWhat.Controls.Add(Me.RadioButtonOverheadAllSheets)
        resources.ApplyResources(Me.PanelOverheadWhat, "PanelOverheadWhat")
        Me.PanelOverheadWhat.Name = "PanelOverheadWhat"
        '
        'CheckedListBoxOverheadSheets
        '
        Me.CheckedListBoxOverheadSheets.FormattingEnabled = True
        resources.ApplyResources(Me.CheckedListBoxOverheadSheets, "CheckedListBoxOverheadSheets")
        Me.CheckedListBoxOverheadSheets.Name = "CheckedListBoxOverheadSheets"
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label14.Name = "Label14"
        '
        'RadioButtonOverheadThisSheet
        '
        resources.ApplyResources(Me.RadioButtonOverheadThisSheet, "RadioButtonOverheadThisSheet")
        Me.RadioButtonOverheadThisSheet.Name = "RadioButtonOverheadThisSheet"
        Me.RadioButtonOverheadThisSheet.UseVisualStyleBackColor = True
        '
        'RadioButtonOverheadAllSheets
        '
        resources.ApplyResources(Me.RadioButtonOverheadAllSheets, "RadioButtonOverheadAllSheets")
        Me.RadioButtonOverheadAllSheets.Name = "RadioButtonOverheadAllSheets"
        Me.RadioButtonOverheadAllSheets.UseVisualStyleBackColor = True
        '
        'CheckBoxExportOverhead
        '
        resources.ApplyResources(Me.CheckBoxExportOverhead, "CheckBoxExportOverhead")
        Me.CheckBoxExportOverhead.Name = "CheckBoxExportOverhead"
        Me.CheckBoxExportOverhead.UseVisualStyleBackColor = True
        '
        'tabReports
        '
        Me.tabReports.Controls.Add(Me.Panel17)
        resources.ApplyResources(Me.tabReports, "tabReports")
        Me.tabReports.Name = "tabReports"
        Me.tabReports.UseVisualStyleBackColor = True
        '
        'Panel17
        '
        Me.Panel17.Controls.Add(Me.PanelReportsWhere)
        Me.Panel17.Controls.Add(Me.CheckBoxExportReports)
        resources.ApplyResources(Me.Panel17, "Panel17")
        Me.Panel17.Name = "Panel17"
        '
        'PanelReportsWhere
        '
        Me.PanelReportsWhere.Controls.Add(Me.RadioButtonReportWithFmla)
        Me.PanelReportsWhere.Controls.Add(Me.RadioButtonReportWithoutFmla)
        Me.PanelReportsWhere.Controls.Add(Me.ExportThisReport)
        Me.PanelReportsWhere.Controls.Add(Me.Label23)
        Me.PanelReportsWhere.Controls.Add(Me.ListBoxReports)
        Me.PanelReportsWhere.Controls.Add(Me.ButtonTestReport)
        Me.PanelReportsWhere.Controls.Add(Me.ButtonReportProfile)
        Me.PanelReportsWhere.Controls.Add(Me.TextBoxReportProfile)
        Me.PanelReportsWhere.Controls.Add(Me.Label16)
        Me.PanelReportsWhere.Controls.Add(Me.ButtonReportsWhere)
        Me.PanelReportsWhere.Controls.Add(Me.TextBoxReportsWhere)
        Me.PanelReportsWhere.Controls.Add(Me.Label15)
        resources.ApplyResources(Me.PanelReportsWhere, "PanelReportsWhere")
        Me.PanelReportsWhere.Name = "PanelReportsWhere"
        '
        'RadioButtonReportWithFmla
        '
        resources.ApplyResources(Me.RadioButtonReportWithFmla, "RadioButtonReportWithFmla")
        Me.RadioButtonReportWithFmla.Name = "RadioButtonReportWithFmla"
        Me.RadioButtonReportWithFmla.UseVisualStyleBackColor = True
        '
        'RadioButtonReportWithoutFmla
        '
        resources.ApplyResources(Me.RadioButtonReportWithoutFmla, "RadioButtonReportWithoutFmla")
        Me.RadioButtonReportWithoutFmla.Checked = True
        Me.RadioButtonReportWithoutFmla.Name = "RadioButtonReportWithoutFmla"
        Me.RadioButtonReportWithoutFmla.TabStop = True
        Me.RadioButtonReportWithoutFmla.UseVisualStyleBackColor = True
        '
        'ExportThisReport
        '
        resources.ApplyResources(Me.ExportThisReport, "ExportThisReport")
        Me.ExportThisReport.Name = "ExportThisReport"
        Me.ExportThisReport.UseVisualStyleBackColor = True
        '
        'Label23
        '
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label23.Name = "Label23"
        '
        'ListBoxReports
        '
        Me.ListBoxReports.FormattingEnabled = True
        resources.ApplyResources(Me.ListBoxReports, "ListBoxReports")
        Me.ListBoxReports.Name = "ListBoxReports"
        '
        'ButtonTestReport
        '
        resources.ApplyResources(Me.ButtonTestReport, "ButtonTestReport")
        Me.ButtonTestReport.Id = "215dd497-386f-4757-b86d-dbf326a1d2b3"
        Me.ButtonTestReport.Name = "ButtonTestReport"
        '
        'ButtonReportProfile
        '
        resources.ApplyResources(Me.ButtonReportProfile, "ButtonReportProfile")
        Me.ButtonReportProfile.Id = "84145d2f-c3e8-4a47-be34-cccb9ba61cdb"
        Me.ButtonReportProfile.Name = "ButtonReportProfile"
        '
        'TextBoxReportProfile
        '
        resources.ApplyResources(Me.TextBoxReportProfile, "TextBoxReportProfile")
        Me.TextBoxReportProfile.Name = "TextBoxReportProfile"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label16.Name = "Label16"
        '
        'ButtonReportsWhere
        '
        resources.ApplyResources(Me.ButtonReportsWhere, "ButtonReportsWhere")
        Me.ButtonReportsWhere.Id = "322e4be7-9594-4549-8456-c07aa9abe319"
        Me.ButtonReportsWhere.Name = "ButtonReportsWhere"
        '
        'TextBoxReportsWhere
        '
        resources.ApplyResources(Me.TextBoxReportsWhere, "TextBoxReportsWhere")
        Me.TextBoxReportsWhere.Name = "TextBoxReportsWhere"
        '
        'Label15
        '
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label15.Name = "Label15"
        '
        'CheckBoxExportReports
        '
        resources.ApplyResources(Me.CheckBoxExportReports, "CheckBoxExportReports")
        Me.CheckBoxExportReports.Name = "CheckBoxExportReports"
        Me.CheckBoxExportReports.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.PanelGlobalVariables)
        Me.TabPage1.Controls.Add(Me.CheckBoxExportGlobalVariables)
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'PanelGlobalVariables
        '
        Me.PanelGlobalVariables.Controls.Add(Me.ButtonTestGlobalVariables)
        Me.PanelGlobalVariables.Controls.Add(Me.ButtonBrowseGlobalVariables)
        Me.PanelGlobalVariables.Controls.Add(Me.TextBoxExportToGlobalVariables)
        Me.PanelGlobalVariables.Controls.Add(Me.Label22)
        resources.ApplyResources(Me.PanelGlobalVariables, "PanelGlobalVariables")
        Me.PanelGlobalVariables.Name = "PanelGlobalVariables"
        '
        'ButtonTestGlobalVariables
        '
        resources.ApplyResources(Me.ButtonTestGlobalVariables, "ButtonTestGlobalVariables")
        Me.ButtonTestGlobalVariables.Id = "78cca9e4-4193-4c07-9606-32d8df382aa8"
        Me.ButtonTestGlobalVariables.Name = "ButtonTestGlobalVariables"
        '
        'ButtonBrowseGlobalVariables
        '
        resources.ApplyResources(Me.ButtonBrowseGlobalVariables, "ButtonBrowseGlobalVariables")
        Me.ButtonBrowseGlobalVariables.Id = "7d1ecb5c-2171-4f98-ba16-23ed578f1c04"
        Me.ButtonBrowseGlobalVariables.Name = "ButtonBrowseGlobalVariables"
        '
        'TextBoxExportToGlobalVariables
        '
        resources.ApplyResources(Me.TextBoxExportToGlobalVariables, "TextBoxExportToGlobalVariables")
        Me.TextBoxExportToGlobalVariables.Name = "TextBoxExportToGlobalVariables"
        '
        'Label22
        '
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label22.Name = "Label22"
        '
        'CheckBoxExportGlobalVariables
        '
        resources.ApplyResources(Me.CheckBoxExportGlobalVariables, "CheckBoxExportGlobalVariables")
        Me.CheckBoxExportGlobalVariables.Name = "CheckBoxExportGlobalVariables"
        Me.CheckBoxExportGlobalVariables.UseVisualStyleBackColor = True
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Control
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "a50636cc-ef56-41da-92b9-0eb5423d218a"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
        Me.btnInfo.UseVisualThemeForForeground = False
        '
        'LblBlueScope
        '
        resources.ApplyResources(Me.LblBlueScope, "LblBlueScope")
        Me.LblBlueScope.ForeColor = System.Drawing.Color.SteelBlue
        Me.LblBlueScope.Name = "LblBlueScope"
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
        'ListFile
        '
        resources.ApplyResources(Me.ListFile, "ListFile")
        Me.ListFile.Id = "f096d019-5931-4e5d-85b5-19ba19c907da"
        Me.ListFile.ItemPadding = New System.Windows.Forms.Padding(0)
        Me.ListFile.Items.AddRange(New Object() {"1 ligne", "2 ligne", "3 ligne"})
        Me.ListFile.Name = "ListFile"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape2})
        Me.ShapeContainer2.TabStop = False
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label17.Name = "Label17"
        '
        'PanelFiles
        '
        Me.PanelFiles.BackColor = System.Drawing.SystemColors.Window
        Me.PanelFiles.Controls.Add(Me.RadioButtonShowProcessAtEnding)
        Me.PanelFiles.Controls.Add(Me.RadioButtonDisplayProcessAtStartup)
        Me.PanelFiles.Controls.Add(Me.RadioButtonHideProcess)
        Me.PanelFiles.Controls.Add(Me.Label21)
        Me.PanelFiles.Controls.Add(Me.TextBoxMacroToRun)
        Me.PanelFiles.Controls.Add(Me.CheckBoxUseTempFile)
        Me.PanelFiles.Controls.Add(Me.CheckBoxOpenResultFrom)
        Me.PanelFiles.Controls.Add(Me.ButtonBrowseResultingFile)
        Me.PanelFiles.Controls.Add(Me.TextBoxResultingFile)
        Me.PanelFiles.Controls.Add(Me.CheckBoxCopyMacroTo)
        Me.PanelFiles.Controls.Add(Me.ButtonBrowseFileToCopyTo)
        Me.PanelFiles.Controls.Add(Me.TextBoxFileToCopyMacroTo)
        Me.PanelFiles.Controls.Add(Me.Label18)
        Me.PanelFiles.Controls.Add(Me.ButtonBroseFileMacro)
        Me.PanelFiles.Controls.Add(Me.TextBoxFileContainingMacro)
        resources.ApplyResources(Me.PanelFiles, "PanelFiles")
        Me.PanelFiles.Name = "PanelFiles"
        '
        'RadioButtonShowProcessAtEnding
        '
        resources.ApplyResources(Me.RadioButtonShowProcessAtEnding, "RadioButtonShowProcessAtEnding")
        Me.RadioButtonShowProcessAtEnding.Name = "RadioButtonShowProcessAtEnding"
        Me.RadioButtonShowProcessAtEnding.UseVisualStyleBackColor = True
        '
        'RadioButtonDisplayProcessAtStartup
        '
        resources.ApplyResources(Me.RadioButtonDisplayProcessAtStartup, "RadioButtonDisplayProcessAtStartup")
        Me.RadioButtonDisplayProcessAtStartup.Name = "RadioButtonDisplayProcessAtStartup"
        Me.RadioButtonDisplayProcessAtStartup.UseVisualStyleBackColor = True
        '
        'RadioButtonHideProcess
        '
        resources.ApplyResources(Me.RadioButtonHideProcess, "RadioButtonHideProcess")
        Me.RadioButtonHideProcess.Checked = True
        Me.RadioButtonHideProcess.Name = "RadioButtonHideProcess"
        Me.RadioButtonHideProcess.TabStop = True
        Me.RadioButtonHideProcess.UseVisualStyleBackColor = True
        '
        'Label21
        '
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Name = "Label21"
        '
        'TextBoxMacroToRun
        '
        resources.ApplyResources(Me.TextBoxMacroToRun, "TextBoxMacroToRun")
        Me.TextBoxMacroToRun.Name = "TextBoxMacroToRun"
        '
        'CheckBoxUseTempFile
        '
        resources.ApplyResources(Me.CheckBoxUseTempFile, "CheckBoxUseTempFile")
        Me.CheckBoxUseTempFile.Name = "CheckBoxUseTempFile"
        Me.CheckBoxUseTempFile.UseVisualStyleBackColor = True
        '
        'CheckBoxOpenResultFrom
        '
        resources.ApplyResources(Me.CheckBoxOpenResultFrom, "CheckBoxOpenResultFrom")
        Me.CheckBoxOpenResultFrom.Name = "CheckBoxOpenResultFrom"
        Me.CheckBoxOpenResultFrom.UseVisualStyleBackColor = True
        '
        'ButtonBrowseResultingFile
        '
        resources.ApplyResources(Me.ButtonBrowseResultingFile, "ButtonBrowseResultingFile")
        Me.ButtonBrowseResultingFile.Id = "3220c697-74e7-4a84-b800-8bb994e90648"
        Me.ButtonBrowseResultingFile.Name = "ButtonBrowseResultingFile"
        '
        'TextBoxResultingFile
        '
        resources.ApplyResources(Me.TextBoxResultingFile, "TextBoxResultingFile")
        Me.TextBoxResultingFile.Name = "TextBoxResultingFile"
        '
        'CheckBoxCopyMacroTo
        '
        resources.ApplyResources(Me.CheckBoxCopyMacroTo, "CheckBoxCopyMacroTo")
        Me.CheckBoxCopyMacroTo.Name = "CheckBoxCopyMacroTo"
        Me.CheckBoxCopyMacroTo.UseVisualStyleBackColor = True
        '
        'ButtonBrowseFileToCopyTo
        '
        resources.ApplyResources(Me.ButtonBrowseFileToCopyTo, "ButtonBrowseFileToCopyTo")
        Me.ButtonBrowseFileToCopyTo.Id = "09d7e4f1-5cc7-4372-87a2-4972f854e148"
        Me.ButtonBrowseFileToCopyTo.Name = "ButtonBrowseFileToCopyTo"
        '
        'TextBoxFileToCopyMacroTo
        '
        resources.ApplyResources(Me.TextBoxFileToCopyMacroTo, "TextBoxFileToCopyMacroTo")
        Me.TextBoxFileToCopyMacroTo.Name = "TextBoxFileToCopyMacroTo"
        '
        'Label18
        '
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Name = "Label18"
        '
        'ButtonBroseFileMacro
        '
        resources.ApplyResources(Me.ButtonBroseFileMacro, "ButtonBroseFileMacro")
        Me.ButtonBroseFileMacro.Id = "7fa9ba5a-674f-449d-88cf-8745cd07b14c"
        Me.ButtonBroseFileMacro.Name = "ButtonBroseFileMacro"
        '
        'TextBoxFileContainingMacro
        '
        resources.ApplyResources(Me.TextBoxFileContainingMacro, "TextBoxFileContainingMacro")
        Me.TextBoxFileContainingMacro.Name = "TextBoxFileContainingMacro"
        '
        'ButtonSave
        '
        resources.ApplyResources(Me.ButtonSave, "ButtonSave")
        Me.ButtonSave.Name = "ButtonSave"
        Me.ButtonSave.UseVisualStyleBackColor = True
        '
        'BtnCancel
        '
        resources.ApplyResources(Me.BtnCancel, "BtnCancel")
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'frmExcelMacrosSettings
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.ListFile)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.ButtonSave)
        Me.Controls.Add(Me.PanelFiles)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.ShapeContainer2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmExcelMacrosSettings"
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.tbFields.ResumeLayout(False)
        Me.TabWBS.ResumeLayout(False)
        Me.PanelWBS.ResumeLayout(False)
        Me.PanelWBS.PerformLayout()
        Me.PanelInsideWBS.ResumeLayout(False)
        Me.PanelInsideWBS.PerformLayout()
        Me.PanelWBSSelectView.ResumeLayout(False)
        Me.PanelWBSSelectView.PerformLayout()
        Me.TabBOQ.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.PanelBOQWhere.ResumeLayout(False)
        Me.PanelBOQWhere.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.TabMinute.ResumeLayout(False)
        Me.PanelMin.ResumeLayout(False)
        Me.PanelMin.PerformLayout()
        Me.PanelMinInside.ResumeLayout(False)
        Me.PanelMinInside.PerformLayout()
        Me.PanelMinuteWhat.ResumeLayout(False)
        Me.PanelMinuteWhat.PerformLayout()
        Me.tabNomenclatures.ResumeLayout(False)
        Me.Panel9.ResumeLayout(False)
        Me.Panel9.PerformLayout()
        Me.PanelNomenclaturesWhere.ResumeLayout(False)
        Me.PanelNomenclaturesWhere.PerformLayout()
        Me.PanelNomenclaturesWhat.ResumeLayout(False)
        Me.PanelNomenclaturesWhat.PerformLayout()
        Me.TabPlanner.ResumeLayout(False)
        Me.Panel15.ResumeLayout(False)
        Me.Panel15.PerformLayout()
        Me.PanelPlannerWhere.ResumeLayout(False)
        Me.PanelPlannerWhere.PerformLayout()
        Me.PanelPlannerWhat.ResumeLayout(False)
        Me.PanelPlannerWhat.PerformLayout()
        Me.tabOverhead.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.PanelOverheadWhere.ResumeLayout(False)
        Me.PanelOverheadWhere.PerformLayout()
        Me.PanelOverheadWhat.ResumeLayout(False)
        Me.PanelOverheadWhat.PerformLayout()
        Me.tabReports.ResumeLayout(False)
        Me.Panel17.ResumeLayout(False)
        Me.Panel17.PerformLayout()
        Me.PanelReportsWhere.ResumeLayout(False)
        Me.PanelReportsWhere.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.PanelGlobalVariables.ResumeLayout(False)
        Me.PanelGlobalVariables.PerformLayout()
        CType(Me.ListFile, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelFiles.ResumeLayout(False)
        Me.PanelFiles.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
