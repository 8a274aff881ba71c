' Declares the instance and shared state of the application's main window, a Form that also
' implements QDV.IProgressStatus, QDAPI.ImacrosMDIMenus, QDAPI.IGuiInterface and
' LorsaTro.Common.IMyWWMainform. The fields fall into groups: printing and preview settings,
' license-token and server-check values, Office interop handles for Excel and Word, theme and
' ribbon state, per-control info dictionaries, and the ribbon, backstage and status-bar controls.
' Only declarations appear here, so no call order is fixed. Every non-constant field starts at its
' type's default (Nothing, False, 0 or DateTime.MinValue), except AllwaysDisableControls, which
' its initializer creates. The Imports let names such as PaperKind, PrinterSettings and
' Word.Document be written without their full namespaces.
Imports DevExpress
Imports Elegant.Ui.QDV
Imports Microsoft.Office.Interop
Imports System.ComponentModel
Imports SpreadsheetGear
Imports System.Drawing.Printing
Imports QDAPI
Imports System.Threading
Imports System.Drawing.Text
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements QDV.IProgressStatus
    Implements QDAPI.ImacrosMDIMenus
    Implements QDAPI.IGuiInterface
    Implements LorsaTro.Common.IMyWWMainform

#Region "Controles pour forme"

#Region "private data"
    ''' <summary>
    ''' Keyed by PaperKind, so each paper kind maps to at most one PaperSize. Adding a second size
    ''' under the same kind with Add throws ArgumentException, while assigning through the indexer
    ''' replaces the earlier entry.
    ''' </summary>
    Private PaperSizesReduced As Dictionary(Of PaperKind, System.Drawing.Printing.PaperSize)
    Private Printersettings As PrinterSettings
    ''' <summary>
    ''' A SortedList keeps its keys ordered and unique, and it rejects Nothing as a key. Enumeration
    ''' therefore follows string order, not insertion order, and CurrentPrintObject holds a string
    ''' of the same kind as these keys.
    ''' </summary>
    Private PrintObjects As SortedList(Of String, PrintObject)
    Private CurrentPrintObject As String
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the thread that runs the form's message loop, so
    ''' its handlers may touch controls directly.
    ''' </summary>
    Private DelayTimer As System.Windows.Forms.Timer
    Private DelayTimerForPrinterProperties As System.Windows.Forms.Timer
    ''' <summary>
    ''' Nothing until assigned. A Stopwatch measures elapsed time only between Start and Stop, and
    ''' Elapsed stays at zero if it is never started.
    ''' </summary>
    Private stopWatch As System.Diagnostics.Stopwatch
    Private GuiUpdating As Boolean
    Private _PrinterName As String
    Private Initialized As Boolean
    Private PrintPreviewControl As ctrlPrintPreview
    Private PrintPreviewControlWasAdded As Boolean
    ''' <summary>
    ''' DateTime is a structure, so before assignment this holds DateTime.MinValue, not Nothing.
    ''' </summary>
    Private SessionWasStartedAt As DateTime
    Private CannotIdentifyComputer As Boolean
    Private RanFromWindowsExplorer As Boolean
    Private IsEduOrLoan As String
    ''' <summary>
    ''' ColorClicked is private: it can be raised and handled only inside MainForm, including its
    ''' other partial files. ZoomFactorChanged is public, so the estimate windows can follow the
    ''' zoom. RaiseEvent with no handler attached does nothing.
    ''' </summary>
    Private Event ColorClicked As ColorClickedEventHandler
    Public Event ZoomFactorChanged As ZoomFactorChangedEventHandler
#End Region

#End Region

#Region "Methods for Figurer species"
    Public typeofgraphic As String
    Public KindOfCurve As QDAPI.clReadCurves.TypeOfRepartitionCurve
    ''' <summary>
    ''' The array reference is Nothing until allocated. Once allocated, each Point element starts at
    ''' (0, 0) because Point is a structure.
    ''' </summary>
    Public pts() As System.Drawing.Point
    Public textForTinyPeakCurve As String

#End Region

