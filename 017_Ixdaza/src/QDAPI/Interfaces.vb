' Declares the contracts through which the API reaches the user interface: the estimate window,
' the main window, the menus an estimate window fills, a progress display, and the sharing of an
' estimate with child estimates. Only signatures appear here, so every behaviour belongs to the
' implementing classes, and callers act through whatever object was handed to them. The main
' window contract leads to the progress display through WaitingBar. The estimate window contract
' leads to the sharing contract through Sharing. IWorkbook, IRange, PasteType and PasteOperation
' resolve through the SpreadsheetGear import.
Imports SpreadsheetGear
Imports Elegant.Ui

Namespace QDAPI

    ''' <summary>
    ''' The estimate window, as the API sees it. The window of the program (frmEstimate) implements
    ''' it and is handed to its estimate (Estimate._InterfaceFrmEstimate), so that the API can reach
    ''' the window without referencing it.
    ''' </summary>
    Public Interface IMacrosFrmEstimate
        ''' <summary>
        ''' These three data-source members are read-write, so the API can both set them on the
        ''' window and read them back.
        ''' </summary>
        Property DataSourceCaller As Ixdaza.UserApi.DataSourceOrigin
        Property DataSourceCallingReportFileName As String
        Property DataSourceFileName As String
        Property _CalledFromMacros As Boolean
        ''' <summary>
        ''' Read-only, so the API can use the window's sharing object but cannot replace it.
        ''' </summary>
        ReadOnly Property Sharing As Sharing.IEstimateSharing
        Sub ActivateTheTab(ByVal TabIndex As Integer)
        ''' <summary>
        ''' MacroButtonNewData is ByRef, so the implementation may hand back a changed ButtonMacros;
        ''' UpdateMacroButton below takes the same data ByVal.
        ''' </summary>
        Sub AdaptMacroButton(ByVal MacroButtonNumber As Integer, ByRef MacroButtonNewData As Estimate.ButtonMacros)
        Sub ApplyPolice()
        Sub AssignFormToEditUnderExcel(formToBeEdited As Object)
        Sub CenterAcross()
        Function ChangeCalculationMode(CalculationMode As Integer, WhatToDoWithFactors As Integer) As String
        Sub ClearAll()
        Sub ClearCellsContent()
        Sub ClearEstimate()
        Sub CollapseBranches()
        Sub ComputeCosts()
        Sub CopyCells()
        Sub CopyRows()
        Function CreateNewSubTask(ByVal HexIndex As String) As String
        Function CreateNewTask(ByVal HexIndex As String) As String
        ''' <summary>
        ''' Only the source and target files are required; the others default to False, an empty
        ''' macro name and version 0.
        ''' </summary>
        Function CreateWordDocument(SourceFile As String, TargetFile As String, Optional RenderThroughWordAnyway As Boolean = False, Optional MacroToBeExecuted As String = "", Optional Version As Integer = 0) As String
        Sub CutCells()
        Sub CutRows()
        Sub DeleteColumns()
        Sub DeleteGeneral()
        Sub DeleteLink()
        Sub DeleteParent()
        Sub DeleteRows()
        Sub DeleteSheet()
        Sub DeleteTheTaskOrBranch(HexIndex As String)
        Sub EditBoQ(RowInExpanded As Integer, ColInExpanded As Integer, Value As String)
        ''' <summary>
        ''' Entry is ByRef, so the implementation can change the caller's text besides returning a
        ''' Boolean.
        ''' </summary>
        Function EndEdit(ByRef Entry As String) As Boolean
        Sub ExpandAllBranches()
        Sub FillInWBSColumnInExpanded(columnID As String)
        Function FireUserEvent(EventName As String) As Boolean
        Function ForceSellingPrices(ForceWhat As Estimate.ForceWhat, NoMessageAndNoSave As Boolean) As Boolean
        Sub FreezeLeftColumns()
        Sub FreezeOrUnfreezePanes()
        Sub FreezeTopRows()
        Function GetActiveMinuteWorkbook(WithoutHiddenColumns As Boolean) As IWorkbook
        ''' <summary>
        ''' Returns raw bytes, whereas GetActiveMinuteWorkbook above returns a SpreadsheetGear
        ''' workbook.
        ''' </summary>
        Function GetActiveNomenclaturesWorkbook() As Byte()
        Function GetGanttDataGrid() As Ixdaza.Gantt.GanttDataGrid
        Function GetGanttDiagram() As Ixdaza.Gantt.Gantt
        Function GetHiddenSheets() As List(Of String)
        ''' <summary>
        ''' The last parameter has the same name as its type, which Visual Basic allows; its default
        ''' is an integer converted to the enumeration with CType.
        ''' </summary>
        Function GetReport(MyAPI As Common, es As Estimate, EstimateFile As String, Profile As String, Optional ProfileInfo As Dictionary(Of String, Object) = Nothing, Optional IExportType As IExportType = CType(1, IExportType)) As IWorkbook
        Function GetViewAndContext() As Common.ContextInfo
        Sub HideRows()
        Sub HideSheet()
        Sub InsertColumns()
        Sub InsertFirstRow()
        Sub InsertGeneral()
        Sub InsertParent()
        Sub InsertReference()
        Sub InsertReferenceFromEstimate()
        Sub InsertReferenceUsingAPrefix()
        Sub InsertRowAfter()
        Sub InsertRowBefore()
        Sub InsertSheet()
        Sub MergeAndCenter()
        Sub MergeCells()
        Sub MoveCursorToGanttGuid(sGuig As String)
        Sub MoveCursorToGlobalVariables(sVar As String)
        ''' <summary>
        ''' All three arguments are optional, with an empty HexID, row -1 and an empty ColumnID as
        ''' defaults.
        ''' </summary>
        Function MoveCursorToMinuteRowColumn(Optional ByVal HexID As String = "", Optional ByVal RowNumber As Integer = -1, Optional ByVal ColumnID As String = "") As String
        Sub MoveCursorToWBSTask(sTask As String)
        Sub NomenColor(Color As String)
        Sub NomenFilter(Filter As String)
        Sub NomenGroupBy(GroupBy As String)
        Sub NomenMode(Mode As String)
        Sub NomenSortBy(SortBy As String)
        Sub PasteABranchSameLevel()
        ''' <summary>
        ''' Takes an explicit buffer and level choice, while the two neighbouring paste-branch
        ''' members take no arguments.
        ''' </summary>
        Sub PasteAbranch(bufferId As Integer, ByVal ToNextLevel As Boolean)
        Sub PasteAbranchNextLevel()
        Sub PasteCells()
        Sub PasteRows()
        ''' <summary>
        ''' PasteType and PasteOperation are the SpreadsheetGear enumerations of that name.
        ''' </summary>
        Sub PasteSpecial(pasteType As PasteType, pasteOperation As PasteOperation, skipBlanks As Boolean, transpose As Boolean)
        ''' <summary>
        ''' ErrorGlobalVars is optional and ByRef, so only a caller that passes a list can receive
        ''' one back; ComputeAll and WriteProjectDataFromUserAPI use the same pattern.
        ''' </summary>
        Function ReIndexAll(ByVal ForcedSynchroWithPM As Boolean, Optional ByRef ErrorGlobalVars As List(Of String) = Nothing) As Integer
        Sub ReachCompensationRow()
        Sub Redo()
        Sub ReindexEstimate()
        Sub RemoveAllLinks()
        Sub RemovePMPVariables()
        Sub RenameSheet()
        Sub RunMacroFromFunctionButton(MacroID As String)
        Function Save() As Boolean
        Function SaveAs() As Boolean
        Function SaveEstimate(filename As String) As Boolean
        ''' <summary>
        ''' Like GetViewAndContext and SelectRange, it returns a Common.ContextInfo, so callers
        ''' learn the resulting view and context from the call itself.
        ''' </summary>
        Function SelectMainView(View As String) As Common.ContextInfo
        Function SelectRange(Sheet As String, StartRow As Integer, StartColumn As Integer, EndRow As Integer, EndColumn As Integer) As Common.ContextInfo
        Sub SetBackgroundColor(color As System.Drawing.Color)
        Sub SetBorder(Border As String)
        Sub SetCompensationRow()
        Sub SetForegroundColor(color As System.Drawing.Color)
        Sub SetHorizontalAlignment(Align As String)
        Sub SwitchView()
        Sub UnHideRows()
        Sub Undo()
        Sub UnhideSheet(SheetName As String)
        Sub UnmergeCells()
        Sub UpdateMacroButton(ByVal macroButtonNumber As Integer, ByVal macroButtonNewData As Estimate.ButtonMacros)
        Sub UpdateWholeEstimate()
        ''' <summary>
        ''' Both flags default to False; ComputeAll below requires its first two flags.
        ''' </summary>
        Function UserComputeAll(Optional ByVal ForceComputation As Boolean = False, Optional ByVal ForceSynchroManagement As Boolean = False) As Integer
        Sub UserComputeCostsOnly()
        Sub CheckRepaintReport()
        Sub CancelCheckRepaintReport()
        Sub DisplayAnomalyList(ByVal Anomalies As Dictionary(Of String, String))
        Function ComputeAll(ByVal Forced As Boolean, ByVal ForcedSynchroToPM As Boolean, Optional ByVal DoNoFireUserEvents As Boolean = False, Optional ByRef ErrorGlobalVars As List(Of String) = Nothing) As Integer
        ''' <summary>
        ''' The set is named by a path number, a database name and a reference, the same values an
        ''' InsertedSetInfo holds as Path, Database and Reference.
        ''' </summary>
        Sub InsertSetAtRow(ByVal PathNumber As Integer, ByVal DatabaseName As String, ByVal TaskIndex As String, ByVal LineNumber As Integer, ByVal ReferenceOfSet As String, ByVal QuantityOfSet As Double)
        Sub RefreshCash()
        Sub EnsureCorrectOverhead()
        Function ImportWbsAndMinutesContent(ByVal SourceEstimateFullPath As String) As Boolean
        Sub CloseAndRelease()
        Sub RepaintCurrentView(ByVal bForceComputeAll As Boolean, ByVal ForceSynchroManagement As Boolean, Optional ByVal ForceComputeAllVisibleLines As Boolean = True)
        ''' <summary>
        ''' MessageStack is a ByRef array, so the implementation may replace it with one of a
        ''' different length.
        ''' </summary>
        Sub RunExcelInternalMacroFromUserAPI(ByVal MacroName As String, ByVal IsStoredToEstimate As Boolean, ByRef MessageStack() As String)
        Function ReadProjectDataFromUserAPI() As Boolean
        Function WriteProjectDataFromUserAPI(Optional ByRef GlobalVariablesInError As List(Of String) = Nothing) As Boolean
        Function IsConnectedToManagement() As Boolean
        Function CreateNewVersion(ByVal ClosingComment As String, ByVal OpeningComment As String, ByVal SaveBoQ As Boolean, ByVal SaveWordTemplates As Boolean) As Boolean
        Function CreateNewProgress(ByVal ClosingComment As String, ByVal OpeningComment As String, ByVal SaveBoQ As Boolean, ByVal SaveWordTemplates As Boolean) As Boolean
        Function FreezeVersion(ByVal ClosingComment As String) As Boolean
        Sub RefreshValidationListsInWBS()
        Sub UpdateRows(ByVal Whole As Boolean, ByVal FieldsToBeUpdated As List(Of String), Optional ByVal CheckFields As List(Of String) = Nothing, Optional ByVal RestrictToDatabases As List(Of String) = Nothing)
        Function UpdateSets(ByVal EntireEstimate As Boolean, ByVal RestrictToDatabases As List(Of String), ByVal DontUpdateEmptyFields As Boolean, ByVal RemoveBoqReferences As Boolean) As IWorkbook
        ''' <summary>
        ''' Takes a task and a row range where UpdateSets takes an EntireEstimate flag; both return
        ''' a SpreadsheetGear workbook.
        ''' </summary>
        Function UpdateSetsExtended(ByVal TaskID As String, ByVal FromRow As Integer, ByVal ToRow As Integer, ByVal RestrictToDatabases As List(Of String), ByVal DontUpdateEmptyFields As Boolean, ByVal RemoveBoqReferences As Boolean) As IWorkbook
        Sub SetVatRate(ByVal VatRate As Double)
        Sub SetUseTargetValue(ByVal UseTargetValue As Boolean)
        Function GetTheTargetValueFlag() As Boolean
        Function DisconnectFromBase(ByVal WithMessages As Boolean) As Boolean
        Sub RefreshTreeViewAfterRemovalOfDbOfEstimate()
        ''' <summary>
        ''' Version defaults to 0, as in CreateWordDocument.
        ''' </summary>
        Function ExtractWordTemplate(ByVal NameOfWordTemplate As String, ByVal FullPathToOutputFile As String, Optional ByVal Version As Integer = 0) As String
        ''' <summary>
        ''' Takes the same leading arguments as GetReport, without the export type, and returns
        ''' bytes rather than a workbook.
        ''' </summary>
        Function GetPDFFromReport(ByVal MyAPI As Common, ByVal es As Estimate, ByVal EstimateFile As String, ByVal Profile As String, Optional ByVal ProfileInfo As Dictionary(Of String, Object) = Nothing) As Byte()
    End Interface

    ''' <summary>
    ''' The main window, as the API sees it (the ribbon of the program implements it).
    ''' </summary>
    Public Interface IGuiInterface
        Property MacroEditorConnector As Object
        ''' <summary>
        ''' Read-only: the API reaches the progress display through this property but cannot swap
        ''' it.
        ''' </summary>
        ReadOnly Property WaitingBar As INotifyProgress
        ''' <summary>
        ''' The Word document and the Excel workbook are Office interop objects, and both are
        ''' read-write.
        ''' </summary>
        Property WordDoc As Microsoft.Office.Interop.Word.Document
        Property xlsWb As Microsoft.Office.Interop.Excel.Workbook
        Sub AdaptSplitButtonFieldsManager(ByVal Choice As String)
        Sub AddCopyPasteShortcuts()
        Sub AddRecentDocument(filePath As String, Optional type As String = Nothing)
        Sub AddToDisableList(ByVal ctrl As String)
        Sub adaptButtonMacro(ByVal MacroButtonNumber As Integer, ByRef MacroButtonNewData As Estimate.ButtonMacros)
        ''' <summary>
        ''' Only the first four arguments are required; the optional ones default to Nothing,
        ''' Undefined, an empty user, True, 0 and an empty spreading.
        ''' </summary>
        Sub EnableDisableControls(ByVal CurrentRange As IRange, ByVal CellToCheck As IRange, ByVal View As Common.QDVView, ByVal Context As Common.Context, Optional CurrentSettings As Common.CurrentSettings = Nothing, Optional DisableControls As List(Of String) = Nothing, Optional Context2 As Common.Context = Common.Context.Undefined, Optional User As String = "", Optional Transparency As Boolean = True, Optional ProgressStatement As Integer = 0, Optional ProfileInfo As List(Of String) = Nothing, Optional Spreading As String = "")
        ''' <summary>
        ''' Returns an Office interop workbook; workbook defaults to Nothing and visible to True.
        ''' </summary>
        Function EditFileInExcel(FileName As String, Optional workbook As IWorkbook = Nothing, Optional visible As Boolean = True) As Microsoft.Office.Interop.Excel.Workbook
        Sub EnableDisableExtendedFeaturesControls(ByVal Enable As Boolean)
        Function GetImageOfControlsForAPI() As List(Of QDVMenus_APIControl)
        Sub RemoveButtonMacro()
        Sub RemoveCopyPasteShortcuts(ByVal AlsoDisableRibbon As Boolean)
        Sub RemoveFromDisableList(ByVal ctrl As String)
        Sub SetZoomValue(ByVal ZoomValue As Integer, ByVal enabled As Boolean)
        Sub ToggleButtonArtMgrIdent(checked As Boolean)
        Sub ToggleButtonBuildIdent(checked As Boolean)
        Sub ToggleMapEfficiencyOnWorkforce(ByVal checked As Boolean)
        Sub ToggleMapNegotiationOnMaterial(checked As Boolean)
        Sub ToggleUseExternalRebates(checked As Boolean)
    End Interface

    ''' <summary>
    ''' The menus of the main window that an estimate window fills.
    ''' </summary>
    Public Interface ImacrosMDIMenus
        ReadOnly Property IsActive As Boolean
        Sub CompleteListPrintMenu()
        Sub FillBackColors(ByVal colors() As System.Drawing.Color)
        Sub FillForeColors(ByVal colors() As System.Drawing.Color)
        ''' <summary>
        ''' In each list-filling member the selection has the type of the list's values: lists of
        ''' Integer take an Integer selection, and lists of String take a String selection.
        ''' </summary>
        Sub FillHideTotals(ByVal HideTotalsList As SortedList(Of String, Integer), ByVal selection As Integer)
        Sub FillNomenColor(ByVal ColorList As SortedList(Of String, Integer), ByVal selection As Integer)
        Sub FillNomenFilter(ByVal FilterList As SortedList(Of String, Integer), ByVal selection As Integer)
        Sub FillNomenGroupBy(ByVal GroupbyList As SortedList(Of String, String), ByVal selection As String)
        Sub FillNomenMode(ByVal ModeList As SortedList(Of String, Integer), ByVal selection As Integer)
        Sub FillNomenSortBy(ByVal SortByList As SortedList(Of String, String), ByVal selection As String)
        Sub FillNomenTask(ByVal Task As String)
        Sub FillRedoMenu(ByVal RedoButtons As List(Of Button))
        Sub FillReportParts(ByVal ReportParts As List(Of String), ByVal selectedindex As Integer)
        Sub FillReportTypes(ByVal ReportTypesList As SortedList(Of String, Integer), ByVal selection As Integer)
        Sub FillSelectCurve(ByVal CurveList As SortedList(Of String, String), ByVal selection As String)
        Sub FillUndoMenu(ByVal UndoButtons As List(Of Button))
        Sub FillWindowsSelectionMenu(ByVal FileNames As List(Of ToggleButton))
        Sub QDV_activated()
        ''' <summary>
        ''' Freeze is optional and defaults to False.
        ''' </summary>
        Sub UpdateBtnVersion(letter As String, Progress As Integer, Optional Freeze As Boolean = False)
        Sub UpdateTglUnlockForParent(Transparency As Boolean)
        Sub enableToggleButtonTakeAllRowsIDIQ(value As Boolean)
    End Interface

    ''' <summary>
    ''' A progress display (the waiting bar of the main window). The API drives it through
    ''' APIWaitingBar, which also calls its StartProcess/UpdateProgress/StopProcess methods.
    ''' </summary>
    Public Interface INotifyProgress
        ''' <summary>
        ''' Both members are read-write, so the API can rename the operation and change the maximum
        ''' after a process has started.
        ''' </summary>
        Property OperationName As String
        Property ProgressMaxValue As Integer
        ''' <summary>Starts a (nested) process shown by the bar; TimeBeforeShowing in milliseconds.</summary>
        Sub StartProcess(ByVal name As String, Optional ByVal maxValue As Integer = 100, Optional ByVal autoProgress As Boolean = True,
                         Optional ByVal stopRunningProcess As Boolean = False, Optional ByVal timeBeforeShowing As Integer = 5000)
        ''' <summary>Ends the innermost process.</summary>
        Sub StopProcess()
        ''' <summary>Ends every process.</summary>
        Sub StopAllProcesses()
    End Interface

