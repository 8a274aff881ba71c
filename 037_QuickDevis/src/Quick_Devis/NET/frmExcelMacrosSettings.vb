' Declares the controls and private state of a Windows Forms dialog whose controls configure
' export of estimate data for Excel macros. The controls are grouped by tab: WBS, BOQ,
' nomenclatures, planner, overhead, reports and global variables. Most groups pair an export check
' box with a destination text box and a browse button. Dispose releases the designer's component
' container before the base form, and the three private fields hold the dialog's working settings,
' its estimate and a text box reference.
Namespace Quick_Devis.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmExcelMacrosSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form still releases its own handles even if
        ' disposing the component container throws.
        Try
            ' A false disposing flag means the call came from the finalizer, where other managed
            ' objects must not be touched; components stays Nothing when the designer created no
            ' non-visual components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses elsewhere in this partial class attach event handlers to
    ''' these controls, and Friend keeps them reachable from the rest of the assembly.
    ''' </summary>
    Friend WithEvents Panel4 As Panel
    Friend WithEvents tbFields As TabControl
    Friend WithEvents TabWBS As TabPage
    Friend WithEvents PanelWBS As Panel
    Friend WithEvents PanelInsideWBS As Panel
    Friend WithEvents ButtonBrowseWBS As Elegant.Ui.Button
    Friend WithEvents TextBoxWhereWBS As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents PanelWBSSelectView As Panel
    Friend WithEvents Label1 As Label
    ''' <summary>
    ''' These three options choose between the condensed view, the expanded view or both WBS views.
    ''' </summary>
    Friend WithEvents RadioButtonBothWBSs As RadioButton
    Friend WithEvents RadioButtonExpandedWBS As RadioButton
    Friend WithEvents RadioButtonCondensedWBS As RadioButton
    Friend WithEvents CheckBoxExportWBS As CheckBox
    Friend WithEvents tabNomenclatures As TabPage
    Friend WithEvents TabPlanner As TabPage
    Friend WithEvents tabOverhead As TabPage
    Friend WithEvents LblBlueScope As Label
    Friend WithEvents TabBOQ As TabPage
    Friend WithEvents Panel7 As Panel
    Friend WithEvents PanelBOQWhere As Panel
    Friend WithEvents ButtonBrowseBOQ As Elegant.Ui.Button
    Friend WithEvents TextBoxBOQExportTo As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CheckBoxExportBOQ As CheckBox
    Friend WithEvents Panel9 As Panel
    Friend WithEvents PanelNomenclaturesWhere As Panel
    Friend WithEvents ButtonNomenclaturesWhere As Elegant.Ui.Button
    Friend WithEvents TextBoxNomenclaturesWhere As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents PanelNomenclaturesWhat As Panel
    Friend WithEvents CheckBoxExportNomenclatures As CheckBox
    Friend WithEvents CheckBoxNomenclaturesIncludeOverhead As CheckBox
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents ComboBoxNomenclaturesColor As ComboBox
    Friend WithEvents ComboBoxNomenclaturesScope As ComboBox
    Friend WithEvents ComboBoxNomenclaturesFilter As ComboBox
    Friend WithEvents ComboBoxNomenclaturesSortBy As ComboBox
    Friend WithEvents ComboBoxNomenclaturesGroupBy As ComboBox
    Friend WithEvents Panel15 As Panel
    Friend WithEvents PanelPlannerWhere As Panel
    Friend WithEvents ButtonPlannerWhere As Elegant.Ui.Button
    Friend WithEvents TextBoxPlannerWhere As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents PanelPlannerWhat As Panel
    Friend WithEvents CheckBoxPlannerAutoSchedule As CheckBox
    Friend WithEvents CheckBoxPlannerConstraints As CheckBox
    Friend WithEvents CheckBoxPlannerCalendar As CheckBox
    Friend WithEvents Label13 As Label
    Friend WithEvents CheckBoxExportPlanner As CheckBox
    Friend WithEvents tabReports As TabPage
    Friend WithEvents Panel1 As Panel
    Friend WithEvents PanelOverheadWhere As Panel
    Friend WithEvents ButtonOverheadWhere As Elegant.Ui.Button
    ''' <summary>
    ''' Being a CheckedListBox, each overhead sheet listed here can be ticked on or off on its own.
    ''' </summary>
    Friend WithEvents CheckedListBoxOverheadSheets As CheckedListBox
    Friend WithEvents ButtonTestReport As Elegant.Ui.Button
    Friend WithEvents PanelGlobalVariables As Panel
    Friend WithEvents ButtonTestGlobalVariables As Elegant.Ui.Button
    Friend WithEvents ButtonBrowseGlobalVariables As Elegant.Ui.Button
    Friend WithEvents TextBoxExportToGlobalVariables As TextBox
    Friend WithEvents Label22 As Label
    Friend WithEvents CheckBoxExportGlobalVariables As CheckBox
    Friend WithEvents Label23 As Label
    Friend WithEvents ListBoxReports As ListBox
    Friend WithEvents ExportThisReport As CheckBox
    Friend WithEvents Panel5 As Panel
    ''' <summary>
    ''' These two options choose between the final and the raw BOQ.
    ''' </summary>
    Friend WithEvents RadioButtonFinalBOQ As RadioButton
    Friend WithEvents RadioButtonRawBOQ As RadioButton
    ''' <summary>
    ''' These three options set when the process is shown: at startup, at the end, or never.
    ''' </summary>
    Friend WithEvents RadioButtonShowProcessAtEnding As RadioButton
    Friend WithEvents RadioButtonDisplayProcessAtStartup As RadioButton
    Friend WithEvents RadioButtonHideProcess As RadioButton
    Friend WithEvents Label24 As Label
    Friend WithEvents ComboBoxNomenclaturesMode As ComboBox
    ''' <summary>
    ''' These two options choose whether report output keeps formulas or not.
    ''' </summary>
    Friend WithEvents RadioButtonReportWithFmla As RadioButton
    Friend WithEvents RadioButtonReportWithoutFmla As RadioButton
    ''' <summary>
    ''' PowerPacks line shapes can only be drawn inside a ShapeContainer, so each container hosts
    ''' the LineShape controls that follow it.
    ''' </summary>
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents LineShape2 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents BtnCancel As Button
    Friend WithEvents lblText As Label
    Friend WithEvents btnInfo As Elegant.Ui.Button
    Friend WithEvents ListFile As Elegant.Ui.ListBox

    ''' <summary>
    ''' Declared without an initializer, so it stays Nothing until code elsewhere in this class
    ''' assigns it a ReportsInMacroSettings instance.
    ''' </summary>
    Private TempMacroSettings As clRunExcelMacros.ReportsInMacroSettings
    ''' <summary>
    ''' The estimate the dialog works on, typed from the QDAPI library and also Nothing until
    ''' assigned.
    ''' </summary>
    Private _Estimate As QDAPI.Estimate
    ''' <summary>
    ''' Holds a reference to a TextBox that other code in this class sets; it is Nothing before that
    ''' first assignment.
    ''' </summary>
    Private TextClicked As TextBox
End Class
End Namespace