#Region "Variables Publique Menu"
    ''' <summary>
    ''' Shared, so one value serves the MainForm type as a whole. Every MainForm instance reads and
    ''' replaces the same reference.
    ''' </summary>
    Public Shared RecentDocuments As RecentDocuments
    Public Shared MainWaitingBar As QDV.WaitingBar
    Private _CurrentQDVModule As QDAPI.CommonFunctions.EQDVModule
    ''' <summary>
    ''' Public and writable, so code outside the form can replace this reference at any time.
    ''' </summary>
    Public MyAPI As QDAPI.Common
    Private QDVModuleSettings As QDAPI.QDVSettingsModule
    Private ComboBoxUpdateSelectedItem As Integer
    Private DontFireComboBoxUpdateEvent As Boolean
#End Region

#Region "RIBBON"

#Region "Variables associées"
    Private BackGroundColorPicker As UtilityColorPicker
    Private ForeGroundColorPicker As UtilityColorPicker
    Private ShownBlinker As Boolean
    ''' <summary>
    ''' DateTime.MinValue until assigned, which is earlier than any real file timestamp. The first
    ''' comparison with an actual write time therefore always sees that time as later.
    ''' </summary>
    Private LastWriteTimeExcel As DateTime
    Private LastWriteTimeWord As DateTime
    ''' <summary>
    ''' Holds a COM object from the Office interop assembly. The managed variable keeps the COM
    ''' reference alive for as long as this field refers to it.
    ''' </summary>
    Private xlsApp As Microsoft.Office.Interop.Excel.Application
    Private _xlsWB As Microsoft.Office.Interop.Excel.Workbook
    Private OldTabPage As RibbonTabPage
    Private CurrentContextualTabgroup As RibbonContextualTabGroup
    Private OwnChanging As Boolean
    Private CurrentServerID As String
    Private TokenIsBorrowed As Boolean
    ''' <summary>
    ''' Left unassigned, this is DateTime.MinValue, a date that any real limit date comes after.
    ''' </summary>
    Private TokenLimitDate As DateTime
    ''' <summary>
    ''' An Integer that stays 0 until assigned.
    ''' </summary>
    Private CheckServerDefaultInterval As Integer
    Private IDLic As String

#End Region


#End Region

    ''' <summary>
    ''' Nothing until a thread is created. Windows Forms controls made on the UI thread may be
    ''' reached from another thread only through Invoke or BeginInvoke.
    ''' </summary>
    Private LoadingThread As System.Threading.Thread
    Private FormIsLoaded As Boolean

#Region "BackSage"


#Region "THEMES"
    Private CounterCannotReachServer As Integer

    Private TheCurrentThemeName As String
    Public TheCurrentTheme As QDV.Theme

    Private _formBackColor As System.Drawing.Color

    ''' <summary>
    ''' PrinterSettings.StringCollection is the type that PrinterSettings.InstalledPrinters returns,
    ''' so this field can hold that list of printer names.
    ''' </summary>
    Private _installedPrinters As PrinterSettings.StringCollection

#End Region

    Private CustomersManual As String

#End Region

#Region "Properties"

    Private _Version As LorsaTro.Common.LicenseVersion.QDV7Versions

    ''' <summary>
    ''' A public instance event. RaiseEvent on it does nothing when no handler is attached.
    ''' </summary>
    Public Event bgworkerEnded As bgworkerEndedEventHandler

    Private _IsActive As Boolean

    ''' <summary>
    ''' Typed as Object, so its members can be reached only by casting or by late binding.
    ''' </summary>
    Private _MacroEditorConnector As Object

    Private _FixedLevel As QDAPI.Estimate.SizeForMacroButton

#End Region

#Region "Add Excel panels"

    ''' <summary>
    ''' Keys are strings and values are any Control, so callers must cast a value to its concrete
    ''' control type before using type-specific members.
    ''' </summary>
    Private CtrlOverview As Dictionary(Of String, Control)
    Private CtrlExtendedFeatures As Dictionary(Of String, ControlsForExtendedFeatures)

    ''' <summary>
    ''' A List allows duplicate strings. The two lists are separate references unless one is
    ''' assigned to the other, and both are Nothing until created.
    ''' </summary>
    Private HiddenMenuTabsByDerogation As List(Of String)
    Private OldHiddenMenuTabsByDerogation As List(Of String)
    Private CustomizedMenusWereLoadedFromAdmin As Boolean
    Private MenusDerogationWasSet As Boolean
#End Region

#Region "Deal With the Foreign Application"


#End Region

#Region "Embedding EditExcel"
    Private WordApp As Microsoft.Office.Interop.Word.Application
    ''' <summary>
    ''' Word.Document resolves to Microsoft.Office.Interop.Word.Document through the Imports of
    ''' Microsoft.Office.Interop, so it matches the WordApp field above even though the two are
    ''' written differently.
    ''' </summary>
    Private _WordDoc As Word.Document
    Private ExcelFileInUse As String
    Private WordFileInUse As String
    Private WordUsage As String
