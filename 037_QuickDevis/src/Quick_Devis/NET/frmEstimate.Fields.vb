Namespace Quick_Devis.NET
''' <summary>
''' The state of the estimate window that its pieces share: the estimate and the API it works on,
''' the objects that run each view, the options read from the estimate by LoadGlobalOptions, and
''' the busy flags of the event handlers. The constructor (frmEstimate.ConstructorAndMinutesMenu)
''' gives them their starting values and creates the view objects; Reindex
''' (frmEstimate.ReindexAndExport) creates them again.
''' </summary>
Partial Public Class frmEstimate

    ''' <summary>The components of the designer (timers, menus, image lists).</summary>
    Private components As System.ComponentModel.IContainer

#Region "Estimate, API and main window"
    ''' <summary>The estimate shown in this window.</summary>
    Public MatchingEstimate As QDAPI.Estimate
    Friend MyAPI As QDAPI.Common
    Friend MainForm As Elegant.Ui.MainForm
    Friend EstimateHandler As clEstimateHandler
    ''' <summary>The profile the estimate is opened with (tabs, sheets and columns the user may see and edit).</summary>
    Friend clUserProfile As QDAPI.UserProfile
    ''' <summary>The calculation engine of the estimate, bound to this window.</summary>
    Friend EstimateCalc As AlroNia.EstimateCalculation
    ''' <summary>The same estimate as the user API (macros, requests) sees it.</summary>
    Friend EstimateInUserAPIFormat As QDVUserAPI.QDVEstimate
    Private _MacroOwner As QDVUserAPI.IMacroOwner
    Private _Sharing As QDAPI.Sharing.IEstimateSharing
    ''' <summary>The state of the ribbon commands, filled by the view that has the focus.</summary>
    Friend CurrentSettings As QDAPI.Common.CurrentSettings
    ''' <summary>The connector of the view served through the API (command line, microservice).</summary>
    Friend CurrentConnector As MelneRia.clGuiConnector
    ''' <summary>Each user's view of the estimate (tab, task, article), saved in EstimateSettings.dat.</summary>
    Friend UserSettings As UserSettings
    Friend MyUserSettings As UserSettings.Settings
    Friend CurrentPrinterSettings As System.Drawing.Printing.PrinterSettings
#End Region

#Region "The objects running the views"
    Friend clBoq As clBoq
    Friend clWBS As clWBS
    Friend clMinutes As clMinutes
    Friend clNomen As clNomen
    ''' <summary>The Gantt list of the planner: a nomenclature view on wbViewGantt.</summary>
    Friend clGantt As clNomen
    ''' <summary>The minutes of the WBS tab: a nomenclature view on wbViewWBSMinutes.</summary>
    Friend clWBSMinutes As clNomen
    Friend clOverhead As clOverhead
    Friend clPlanner As clPlanner
    Friend clReports As clReportsBase
    Friend clMultiReports As clMultiReports
    Public clUndo As clUndo
    Friend clPartnerApplications As clPartnerApplications
    Friend clControls As MelneRia.clControls
    Friend clGemBox As GemBoxProcess
#End Region

#Region "Windows opened from the estimate"
    Friend frmSum As frmSummary
    Friend frmGantt As frmGantt
    Friend frmMultiSettings As frmMultiSettings
    Friend frmMacroList As LorsaTroGroupManager.frmOpenMacro
    Friend frmEditWorkbookForWBSVariables As MelneRia.frmHeadingWorkbook
#End Region

#Region "Tabs, views and navigation"
    ''' <summary>The index in TabControl1 of each visible tab, by its tag ("A", "B", "C", "M", "P", ...).</summary>
    Friend Tabs As Dictionary(Of String, Integer)
    ''' <summary>The tab of the BoQ shown last ("A", "B" or "C").</summary>
    Friend LastBoQIndex As String
    ''' <summary>The view shown under the BoQ tabs (the minutes, nomenclatures or overhead of a task).</summary>
    Friend CurrentViewInBoQ As MelneRia.MyWorkbookView
    Friend LastFocusedWbView As MelneRia.MyWorkbookView
    Friend PlannerTab As System.Windows.Forms.TabPage
    ''' <summary>1: the WBS sheet, 2: the minutes of the WBS.</summary>
    Friend WBSView As Integer
    Friend CurrentEnvironment As MyEnvironment
    Friend CurrentEnvironmentMinutes As MyEnvironment
    Friend CurrentEnvironmentHat As MyEnvironment
    ''' <summary>The views of the minutes walked through; the first pushed is the task's own.</summary>
    Friend EnvironmentStack As Stack(Of MyEnvironment)
    ''' <summary>The article or branch to select when the database view opens ("#Branch#...", "#Articles#...", "#NotNamed#").</summary>
    Friend WantedArticleInDatabaseView As String
    Friend TreeView3Nodes As Dictionary(Of String, System.Windows.Forms.TreeNode)
    Friend LineNrForTreeview4 As Integer
    Friend SelectedTask As String
    Friend SelectedText As String
    Friend NomenclaturesTask As String
    Friend NomenclaturesText As String
    Friend CurrentTechnicalDocumentID As String
    ''' <summary>The visible range of each sheet of the BoQ workbook ("1:1" until known).</summary>
    Friend displayreference As String()
