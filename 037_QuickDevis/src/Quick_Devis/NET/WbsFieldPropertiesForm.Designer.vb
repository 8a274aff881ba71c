Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class WbsFieldPropertiesForm
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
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

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WbsFieldPropertiesForm))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.PanelGeneral = New System.Windows.Forms.Panel()
        Me.LabelKind = New System.Windows.Forms.Label()
        Me.lwKey2 = New System.Windows.Forms.ListView()
        Me.ColumnHeader17 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lwKey = New System.Windows.Forms.ListView()
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader24 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader14 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PanelFormula = New System.Windows.Forms.Panel()
        Me.TextBoxFormula = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ListViewFormula = New System.Windows.Forms.ListView()
        Me.ColumnHeader22 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader23 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader26 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PanelProgress = New System.Windows.Forms.Panel()
        Me.ListViewProgress = New System.Windows.Forms.ListView()
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.LabelProgress = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.PanelShowMore = New System.Windows.Forms.Panel()
        Me.BtnOptions = New System.Windows.Forms.Button()
        Me.PanelBreakdown = New System.Windows.Forms.Panel()
        Me.lbFieldItems = New System.Windows.Forms.ListBox()
        Me.TextBoxBreakdownByField = New System.Windows.Forms.TextBox()
        Me.TextBoxMainBreakdownField = New System.Windows.Forms.TextBox()
        Me.chkUseWBSQuantity = New System.Windows.Forms.CheckBox()
        Me.chkUnitOrTotal = New System.Windows.Forms.CheckBox()
        Me.LabelBy = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.rbMultipleColumns = New System.Windows.Forms.RadioButton()
        Me.rbSingleColumn = New System.Windows.Forms.RadioButton()
        Me.LabelBreakdownby = New System.Windows.Forms.Label()
        Me.LabelMainBreakdown = New System.Windows.Forms.Label()
        Me.LabelBreakdowm = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.PanelAllowance = New System.Windows.Forms.Panel()
        Me.LabelAllowance = New System.Windows.Forms.Label()
        Me.lwVisibility = New System.Windows.Forms.ListView()
        Me.ColumnHeader18 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader19 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader20 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader21 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Label9 = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.ButtonEdit = New System.Windows.Forms.Button()
        Me.PanelButtons = New System.Windows.Forms.Panel()
        Me.Panel1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.PanelGeneral.SuspendLayout()
        Me.PanelFormula.SuspendLayout()
        Me.PanelProgress.SuspendLayout()
        Me.PanelShowMore.SuspendLayout()
        Me.PanelBreakdown.SuspendLayout()
        Me.PanelAllowance.SuspendLayout()
        Me.PanelButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackColor = System.Drawing.SystemColors.Window
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.FlowLayoutPanel1)
        Me.Panel1.Name = "Panel1"
        '
        'FlowLayoutPanel1
        '
        resources.ApplyResources(Me.FlowLayoutPanel1, "FlowLayoutPanel1")
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelGeneral)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelFormula)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelProgress)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelShowMore)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelBreakdown)
        Me.FlowLayoutPanel1.Controls.Add(Me.PanelAllowance)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        '
        'PanelGeneral
        '
        Me.PanelGeneral.Controls.Add(Me.LabelKind)
        Me.PanelGeneral.Controls.Add(Me.lwKey2)
        Me.PanelGeneral.Controls.Add(Me.lwKey)
        Me.PanelGeneral.Controls.Add(Me.Label1)
        Me.PanelGeneral.Controls.Add(Me.Label4)
        resources.ApplyResources(Me.PanelGeneral, "PanelGeneral")
        Me.PanelGeneral.Name = "PanelGeneral"
        '
        'LabelKind
        '
        resources.ApplyResources(Me.LabelKind, "LabelKind")
        Me.LabelKind.Name = "LabelKind"
        '
        'lwKey2
        '
        resources.ApplyResources(Me.lwKey2, "lwKey2")
        Me.lwKey2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader17, Me.ColumnHeader3})
        Me.lwKey2.FullRowSelect = True
        Me.lwKey2.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lwKey2.HideSelection = False
        Me.lwKey2.MultiSelect = False
        Me.lwKey2.Name = "lwKey2"
        Me.lwKey2.Scrollable = False
        Me.lwKey2.UseCompatibleStateImageBehavior = False
        Me.lwKey2.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader17
        '
        resources.ApplyResources(Me.ColumnHeader17, "ColumnHeader17")
        '
        'ColumnHeader3
        '
        resources.ApplyResources(Me.ColumnHeader3, "ColumnHeader3")
        '
        'lwKey
        '
        resources.ApplyResources(Me.lwKey, "lwKey")
        Me.lwKey.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader6, Me.ColumnHeader24, Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader5, Me.ColumnHeader14})
        Me.lwKey.FullRowSelect = True
        Me.lwKey.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lwKey.HideSelection = False
        Me.lwKey.MultiSelect = False
        Me.lwKey.Name = "lwKey"
        Me.lwKey.Scrollable = False
        Me.lwKey.UseCompatibleStateImageBehavior = False
        Me.lwKey.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader6
        '
        resources.ApplyResources(Me.ColumnHeader6, "ColumnHeader6")
        '
        'ColumnHeader24
        '
        resources.ApplyResources(Me.ColumnHeader24, "ColumnHeader24")
        '
        'ColumnHeader1
        '
        resources.ApplyResources(Me.ColumnHeader1, "ColumnHeader1")
        '
        'ColumnHeader2
        '
        resources.ApplyResources(Me.ColumnHeader2, "ColumnHeader2")
        '
        'ColumnHeader5
        '
        resources.ApplyResources(Me.ColumnHeader5, "ColumnHeader5")
        '
        'ColumnHeader14
        '
        resources.ApplyResources(Me.ColumnHeader14, "ColumnHeader14")
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label1.Name = "Label1"
        '
        'Label4
        '
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.BackColor = System.Drawing.Color.SteelBlue
        Me.Label4.Name = "Label4"
        '
        'PanelFormula
        '
        resources.ApplyResources(Me.PanelFormula, "PanelFormula")
        Me.PanelFormula.Controls.Add(Me.TextBoxFormula)
        Me.PanelFormula.Controls.Add(Me.Label2)
        Me.PanelFormula.Controls.Add(Me.ListViewFormula)
        Me.PanelFormula.Controls.Add(Me.Label3)
        Me.PanelFormula.Controls.Add(Me.Label6)
        Me.PanelFormula.Name = "PanelFormula"
        '
        'TextBoxFormula
        '
        resources.ApplyResources(Me.TextBoxFormula, "TextBoxFormula")
        Me.TextBoxFormula.Name = "TextBoxFormula"
        Me.TextBoxFormula.ReadOnly = True
        '
        'Label2
        '
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Name = "Label2"
        '
        'ListViewFormula
        '
        resources.ApplyResources(Me.ListViewFormula, "ListViewFormula")
        Me.ListViewFormula.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader22, Me.ColumnHeader23, Me.ColumnHeader26})
        Me.ListViewFormula.FullRowSelect = True
        Me.ListViewFormula.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewFormula.HideSelection = False
        Me.ListViewFormula.MultiSelect = False
        Me.ListViewFormula.Name = "ListViewFormula"
        Me.ListViewFormula.Scrollable = False
        Me.ListViewFormula.UseCompatibleStateImageBehavior = False
        Me.ListViewFormula.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader22
        '
        resources.ApplyResources(Me.ColumnHeader22, "ColumnHeader22")
        '
        'ColumnHeader23
        '
        resources.ApplyResources(Me.ColumnHeader23, "ColumnHeader23")
        '
        'ColumnHeader26
        '
        resources.ApplyResources(Me.ColumnHeader26, "ColumnHeader26")
        '
        'Label3
        '
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label3.Name = "Label3"
        '
        'Label6
        '
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.BackColor = System.Drawing.Color.SteelBlue
        Me.Label6.Name = "Label6"
        '
        'PanelProgress
        '
        resources.ApplyResources(Me.PanelProgress, "PanelProgress")
        Me.PanelProgress.Controls.Add(Me.ListViewProgress)
        Me.PanelProgress.Controls.Add(Me.LabelProgress)
        Me.PanelProgress.Controls.Add(Me.Label7)
        Me.PanelProgress.Name = "PanelProgress"
        '
        'ListViewProgress
        '
        resources.ApplyResources(Me.ListViewProgress, "ListViewProgress")
        Me.ListViewProgress.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader4, Me.ColumnHeader7})
        Me.ListViewProgress.FullRowSelect = True
        Me.ListViewProgress.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewProgress.HideSelection = False
        Me.ListViewProgress.MultiSelect = False
        Me.ListViewProgress.Name = "ListViewProgress"
        Me.ListViewProgress.Scrollable = False
        Me.ListViewProgress.UseCompatibleStateImageBehavior = False
        Me.ListViewProgress.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader4
        '
        resources.ApplyResources(Me.ColumnHeader4, "ColumnHeader4")
        '
        'ColumnHeader7
        '
        resources.ApplyResources(Me.ColumnHeader7, "ColumnHeader7")
        '
        'LabelProgress
        '
        resources.ApplyResources(Me.LabelProgress, "LabelProgress")
        Me.LabelProgress.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelProgress.Name = "LabelProgress"
        '
        'Label7
        '
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.BackColor = System.Drawing.Color.SteelBlue
        Me.Label7.Name = "Label7"
        '
        'PanelShowMore
        '
        resources.ApplyResources(Me.PanelShowMore, "PanelShowMore")
        Me.PanelShowMore.Controls.Add(Me.BtnOptions)
        Me.PanelShowMore.Name = "PanelShowMore"
        '
        'BtnOptions
        '
        resources.ApplyResources(Me.BtnOptions, "BtnOptions")
        Me.BtnOptions.Name = "BtnOptions"
        Me.BtnOptions.UseVisualStyleBackColor = True
        '
        'PanelBreakdown
        '
        resources.ApplyResources(Me.PanelBreakdown, "PanelBreakdown")
        Me.PanelBreakdown.Controls.Add(Me.lbFieldItems)
        Me.PanelBreakdown.Controls.Add(Me.TextBoxBreakdownByField)
        Me.PanelBreakdown.Controls.Add(Me.TextBoxMainBreakdownField)
        Me.PanelBreakdown.Controls.Add(Me.chkUseWBSQuantity)
        Me.PanelBreakdown.Controls.Add(Me.chkUnitOrTotal)
        Me.PanelBreakdown.Controls.Add(Me.LabelBy)
        Me.PanelBreakdown.Controls.Add(Me.Label5)
        Me.PanelBreakdown.Controls.Add(Me.rbMultipleColumns)
        Me.PanelBreakdown.Controls.Add(Me.rbSingleColumn)
        Me.PanelBreakdown.Controls.Add(Me.LabelBreakdownby)
        Me.PanelBreakdown.Controls.Add(Me.LabelMainBreakdown)
        Me.PanelBreakdown.Controls.Add(Me.LabelBreakdowm)
        Me.PanelBreakdown.Controls.Add(Me.Label8)
        Me.PanelBreakdown.Name = "PanelBreakdown"
        '
        'lbFieldItems
        '
        Me.lbFieldItems.FormattingEnabled = True
        resources.ApplyResources(Me.lbFieldItems, "lbFieldItems")
        Me.lbFieldItems.Name = "lbFieldItems"
        Me.lbFieldItems.SelectionMode = System.Windows.Forms.SelectionMode.None
        '
        'TextBoxBreakdownByField
        '
        resources.ApplyResources(Me.TextBoxBreakdownByField, "TextBoxBreakdownByField")
        Me.TextBoxBreakdownByField.Name = "TextBoxBreakdownByField"
        Me.TextBoxBreakdownByField.ReadOnly = True
        '
        'TextBoxMainBreakdownField
        '
        resources.ApplyResources(Me.TextBoxMainBreakdownField, "TextBoxMainBreakdownField")
        Me.TextBoxMainBreakdownField.Name = "TextBoxMainBreakdownField"
        Me.TextBoxMainBreakdownField.ReadOnly = True
        '
        'chkUseWBSQuantity
        '
        Me.chkUseWBSQuantity.AutoCheck = False
        resources.ApplyResources(Me.chkUseWBSQuantity, "chkUseWBSQuantity")
        Me.chkUseWBSQuantity.Name = "chkUseWBSQuantity"
        Me.chkUseWBSQuantity.UseVisualStyleBackColor = True
        '
        'chkUnitOrTotal
        '
        Me.chkUnitOrTotal.AutoCheck = False
        resources.ApplyResources(Me.chkUnitOrTotal, "chkUnitOrTotal")
        Me.chkUnitOrTotal.Name = "chkUnitOrTotal"
        Me.chkUnitOrTotal.UseVisualStyleBackColor = True
        '
        'LabelBy
        '
        resources.ApplyResources(Me.LabelBy, "LabelBy")
        Me.LabelBy.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LabelBy.Name = "LabelBy"
        '
        'Label5
        '
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.ForeColor = System.Drawing.Color.SteelBlue
        Me.Label5.Name = "Label5"
        '
        'rbMultipleColumns
        '
        Me.rbMultipleColumns.AutoCheck = False
        resources.ApplyResources(Me.rbMultipleColumns, "rbMultipleColumns")
        Me.rbMultipleColumns.Name = "rbMultipleColumns"
        Me.rbMultipleColumns.UseVisualStyleBackColor = True
        '
        'rbSingleColumn
        '
        Me.rbSingleColumn.AutoCheck = False
        resources.ApplyResources(Me.rbSingleColumn, "rbSingleColumn")
        Me.rbSingleColumn.Checked = True
        Me.rbSingleColumn.Name = "rbSingleColumn"
        Me.rbSingleColumn.TabStop = True
        Me.rbSingleColumn.UseVisualStyleBackColor = True
        '
        'LabelBreakdownby
        '
        resources.ApplyResources(Me.LabelBreakdownby, "LabelBreakdownby")
        Me.LabelBreakdownby.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelBreakdownby.Name = "LabelBreakdownby"
        '
        'LabelMainBreakdown
        '
        resources.ApplyResources(Me.LabelMainBreakdown, "LabelMainBreakdown")
        Me.LabelMainBreakdown.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelMainBreakdown.Name = "LabelMainBreakdown"
        '
        'LabelBreakdowm
        '
        resources.ApplyResources(Me.LabelBreakdowm, "LabelBreakdowm")
        Me.LabelBreakdowm.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelBreakdowm.Name = "LabelBreakdowm"
        '
        'Label8
        '
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.BackColor = System.Drawing.Color.SteelBlue
        Me.Label8.Name = "Label8"
        '
        'PanelAllowance
        '
        resources.ApplyResources(Me.PanelAllowance, "PanelAllowance")
        Me.PanelAllowance.Controls.Add(Me.LabelAllowance)
        Me.PanelAllowance.Controls.Add(Me.lwVisibility)
        Me.PanelAllowance.Controls.Add(Me.Label9)
        Me.PanelAllowance.Name = "PanelAllowance"
        '
        'LabelAllowance
        '
        resources.ApplyResources(Me.LabelAllowance, "LabelAllowance")
        Me.LabelAllowance.ForeColor = System.Drawing.Color.SteelBlue
        Me.LabelAllowance.Name = "LabelAllowance"
        '
        'lwVisibility
        '
        resources.ApplyResources(Me.lwVisibility, "lwVisibility")
        Me.lwVisibility.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader18, Me.ColumnHeader19, Me.ColumnHeader20, Me.ColumnHeader21})
        Me.lwVisibility.FullRowSelect = True
        Me.lwVisibility.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lwVisibility.HideSelection = False
        Me.lwVisibility.MultiSelect = False
        Me.lwVisibility.Name = "lwVisibility"
        Me.lwVisibility.Scrollable = False
        Me.lwVisibility.ShowItemToolTips = True
        Me.lwVisibility.UseCompatibleStateImageBehavior = False
        Me.lwVisibility.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader18
        '
        resources.ApplyResources(Me.ColumnHeader18, "ColumnHeader18")
        '
        'ColumnHeader19
        '
        resources.ApplyResources(Me.ColumnHeader19, "ColumnHeader19")
        '
        'ColumnHeader20
        '
        resources.ApplyResources(Me.ColumnHeader20, "ColumnHeader20")
        '
        'ColumnHeader21
        '
        resources.ApplyResources(Me.ColumnHeader21, "ColumnHeader21")
        '
        'Label9
        '
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.BackColor = System.Drawing.Color.SteelBlue
        Me.Label9.Name = "Label9"
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'ButtonEdit
        '
        resources.ApplyResources(Me.ButtonEdit, "ButtonEdit")
        Me.ButtonEdit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonEdit.Name = "ButtonEdit"
        Me.ButtonEdit.UseVisualStyleBackColor = True
        '
        'PanelButtons
        '
        resources.ApplyResources(Me.PanelButtons, "PanelButtons")
        Me.PanelButtons.Controls.Add(Me.ButtonEdit)
        Me.PanelButtons.Controls.Add(Me.btnClose)
        Me.PanelButtons.Name = "PanelButtons"
        '
        'WbsFieldPropertiesForm
        '
        Me.AcceptButton = Me.btnClose
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.btnClose
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.PanelButtons)
        Me.Controls.Add(Me.Panel1)
        Me.MinimizeBox = False
        Me.Name = "WbsFieldPropertiesForm"
        Me.Panel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.PanelGeneral.ResumeLayout(False)
        Me.PanelGeneral.PerformLayout()
        Me.PanelFormula.ResumeLayout(False)
        Me.PanelFormula.PerformLayout()
        Me.PanelProgress.ResumeLayout(False)
        Me.PanelProgress.PerformLayout()
        Me.PanelShowMore.ResumeLayout(False)
        Me.PanelBreakdown.ResumeLayout(False)
        Me.PanelBreakdown.PerformLayout()
        Me.PanelAllowance.ResumeLayout(False)
        Me.PanelAllowance.PerformLayout()
        Me.PanelButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As Panel
    Friend WithEvents btnClose As Button
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents PanelGeneral As Panel
    Friend WithEvents lwKey As ListView
    Friend WithEvents ColumnHeader6 As ColumnHeader
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents ColumnHeader5 As ColumnHeader
    Friend WithEvents ColumnHeader14 As ColumnHeader
    Friend WithEvents Label1 As Label
    Friend WithEvents PanelFormula As Panel
    Friend WithEvents ListViewFormula As ListView
    Friend WithEvents ColumnHeader22 As ColumnHeader
    Friend WithEvents ColumnHeader23 As ColumnHeader
    Friend WithEvents ColumnHeader26 As ColumnHeader
    Friend WithEvents Label3 As Label
    Friend WithEvents TextBoxFormula As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents ColumnHeader24 As ColumnHeader
    Friend WithEvents lwKey2 As ListView
    Friend WithEvents ColumnHeader17 As ColumnHeader
    Friend WithEvents ColumnHeader3 As ColumnHeader
    Friend WithEvents PanelBreakdown As Panel
    Friend WithEvents PanelShowMore As Panel
    Friend WithEvents BtnOptions As Button
    Friend WithEvents LabelKind As Label
    Friend WithEvents PanelAllowance As Panel
    Friend WithEvents LabelAllowance As Label
    Friend WithEvents lwVisibility As ListView
    Friend WithEvents ColumnHeader18 As ColumnHeader
    Friend WithEvents ColumnHeader19 As ColumnHeader
    Friend WithEvents ColumnHeader20 As ColumnHeader
    Friend WithEvents ColumnHeader21 As ColumnHeader
    Friend WithEvents LabelBreakdowm As Label
    Friend WithEvents PanelProgress As Panel
    Friend WithEvents LabelProgress As Label
    Friend WithEvents ListViewProgress As ListView
    Friend WithEvents ColumnHeader4 As ColumnHeader
    Friend WithEvents ColumnHeader7 As ColumnHeader
    Friend WithEvents ButtonEdit As Button
    Friend WithEvents chkUseWBSQuantity As CheckBox
    Friend WithEvents chkUnitOrTotal As CheckBox
    Friend WithEvents LabelBy As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents rbMultipleColumns As RadioButton
    Friend WithEvents rbSingleColumn As RadioButton
    Friend WithEvents LabelBreakdownby As Label
    Friend WithEvents LabelMainBreakdown As Label
    Friend WithEvents TextBoxMainBreakdownField As TextBox
    Friend WithEvents TextBoxBreakdownByField As TextBox
    Friend WithEvents lbFieldItems As ListBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents PanelButtons As Panel
End Class
End Namespace