#End Region

#Region "Variables and function"
    Private ColumnID As String


#End Region

#Region "Events"
    ''' <summary>
    ''' A Shared event keeps every attached handler, and the object behind it, reachable until the
    ''' handler is removed. It is raised without any MainForm instance being needed.
    ''' </summary>
    Public Shared Event MyMainformCreated As MyMainformCreatedEventHandler
#End Region

#Region "Control Info"
    'This dictionnary stores Control Name with Control Info
    Private ControlInfoMain As Dictionary(Of String, QDAPI.Common.ControlInfo)
    ''' <summary>
    ''' These four dictionaries share the key and value types of ControlInfoMain, so a ControlInfo
    ''' taken from one can be stored in another under the same control name.
    ''' </summary>
    Private ControlInfoChildNo As Dictionary(Of String, QDAPI.Common.ControlInfo)
    Private ControlInfoChildFull As Dictionary(Of String, QDAPI.Common.ControlInfo)
    Private ControlInfoVersions As Dictionary(Of String, QDAPI.Common.ControlInfo)
    Private MyControlInfo As Dictionary(Of String, QDAPI.Common.ControlInfo)
#End Region

#Region "Handle the Working Zone of the Form"
    ''' <summary>
    ''' The two constants differ, so a string equal to one of them can never equal the other. Const
    ''' values are copied into each place that uses them at compile time.
    ''' </summary>
    Private Const RibbonFrame As String = "Ribbon Frame"
    Private Const SimpleFrame As String = "Simple Frame"

    Private _contentPanel As QDV.ContentPanel
#End Region

