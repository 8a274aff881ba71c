' Declares the controls of a Windows Forms dialog for choosing which groups of settings to load.
' It has navigation bar groups for WBS, minutes, nomenclatures, overhead, miscellaneous, BOQ and
' planner. Beside them are panels of check boxes, a list box with add, remove, import and cancel
' buttons, and a wait label. The outcome is exposed through a read-only property. When the form
' closes, a clean-up routine always runs for the overhead check boxes and their handlers.
Imports Word = Microsoft.Office.Interop.Word

Namespace Quick_Devis.NET
Partial Public Class LoadSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets methods of this class attach to these controls' events with Handles clauses,
    ''' as the FormClosing handler below does for the form itself.
    ''' </summary>
    Friend WithEvents NavigationBar As Elegant.Ui.GroupedNavigationBar
    Friend WithEvents NavigationBarWBS As Elegant.Ui.NavigationBarGroup
    Friend WithEvents NavigationBarMinutes As Elegant.Ui.NavigationBarGroup
    Friend WithEvents NavigationBarNomenclatures As Elegant.Ui.NavigationBarGroup
    Friend WithEvents NavigationBarOverhead As Elegant.Ui.NavigationBarGroup
    Friend WithEvents PanelMinutes As Elegant.Ui.Panel
    Friend WithEvents MinutesBottomPanel As Elegant.Ui.CheckBox
    Friend WithEvents MinutesColumnLayout As Elegant.Ui.CheckBox
    Friend WithEvents MinutesHeaderRows As Elegant.Ui.CheckBox
    Friend WithEvents PanelNomenclatures As Elegant.Ui.Panel
    Friend WithEvents NomenclaturesHeaderRows As Elegant.Ui.CheckBox
    Friend WithEvents NomenclaturesBottomPanel As Elegant.Ui.CheckBox
    Friend WithEvents NomenclaturesColumnLayout As Elegant.Ui.CheckBox
    Friend WithEvents PanelOverhead As Elegant.Ui.Panel
    ''' <summary>
    ''' Overhead has both an entire-workbook option and a separate currencies option
    ''' (OverheadCurrencies), so both appear among the overhead choices.
    ''' </summary>
    Friend WithEvents EntireOverheadWorkbook As Elegant.Ui.CheckBox
    Friend WithEvents PanelWBS As Elegant.Ui.Panel
    Friend WithEvents WBSListOfUsers As Elegant.Ui.CheckBox
    Friend WithEvents WBSColumnLayout As Elegant.Ui.CheckBox
    Friend WithEvents GroupedNavigationBar1 As Elegant.Ui.GroupedNavigationBar
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents ImportButton As System.Windows.Forms.Button
    ''' <summary>
    ''' The list box sits next to the AddFile and RemoveFile buttons and shares the Panel5 area with
    ''' the import and cancel controls.
    ''' </summary>
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents WaitMessage As Elegant.Ui.Label
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents AddFile As System.Windows.Forms.Button
    Friend WithEvents RemoveFile As System.Windows.Forms.Button
    Friend WithEvents NavigationBarMiscellaneous As Elegant.Ui.NavigationBarGroup
    Friend WithEvents PanelMiscellaneous As Elegant.Ui.Panel
    Friend WithEvents WBSTasksAndStructure As Elegant.Ui.CheckBox
    Friend WithEvents NavigationBarBOQ As Elegant.Ui.NavigationBarGroup
    Friend WithEvents PanelBOQ As Elegant.Ui.Panel
    Friend WithEvents WholeBOQ As Elegant.Ui.CheckBox
    Friend WithEvents NavigationBarPlanner As Elegant.Ui.NavigationBarGroup
    Friend WithEvents PanelPlanner As Elegant.Ui.Panel
    Friend WithEvents PlannerData As Elegant.Ui.CheckBox
    Friend WithEvents MinutesContents As Elegant.Ui.CheckBox
    Friend WithEvents WBSDefGeneralFonts As Elegant.Ui.CheckBox
    Friend WithEvents WBSFontsByLevels As Elegant.Ui.CheckBox
    Friend WithEvents NomenclaturesSortSettings As Elegant.Ui.CheckBox
    Friend WithEvents MiscellaneousGlobalVariables As Elegant.Ui.CheckBox
    Friend WithEvents MiscellaneousVATRate As Elegant.Ui.CheckBox
    Friend WithEvents WBSRoundingsSP As Elegant.Ui.CheckBox
    Friend WithEvents MinutesRoundingsSP As Elegant.Ui.CheckBox
    Friend WithEvents OverheadCurrencies As Elegant.Ui.CheckBox
    ''' <summary>
    ''' Five separate warning images are declared, one field each, rather than as a collection, so
    ''' each must be referred to by its own name.
    ''' </summary>
    Friend WithEvents ImgWarningAllViews1 As System.Windows.Forms.PictureBox
    Friend WithEvents ImgWarningAllViews2 As System.Windows.Forms.PictureBox
    Friend WithEvents ImgWarningAllViews3 As System.Windows.Forms.PictureBox
    Friend WithEvents ImgWarningAllViews4 As System.Windows.Forms.PictureBox
    Friend WithEvents ImgWarningAllViews5 As System.Windows.Forms.PictureBox
    Friend WithEvents PermissionsAdmin As Elegant.Ui.CheckBox
    Friend WithEvents PermissionsOtherUsers As Elegant.Ui.CheckBox
    Friend WithEvents MiscellaneousMacros As Elegant.Ui.CheckBox
    Friend WithEvents MiscellaneousEventMacro As Elegant.Ui.CheckBox
    Friend WithEvents MiscellaneousRequests As Elegant.Ui.CheckBox
    Friend WithEvents PlannerResources As Elegant.Ui.CheckBox
    ''' <summary>
    ''' This option is declared separately from MiscellaneousGlobalVariables, so the two can be
    ''' ticked independently.
    ''' </summary>
    Friend WithEvents MiscellaneousGlobalVarsKeep As Elegant.Ui.CheckBox

    ''' <summary>
    ''' The property is read-only, so only code inside this class can change the result it reports
    ''' to the caller.
    ''' </summary>
    Public ReadOnly Property loadSettingsSucceeded As Boolean
        Get
            Return _LoadSettingsSucceeded
        End Get
    End Property

    ''' <summary>
    ''' FormClosing is raised however the form is closed, so the clean-up runs on every close.
    ''' Nothing sets e.Cancel here, so closing always goes ahead after the clean-up.
    ''' </summary>
    Private Sub LoadSettings_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        RemoveOverheadCheckBoxesAndHandlers()
    End Sub

End Class
End Namespace
