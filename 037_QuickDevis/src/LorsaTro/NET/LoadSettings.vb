Namespace LorsaTro.NET
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoadSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components stays Nothing when the designer added no component that needs it, so it
            ' is checked before disposal.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs in Finally so the base form and its window handle are released even if
            ' disposing the component list throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to these controls. Assigning a new instance detaches
    ''' those handlers from the old control and attaches them to the new one.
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
    Friend WithEvents EntireOverheadWorkbook As Elegant.Ui.CheckBox
    Friend WithEvents PanelWBS As Elegant.Ui.Panel
    Friend WithEvents WBSListOfUsers As Elegant.Ui.CheckBox
    Friend WithEvents WBSColumnLayout As Elegant.Ui.CheckBox
    Friend WithEvents GroupedNavigationBar1 As Elegant.Ui.GroupedNavigationBar
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents ImportButton As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents WaitMessage As Elegant.Ui.Label
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents AddFile As Button
    Friend WithEvents RemoveFile As Button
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
    ''' These five icons mark the options whose import affects all views, not only the current one.
    ''' </summary>
    Friend WithEvents ImgWarningAllViews1 As PictureBox
    Friend WithEvents ImgWarningAllViews2 As PictureBox
    Friend WithEvents ImgWarningAllViews3 As PictureBox
    Friend WithEvents ImgWarningAllViews4 As PictureBox
    Friend WithEvents ImgWarningAllViews5 As PictureBox
    Friend WithEvents PermissionsAdmin As Elegant.Ui.CheckBox
    Friend WithEvents PermissionsOtherUsers As Elegant.Ui.CheckBox
    Friend WithEvents MiscellaneousMacros As Elegant.Ui.CheckBox
    Friend WithEvents MiscellaneousEventMacro As Elegant.Ui.CheckBox
    Friend WithEvents MiscellaneousRequests As Elegant.Ui.CheckBox
    Friend WithEvents PlannerResources As Elegant.Ui.CheckBox
    Friend WithEvents MiscellaneousGlobalVarsKeep As Elegant.Ui.CheckBox

    ''' <summary>
    ''' Dim at class level declares a Private field, so this and the following Dim fields are
    ''' visible only inside this class.
    ''' </summary>
    Dim estimate As QDAPI.Estimate

    'We need to have a reference to the previously selected item because if user tries to change of selected item and the selected items contains changes, we give back the focus to the user
    Dim OldSelectedItem As String

    Dim Panels() As Elegant.Ui.Panel

    'Variable that indicates in the process of changing the view we display a confirmation message or not
    Dim AvoidMessageOnChange As Boolean

    'If we choose a source workbook for which settings to load, we store the information for that workbook
    Dim SetOfFieldsInSource As Dictionary(Of String, String)
    Dim SetOfFields As Dictionary(Of String, String)

    ''' <summary>
    ''' ReadOnly, so it can only be assigned here or in a constructor. With no initializer it stays
    ''' Nothing unless a constructor sets it.
    ''' </summary>
    Private ReadOnly LoadSettingsFilePath As String
    Dim varcols As Dictionary(Of String, QDAPI.ColumnDefiner)

    ''' <summary>
    ''' If we are in the case of an hidden user, the password is stored here
    ''' </summary>
    ''' <remarks></remarks>
    Dim StoredPassword As String

    ''' <summary>
    ''' Starts False like any Boolean field until code sets it.
    ''' </summary>
    Private _fromNonTransparentChild As Boolean
    ''' <summary>
    ''' Starts False, so the load counts as not succeeded until code explicitly sets it.
    ''' </summary>
    Private _LoadSettingsSucceeded As Boolean

    ''' <summary>
    ''' Gantt selected in FileName
    ''' </summary>
    Private _ganttInSourceSelected As QDAPI.Estimate.EGantt

End Class
End Namespace