#Region "Variables associées"
    ''' <summary>
    ''' ReadOnly allows assignment only in this declaration or in a constructor. After that the
    ''' reference is fixed, although the timer it points to can still be started, stopped and
    ''' reconfigured.
    ''' </summary>
    Private ReadOnly _indicatorUpdateTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Inclusive limits of 10 and 400 allow 391 integer values, and the maximum is 40 times the
    ''' minimum.
    ''' </summary>
    Private Const zoomMaximum As Integer = 400
    Private Const zoomMinimum As Integer = 10

#End Region

    Private _oldMinimumSize As System.Drawing.Size

    Private currentform As System.Windows.Forms.Form

    ''' <summary>
    ''' Inclusive limits of 1 and 23 allow 23 integer values.
    ''' </summary>
    Private Const MinPageCount As Integer = 1
    Private Const MaxPageCount As Integer = 23

    Private LastViewIsMinutes As Boolean
    Private ShowShortcuts As Boolean

    ''' <summary>
    ''' The field initializer runs before the constructor body, so this list exists from
    ''' construction onward, unlike the other reference fields, which start as Nothing.
    ''' </summary>
    Private AllwaysDisableControls As New List(Of String)

    ''' <summary>
    ''' Friend makes these fields visible to all code in the same assembly, not only to MainForm.
    ''' </summary>
    Friend MenuTabPages As List(Of QDAPI.QDVMenus_APIControl)
    Friend FlatListOfAllMenuControls As Dictionary(Of String, Boolean)

#Region "Controls"
    ''' <summary>
    ''' Declared as IContainer, so any component added to it can be disposed of together with the
    ''' other components it holds.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Private BuildTab As RibbonTabPage
    Private RibbonGroupExportOrEdit As RibbonGroup
    Private formFrameSkinner1 As FormFrameSkinner
    Private popupMenuMerge As PopupMenu
    Private OpenButton As Button
    Private SaveButton As Button
    Private CloseButton As Button
    Private SaveAsButton As Button
    Private PrintDropDown As DropDown
    Private popupMenuMarkers As PopupMenu
    Private ButtonEraseMarker As Button
    Private ButtonBlueMarker As Button
    Private ButtonRedMarker As Button
    Private FormControlsPanel As Panel
    Private StatusBar As StatusBar
    Private statusBarNotificationsArea1 As StatusBarNotificationsArea
    Private statusBarPane2 As StatusBarPane
    Private statusBarControlsArea1 As StatusBarControlsArea
    Private statusBarPane1 As StatusBarPane
    Private statusBarPane3 As StatusBarPane
    Private statusBarPane4 As StatusBarPane
    Private statusBarPane5 As StatusBarPane
    Private buttonGroup1 As ButtonGroup
    Private ScaleIndicatorButton As Button
    Private statusBarPane6 As StatusBarPane
    Private SaveSelectionAsNewQuickStyleButton As Button
    Private ClearFormattingButton As Button
    Private ApplyStylesButton As Button
    Private MoreSymbolsButton As Button
    Private PictureCorrectionsOptionsOfBrightnessButton As Button
    Private PictureCorrectionsOptionsOfContrastButton As Button
    Private MoreVariationsButton As Button
    Private SetTransparentColorButton As Button
    Private NewDrawingCanvasButton As Button
    Private ThreeDOptionsButton As Button
    Private ShadowOptionsButton As Button
    Private MoreGlowColorsButton As Button
    Private ThreeDOptionsOfBevelButton As Button
    Private ThreeDRotationOptionsButton As Button
    Private MoreLayoutOptionsButton As Button
    Private ChangeListLevelOfBulletsGallery As Gallery
    Private DefineNewBulletButton As Button
    Private ChangeListLevelOfNumberingGallery As Gallery
    Private DefineNewNumberFormatOfNumberingButton As Button
    Private SetNumberingValueOfNumberingButton As Button
    Private ChangeListLevelOfMultilevelListGallery As Gallery
    Private DefineNewMultilevelListButton As Button
    Private DefineNewListStyleButton As Button
    Private PageLayoutMoreLayoutOptionsButton As Button
    Private FormControlsHorizontalLayoutPanel As HorizontalLayoutPanel
    Private SampleBackstageView As BackstageView
    Private BackstageViewPageHelp As BackstageViewPage
    Private backstageViewPanel2 As BackstageViewPanel
    Private button1 As Button
    Private verticalScrollBar1 As VerticalScrollBar
    Private separator24 As Separator
    Private PanelHelpPage As Panel
    ''' <summary>
    ''' A WithEvents field is compiled as a property. Assigning a new control detaches every
    ''' Handles-bound handler from the old control and attaches it to the new one, and setting the
    ''' field to Nothing leaves the handlers bound to nothing.
    ''' </summary>
    Friend WithEvents HomeTab As RibbonTabPage
    Friend WithEvents AutomationTab As RibbonTabPage
    Friend WithEvents RibbonGroupLinks As RibbonGroup
    Friend WithEvents PopupMenuLinks As PopupMenu
    Friend WithEvents ButtonAutoCreateLinks As Button
    Friend WithEvents ButtonRemoveAllLinks As Button
    Friend WithEvents PopupMenuMacros As PopupMenu
    Friend WithEvents ButtonEditMacro As Button
    Friend WithEvents ButtonRunMacro As Button
    Friend WithEvents DataTab As RibbonTabPage
    Friend WithEvents RibbonGroupDatabases As RibbonGroup
    Friend WithEvents RibbonGroupMicrosoftExcel As RibbonGroup
    Friend WithEvents PopupMenuDatabases As PopupMenu
    Friend WithEvents ButtonOpenDiscountsList As Button
    Friend WithEvents ButtonSetRebatesContext As Button
    Friend WithEvents PopupMenuInsertReference As PopupMenu
    Friend WithEvents ButtonInsertReference As Button
    Friend WithEvents ButtonInsertReferencePrefix As Button
    Friend WithEvents Separator13 As Separator
    Friend WithEvents Separator14 As Separator
    Friend WithEvents ButtonInsertReferenceFromEstimate As Button
    Friend WithEvents Separator15 As Separator
    Friend WithEvents Separator16 As Separator
    Friend WithEvents Separator48 As Separator
    Friend WithEvents ButtonDefaultLayout As Button
    Friend WithEvents BackstageViewButtonNew As BackstageViewButton
    Friend WithEvents ButtonPrint As BackstageViewButton
    Friend WithEvents Tools As BackstageViewPage
    Friend WithEvents BackstageViewPanel1 As BackstageViewPanel
    Friend WithEvents ButtonClose As BackstageViewButton
    Friend WithEvents MoreColorsButton2 As MoreColorsButton
    Friend WithEvents MoreColorsButton1 As MoreColorsButton
    Friend WithEvents ToggleButtonStrikeThrough As ToggleButton
    Friend WithEvents ButtonPasteTaskOrBranchNextLevel As Button
    Friend WithEvents RibbonGroupNomenclatures As RibbonGroup
    Friend WithEvents Separator49 As Separator
    Friend WithEvents RibbonGroupShow As RibbonGroup
    Friend WithEvents DropDownShowHideFlags As DropDown
    Friend WithEvents PopupMenu14 As PopupMenu
    Friend WithEvents Separator51 As Separator
    Friend WithEvents ToggleButtonGridlines As ToggleButton
    Friend WithEvents Separator52 As Separator
    Friend WithEvents ToggleButtonShowAllRows As ToggleButton
    Friend WithEvents Separator53 As Separator
    Friend WithEvents Separator54 As Separator
    Friend WithEvents ButtonBoQSpacing As Button
    Friend WithEvents ToggleButtonGroupDetails As ToggleButton
    Friend WithEvents ToggleButtonNullQuantityRows As ToggleButton
    Friend WithEvents RibbonGroupWindows As RibbonGroup
    Friend WithEvents DropDownArrangeAll As DropDown
    Friend WithEvents PopupMenu15 As PopupMenu
    Friend WithEvents ButtonWindowVertical As Button
    Friend WithEvents ButtonWindowCascade As Button
    Friend WithEvents ButtonWindowArrangeIcons As Button
    Friend WithEvents ButtonWindowHorizontal As Button
    Friend WithEvents DropDownSwitchWindows As DropDown
    Friend WithEvents SwitchWindowsMenu As PopupMenu
    Friend WithEvents BackstageViewPage1 As BackstageViewPage
    Friend WithEvents BackstageViewPageTools As BackstageViewPage
    Friend WithEvents ContextMenuExtenderProvider1 As ContextMenuExtenderProvider
    Friend WithEvents DropDownTools As DropDown
    Friend WithEvents PopupMenu1 As PopupMenu
    Friend WithEvents Separator55 As Separator
    Friend WithEvents ButtonDeclareEstimate As Button
    Friend WithEvents ButtonReindexEstimate As Button
    Friend WithEvents ButtonCompactEstimate As Button
    Friend WithEvents ButtonRepairEstimate As Button
    Friend WithEvents ButtonGetSettingsFromOtherEstimate As Button
    Friend WithEvents Separator56 As Separator
    Friend WithEvents ButtonCompactEstimateOrDatabase As Button
    Friend WithEvents ButtonRepairEstimateOrDatabase As Button
    Friend WithEvents ButtonDeleteEstimateOrDatabase As Button
    Friend WithEvents ButtonCompactAnEstimate As Button
    Friend WithEvents ButtonExpandAnEstimate As Button
    Friend WithEvents ButtonPerformance As Button
    Friend WithEvents ButtonRecoverAnEstimate As Button
    Friend WithEvents ButtonNewEstimateSettings As Button
    Friend WithEvents Separator57 As Separator
    Friend WithEvents ButtonCreateTestEstimate As Button
    Friend WithEvents cmbNomenGroupBy As ComboBox
    Friend WithEvents cmdNomenFilter As ComboBox
    Friend WithEvents BackstageViewButtonClose As BackstageViewButton
    Friend WithEvents ButtonInsertColumns As Button
    Friend WithEvents ButtonInsertSheet As Button
    Friend WithEvents ButtonDeleteColumns As Button
    Friend WithEvents ButtonDeleteSheet As Button
    Friend WithEvents DropDownHideRows As DropDown
    Friend WithEvents PopupMenu16 As PopupMenu
    Friend WithEvents ButtonHideRows As Button
    Friend WithEvents ButtonHideColumns As Button
    Friend WithEvents ButtonHideSheet As Button
    Friend WithEvents ButtonUnhideRows As Button
    Friend WithEvents RibbonGroup3 As RibbonGroup
    Friend WithEvents ButtonInsertSheet2 As Button
    Friend WithEvents ButtonMoveSheet2 As Button
    Friend WithEvents ButtonRenameSheet2 As Button
    Friend WithEvents ButtonDeleteSheet2 As Button
    Friend WithEvents Level As RibbonGroup
    Friend WithEvents RibbonGroup4 As RibbonGroup
    Friend WithEvents Label4 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents PictureBox5 As PictureBox
    Friend WithEvents Panel5 As Panel
    ''' <summary>
    ''' Because it is declared WithEvents, a method can bind to its Tick event with a Handles
    ''' clause. Tick is raised only while the timer is enabled.
    ''' </summary>
    Friend WithEvents TimerCheckServer As System.Windows.Forms.Timer
    Friend WithEvents ToggleButtonShowBottomView As ToggleButton
    Friend WithEvents Separator101 As Separator
    Friend WithEvents ButtonGetValue As Button
    Friend WithEvents SpecialMentionLabel As Label
    Friend WithEvents ButtonSetPrefixDefinitions As Button
    Friend WithEvents StatusBarPane9 As StatusBarPane
    Friend WithEvents RibbonGroupMacros As RibbonGroup
    Friend WithEvents RibbonGroupAutoDatabases As RibbonGroup
    Friend WithEvents RibbonGroupFormulas As RibbonGroup
    Friend WithEvents TotalAmountExcludingVAT As ToggleButton
    Friend WithEvents Label11 As Label
    Friend WithEvents ButtonWorkbook As Button
    Friend WithEvents cmbNomenMode As ComboBox
    Friend WithEvents ButtonSummarizeEstimates As Button
    Friend WithEvents ToggleButtonShowDescription As ToggleButton
    Friend WithEvents ButtonPerformanceTuning As Button
    Friend WithEvents ProgrammingAllowedLabel As Label
    Friend WithEvents ToggleButtonDataEditEdit As ToggleButton
    Friend WithEvents ButtonOpenQDVMacro As Button
    Friend WithEvents Separator115 As Separator
    Friend WithEvents ButtonInsertHyperlink As Button
    Friend WithEvents ButtonDeleteHyperlink As Button
    Friend WithEvents RibbonGroupReport As RibbonGroup
    Friend WithEvents ButtonProfileMgt As Button
    Friend WithEvents ButtonUpdateRows1 As Button
    Friend WithEvents ToggleButton9 As ToggleButton
    Friend WithEvents ToggleButton18 As ToggleButton
    Friend WithEvents PopupMenu47 As PopupMenu
    Friend WithEvents ButtonCreateInWBSWorkbook As Button
    Friend WithEvents ButtonCreateInMinutesWorkbook As Button
    Friend WithEvents ButtonCreateInRowWorkbook As Button
    Friend WithEvents SplitButtonCreateWorkbook As SplitButton
    Friend WithEvents RibbonGroupUserMacro As RibbonGroup
    ''' <summary>
    ''' ButtonUserMacro1 to ButtonUserMacro9 are nine separate fields, not an array, so code that
    ''' treats them alike has to name each one or look them up another way.
    ''' </summary>
    Friend WithEvents ButtonUserMacro1 As Button
    Friend WithEvents ButtonUserMacro2 As Button
    Friend WithEvents ButtonUserMacro3 As Button
    Friend WithEvents ButtonUserMacro4 As Button
    Friend WithEvents ButtonUserMacro5 As Button
    Friend WithEvents ButtonUserMacro6 As Button
    Friend WithEvents ButtonUserMacro7 As Button
    Friend WithEvents ButtonUserMacro8 As Button
    Friend WithEvents ButtonUserMacro9 As Button
    Friend WithEvents ButtonWBSFieldsManager As Button
    Friend WithEvents ButtonMinutesFieldsManager As Button
    Friend WithEvents Separator34 As Separator
    Friend WithEvents ButtonVecteurPlusWebSite As Button
    Friend WithEvents ButtonImportLocalSpigaoProject As Button
    Friend WithEvents Separator33 As Separator
    Friend WithEvents ButtonUserSettingsSpigao As Button
    Friend WithEvents ButtonDownloadAndInstallSpigao As Button
    Friend WithEvents ButtonViewSelectionInSPIGAOBOQ As Button
    Friend WithEvents Separator35 As Separator
    Friend WithEvents ButtonView360SPIGAO As Button
    Friend WithEvents ButtonOpenFolderSPIGAO As Button
    Friend WithEvents ButtonAboutSPIGAO As Button
    Friend WithEvents ButtonFieldsManager As Button
    ''' <summary>
    ''' DropDownCEBEO, PopupMenu58 and ButtonDownloadCEBEO are declared next to each other, and
    ''' DropDownREXEL, PopupMenu59 and ButtonDownloadREXEL follow the same pattern. Declaration
    ''' order alone creates no link between them.
    ''' </summary>
    Friend WithEvents DropDownCEBEO As DropDown
    Friend WithEvents PopupMenu58 As PopupMenu
    Friend WithEvents ButtonDownloadCEBEO As Button
    Friend WithEvents DropDownREXEL As DropDown
    Friend WithEvents PopupMenu59 As PopupMenu
    Friend WithEvents ButtonDownloadREXEL As Button
#End Region
End Class