#End Region

#Region "Options of the estimate (LoadGlobalOptions)"
    ''' <summary>The default value of each numeric option, by its name in upper case.</summary>
    Friend DefaultGlobalOptionValues As SortedList(Of String, Double)
    ''' <summary>The default value of each text option, by its name in upper case.</summary>
    Friend DefaultGlobalOptionText As SortedList(Of String, String)

    Friend MinutesZoom As Integer
    Friend MinutesBottomHeight As Integer
    Friend NomenclaturesBottomHeight As Integer
    Friend WBSMinutesBottomHeight As Integer
    Friend GanttBottomHeight As Integer

    Friend BoQFreezePanes As Boolean
    Friend BoQSplitColumns As Integer
    Friend BoQGridlines As Boolean
    ''' <summary>ARGB colour of the header rows of the BoQ.</summary>
    Friend BoQHeaderColor As Integer
    ''' <summary>ARGB colour of the price cells of the BoQ.</summary>
    Friend BoQPriceColor As Integer
    Friend BoQSpacing As Integer
    Friend BoQZoomA As Integer
    Friend BoQZoomB As Integer
    Friend BoQFonts As String
    Friend BoQFontsRows As String
    Friend BoQColumnWidth0 As String
    Friend BoQColumnWidth1 As String
    Friend BoQColumnHidden0 As String
    Friend BoQCollapsedCols As String
    Friend BoQShowColsWhenCollapsed As String
    Friend BoQFontsMinuteMode As Boolean
    Friend ShowDescriptionTree As Boolean

    Friend NomenclaturesFontSize As Integer
    Friend NomenclaturesFreezePanes As Boolean
    Friend NomenclaturesSplitColumns As Integer
    Friend NomenclaturesGridlines As Boolean
    Friend NomenclaturesIncludeHat As Boolean
    Friend NomenclaturesTaskColor As Integer
    Friend NomenclaturesZoom As Integer
    Friend NomenclaturesFilter1 As Integer
    Friend NomenclaturesMode As Integer
    Friend NomenclaturesColor As QDAPI.ColorIdx
    Friend NomenclaturesFontName As String
    Friend NomenclaturesGroupBy As String
    Friend NomenclaturesSortBy As String

    Friend GanttFontSize As Integer
    Friend GanttFreezePanes As Boolean
    Friend GanttSplitColumns As Integer
    Friend GanttGridlines As Boolean
    Friend GanttTaskColor As Integer
    Friend GanttZoom As Integer
    Friend GanttFilter1 As Integer
    Friend GanttFontName As String

    Friend WBSMinutesFontSize As Integer
    Friend WBSMinutesFreezePanes As Boolean
    Friend WBSMinutesSplitColumns As Integer
    Friend WBSMinutesGridlines As Boolean
    Friend WBSMinutesTaskColor As Integer
    Friend WBSMinutesZoom As Integer
    Friend WBSMinutesFilter1 As Integer
    Friend WBSMinutesFontName As String

    Friend PricesAlignment As Integer
    Friend QuantitiesAlignment As Integer
    Friend QuantitiesAutoAdjust As Boolean
    Friend QuantitiesDecimals As Integer
    Friend QuantitiesRounding As Integer
    Friend VATEnabled As Boolean
    Friend VATRate As Double
    ''' <summary>The name of the tax in every language of the estimate.</summary>
    Friend TaxLabel As String
    ''' <summary>The name of the tax in the language of the user interface.</summary>
    Friend TaxLabelSmall As String
    Friend FreeAreaSize As Integer
    Friend CustomColorBackground As String
    Friend CustomColorForeground As String

    Friend InsertAsSet As Boolean
    Friend MarkImportedGroup As Boolean
    Friend InsertGroupTitle As Boolean
    Friend InsertSubGroupTitle As Boolean
    Friend BlankRowsBetweenSets As Boolean
    ''' <summary>The databases opened first to fill a row (favourites of the estimate).</summary>
    Friend FastOpenDbases As List(Of String)

    Friend UpdateFields As String
    Friend MatchingFields As String
    Friend UpdateAlsoFields As String
    Friend UpdateFieldsCtrlK As String
    Friend MatchingFieldsCtrlK As String
    Friend UpdateAlsoFieldsCtrlK As String

    Friend QuantityEnabled As Boolean
    Friend AllInParentEnabled As Boolean
    Friend ForcedEnabled As Boolean
    Friend OnlyOwned As Boolean
    Friend ShareBranches As Boolean
    Friend SubtasksEnabled As Boolean
    Friend CanEditDbOfEstimate As Boolean
    Friend WorkbookEnabled As Boolean
    Friend WordDocumentEnabled As Boolean
    Friend ConsolidatedEstimate As Boolean
    Friend PlannerEditingEnabled As Boolean

    Friend CreationDate As Date
    Friend CreationComment As String
    Friend ValidUser As String
    Friend ShowColorMarks As Boolean
    Friend DbaseTreeBound As QDAPI.QDVDatabase.IndexFields
#End Region

#Region "Busy flags and counters"
    Friend Initialized As Boolean
    Friend Loaded As Boolean
    Friend MyDisposing As Boolean
    Private _EditEnabled As Boolean
    Friend FromTaskManagement As Boolean
    ''' <summary>Set while the code acts itself, so that the user's event macros are not run.</summary>
    Friend PreventUserEventsFromBeingFired As Boolean
    Private CalledFromMacros As Boolean
    Friend ReindexBusy As Boolean
    Friend SwitchViewBusy As Boolean
    Friend SetSplitterBusy As Boolean
    Friend TreeviewActionsBusy As Boolean
    Friend DoNotHandleTreeView3and4Events As Boolean
    Friend Treeview3FillingBusy As Boolean
    Friend Treeview4FillingBusy As Boolean
    Friend ShapeExplorerBusy As Boolean
    Friend DragTreeBusy As Boolean
    Friend Createlinkbusy As Boolean
    Friend SelectionBusy As Boolean
    Friend DeselectedTree As Boolean
    Friend DoNotShowExpanded As Boolean
    Friend KeysDecimal As Boolean
    Friend MoveTaskOnPaste As Boolean
    Friend MoveRowsOnPaste As Boolean
    Friend MovedTaskOrBranch As String
    ''' <summary>Protect calls still to be matched by Unprotect calls.</summary>
    Friend ProtectCounter As Integer
    ''' <summary>Reset when the estimate is saved.</summary>
    Friend SaveCounter As Integer
    ''' <summary>Gathers the RefreshQDVBrowser calls of a quarter of a second into one.</summary>
    Friend timerForQDVBrowserCalls As System.Timers.Timer
#End Region

#Region "Report of UpdateSets"
    Private UpdateSetsWbook As SpreadsheetGear.IWorkbook
    Private UpdateSetsSheet As SpreadsheetGear.IWorksheet
    Private UpdateSetsRow As Integer
    Friend UpdateSetsError As String
    Friend UpdateSetsInfo As String
#End Region

End Class
End Namespace
