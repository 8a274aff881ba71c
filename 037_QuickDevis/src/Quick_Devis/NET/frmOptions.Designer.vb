Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmOptions
    Inherits MelneRia.WebForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOptions))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabCalculations = New System.Windows.Forms.TabPage()
        Me.grpActivatedFeatures = New System.Windows.Forms.GroupBox()
        Me.cmbGantt = New Elegant.Ui.ComboBox()
        Me.chkHat = New System.Windows.Forms.CheckBox()
        Me.chkWBSFeature = New System.Windows.Forms.CheckBox()
        Me.chkWBSInOverhead = New System.Windows.Forms.CheckBox()
        Me.chkDatabaseOfEstimate = New System.Windows.Forms.CheckBox()
        Me.grpCalculations = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.cmbRefField = New System.Windows.Forms.ComboBox()
        Me.lbProgramming = New System.Windows.Forms.CheckedListBox()
        Me.grpBottomOfBoq = New System.Windows.Forms.GroupBox()
        Me.TxtTaxLabel = New System.Windows.Forms.TextBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TxtTaxLabelSaved = New System.Windows.Forms.TextBox()
        Me.lblDefineTaxLabel = New System.Windows.Forms.Label()
        Me.txtVATRate = New System.Windows.Forms.TextBox()
        Me.lblVATRate = New System.Windows.Forms.Label()
        Me.chkVAT = New System.Windows.Forms.CheckBox()
        Me.TabDisplay = New System.Windows.Forms.TabPage()
        Me.grpColorsOfBoq = New System.Windows.Forms.GroupBox()
        Me.lblColorOfHeader = New System.Windows.Forms.Label()
        Me.lblColorOfPrices = New System.Windows.Forms.Label()
        Me.btnColorHeader = New System.Windows.Forms.Button()
        Me.btnColorPriceCells = New System.Windows.Forms.Button()
        Me.grpDisplayOptions = New System.Windows.Forms.GroupBox()
        Me.lbDisplayOptions = New System.Windows.Forms.CheckedListBox()
        Me.TabEditing = New System.Windows.Forms.TabPage()
        Me.grpEditingOptions = New System.Windows.Forms.GroupBox()
        Me.lbEditingOptions = New System.Windows.Forms.CheckedListBox()
        Me.TabSecurity = New System.Windows.Forms.TabPage()
        Me.grpSecurityOptions = New System.Windows.Forms.GroupBox()
        Me.lbSecurityOptions = New System.Windows.Forms.CheckedListBox()
        Me.TabSettings = New System.Windows.Forms.TabPage()
        Me.grpPreferences = New System.Windows.Forms.GroupBox()
        Me.lblWarningTime = New System.Windows.Forms.Label()
        Me.txtSavingTime = New System.Windows.Forms.TextBox()
        Me.chkChildProtec = New System.Windows.Forms.CheckBox()
        Me.chkSyncChildsToProMo = New System.Windows.Forms.CheckBox()
        Me.chkDefaultQty = New System.Windows.Forms.CheckBox()
        Me.grpDirectories = New System.Windows.Forms.GroupBox()
        Me.btnDirArticles = New System.Windows.Forms.Button()
        Me.btnDirEstimates = New System.Windows.Forms.Button()
        Me.txtDirArticles = New System.Windows.Forms.TextBox()
        Me.lblDatabases = New System.Windows.Forms.Label()
        Me.txtDirEstimates = New System.Windows.Forms.TextBox()
        Me.lblEstimates = New System.Windows.Forms.Label()
        Me.TabRounding = New System.Windows.Forms.TabPage()
        Me.grpRoundingWBS = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkBoQIsEqual = New System.Windows.Forms.CheckBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtSampleE9 = New System.Windows.Forms.TextBox()
        Me.txtSampleE8 = New System.Windows.Forms.TextBox()
        Me.txtSampleE7 = New System.Windows.Forms.TextBox()
        Me.txtSampleE6 = New System.Windows.Forms.TextBox()
        Me.txtSampleE5 = New System.Windows.Forms.TextBox()
        Me.txtSampleE4 = New System.Windows.Forms.TextBox()
        Me.txtSampleE3 = New System.Windows.Forms.TextBox()
        Me.txtSampleE2 = New System.Windows.Forms.TextBox()
        Me.txtSampleE1 = New System.Windows.Forms.TextBox()
        Me.txtSampleE0 = New System.Windows.Forms.TextBox()
        Me.txtSampleSPB = New System.Windows.Forms.TextBox()
        Me.cbProportionalE9 = New System.Windows.Forms.ComboBox()
        Me.cbProportionalE8 = New System.Windows.Forms.ComboBox()
        Me.cbProportionalE7 = New System.Windows.Forms.ComboBox()
        Me.cbProportionalE6 = New System.Windows.Forms.ComboBox()
        Me.cbProportionalE5 = New System.Windows.Forms.ComboBox()
        Me.cbProportionalE4 = New System.Windows.Forms.ComboBox()
        Me.cbProportionalE3 = New System.Windows.Forms.ComboBox()
        Me.cbProportionalE2 = New System.Windows.Forms.ComboBox()
        Me.cbProportionalE1 = New System.Windows.Forms.ComboBox()
        Me.cbProportionalE0 = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbSPB = New System.Windows.Forms.ComboBox()
        Me.grpRoundingMinutes = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtSampleSPM = New System.Windows.Forms.TextBox()
        Me.cbSPM = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabLanguages = New System.Windows.Forms.TabPage()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.TabCallOffContracts = New System.Windows.Forms.TabPage()
        Me.grpCoC = New System.Windows.Forms.GroupBox()
        Me.rbCoCFamily = New System.Windows.Forms.RadioButton()
        Me.rbCoCTask = New System.Windows.Forms.RadioButton()
        Me.rbCoCWholeEstimate = New System.Windows.Forms.RadioButton()
        Me.chkCallOffContracts = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ColorDialog1 = New Elegant.Ui.ColorDialog()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TabControl1.SuspendLayout()
        Me.TabCalculations.SuspendLayout()
        Me.grpActivatedFeatures.SuspendLayout()
        Me.grpCalculations.SuspendLayout()
        Me.grpBottomOfBoq.SuspendLayout()
        Me.TabDisplay.SuspendLayout()
        Me.grpColorsOfBoq.SuspendLayout()
        Me.grpDisplayOptions.SuspendLayout()
        Me.TabEditing.SuspendLayout()
        Me.grpEditingOptions.SuspendLayout()
        Me.TabSecurity.SuspendLayout()
        Me.grpSecurityOptions.SuspendLayout()
        Me.TabSettings.SuspendLayout()
        Me.grpPreferences.SuspendLayout()
        Me.grpDirectories.SuspendLayout()
        Me.TabRounding.SuspendLayout()
        Me.grpRoundingWBS.SuspendLayout()
        Me.grpRoundingMinutes.SuspendLayout()
        Me.TabLanguages.SuspendLayout()
        Me.TabCallOffContracts.SuspendLayout()
        Me.grpCoC.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabCalculations)
        Me.TabControl1.Controls.Add(Me.TabDisplay)
        Me.TabControl1.Controls.Add(Me.TabEditing)
        Me.TabControl1.Controls.Add(Me.TabSecurity)
        Me.TabControl1.Controls.Add(Me.TabSettings)
        Me.TabControl1.Controls.Add(Me.TabRounding)
        Me.TabControl1.Controls.Add(Me.TabLanguages)
        Me.TabControl1.Controls.Add(Me.TabCallOffContracts)
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabCalculations
        '
        Me.TabCalculations.BackColor = System.Drawing.SystemColors.Window
        Me.TabCalculations.Controls.Add(Me.grpActivatedFeatures)
        Me.TabCalculations.Controls.Add(Me.grpCalculations)
        Me.TabCalculations.Controls.Add(Me.grpBottomOfBoq)
        resources.ApplyResources(Me.TabCalculations, "TabCalculations")
        Me.TabCalculations.Name = "TabCalculations"
        '
        'grpActivatedFeatures
        '
        Me.grpActivatedFeatures.Controls.Add(Me.cmbGantt)
        Me.grpActivatedFeatures.Controls.Add(Me.chkHat)
        Me.grpActivatedFeatures.Controls.Add(Me.chkWBSFeature)
        Me.grpActivatedFeatures.Controls.Add(Me.chkWBSInOverhead)
        Me.grpActivatedFeatures.Controls.Add(Me.chkDatabaseOfEstimate)
        resources.ApplyResources(Me.grpActivatedFeatures, "grpActivatedFeatures")
        Me.grpActivatedFeatures.Name = "grpActivatedFeatures"
        Me.grpActivatedFeatures.TabStop = False
        '
        'cmbGantt
        '
        Me.cmbGantt.BackColor = System.Drawing.SystemColors.Window
        Me.cmbGantt.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.cmbGantt.DropDownWidth = 350
        Me.cmbGantt.Editable = False
        resources.ApplyResources(Me.cmbGantt, "cmbGantt")
        Me.cmbGantt.FormattingEnabled = False
        Me.cmbGantt.Id = "dce4f2aa-f1d3-4615-a512-f129286269b9"
        Me.cmbGantt.Name = "cmbGantt"
        Me.cmbGantt.TextEditorWidth = 301
        Me.cmbGantt.UseVisualThemeForBackground = False
        Me.cmbGantt.UseVisualThemeForForeground = False
        '
        'chkHat
        '
        resources.ApplyResources(Me.chkHat, "chkHat")
        Me.chkHat.Name = "chkHat"
        Me.chkHat.UseVisualStyleBackColor = True
        '
        'chkWBSFeature
        '
        resources.ApplyResources(Me.chkWBSFeature, "chkWBSFeature")
        Me.chkWBSFeature.Name = "chkWBSFeature"
        Me.chkWBSFeature.UseVisualStyleBackColor = True
        '
        'chkWBSInOverhead
        '
        resources.ApplyResources(Me.chkWBSInOverhead, "chkWBSInOverhead")
        Me.chkWBSInOverhead.Name = "chkWBSInOverhead"
        Me.HelpProvider1.SetShowHelp(Me.chkWBSInOverhead, CType(resources.GetObject("chkWBSInOverhead.ShowHelp"), Boolean))
        Me.chkWBSInOverhead.UseVisualStyleBackColor = True
        '
        'chkDatabaseOfEstimate
        '
        resources.ApplyResources(Me.chkDatabaseOfEstimate, "chkDatabaseOfEstimate")
        Me.chkDatabaseOfEstimate.Name = "chkDatabaseOfEstimate"
        Me.HelpProvider1.SetShowHelp(Me.chkDatabaseOfEstimate, CType(resources.GetObject("chkDatabaseOfEstimate.ShowHelp"), Boolean))
        Me.chkDatabaseOfEstimate.UseVisualStyleBackColor = True
        '
        'grpCalculations
        '
        Me.grpCalculations.Controls.Add(Me.Label17)
        Me.grpCalculations.Controls.Add(Me.cmbRefField)
        Me.grpCalculations.Controls.Add(Me.lbProgramming)
        resources.ApplyResources(Me.grpCalculations, "grpCalculations")
        Me.grpCalculations.Name = "grpCalculations"
        Me.grpCalculations.TabStop = False
        '
        'Label17
        '
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Name = "Label17"
        '
        'cmbRefField
        '
        resources.ApplyResources(Me.cmbRefField, "cmbRefField")
        Me.cmbRefField.FormattingEnabled = True
        Me.cmbRefField.Name = "cmbRefField"
        '
        'lbProgramming
        '
        Me.lbProgramming.CheckOnClick = True
        resources.ApplyResources(Me.lbProgramming, "lbProgramming")
        Me.lbProgramming.FormattingEnabled = True
        Me.lbProgramming.Name = "lbProgramming"
        '
        'grpBottomOfBoq
        '
        Me.grpBottomOfBoq.Controls.Add(Me.TxtTaxLabel)
        Me.grpBottomOfBoq.Controls.Add(Me.TxtTaxLabelSaved)
        Me.grpBottomOfBoq.Controls.Add(Me.lblDefineTaxLabel)
        Me.grpBottomOfBoq.Controls.Add(Me.txtVATRate)
        Me.grpBottomOfBoq.Controls.Add(Me.lblVATRate)
        Me.grpBottomOfBoq.Controls.Add(Me.chkVAT)
        resources.ApplyResources(Me.grpBottomOfBoq, "grpBottomOfBoq")
        Me.grpBottomOfBoq.Name = "grpBottomOfBoq"
        Me.grpBottomOfBoq.TabStop = False
        '
        'TxtTaxLabel
        '
        Me.TxtTaxLabel.ContextMenuStrip = Me.ContextMenuStrip1
        resources.ApplyResources(Me.TxtTaxLabel, "TxtTaxLabel")
        Me.TxtTaxLabel.Name = "TxtTaxLabel"
        Me.TxtTaxLabel.ShortcutsEnabled = False
        Me.HelpProvider1.SetShowHelp(Me.TxtTaxLabel, CType(resources.GetObject("TxtTaxLabel.ShowHelp"), Boolean))
        '
        'ContextMenuStrip1
        '
        resources.ApplyResources(Me.ContextMenuStrip1, "ContextMenuStrip1")
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'TxtTaxLabelSaved
        '
        resources.ApplyResources(Me.TxtTaxLabelSaved, "TxtTaxLabelSaved")
        Me.TxtTaxLabelSaved.Name = "TxtTaxLabelSaved"
        Me.HelpProvider1.SetShowHelp(Me.TxtTaxLabelSaved, CType(resources.GetObject("TxtTaxLabelSaved.ShowHelp"), Boolean))
        '
        'lblDefineTaxLabel
        '
        resources.ApplyResources(Me.lblDefineTaxLabel, "lblDefineTaxLabel")
        Me.lblDefineTaxLabel.Name = "lblDefineTaxLabel"
        Me.HelpProvider1.SetShowHelp(Me.lblDefineTaxLabel, CType(resources.GetObject("lblDefineTaxLabel.ShowHelp"), Boolean))
        '
        'txtVATRate
        '
        resources.ApplyResources(Me.txtVATRate, "txtVATRate")
        Me.txtVATRate.Name = "txtVATRate"
        Me.HelpProvider1.SetShowHelp(Me.txtVATRate, CType(resources.GetObject("txtVATRate.ShowHelp"), Boolean))
        '
        'lblVATRate
        '
        resources.ApplyResources(Me.lblVATRate, "lblVATRate")
        Me.lblVATRate.Name = "lblVATRate"
        Me.HelpProvider1.SetShowHelp(Me.lblVATRate, CType(resources.GetObject("lblVATRate.ShowHelp"), Boolean))
        '
        'chkVAT
        '
        resources.ApplyResources(Me.chkVAT, "chkVAT")
        Me.chkVAT.Name = "chkVAT"
        Me.HelpProvider1.SetShowHelp(Me.chkVAT, CType(resources.GetObject("chkVAT.ShowHelp"), Boolean))
        Me.chkVAT.UseVisualStyleBackColor = True
        '
        'TabDisplay
        '
        Me.TabDisplay.BackColor = System.Drawing.SystemColors.Window
        Me.TabDisplay.Controls.Add(Me.grpColorsOfBoq)
        Me.TabDisplay.Controls.Add(Me.grpDisplayOptions)
        resources.ApplyResources(Me.TabDisplay, "TabDisplay")
        Me.TabDisplay.Name = "TabDisplay"
        '
        'grpColorsOfBoq
        '
        Me.grpColorsOfBoq.Controls.Add(Me.lblColorOfHeader)
        Me.grpColorsOfBoq.Controls.Add(Me.lblColorOfPrices)
        Me.grpColorsOfBoq.Controls.Add(Me.btnColorHeader)
        Me.grpColorsOfBoq.Controls.Add(Me.btnColorPriceCells)
        resources.ApplyResources(Me.grpColorsOfBoq, "grpColorsOfBoq")
        Me.grpColorsOfBoq.Name = "grpColorsOfBoq"
        Me.grpColorsOfBoq.TabStop = False
        '
        'lblColorOfHeader
        '
        resources.ApplyResources(Me.lblColorOfHeader, "lblColorOfHeader")
        Me.lblColorOfHeader.Name = "lblColorOfHeader"
        '
        'lblColorOfPrices
        '
        resources.ApplyResources(Me.lblColorOfPrices, "lblColorOfPrices")
        Me.lblColorOfPrices.Name = "lblColorOfPrices"
        '
        'btnColorHeader
        '
        resources.ApplyResources(Me.btnColorHeader, "btnColorHeader")
        Me.btnColorHeader.Name = "btnColorHeader"
        Me.btnColorHeader.UseVisualStyleBackColor = False
        '
        'btnColorPriceCells
        '
        resources.ApplyResources(Me.btnColorPriceCells, "btnColorPriceCells")
        Me.btnColorPriceCells.Name = "btnColorPriceCells"
        Me.btnColorPriceCells.UseVisualStyleBackColor = False
        '
        'grpDisplayOptions
        '
        Me.grpDisplayOptions.Controls.Add(Me.lbDisplayOptions)
        resources.ApplyResources(Me.grpDisplayOptions, "grpDisplayOptions")
        Me.grpDisplayOptions.Name = "grpDisplayOptions"
        Me.HelpProvider1.SetShowHelp(Me.grpDisplayOptions, CType(resources.GetObject("grpDisplayOptions.ShowHelp"), Boolean))
        Me.grpDisplayOptions.TabStop = False
        '
        'lbDisplayOptions
        '
        Me.lbDisplayOptions.CheckOnClick = True
        resources.ApplyResources(Me.lbDisplayOptions, "lbDisplayOptions")
        Me.lbDisplayOptions.FormattingEnabled = True
        Me.lbDisplayOptions.Name = "lbDisplayOptions"
        Me.HelpProvider1.SetShowHelp(Me.lbDisplayOptions, CType(resources.GetObject("lbDisplayOptions.ShowHelp"), Boolean))
        '
        'TabEditing
        '
        Me.TabEditing.Controls.Add(Me.grpEditingOptions)
        resources.ApplyResources(Me.TabEditing, "TabEditing")
        Me.TabEditing.Name = "TabEditing"
        Me.TabEditing.UseVisualStyleBackColor = True
        '
        'grpEditingOptions
        '
        Me.grpEditingOptions.Controls.Add(Me.lbEditingOptions)
        resources.ApplyResources(Me.grpEditingOptions, "grpEditingOptions")
        Me.grpEditingOptions.Name = "grpEditingOptions"
        Me.HelpProvider1.SetShowHelp(Me.grpEditingOptions, CType(resources.GetObject("grpEditingOptions.ShowHelp"), Boolean))
        Me.grpEditingOptions.TabStop = False
        '
        'lbEditingOptions
        '
        Me.lbEditingOptions.CheckOnClick = True
        resources.ApplyResources(Me.lbEditingOptions, "lbEditingOptions")
        Me.lbEditingOptions.FormattingEnabled = True
        Me.lbEditingOptions.Name = "lbEditingOptions"
        Me.HelpProvider1.SetShowHelp(Me.lbEditingOptions, CType(resources.GetObject("lbEditingOptions.ShowHelp"), Boolean))
        '
        'TabSecurity
        '
        Me.TabSecurity.Controls.Add(Me.grpSecurityOptions)
        resources.ApplyResources(Me.TabSecurity, "TabSecurity")
        Me.TabSecurity.Name = "TabSecurity"
        Me.TabSecurity.UseVisualStyleBackColor = True
        '
        'grpSecurityOptions
        '
        Me.grpSecurityOptions.Controls.Add(Me.lbSecurityOptions)
        resources.ApplyResources(Me.grpSecurityOptions, "grpSecurityOptions")
        Me.grpSecurityOptions.Name = "grpSecurityOptions"
        Me.HelpProvider1.SetShowHelp(Me.grpSecurityOptions, CType(resources.GetObject("grpSecurityOptions.ShowHelp"), Boolean))
        Me.grpSecurityOptions.TabStop = False
        '
        'lbSecurityOptions
        '
        Me.lbSecurityOptions.CheckOnClick = True
        resources.ApplyResources(Me.lbSecurityOptions, "lbSecurityOptions")
        Me.lbSecurityOptions.FormattingEnabled = True
        Me.lbSecurityOptions.Name = "lbSecurityOptions"
        Me.HelpProvider1.SetShowHelp(Me.lbSecurityOptions, CType(resources.GetObject("lbSecurityOptions.ShowHelp"), Boolean))
        '
        'TabSettings
        '
        Me.TabSettings.BackColor = System.Drawing.SystemColors.Window
        Me.TabSettings.Controls.Add(Me.grpPreferences)
        Me.TabSettings.Controls.Add(Me.grpDirectories)
        resources.ApplyResources(Me.TabSettings, "TabSettings")
        Me.TabSettings.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TabSettings.Name = "TabSettings"
        '
        'grpPreferences
        '
        Me.grpPreferences.Controls.Add(Me.lblWarningTime)
        Me.grpPreferences.Controls.Add(Me.txtSavingTime)
        Me.grpPreferences.Controls.Add(Me.chkChildProtec)
        Me.grpPreferences.Controls.Add(Me.chkSyncChildsToProMo)
        Me.grpPreferences.Controls.Add(Me.chkDefaultQty)
        resources.ApplyResources(Me.grpPreferences, "grpPreferences")
        Me.grpPreferences.Name = "grpPreferences"
        Me.HelpProvider1.SetShowHelp(Me.grpPreferences, CType(resources.GetObject("grpPreferences.ShowHelp"), Boolean))
        Me.grpPreferences.TabStop = False
        '
        'lblWarningTime
        '
        resources.ApplyResources(Me.lblWarningTime, "lblWarningTime")
        Me.lblWarningTime.Name = "lblWarningTime"
        '
        'txtSavingTime
        '
        resources.ApplyResources(Me.txtSavingTime, "txtSavingTime")
        Me.txtSavingTime.Name = "txtSavingTime"
        '
        'chkChildProtec
        '
        resources.ApplyResources(Me.chkChildProtec, "chkChildProtec")
        Me.chkChildProtec.Name = "chkChildProtec"
        Me.HelpProvider1.SetShowHelp(Me.chkChildProtec, CType(resources.GetObject("chkChildProtec.ShowHelp"), Boolean))
        Me.chkChildProtec.UseVisualStyleBackColor = True
        '
        'chkSyncChildsToProMo
        '
        resources.ApplyResources(Me.chkSyncChildsToProMo, "chkSyncChildsToProMo")
        Me.chkSyncChildsToProMo.Name = "chkSyncChildsToProMo"
        Me.HelpProvider1.SetShowHelp(Me.chkSyncChildsToProMo, CType(resources.GetObject("chkSyncChildsToProMo.ShowHelp"), Boolean))
        Me.chkSyncChildsToProMo.UseVisualStyleBackColor = True
        '
        'chkDefaultQty
        '
        resources.ApplyResources(Me.chkDefaultQty, "chkDefaultQty")
        Me.chkDefaultQty.Name = "chkDefaultQty"
        Me.chkDefaultQty.UseVisualStyleBackColor = True
        '
        'grpDirectories
        '
        Me.grpDirectories.Controls.Add(Me.btnDirArticles)
        Me.grpDirectories.Controls.Add(Me.btnDirEstimates)
        Me.grpDirectories.Controls.Add(Me.txtDirArticles)
        Me.grpDirectories.Controls.Add(Me.lblDatabases)
        Me.grpDirectories.Controls.Add(Me.txtDirEstimates)
        Me.grpDirectories.Controls.Add(Me.lblEstimates)
        resources.ApplyResources(Me.grpDirectories, "grpDirectories")
        Me.grpDirectories.Name = "grpDirectories"
        Me.grpDirectories.TabStop = False
        '
        'btnDirArticles
        '
        resources.ApplyResources(Me.btnDirArticles, "btnDirArticles")
        Me.btnDirArticles.Name = "btnDirArticles"
        Me.btnDirArticles.UseVisualStyleBackColor = True
        '
        'btnDirEstimates
        '
        resources.ApplyResources(Me.btnDirEstimates, "btnDirEstimates")
        Me.btnDirEstimates.Name = "btnDirEstimates"
        Me.btnDirEstimates.UseVisualStyleBackColor = True
        '
        'txtDirArticles
        '
        resources.ApplyResources(Me.txtDirArticles, "txtDirArticles")
        Me.txtDirArticles.Name = "txtDirArticles"
        '
        'lblDatabases
        '
        resources.ApplyResources(Me.lblDatabases, "lblDatabases")
        Me.lblDatabases.Name = "lblDatabases"
        '
        'txtDirEstimates
        '
        resources.ApplyResources(Me.txtDirEstimates, "txtDirEstimates")
        Me.txtDirEstimates.Name = "txtDirEstimates"
        '
        'lblEstimates
        '
        resources.ApplyResources(Me.lblEstimates, "lblEstimates")
        Me.lblEstimates.Name = "lblEstimates"
        '
        'TabRounding
        '
        Me.TabRounding.BackColor = System.Drawing.SystemColors.Window
        Me.TabRounding.Controls.Add(Me.grpRoundingWBS)
        Me.TabRounding.Controls.Add(Me.grpRoundingMinutes)
        resources.ApplyResources(Me.TabRounding, "TabRounding")
        Me.TabRounding.Name = "TabRounding"
        '
        'grpRoundingWBS
        '
        Me.grpRoundingWBS.Controls.Add(Me.Label1)
        Me.grpRoundingWBS.Controls.Add(Me.chkBoQIsEqual)
        Me.grpRoundingWBS.Controls.Add(Me.Label14)
        Me.grpRoundingWBS.Controls.Add(Me.Label13)
        Me.grpRoundingWBS.Controls.Add(Me.Label12)
        Me.grpRoundingWBS.Controls.Add(Me.Label11)
        Me.grpRoundingWBS.Controls.Add(Me.Label10)
        Me.grpRoundingWBS.Controls.Add(Me.Label9)
        Me.grpRoundingWBS.Controls.Add(Me.Label8)
        Me.grpRoundingWBS.Controls.Add(Me.Label4)
        Me.grpRoundingWBS.Controls.Add(Me.Label2)
        Me.grpRoundingWBS.Controls.Add(Me.Label7)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleE9)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleE8)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleE7)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleE6)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleE5)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleE4)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleE3)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleE2)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleE1)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleE0)
        Me.grpRoundingWBS.Controls.Add(Me.txtSampleSPB)
        Me.grpRoundingWBS.Controls.Add(Me.cbProportionalE9)
        Me.grpRoundingWBS.Controls.Add(Me.cbProportionalE8)
        Me.grpRoundingWBS.Controls.Add(Me.cbProportionalE7)
        Me.grpRoundingWBS.Controls.Add(Me.cbProportionalE6)
        Me.grpRoundingWBS.Controls.Add(Me.cbProportionalE5)
        Me.grpRoundingWBS.Controls.Add(Me.cbProportionalE4)
        Me.grpRoundingWBS.Controls.Add(Me.cbProportionalE3)
        Me.grpRoundingWBS.Controls.Add(Me.cbProportionalE2)
        Me.grpRoundingWBS.Controls.Add(Me.cbProportionalE1)
        Me.grpRoundingWBS.Controls.Add(Me.cbProportionalE0)
        Me.grpRoundingWBS.Controls.Add(Me.Label6)
        Me.grpRoundingWBS.Controls.Add(Me.cbSPB)
        resources.ApplyResources(Me.grpRoundingWBS, "grpRoundingWBS")
        Me.grpRoundingWBS.Name = "grpRoundingWBS"
        Me.grpRoundingWBS.TabStop = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'chkBoQIsEqual
        '
        resources.ApplyResources(Me.chkBoQIsEqual, "chkBoQIsEqual")
        Me.chkBoQIsEqual.Name = "chkBoQIsEqual"
        Me.chkBoQIsEqual.UseVisualStyleBackColor = True
        '
        'Label14
        '
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Name = "Label14"
        '
        'Label13
        '
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Name = "Label13"
        '
        'Label12
        '
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Name = "Label12"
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
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Name = "Label7"
        '
        'txtSampleE9
        '
        resources.ApplyResources(Me.txtSampleE9, "txtSampleE9")
        Me.txtSampleE9.Name = "txtSampleE9"
        '
        'txtSampleE8
        '
        resources.ApplyResources(Me.txtSampleE8, "txtSampleE8")
        Me.txtSampleE8.Name = "txtSampleE8"
        '
        'txtSampleE7
        '
        resources.ApplyResources(Me.txtSampleE7, "txtSampleE7")
        Me.txtSampleE7.Name = "txtSampleE7"
        '
        'txtSampleE6
        '
        resources.ApplyResources(Me.txtSampleE6, "txtSampleE6")
        Me.txtSampleE6.Name = "txtSampleE6"
        '
        'txtSampleE5
        '
        resources.ApplyResources(Me.txtSampleE5, "txtSampleE5")
        Me.txtSampleE5.Name = "txtSampleE5"
        '
        'txtSampleE4
        '
        resources.ApplyResources(Me.txtSampleE4, "txtSampleE4")
        Me.txtSampleE4.Name = "txtSampleE4"
        '
        'txtSampleE3
        '
        resources.ApplyResources(Me.txtSampleE3, "txtSampleE3")
        Me.txtSampleE3.Name = "txtSampleE3"
        '
        'txtSampleE2
        '
        resources.ApplyResources(Me.txtSampleE2, "txtSampleE2")
        Me.txtSampleE2.Name = "txtSampleE2"
        '
        'txtSampleE1
        '
        resources.ApplyResources(Me.txtSampleE1, "txtSampleE1")
        Me.txtSampleE1.Name = "txtSampleE1"
        '
        'txtSampleE0
        '
        resources.ApplyResources(Me.txtSampleE0, "txtSampleE0")
        Me.txtSampleE0.Name = "txtSampleE0"
        '
        'txtSampleSPB
        '
        resources.ApplyResources(Me.txtSampleSPB, "txtSampleSPB")
        Me.txtSampleSPB.Name = "txtSampleSPB"
        '
        'cbProportionalE9
        '
        resources.ApplyResources(Me.cbProportionalE9, "cbProportionalE9")
        Me.cbProportionalE9.FormattingEnabled = True
        Me.cbProportionalE9.Name = "cbProportionalE9"
        Me.cbProportionalE9.Tag = "9"
        '
        'cbProportionalE8
        '
        resources.ApplyResources(Me.cbProportionalE8, "cbProportionalE8")
        Me.cbProportionalE8.FormattingEnabled = True
        Me.cbProportionalE8.Name = "cbProportionalE8"
        Me.cbProportionalE8.Tag = "8"
        '
        'cbProportionalE7
        '
        resources.ApplyResources(Me.cbProportionalE7, "cbProportionalE7")
        Me.cbProportionalE7.FormattingEnabled = True
        Me.cbProportionalE7.Name = "cbProportionalE7"
        Me.cbProportionalE7.Tag = "7"
        '
        'cbProportionalE6
        '
        resources.ApplyResources(Me.cbProportionalE6, "cbProportionalE6")
        Me.cbProportionalE6.FormattingEnabled = True
        Me.cbProportionalE6.Name = "cbProportionalE6"
        Me.cbProportionalE6.Tag = "6"
        '
        'cbProportionalE5
        '
        resources.ApplyResources(Me.cbProportionalE5, "cbProportionalE5")
        Me.cbProportionalE5.FormattingEnabled = True
        Me.cbProportionalE5.Name = "cbProportionalE5"
        Me.cbProportionalE5.Tag = "5"
        '
        'cbProportionalE4
        '
        resources.ApplyResources(Me.cbProportionalE4, "cbProportionalE4")
        Me.cbProportionalE4.FormattingEnabled = True
        Me.cbProportionalE4.Name = "cbProportionalE4"
        Me.cbProportionalE4.Tag = "4"
        '
        'cbProportionalE3
        '
        resources.ApplyResources(Me.cbProportionalE3, "cbProportionalE3")
        Me.cbProportionalE3.FormattingEnabled = True
        Me.cbProportionalE3.Name = "cbProportionalE3"
        Me.cbProportionalE3.Tag = "3"
        '
        'cbProportionalE2
        '
        resources.ApplyResources(Me.cbProportionalE2, "cbProportionalE2")
        Me.cbProportionalE2.FormattingEnabled = True
        Me.cbProportionalE2.Name = "cbProportionalE2"
        Me.cbProportionalE2.Tag = "2"
        '
        'cbProportionalE1
        '
        resources.ApplyResources(Me.cbProportionalE1, "cbProportionalE1")
        Me.cbProportionalE1.FormattingEnabled = True
        Me.cbProportionalE1.Name = "cbProportionalE1"
        Me.cbProportionalE1.Tag = "1"
        '
        'cbProportionalE0
        '
        resources.ApplyResources(Me.cbProportionalE0, "cbProportionalE0")
        Me.cbProportionalE0.FormattingEnabled = True
        Me.cbProportionalE0.Name = "cbProportionalE0"
        Me.cbProportionalE0.Tag = "0"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Name = "Label6"
        '
        'cbSPB
        '
        resources.ApplyResources(Me.cbSPB, "cbSPB")
        Me.cbSPB.FormattingEnabled = True
        Me.cbSPB.Name = "cbSPB"
        '
        'grpRoundingMinutes
        '
        Me.grpRoundingMinutes.Controls.Add(Me.Label5)
        Me.grpRoundingMinutes.Controls.Add(Me.txtSampleSPM)
        Me.grpRoundingMinutes.Controls.Add(Me.cbSPM)
        Me.grpRoundingMinutes.Controls.Add(Me.Label3)
        resources.ApplyResources(Me.grpRoundingMinutes, "grpRoundingMinutes")
        Me.grpRoundingMinutes.Name = "grpRoundingMinutes"
        Me.grpRoundingMinutes.TabStop = False
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Name = "Label5"
        '
        'txtSampleSPM
        '
        resources.ApplyResources(Me.txtSampleSPM, "txtSampleSPM")
        Me.txtSampleSPM.Name = "txtSampleSPM"
        '
        'cbSPM
        '
        resources.ApplyResources(Me.cbSPM, "cbSPM")
        Me.cbSPM.FormattingEnabled = True
        Me.cbSPM.Name = "cbSPM"
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Name = "Label3"
        '
        'TabLanguages
        '
        Me.TabLanguages.BackColor = System.Drawing.SystemColors.Window
        Me.TabLanguages.Controls.Add(Me.Label16)
        Me.TabLanguages.Controls.Add(Me.ListView1)
        resources.ApplyResources(Me.TabLanguages, "TabLanguages")
        Me.TabLanguages.Name = "TabLanguages"
        '
        'Label16
        '
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Name = "Label16"
        '
        'ListView1
        '
        resources.ApplyResources(Me.ListView1, "ListView1")
        Me.ListView1.Name = "ListView1"
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'TabCallOffContracts
        '
        Me.TabCallOffContracts.Controls.Add(Me.grpCoC)
        resources.ApplyResources(Me.TabCallOffContracts, "TabCallOffContracts")
        Me.TabCallOffContracts.Name = "TabCallOffContracts"
        Me.TabCallOffContracts.UseVisualStyleBackColor = True
        '
        'grpCoC
        '
        Me.grpCoC.Controls.Add(Me.rbCoCFamily)
        Me.grpCoC.Controls.Add(Me.rbCoCTask)
        Me.grpCoC.Controls.Add(Me.rbCoCWholeEstimate)
        Me.grpCoC.Controls.Add(Me.chkCallOffContracts)
        resources.ApplyResources(Me.grpCoC, "grpCoC")
        Me.grpCoC.Name = "grpCoC"
        Me.HelpProvider1.SetShowHelp(Me.grpCoC, CType(resources.GetObject("grpCoC.ShowHelp"), Boolean))
        Me.grpCoC.TabStop = False
        '
        'rbCoCFamily
        '
        resources.ApplyResources(Me.rbCoCFamily, "rbCoCFamily")
        Me.rbCoCFamily.Name = "rbCoCFamily"
        Me.HelpProvider1.SetShowHelp(Me.rbCoCFamily, CType(resources.GetObject("rbCoCFamily.ShowHelp"), Boolean))
        Me.rbCoCFamily.UseVisualStyleBackColor = True
        '
        'rbCoCTask
        '
        resources.ApplyResources(Me.rbCoCTask, "rbCoCTask")
        Me.rbCoCTask.Name = "rbCoCTask"
        Me.HelpProvider1.SetShowHelp(Me.rbCoCTask, CType(resources.GetObject("rbCoCTask.ShowHelp"), Boolean))
        Me.rbCoCTask.UseVisualStyleBackColor = True
        '
        'rbCoCWholeEstimate
        '
        resources.ApplyResources(Me.rbCoCWholeEstimate, "rbCoCWholeEstimate")
        Me.rbCoCWholeEstimate.Checked = True
        Me.rbCoCWholeEstimate.Name = "rbCoCWholeEstimate"
        Me.rbCoCWholeEstimate.TabStop = True
        Me.rbCoCWholeEstimate.UseVisualStyleBackColor = True
        '
        'chkCallOffContracts
        '
        resources.ApplyResources(Me.chkCallOffContracts, "chkCallOffContracts")
        Me.chkCallOffContracts.Name = "chkCallOffContracts"
        Me.chkCallOffContracts.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.btnCancel)
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.Name = "Panel1"
        '
        'frmOptions
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOptions"
        Me.HelpProvider1.SetShowHelp(Me, CType(resources.GetObject("$this.ShowHelp"), Boolean))
        Me.TabControl1.ResumeLayout(False)
        Me.TabCalculations.ResumeLayout(False)
        Me.grpActivatedFeatures.ResumeLayout(False)
        Me.grpActivatedFeatures.PerformLayout()
        Me.grpCalculations.ResumeLayout(False)
        Me.grpCalculations.PerformLayout()
        Me.grpBottomOfBoq.ResumeLayout(False)
        Me.grpBottomOfBoq.PerformLayout()
        Me.TabDisplay.ResumeLayout(False)
        Me.grpColorsOfBoq.ResumeLayout(False)
        Me.grpColorsOfBoq.PerformLayout()
        Me.grpDisplayOptions.ResumeLayout(False)
        Me.TabEditing.ResumeLayout(False)
        Me.grpEditingOptions.ResumeLayout(False)
        Me.TabSecurity.ResumeLayout(False)
        Me.grpSecurityOptions.ResumeLayout(False)
        Me.TabSettings.ResumeLayout(False)
        Me.grpPreferences.ResumeLayout(False)
        Me.grpPreferences.PerformLayout()
        Me.grpDirectories.ResumeLayout(False)
        Me.grpDirectories.PerformLayout()
        Me.TabRounding.ResumeLayout(False)
        Me.grpRoundingWBS.ResumeLayout(False)
        Me.grpRoundingWBS.PerformLayout()
        Me.grpRoundingMinutes.ResumeLayout(False)
        Me.grpRoundingMinutes.PerformLayout()
        Me.TabLanguages.ResumeLayout(False)
        Me.TabCallOffContracts.ResumeLayout(False)
        Me.grpCoC.ResumeLayout(False)
        Me.grpCoC.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabCalculations As TabPage
    Friend WithEvents TabDisplay As TabPage
    Friend WithEvents TabSettings As TabPage
    Friend WithEvents btnOK As Button
    Friend WithEvents grpBottomOfBoq As GroupBox
    Friend WithEvents lblVATRate As Label
    Friend WithEvents btnCancel As Button
    Friend WithEvents txtVATRate As TextBox
    Friend WithEvents grpColorsOfBoq As GroupBox
    Friend WithEvents btnColorHeader As Button
    Friend WithEvents btnColorPriceCells As Button
    Friend WithEvents lblColorOfHeader As Label
    Friend WithEvents lblColorOfPrices As Label
    Friend WithEvents grpDirectories As GroupBox
    Friend WithEvents btnDirEstimates As Button
    Friend WithEvents txtDirEstimates As TextBox
    Friend WithEvents lblEstimates As Label
    Friend WithEvents btnDirArticles As Button
    Friend WithEvents txtDirArticles As TextBox
    Friend WithEvents lblDatabases As Label
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents ColorDialog1 As Elegant.Ui.ColorDialog
    Friend WithEvents chkDatabaseOfEstimate As CheckBox
    Friend WithEvents chkWBSFeature As CheckBox
    Friend WithEvents chkHat As CheckBox
    Friend WithEvents TabRounding As TabPage
    Friend WithEvents grpRoundingWBS As GroupBox
    Friend WithEvents Label7 As Label
    Friend WithEvents txtSampleSPB As TextBox
    Friend WithEvents cbProportionalE0 As ComboBox
    Friend WithEvents cbSPB As ComboBox
    Friend WithEvents grpRoundingMinutes As GroupBox
    Friend WithEvents Label5 As Label
    Friend WithEvents cbSPM As ComboBox
    Friend WithEvents chkBoQIsEqual As CheckBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtSampleSPM As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents txtSampleE9 As TextBox
    Friend WithEvents txtSampleE8 As TextBox
    Friend WithEvents txtSampleE7 As TextBox
    Friend WithEvents txtSampleE6 As TextBox
    Friend WithEvents txtSampleE5 As TextBox
    Friend WithEvents txtSampleE4 As TextBox
    Friend WithEvents txtSampleE3 As TextBox
    Friend WithEvents txtSampleE2 As TextBox
    Friend WithEvents txtSampleE1 As TextBox
    Friend WithEvents txtSampleE0 As TextBox
    Friend WithEvents cbProportionalE9 As ComboBox
    Friend WithEvents cbProportionalE8 As ComboBox
    Friend WithEvents cbProportionalE7 As ComboBox
    Friend WithEvents cbProportionalE6 As ComboBox
    Friend WithEvents cbProportionalE5 As ComboBox
    Friend WithEvents cbProportionalE4 As ComboBox
    Friend WithEvents cbProportionalE3 As ComboBox
    Friend WithEvents cbProportionalE2 As ComboBox
    Friend WithEvents cbProportionalE1 As ComboBox
    Friend WithEvents grpActivatedFeatures As GroupBox
    Friend WithEvents grpCalculations As GroupBox
    Friend WithEvents lbProgramming As CheckedListBox
    Friend WithEvents TabLanguages As TabPage
    Friend WithEvents Label16 As Label
    Friend WithEvents ListView1 As ListView
    Friend WithEvents HelpProvider1 As HelpProvider
    Friend WithEvents chkWBSInOverhead As CheckBox
    Friend WithEvents chkVAT As CheckBox
    Friend WithEvents grpPreferences As GroupBox
    Friend WithEvents chkDefaultQty As CheckBox
    Friend WithEvents grpDisplayOptions As GroupBox
    Friend WithEvents lbDisplayOptions As CheckedListBox
    Friend WithEvents cmbGantt As Elegant.Ui.ComboBox
    Friend WithEvents TabEditing As TabPage
    Friend WithEvents grpEditingOptions As GroupBox
    Friend WithEvents lbEditingOptions As CheckedListBox
    Friend WithEvents TxtTaxLabelSaved As TextBox
    Friend WithEvents lblDefineTaxLabel As Label
    Friend WithEvents TxtTaxLabel As TextBox
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents chkSyncChildsToProMo As CheckBox
    Friend WithEvents chkChildProtec As CheckBox
    Friend WithEvents Label17 As Label
    Friend WithEvents cmbRefField As ComboBox
    Friend WithEvents lblWarningTime As Label
    Friend WithEvents txtSavingTime As TextBox
    Friend WithEvents TabCallOffContracts As TabPage
    Friend WithEvents grpCoC As GroupBox
    Friend WithEvents rbCoCFamily As RadioButton
    Friend WithEvents rbCoCTask As RadioButton
    Friend WithEvents rbCoCWholeEstimate As RadioButton
    Friend WithEvents chkCallOffContracts As CheckBox
    Friend WithEvents TabSecurity As TabPage
    Friend WithEvents grpSecurityOptions As GroupBox
    Friend WithEvents lbSecurityOptions As CheckedListBox
    Friend WithEvents Panel1 As Panel
End Class
End Namespace
