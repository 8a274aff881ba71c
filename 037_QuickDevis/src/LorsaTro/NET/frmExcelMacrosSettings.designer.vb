Namespace LorsaTro.NET
Partial Class frmExcelMacrosSettings
    Inherits System.Windows.Forms.Form

    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents tbFields As System.Windows.Forms.TabControl
    Friend WithEvents TabWBS As System.Windows.Forms.TabPage
    Friend WithEvents PanelWBS As System.Windows.Forms.Panel
    Friend WithEvents PanelInsideWBS As System.Windows.Forms.Panel
    Friend WithEvents ButtonBrowseWBS As Elegant.Ui.Button
    Friend WithEvents TextBoxWhereWBS As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PanelWBSSelectView As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents RadioButtonBothWBSs As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonExpandedWBS As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCondensedWBS As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBoxExportWBS As System.Windows.Forms.CheckBox
    Friend WithEvents tabNomenclatures As System.Windows.Forms.TabPage
    Friend WithEvents TabPlanner As System.Windows.Forms.TabPage
    Friend WithEvents tabOverhead As System.Windows.Forms.TabPage
    Friend WithEvents LblBlueScope As System.Windows.Forms.Label
    Friend WithEvents TabBOQ As System.Windows.Forms.TabPage
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents PanelBOQWhere As System.Windows.Forms.Panel
    Friend WithEvents ButtonBrowseBOQ As Elegant.Ui.Button
    Friend WithEvents TextBoxBOQExportTo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxExportBOQ As System.Windows.Forms.CheckBox
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents PanelNomenclaturesWhere As System.Windows.Forms.Panel
    Friend WithEvents ButtonNomenclaturesWhere As Elegant.Ui.Button
    Friend WithEvents TextBoxNomenclaturesWhere As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PanelNomenclaturesWhat As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxExportNomenclatures As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxNomenclaturesIncludeOverhead As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxNomenclaturesColor As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxNomenclaturesScope As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxNomenclaturesFilter As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxNomenclaturesSortBy As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxNomenclaturesGroupBy As System.Windows.Forms.ComboBox
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents PanelPlannerWhere As System.Windows.Forms.Panel
    Friend WithEvents ButtonPlannerWhere As Elegant.Ui.Button
    Friend WithEvents TextBoxPlannerWhere As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents PanelPlannerWhat As System.Windows.Forms.Panel
    Friend WithEvents CheckBoxPlannerAutoSchedule As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxPlannerConstraints As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxPlannerCalendar As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents CheckBoxExportPlanner As System.Windows.Forms.CheckBox
    Friend WithEvents tabReports As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelOverheadWhere As System.Windows.Forms.Panel
    Friend WithEvents ButtonOverheadWhere As Elegant.Ui.Button
End Class
End Namespace
