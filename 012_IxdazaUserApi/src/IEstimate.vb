' Describes an opened estimate, which is also a macro provider through IMacroProvider. Read-only
' properties lead to its sharing tools, scenarios, field repositories, user profiles, distribution
' curves, options and versions. The methods save it, export reports, refresh the display, run
' macros and requests, manage embedded files and push or freeze versions. Work on the BOQ, WBS and
' minutes goes through CurrentVersion, an IEstimateVersion, and GetVersion reaches other versions
' by Integer ID. Several members are marked Obsolete, and their messages name the replacements
' reached through Sharing, DistributionCurves or GetMinutesFieldManager.
Imports System.ComponentModel
Imports System.Data.Common
Imports SpreadsheetGear
Imports Ixdaza.UserApi.Fields
Imports Ixdaza.UserApi.DistributionCurves


#Region "Estimate"

''' <summary>
''' Remarks :
'''  * CompensateInWbs = "Compensate with WBS amounts following WBS imbalances" in the Options>Calculation form of LorsaTro.
'''    If True, means that as soon as a WBS item differs from the sum of all its chappy sub-items, this difference will be chappy ('indexed items') in a way
'''    to make sure the WBS amount will NEVER BE DIFFERENT from the sum of all chappy sub-items.
''' </summary>
''' <remarks></remarks>
Public Interface IEstimate
    Inherits IMacroProvider

    ''' <summary>
    ''' Replacement named by the Obsolete GetSharingUsers, which returns the same ISharing type.
    ''' </summary>
    ReadOnly Property Sharing As ISharing
    ReadOnly Property Scenarios As IScenarios
    ReadOnly Property WbsFieldsRepository As IWbsFieldsRepository
    ''' <summary>
    ''' Same element type that DisplayAnomalies accepts, so a list built from this property can be
    ''' handed back for display.
    ''' </summary>
    ReadOnly Property Anomalies As IEnumerable(Of Anomaly)
    ReadOnly Property DbConnection As DbConnection
    ReadOnly Property UserProfiles As Profiles.IUserProfiles
    ''' <summary>
    ''' Entry point named by the Obsolete SplitValueAccordingToDistributionCurve and
    ''' GetIDsOfAllDistributionCurves messages.
    ''' </summary>
    ReadOnly Property DistributionCurves As IDistributionCurves
    ReadOnly Property IsDirty As Boolean
    ''' <summary>
    ''' Groups the Calculation flags (ICalculationOptions) and the Rounding options of this
    ''' estimate.
    ''' </summary>
    ReadOnly Property Options As IEstimateOptions
    ReadOnly Property NeedsRecalculateCosts As Boolean
    ReadOnly Property NeedsRecalculateSellingPrices As Boolean
    ReadOnly Property FullPath As String
    ReadOnly Property MinutesColumnMappings As List(Of IColumnMapping)
    ''' <summary>
    ''' The BOQ, WBS, nomenclatures, overhead and compute calls are declared on IEstimateVersion,
    ''' not on this interface, so they are reached through this property.
    ''' </summary>
    ReadOnly Property CurrentVersion As IEstimateVersion
    ''' <summary>
    ''' String keys with Integer values; GetVersion takes an Integer VersionID.
    ''' </summary>
    ReadOnly Property EstimateVersions As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Counters paired with ResetModifiedDataCounters.
    ''' </summary>
    ReadOnly Property ModifiedFieldsCount As Integer
    ReadOnly Property ModifiedGlobalVarsCount As Integer

    Sub Close()
    Function HasBoq() As Boolean
    Function GetActiveMinuteWorkbook(WithoutHiddenColumns As Boolean) As IWorkbook
    Function GetGanttMode() As GanttMode
    <Obsolete("Use IEstimate.Sharing property instead.")>
    Function GetSharingUsers() As ISharing
    Function GetVersion(VersionID As Integer) As IEstimateVersion

#Region "Estimate Reports"
    Function GetReportWorkbook(exportType As QDAPI.IExportType, profileFile As String, customProperties As ReportProperties) As IWorkbook
#End Region

