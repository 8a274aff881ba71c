' Describes one version of an estimate. It exposes the parts of that version (nomenclatures,
' global variables, overhead, BOQ, WBS and two dedicated minutes) together with bulk operations
' that edit minute columns, update sets from databases, manage Word documents and compute costs
' and selling prices. Estimate points back to the owning IEstimate, which reaches versions through
' CurrentVersion and GetVersion. The calculation mode and the target-value flag are each set and
' read through a Set/Get pair of methods.
Imports System.Data.Common
Imports SpreadsheetGear
Imports Ixdaza.UserApi.Fields
Imports Ixdaza.UserApi.DistributionCurves


#Region "EstimateVersion"


''' <summary>
''' An EstimateVersion object provides access to all branches of a version but only computes its specific branches
''' </summary>
''' <remarks>Paths management, caching ... should be accessed by the EstimateVersion object only</remarks>
Public Interface IEstimateVersion
    ReadOnly Property Nomenclatures As INomenclatures
    ReadOnly Property Estimate As IEstimate
    ReadOnly Property GlobalVariables As IGlobalVariables
    ReadOnly Property Overhead As IOverhead
    ReadOnly Property Boq As IBoq
    ReadOnly Property Wbs As IWbs
    ReadOnly Property Version As Integer
    ReadOnly Property VersionLetter As String
    ''' <summary>
    ''' Both are IMinute, the same type ITask.Minute returns, so their rows are edited with the same
    ''' calls.
    ''' </summary>
    ReadOnly Property DatabaseOfEstimateMinute As IMinute
    ReadOnly Property OverheadCostsMinute As IMinute
    Sub CreateWordDocument(SourceFile As String, TargetFile As String, Optional RenderThroughWordAnyway As Boolean = False, Optional MacroToBeExecuted As String = "")
    ''' <summary>
    ''' Both flags default to False; a caller sets them to include the database of the estimate and
    ''' the overhead costs task.
    ''' </summary>
    Sub EmptyCompleteEstimate(Optional EmptyDatabaseOfTheEstimate As Boolean = False, Optional EmptyOverheadCostsTask As Boolean = False)
    Sub ExtractWordTemplate(NameOfWordTemplate As String, FullPathToOutputFile As String)
    Function GetLargestDescriptionForReference(Reference As String) As String
    Function IsProgress() As Boolean
    Sub RefreshAll(Optional DontRefreshMinutesAndWBSLayouts As Boolean = False)
    ''' <summary>
    ''' The three dictionaries map field names to values: IdentifyFields selects rows, Updatefields
    ''' gives the new values, and the optional Excludefields defaults to Nothing. The method returns
    ''' an Integer, and ComputeRowsDirectly defaults to False.
    ''' </summary>
    Function SetMinuteFieldValueUponCriteria(IdentifyFields As Dictionary(Of String, Object), Updatefields As Dictionary(Of String, Object), Optional Excludefields As Dictionary(Of String, Object) = Nothing, Optional ComputeRowsDirectly As Boolean = False) As Integer
    Sub SetValueToWholeMinuteColumn(ColumnName As String, Value As Object)
    Sub MakeGroupsSets(PreserveSets As Boolean)
    Sub RemoveAllRowsHavingNoSellingPrice()
    <Obsolete("Use IMinutesField.VisibleInEstimate and IMinutesField.VisibleInProgress properties instead. Get an IMinutesField instance from an IMinutesFieldManager returned by IEstimate.GetMinutesFieldManager method.")>
    Sub SetMinuteColumnVisibleMode(ColumnID As String, VisibleInEstimate As Boolean, VisibleInProgress As Boolean)
    ''' <summary>
    ''' The three overloads share the first six arguments; the second adds a set of tasks, and the
    ''' third adds a Chapters string with its own WhereConditionType.
    ''' </summary>
    Sub UpdateMinuteValues(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As WhereConditionType, WhereIsCaseSensitive As Boolean)
    Sub UpdateMinuteValues(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As WhereConditionType, WhereIsCaseSensitive As Boolean, Tasks As IEnumerable(Of ITask))
    Sub UpdateMinuteValues(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As WhereConditionType, WhereIsCaseSensitive As Boolean, Chapters As String, ChaptersWhereType As WhereConditionType)
    ''' <summary>
    ''' CheckFields and RestrictToDatabases are optional and default to Nothing.
    ''' </summary>
    Sub UpdateWholeEstimateFromDatabases(FieldsToBeUpdated As List(Of String), Optional CheckFields As List(Of String) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing)
    ''' <summary>
    ''' Both UpdateSets overloads return an IWorkbook and share the optional arguments:
    ''' dontUpdateEmptyFields defaults to True and removeBoqReferences to False. This overload
    ''' covers either the whole estimate or not, and the next one covers a task ID and a row range.
    ''' </summary>
    Function UpdateSets(entireEstimate As Boolean, Optional restrictToDatabases As IEnumerable(Of String) = Nothing, Optional dontUpdateEmptyFields As Boolean = True, Optional removeBoqReferences As Boolean = False) As IWorkbook
    Function UpdateSets(taskID As String, fromRow As Integer, toRow As Integer, Optional restrictToDatabases As IEnumerable(Of String) = Nothing, Optional dontUpdateEmptyFields As Boolean = True, Optional removeBoqReferences As Boolean = False) As IWorkbook
    Function GetGantt() As IGantt
    ''' <summary>
    ''' Counterpart of the per-workbook GetLockOnWorkbook and ReleaseLockOnWorkbook found on
    ''' IOverhead.
    ''' </summary>
    Sub ReleaseLocksOnAllWorkbooks()
    Sub SetVatRate(VatRate As Double)
    <Obsolete("Use IMinutesField.Formula property instead. Get an IMinutesField instance from an IMinutesFieldManager returned by IEstimate.GetMinutesFieldManager method.")>
    Sub SetMinuteColumnFormula(ColumnID As String, ColumnFormula As String)
    Sub RemoveAllLinksToDatabaseOfEstimate(Optional RemoveDBOfEstimateAfterward As Boolean = False, Optional WithMessages As Boolean = True)
    ''' <summary>
    ''' Both force flags default to False; ComputeCostsOnly below is the narrower call.
    ''' </summary>
    Sub ComputeAll(Optional ForceComputeAll As Boolean = False, Optional ForceSynchroManagement As Boolean = False)
    Sub ComputeCostsOnly()
    Sub ForceSellingPrices(MustForceWhat As ForceSellingPricesKind)
    ''' <summary>
    ''' Read back with GetCalculationMode; RestoreWhat selects what is restored when the mode
    ''' changes.
    ''' </summary>
    Sub SetCalculationMode(CalculationMode As CalculationMode, RestoreWhat As RestoreWhatOnCalculationChange)
    Function GetCalculationMode() As CalculationMode
    ''' <summary>
    ''' The value passed here is read back through GetTargetValueFlag.
    ''' </summary>
    Sub SetUseTargetValue(UseTargetValue As Boolean)
    Function GetTargetValueFlag() As Boolean
    Function GetAnalyticReportingTools() As IAnalyticReporting
    Sub RemoveTotalModeEverywhere()
    ''' <summary>
    ''' includeOverheadMinute defaults to True.
    ''' </summary>
    Function GetItemTotalQuantity(itemValue As String, Optional includeOverheadMinute As Boolean = True) As Double
End Interface

#End Region