End Namespace

Namespace QDAPI.Sharing

    ''' <summary>
    ''' Sharing of an estimate with child estimates (implemented by the estimate window's sharing
    ''' module).
    ''' </summary>
    Public Interface IEstimateSharing
        ''' <summary>
        ''' Returns one CreateChildEstimateResult per result in an enumerable, for the owners passed
        ''' in.
        ''' </summary>
        Function CreateChildEstimates(owners As IEnumerable(Of String), sharingOptions As Ixdaza.CommonApi.Sharing.TaskSharingOptions, plannerOptions As Ixdaza.CommonApi.Sharing.PlannerSharingOptions, outputFolder As String, silentMode As Boolean) As IEnumerable(Of CreateChildEstimateResult)
        Function CreateFileForParent(ByVal SourceEstimate As QDAPI.Estimate, ByVal ParentFileName As String, ByVal InternalUsage As Boolean, ByVal silentMode As Boolean) As Boolean
        ''' <summary>
        ''' Takes the same four values as CreateFileForParent but, being a Sub, returns nothing, so
        ''' a caller learns of a failure only if it is thrown.
        ''' </summary>
        Sub CreateFileForParentWithExceptions(SourceEstimate As QDAPI.Estimate, ParentFileName As String, InternalUsage As Boolean, silentMode As Boolean)
        ''' <summary>
        ''' Transparency and Name are ByRef, so the implementation can hand values back through
        ''' them.
        ''' </summary>
        Sub ImportSharedEstimate(childEstimateFile As String, syncMode As QDAPI.Estimate.ESynchroMode, silentImportOptions As Ixdaza.CommonApi.Sharing.ChildEstimateImportOptions, promptForSyncMode As QDAPI.Estimate.PromptSynchroMode, silentMode As Boolean, ByRef Transparency As Boolean, ByRef Name As String)
    End Interface

End Namespace