#Region "Export / Import / Refresh / Open ..."
    Sub CheckAndRepaint()
    ''' <summary>
    ''' Every argument is optional, so a caller can pass only the task, or only the row and column.
    ''' </summary>
    Sub MoveCursorToMinuteRowColumn(Optional Task As ITask = Nothing, Optional RowNumber As Integer = -1, Optional ColumnID As String = "")
    ''' <summary>
    ''' databasePath is an Integer path number, the same kind as PathNumber in
    ''' IIxdazaEnvironment.GetDatabasePath and pathNumber in IMinute.InsertSetAtRow. It is not
    ''' a file path.
    ''' </summary>
    Sub RecordArticle(task As ITask, lineNr As Integer, databasePath As Integer, databaseSource As String, Optional overwriteIfExist As Boolean = True)
    ''' <summary>
    ''' Same signature as IEstimateVersion.RefreshAll, and the flag defaults to False here as well.
    ''' </summary>
    Sub RefreshAll(Optional DontRefreshMinutesAndWBSLayouts As Boolean = False)
    Sub RepaintCurrentView()
    Sub ResetModifiedDataCounters()
#End Region

#Region "Macro Execution & Handling"
    ''' <summary>
    ''' RunExcelMacro has no error argument, while RunIxdazaMacro below hands its error back through
    ''' the ByRef executionError, so the caller has to check that variable after the call.
    ''' </summary>
    Sub RunExcelMacro(macroName As String, isStoredInEstimate As Boolean, context As ICallingContext)
    Sub RunIxdazaMacro(macroName As String, ByRef executionError As MacroExecutionError, context As ICallingContext)
    ''' <summary>
    ''' The overload below differs only by the trailing showAnomalies flag; the three scope
    ''' arguments are Integers in both.
    ''' </summary>
    Sub RunIxdazaRequest(requestName As String, scopeWBS As Integer, scopeDatabaseOfEstimate As Integer, scopeOverheadMinute As Integer, ByRef executionError As MacroExecutionError)
    Sub RunIxdazaRequest(requestName As String, scopeWBS As Integer, scopeDatabaseOfEstimate As Integer, scopeOverheadMinute As Integer, ByRef executionError As MacroExecutionError, showAnomalies As Boolean)
    ''' <summary>
    ''' ButtonVisible is an Integer, not a Boolean.
    ''' </summary>
    Sub SetMacroButton(ButtonNumber As Integer, ButtonVisible As Integer, ButtonName As String, ButtonToolTip As String, FullPathToPNGImage As String, Size As Integer)
#End Region

#Region "Open / Close / Update Estimate from / to disk or UploadManager"
    Sub ReadFromManagementDatabase()
    ''' <summary>
    ''' GlobalVariablesInError is ByRef: a caller that passes its own List can read it after the
    ''' call, and one that omits it passes Nothing.
    ''' </summary>
    Sub WriteToManagementDatabase(Optional ByRef GlobalVariablesInError As List(Of String) = Nothing)
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use Save() method instead.")>
    Sub SaveEstimateToDisk(Optional FullPath As String = "", Optional OverwriteExistingFile As Boolean = False)
    ''' <summary>
    ''' Replacement named by the Obsolete SaveEstimateToDisk; unlike that method it takes no path
    ''' and no overwrite flag.
    ''' </summary>
    Sub Save()
    Function IsConnectedToManagement() As Boolean
#End Region

#Region "Management of embedded files"
    ''' <summary>
    ''' Returns a String. ExtractFileFromEstimate and RemoveFileFromEstimate identify a file by
    ''' FileId, and GetListOfEmbeddedFiles returns a String-to-String dictionary.
    ''' </summary>
    Function StoreFileToEstimate(FullPathToFile As String, Optional FileId As String = "", Optional DisplayName As String = "") As String
    Sub ExtractFileFromEstimate(FileId As String, FullPathToFile As String, ReplaceIfExist As Boolean)
    Sub RemoveFileFromEstimate(FileId As String)
    Function GetListOfEmbeddedFiles() As Dictionary(Of String, String)
#End Region

    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use IMinutesFieldManager.SetsOfFields property or IMinutesFieldManager.GetSetOfFields() method instead. You can obtain an IMinutesFieldManager instance with GetMinutesFieldManager() method.")>
    Function GetSetOfFieldsInfo() As Dictionary(Of String, Ixdaza.CommonApi.SetOfFieldsInformation)
    ''' <summary>
    ''' Both overloads return IMinutesFieldManager, the type named by the Obsolete message of
    ''' GetSetOfFieldsInfo; the second one selects a set of fields by mnemonic.
    ''' </summary>
    Function GetMinutesFieldManager() As IMinutesFieldManager
    Function GetMinutesFieldManager(setOfFieldsMnemonic As String) As IMinutesFieldManager

#Region "Historical & versions management"
    ''' <summary>
    ''' PushNewProgress and PushNewVersion take the same optional arguments: SaveBoQ defaults to
    ''' True and SaveWordTemplates to False.
    ''' </summary>
    Sub PushNewProgress(Optional ClosingComment As String = "", Optional OpeningComment As String = "", Optional SaveBoQ As Boolean = True, Optional SaveWordTemplates As Boolean = False)
    Sub PushNewVersion(Optional ClosingComment As String = "", Optional OpeningComment As String = "", Optional SaveBoQ As Boolean = True, Optional SaveWordTemplates As Boolean = False)
    ''' <summary>
    ''' Paired with IsCurrentVersionFrozen, which reads the state this call sets.
    ''' </summary>
    Sub FreezeCurrentVersion(Optional ClosingComment As String = "")
    Function IsCurrentVersionFrozen() As Boolean
#End Region

#Region "Distribution curves"
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use Ixdaza.UserApi.DistributionCurves.IDistributionCurve.SplitValueAccordingToCurve method instead.")>
    Function SplitValueAccordingToDistributionCurve(value As Double, curveID As String, periodsCount As Integer, firstPeriodPart As Double, endPeriodPart As Double, Optional ByRef curveDoesntExist As Boolean = False) As Double()
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use Ixdaza.UserApi.DistributionCurves.IDistributionCurves.Curves property instead.")>
    Function GetIDsOfAllDistributionCurves() As List(Of String)
#End Region

    ''' <summary>
    ''' Shows the anomalies to the user in the anomaly list of the estimate.
    ''' </summary>
    Sub DisplayAnomalies(anomalies As IEnumerable(Of Anomaly))
End Interface

#End Region
