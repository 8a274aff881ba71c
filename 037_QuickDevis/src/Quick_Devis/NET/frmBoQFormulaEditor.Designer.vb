Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBoQFormulaEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBoQFormulaEditor))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbSumField = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.chkUseQuantities = New System.Windows.Forms.CheckBox()
        Me.chkUseOptions = New System.Windows.Forms.CheckBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer()
        Me.btnInsert = New System.Windows.Forms.Button()
        Me.chkGrouped = New System.Windows.Forms.CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblFormula = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape3 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape2 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape1 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.lblText = New System.Windows.Forms.Label()
        Me.lblText1 = New System.Windows.Forms.Label()
        Me.btnInfo1 = New Elegant.Ui.Button()
        Me.btnInfo = New Elegant.Ui.Button()
        Me.LblResearch = New System.Windows.Forms.Label()
        Me.TxbSearch = New System.Windows.Forms.TextBox()
        Me.txtFormula = New System.Windows.Forms.TextBox()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabField = New System.Windows.Forms.TabPage()
        Me.LblInfoField = New System.Windows.Forms.Label()
        Me.btnInfoField = New Elegant.Ui.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LwReffields = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape6 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.TabValue = New System.Windows.Forms.TabPage()
        Me.chkOverheadMinutes = New System.Windows.Forms.CheckBox()
        Me.LblInfoValue = New System.Windows.Forms.Label()
        Me.chkRefInCell = New System.Windows.Forms.CheckBox()
        Me.LblInfoValue2 = New System.Windows.Forms.Label()
        Me.btnInfoValue2 = New Elegant.Ui.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.btnInfoValue = New Elegant.Ui.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.cmbRefValue = New Elegant.Ui.ComboBox()
        Me.ShapeContainer5 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape9 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape10 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape8 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.LineShape5 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.TabSum = New System.Windows.Forms.TabPage()
        Me.LblInfoSum = New System.Windows.Forms.Label()
        Me.btnInfoSum = New Elegant.Ui.Button()
        Me.LwSumField = New System.Windows.Forms.ListView()
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader()
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader()
        Me.ShapeContainer4 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.LineShape7 = New Microsoft.VisualBasic.PowerPacks.LineShape()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.cmbReference = New System.Windows.Forms.ComboBox()
        Me.Panel1.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabField.SuspendLayout()
        Me.TabValue.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TabSum.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'cmbSumField
        '
        resources.ApplyResources(Me.cmbSumField, "cmbSumField")
        Me.cmbSumField.FormattingEnabled = True
        Me.cmbSumField.Name = "cmbSumField"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label5.Name = "Label5"
        '
        'chkUseQuantities
        '
        resources.ApplyResources(Me.chkUseQuantities, "chkUseQuantities")
        Me.chkUseQuantities.Checked = True
        Me.chkUseQuantities.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUseQuantities.Name = "chkUseQuantities"
        Me.chkUseQuantities.UseVisualStyleBackColor = False
        '
        'chkUseOptions
        '
        resources.ApplyResources(Me.chkUseOptions, "chkUseOptions")
        Me.chkUseOptions.Name = "chkUseOptions"
        Me.chkUseOptions.UseVisualStyleBackColor = True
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
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        '
        'btnInsert
        '
        resources.ApplyResources(Me.btnInsert, "btnInsert")
        Me.btnInsert.Name = "btnInsert"
        Me.btnInsert.UseVisualStyleBackColor = True
        '
        'chkGrouped
        '
        resources.ApplyResources(Me.chkGrouped, "chkGrouped")
        Me.chkGrouped.Name = "chkGrouped"
        Me.chkGrouped.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.lblFormula)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.ShapeContainer1)
        Me.Panel1.Name = "Panel1"
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label2.Name = "Label2"
        '
        'lblFormula
        '
        resources.ApplyResources(Me.lblFormula, "lblFormula")
        Me.lblFormula.Name = "lblFormula"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label6.Name = "Label6"
        '
        'ShapeContainer1
        '
        resources.ApplyResources(Me.ShapeContainer1, "ShapeContainer1")
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape3, Me.LineShape2, Me.LineShape1})
        Me.ShapeContainer1.TabStop = False
        '
        'LineShape3
        '
        resources.ApplyResources(Me.LineShape3, "LineShape3")
        Me.LineShape3.Name = "LineShape3"
        '
        'LineShape2
        '
        resources.ApplyResources(Me.LineShape2, "LineShape2")
        Me.LineShape2.Name = "LineShape2"
        '
        'LineShape1
        '
        resources.ApplyResources(Me.LineShape1, "LineShape1")
        Me.LineShape1.Name = "LineShape1"
        '
        'lblText
        '
        resources.ApplyResources(Me.lblText, "lblText")
        Me.lblText.BackColor = System.Drawing.SystemColors.Info
        Me.lblText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText.Name = "lblText"
        '
        'lblText1
        '
        resources.ApplyResources(Me.lblText1, "lblText1")
        Me.lblText1.BackColor = System.Drawing.SystemColors.Info
        Me.lblText1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblText1.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.lblText1.Name = "lblText1"
        '
        'btnInfo1
        '
        resources.ApplyResources(Me.btnInfo1, "btnInfo1")
        Me.btnInfo1.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo1.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo1.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo1.Id = "f3e132cf-949e-4ca3-8b7a-de376169572d"
        Me.btnInfo1.Name = "btnInfo1"
        Me.btnInfo1.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo1.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo1.UseVisualThemeForBackground = False
        Me.btnInfo1.UseVisualThemeForForeground = False
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfo.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfo.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfo.Id = "cd4bd969-4c7b-4764-8f1c-6405c7c3ee0d"
        Me.btnInfo.Name = "btnInfo"
        Me.btnInfo.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfo.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfo.UseVisualThemeForBackground = False
        Me.btnInfo.UseVisualThemeForForeground = False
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
        'txtFormula
        '
        resources.ApplyResources(Me.txtFormula, "txtFormula")
        Me.txtFormula.Name = "txtFormula"
        '
        'TabControl
        '
        resources.ApplyResources(Me.TabControl, "TabControl")
        Me.TabControl.Controls.Add(Me.TabField)
        Me.TabControl.Controls.Add(Me.TabValue)
        Me.TabControl.Controls.Add(Me.TabSum)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        '
        'TabField
        '
        Me.TabField.Controls.Add(Me.LblInfoField)
        Me.TabField.Controls.Add(Me.btnInfoField)
        Me.TabField.Controls.Add(Me.Label3)
        Me.TabField.Controls.Add(Me.LwReffields)
        Me.TabField.Controls.Add(Me.ShapeContainer3)
        resources.ApplyResources(Me.TabField, "TabField")
        Me.TabField.Name = "TabField"
        Me.TabField.UseVisualStyleBackColor = True
        '
        'LblInfoField
        '
        resources.ApplyResources(Me.LblInfoField, "LblInfoField")
        Me.LblInfoField.BackColor = System.Drawing.SystemColors.Info
        Me.LblInfoField.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblInfoField.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.LblInfoField.Name = "LblInfoField"
        '
        'btnInfoField
        '
        resources.ApplyResources(Me.btnInfoField, "btnInfoField")
        Me.btnInfoField.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfoField.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfoField.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfoField.Id = "7647cb8f-744d-4c4a-971b-6c236c3e176c"
        Me.btnInfoField.Name = "btnInfoField"
        Me.btnInfoField.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfoField.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfoField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfoField.UseVisualThemeForBackground = False
        Me.btnInfoField.UseVisualThemeForForeground = False
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Name = "Label3"
        '
        'LwReffields
        '
        Me.LwReffields.Activation = System.Windows.Forms.ItemActivation.OneClick
        resources.ApplyResources(Me.LwReffields, "LwReffields")
        Me.LwReffields.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.LwReffields.FullRowSelect = True
        Me.LwReffields.HideSelection = False
        Me.LwReffields.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("LwReffields.Items"), System.Windows.Forms.ListViewItem)})
        Me.LwReffields.MultiSelect = False
        Me.LwReffields.Name = "LwReffields"
        Me.LwReffields.UseCompatibleStateImageBehavior = False
        Me.LwReffields.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ShapeContainer3
        '
        resources.ApplyResources(Me.ShapeContainer3, "ShapeContainer3")
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape6})
        Me.ShapeContainer3.TabStop = False
        '
        'LineShape6
        '
        resources.ApplyResources(Me.LineShape6, "LineShape6")
        Me.LineShape6.Name = "LineShape6"
        '
        'TabValue
        '
        Me.TabValue.Controls.Add(Me.chkOverheadMinutes)
        Me.TabValue.Controls.Add(Me.LblInfoValue)
        Me.TabValue.Controls.Add(Me.chkRefInCell)
        Me.TabValue.Controls.Add(Me.LblInfoValue2)
        Me.TabValue.Controls.Add(Me.btnInfoValue2)
        Me.TabValue.Controls.Add(Me.Label10)
        Me.TabValue.Controls.Add(Me.chkGrouped)
        Me.TabValue.Controls.Add(Me.chkUseOptions)
        Me.TabValue.Controls.Add(Me.chkUseQuantities)
        Me.TabValue.Controls.Add(Me.btnInfoValue)
        Me.TabValue.Controls.Add(Me.Panel2)
        Me.TabValue.Controls.Add(Me.Label4)
        Me.TabValue.Controls.Add(Me.ShapeContainer2)
        resources.ApplyResources(Me.TabValue, "TabValue")
        Me.TabValue.Name = "TabValue"
        Me.TabValue.UseVisualStyleBackColor = True
        '
        'chkOverheadMinutes
        '
        resources.ApplyResources(Me.chkOverheadMinutes, "chkOverheadMinutes")
        Me.chkOverheadMinutes.Checked = True
        Me.chkOverheadMinutes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOverheadMinutes.Name = "chkOverheadMinutes"
        Me.chkOverheadMinutes.UseVisualStyleBackColor = True
        '
        'LblInfoValue
        '
        resources.ApplyResources(Me.LblInfoValue, "LblInfoValue")
        Me.LblInfoValue.BackColor = System.Drawing.SystemColors.Info
        Me.LblInfoValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblInfoValue.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.LblInfoValue.Name = "LblInfoValue"
        '
        'chkRefInCell
        '
        resources.ApplyResources(Me.chkRefInCell, "chkRefInCell")
        Me.chkRefInCell.Checked = True
        Me.chkRefInCell.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRefInCell.Name = "chkRefInCell"
        Me.chkRefInCell.UseVisualStyleBackColor = False
        '
        'LblInfoValue2
        '
        resources.ApplyResources(Me.LblInfoValue2, "LblInfoValue2")
        Me.LblInfoValue2.BackColor = System.Drawing.SystemColors.Info
        Me.LblInfoValue2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblInfoValue2.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.LblInfoValue2.Name = "LblInfoValue2"
        '
        'btnInfoValue2
        '
        resources.ApplyResources(Me.btnInfoValue2, "btnInfoValue2")
        Me.btnInfoValue2.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfoValue2.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfoValue2.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfoValue2.Id = "fa9b092f-8c81-4092-be04-d5d3fa709ec6"
        Me.btnInfoValue2.Name = "btnInfoValue2"
        Me.btnInfoValue2.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfoValue2.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfoValue2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfoValue2.UseVisualThemeForBackground = False
        Me.btnInfoValue2.UseVisualThemeForForeground = False
        '
        'Label10
        '
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label10.Name = "Label10"
        '
        'btnInfoValue
        '
        resources.ApplyResources(Me.btnInfoValue, "btnInfoValue")
        Me.btnInfoValue.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfoValue.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfoValue.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfoValue.Id = "c87ec1e1-f82c-4a2d-99de-a1d18fa7dcad"
        Me.btnInfoValue.Name = "btnInfoValue"
        Me.btnInfoValue.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfoValue.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfoValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfoValue.UseVisualThemeForBackground = False
        Me.btnInfoValue.UseVisualThemeForForeground = False
        '
        'Panel2
        '
        resources.ApplyResources(Me.Panel2, "Panel2")
        Me.Panel2.BackColor = System.Drawing.SystemColors.Window
        Me.Panel2.Controls.Add(Me.cmbRefValue)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.ShapeContainer5)
        Me.Panel2.Name = "Panel2"
        '
        'cmbRefValue
        '
        resources.ApplyResources(Me.cmbRefValue, "cmbRefValue")
        Me.cmbRefValue.BannerTextColor = System.Drawing.SystemColors.WindowText
        Me.cmbRefValue.FormattingEnabled = False
        Me.cmbRefValue.Id = "f0efa06d-c348-4537-b95e-c31823a65eb6"
        Me.cmbRefValue.InformativenessExcludedLevels.Add("Elegant.Ui.ComboBoxInformativenessLevel:ComboBoxWithImage")
        Me.cmbRefValue.InformativenessExcludedLevels.Add("Elegant.Ui.ComboBoxInformativenessLevel:ComboBoxWithLabel")
        Me.cmbRefValue.InformativenessExcludedLevels.Add("Elegant.Ui.ComboBoxInformativenessLevel:ComboBoxWithImageAndLabel")
        Me.cmbRefValue.ItemHeight = 15
        Me.cmbRefValue.Items.AddRange(New Object() {"pour voir1", "pour voir2", "pour voir3", "pour voir4"})
        Me.cmbRefValue.Name = "cmbRefValue"
        Me.cmbRefValue.TextEditorWidth = 582
        Me.cmbRefValue.UseVisualThemeForBackground = False
        Me.cmbRefValue.UseVisualThemeForForeground = False
        '
        'ShapeContainer5
        '
        resources.ApplyResources(Me.ShapeContainer5, "ShapeContainer5")
        Me.ShapeContainer5.Name = "ShapeContainer5"
        Me.ShapeContainer5.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape9})
        Me.ShapeContainer5.TabStop = False
        '
        'LineShape9
        '
        resources.ApplyResources(Me.LineShape9, "LineShape9")
        Me.LineShape9.Name = "LineShape9"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label4.Name = "Label4"
        '
        'ShapeContainer2
        '
        resources.ApplyResources(Me.ShapeContainer2, "ShapeContainer2")
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape10, Me.LineShape8, Me.LineShape5})
        Me.ShapeContainer2.TabStop = False
        '
        'LineShape10
        '
        resources.ApplyResources(Me.LineShape10, "LineShape10")
        Me.LineShape10.Name = "LineShape10"
        '
        'LineShape8
        '
        resources.ApplyResources(Me.LineShape8, "LineShape8")
        Me.LineShape8.Name = "LineShape8"
        '
        'LineShape5
        '
        resources.ApplyResources(Me.LineShape5, "LineShape5")
        Me.LineShape5.Name = "LineShape5"
        '
        'TabSum
        '
        Me.TabSum.Controls.Add(Me.LblInfoSum)
        Me.TabSum.Controls.Add(Me.btnInfoSum)
        Me.TabSum.Controls.Add(Me.LwSumField)
        Me.TabSum.Controls.Add(Me.Label5)
        Me.TabSum.Controls.Add(Me.ShapeContainer4)
        resources.ApplyResources(Me.TabSum, "TabSum")
        Me.TabSum.Name = "TabSum"
        Me.TabSum.UseVisualStyleBackColor = True
        '
        'LblInfoSum
        '
        resources.ApplyResources(Me.LblInfoSum, "LblInfoSum")
        Me.LblInfoSum.BackColor = System.Drawing.SystemColors.Info
        Me.LblInfoSum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblInfoSum.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
        Me.LblInfoSum.Name = "LblInfoSum"
        '
        'btnInfoSum
        '
        resources.ApplyResources(Me.btnInfoSum, "btnInfoSum")
        Me.btnInfoSum.BackColor = System.Drawing.SystemColors.Window
        Me.btnInfoSum.FlatStyle = Elegant.Ui.FlatStyle.Flat
        Me.btnInfoSum.ForeColor = System.Drawing.Color.SteelBlue
        Me.btnInfoSum.Id = "2ab62949-cfa0-44eb-ac67-42dd0e74d6a3"
        Me.btnInfoSum.Name = "btnInfoSum"
        Me.btnInfoSum.SmallImages.Images.AddRange(New Elegant.Ui.ControlImage() {New Elegant.Ui.ControlImage("Normal", CType(resources.GetObject("btnInfoSum.SmallImages.Images"), System.Drawing.Image))})
        Me.btnInfoSum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnInfoSum.UseVisualThemeForBackground = False
        Me.btnInfoSum.UseVisualThemeForForeground = False
        '
        'LwSumField
        '
        Me.LwSumField.Activation = System.Windows.Forms.ItemActivation.OneClick
        resources.ApplyResources(Me.LwSumField, "LwSumField")
        Me.LwSumField.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7, Me.ColumnHeader8})
        Me.LwSumField.FullRowSelect = True
        Me.LwSumField.HideSelection = False
        Me.LwSumField.Items.AddRange(New System.Windows.Forms.ListViewItem() {CType(resources.GetObject("LwSumField.Items"), System.Windows.Forms.ListViewItem)})
        Me.LwSumField.MultiSelect = False
        Me.LwSumField.Name = "LwSumField"
        Me.LwSumField.UseCompatibleStateImageBehavior = False
        Me.LwSumField.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'ColumnHeader7
        '
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        '
        'ColumnHeader8
        '
        resources.ApplyResources(Me.ColumnHeader8, "ColumnHeader8")
        '
        'ShapeContainer4
        '
        resources.ApplyResources(Me.ShapeContainer4, "ShapeContainer4")
        Me.ShapeContainer4.Name = "ShapeContainer4"
        Me.ShapeContainer4.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.LineShape7})
        Me.ShapeContainer4.TabStop = False
        '
        'LineShape7
        '
        resources.ApplyResources(Me.LineShape7, "LineShape7")
        Me.LineShape7.Name = "LineShape7"
        '
        'Panel3
        '
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.BackColor = System.Drawing.SystemColors.Control
        Me.Panel3.Controls.Add(Me.TabControl)
        Me.Panel3.Name = "Panel3"
        '
        'Panel4
        '
        resources.ApplyResources(Me.Panel4, "Panel4")
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Controls.Add(Me.btnInsert)
        Me.Panel4.Name = "Panel4"
        '
        'cmbReference
        '
        resources.ApplyResources(Me.cmbReference, "cmbReference")
        Me.cmbReference.FormattingEnabled = True
        Me.cmbReference.Name = "cmbReference"
        '
        'frmBoQFormulaEditor
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.cmbReference)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.cmbSumField)
        Me.Controls.Add(Me.lblText1)
        Me.Controls.Add(Me.btnInfo1)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.LblResearch)
        Me.Controls.Add(Me.TxbSearch)
        Me.Controls.Add(Me.txtFormula)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBoQFormulaEditor"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.TabField.ResumeLayout(False)
        Me.TabField.PerformLayout()
        Me.TabValue.ResumeLayout(False)
        Me.TabValue.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.TabSum.ResumeLayout(False)
        Me.TabSum.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbSumField As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkUseQuantities As System.Windows.Forms.CheckBox
    Friend WithEvents chkUseOptions As System.Windows.Forms.CheckBox

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnInsert As System.Windows.Forms.Button
    Friend WithEvents chkGrouped As System.Windows.Forms.CheckBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblFormula As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents txtFormula As System.Windows.Forms.TextBox
    Friend WithEvents LblResearch As System.Windows.Forms.Label
    Friend WithEvents TxbSearch As System.Windows.Forms.TextBox
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents btnInfo1 As Elegant.Ui.Button
    Friend WithEvents lblText1 As System.Windows.Forms.Label
    Friend WithEvents LwReffields As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabField As System.Windows.Forms.TabPage
    Friend WithEvents TabValue As System.Windows.Forms.TabPage
    Friend WithEvents TabSum As System.Windows.Forms.TabPage
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LwSumField As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader8 As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ShapeContainer4 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape7 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents cmbRefValue As Elegant.Ui.ComboBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents LblInfoField As System.Windows.Forms.Label
    Friend WithEvents btnInfoField As Elegant.Ui.Button
    Friend WithEvents LblInfoValue As System.Windows.Forms.Label
    Friend WithEvents btnInfoValue As Elegant.Ui.Button
    Friend WithEvents LblInfoSum As System.Windows.Forms.Label
    Friend WithEvents btnInfoSum As Elegant.Ui.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents LineShape8 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LblInfoValue2 As System.Windows.Forms.Label
    Friend WithEvents btnInfoValue2 As Elegant.Ui.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents chkRefInCell As System.Windows.Forms.CheckBox
    Friend WithEvents ShapeContainer5 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape9 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape6 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape10 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents cmbReference As System.Windows.Forms.ComboBox
    Friend WithEvents chkOverheadMinutes As System.Windows.Forms.CheckBox
End Class
End Namespace
