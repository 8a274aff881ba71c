' Declares, in the ribbon region of the partial main form, the WithEvents fields that hold the
' ribbon, backstage-view, drop-down, toggle and group controls, so that handler methods elsewhere
' in the class can bind to their events with Handles clauses. Each field starts as Nothing, so its
' handlers only run once a control instance has been assigned to it.
Imports DevExpress.XtraEditors
Imports Elegant.Ui.QDV
Imports System.Security.AccessControl
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports QDAPI
Imports LorsaTro.Common

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements Elegant.Ui.QDV.IProgressStatus
    Implements ImacrosMDIMenus
    Implements IGuiInterface
    Implements IMyWWMainform


#Region "Ribbon"

    ''' <summary>
    ''' Renaming a field here breaks every Handles clause in the form that names it.
    ''' </summary>
    Private WithEvents ShowContextualTabsCheckBox As CheckBox

    ''' <summary>
    ''' As with every WithEvents field, assigning a new control moves the Handles-bound handlers
    ''' from the old instance to the new one, and assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents RTLCheckBox As CheckBox

    ''' <summary>
    ''' These four are typed BackstageViewButton rather than Button, so any handler bound to them
    ''' must match that type's event signatures.
    ''' </summary>
    Private WithEvents BackstageViewButtonSave As BackstageViewButton
    Private WithEvents BackstageViewButtonSaveAs As BackstageViewButton
    Private WithEvents BackstageViewButtonOpen As BackstageViewButton
    Private WithEvents BackstageViewButtonExit As BackstageViewButton
    Private WithEvents ButtonHelpPageContactUs As Button
    Private WithEvents button36 As Button
    Private WithEvents button35 As Button
    Private WithEvents button28 As Button
    Private WithEvents button27 As Button
    Private WithEvents toggleButton4 As ToggleButton
    Private WithEvents button25 As Button
    Private WithEvents button24 As Button
    Private WithEvents dropDown2 As DropDown
    Private WithEvents button23 As Button
    Private WithEvents button22 As Button
    Private WithEvents button21 As Button
    Private WithEvents button20 As Button
    Private WithEvents button19 As Button
    Private WithEvents button18 As Button
    Private WithEvents button17 As Button
    Private WithEvents button16 As Button
    Private WithEvents button15 As Button
    Private WithEvents button14 As Button
    Private WithEvents button13 As Button
    Private WithEvents button11 As Button
    Private WithEvents button10 As Button
    Private WithEvents button9 As Button
    Private WithEvents button12 As Button
    Private WithEvents button57 As Button
    Private WithEvents button56 As Button
    Private WithEvents separator6 As Separator
    Private WithEvents dropDown1 As DropDown
    ''' <summary>
    ''' A PopupMenu rather than a button, so Handles clauses on it see PopupMenu events.
    ''' </summary>
    Private WithEvents popupMenuBookmarks As PopupMenu
    Private WithEvents toggleButton3 As ToggleButton
    Private WithEvents toggleButton2 As ToggleButton
    Private WithEvents button8 As Button
    Private WithEvents button7 As Button
    Private WithEvents toggleButton1 As ToggleButton
    Private WithEvents button6 As Button
    Private WithEvents button41 As Button
    Private WithEvents button40 As Button
    Private WithEvents button39 As Button
    Private WithEvents button34 As Button
    Private WithEvents button33 As Button
    Private WithEvents button32 As Button
    Private WithEvents button31 As Button
    Private WithEvents button30 As Button
    Private WithEvents ButtonExportDBToMsExcel As Button
    ''' <summary>
    ''' Ribbon groups are WithEvents too, so group-level events can be handled the same way as
    ''' button clicks.
    ''' </summary>
    Private WithEvents RibbonGroupColumnsManagement As RibbonGroup
    Private WithEvents ExportDbToOpenOffice As Button
    Private WithEvents RibbonGroupFont As RibbonGroup
    Private WithEvents RibbonGroupNavigate As RibbonGroup
    Private WithEvents DropDownGoto As DropDown
    Private WithEvents ButtonGroupHalign As ButtonGroup
    ''' <summary>
    ''' Despite its name, this field is typed SplitButton, so Handles clauses on it bind to
    ''' SplitButton events, not DropDown ones.
    ''' </summary>
    Private WithEvents DropDownCenterAndMerge As SplitButton
#End Region


End Class
