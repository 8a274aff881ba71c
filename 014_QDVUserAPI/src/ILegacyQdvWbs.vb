' Declares, for use inside this assembly only, the older operations on an estimate's WBS and
' minutes. These cover creating and deleting tasks, reading and writing WBS and minute fields,
' freezing and pushing versions and progress, global variables, column layout, Word output and
' updates from databases. Tasks and rows are addressed by hex ID strings and row numbers, and
' columns by name, ID or number. Where a member declares optional ByRef ErrorNumber or
' ErrorMessage parameters, failure details come back through them next to the Integer or Boolean
' result. Callers that omit those parameters do not see the details.
Option Strict On
Option Explicit On
Imports System.ComponentModel
Imports Ixdaza.UserApi
Imports QDAPI
Friend Interface ILegacyQdvWbs
    ''' <summary>
    ''' With the defaults, one row is removed starting at RowToDeleteFrom, and RecalcTask is True.
    ''' </summary>
    Sub DeleteRowFromMinute(HexID As String, RowToDeleteFrom As Integer, Optional NumberOfRows As Integer = 1, Optional RecalcTask As Boolean = True, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")
    Function SetVATRate(VATRate As Double, Optional ByRef ErrorMessage As String = "") As Integer
    ''' <summary>
    ''' CreateNewSubTask and CreateNewTask both take an existing task index as a string and return a
    ''' string for the task they create.
    ''' </summary>
    Function CreateNewSubTask(FromTaskIndex As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As String
    Function CreateNewTask(FromTaskIndex As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As String
    Function CreateWordDocument(SourceFile As String, TargetFile As String, Optional RenderThroughWordAnyway As Boolean = False, Optional MacroToBeExecuted As String = "", Optional ErrorMessage As String = "") As Integer
    ''' <summary>
    ''' AllowMoveDataUp defaults to False and AutoRenumbering to True, so a bare call renumbers but
    ''' does not move data up.
    ''' </summary>
    Function DeleteTask(TaskIndex As String, Optional AllowMoveDataUp As Boolean = False, Optional AutoRenumbering As Boolean = True, Optional ByRef ErrorMessage As String = "") As Integer
    ''' <summary>
    ''' Both emptying options default to False, so neither the database of the estimate nor the
    ''' overhead costs task is emptied unless asked.
    ''' </summary>
    Function EmptyCompleteEstimate(Optional EmptyDatabaseOfTheEstimate As Boolean = False, Optional EmptyOverheadCostsTask As Boolean = False, Optional ByRef ErrorMessage As String = "") As Integer
    Function ExtractWordTemplate(NameOfWordTemplate As String, FullPathToOutputFile As String, Optional ErrorMessage As String = "") As Integer
    Function FreezeCurrentVersion(Optional ClosingComment As String = "", Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean
    Function GetFullDataForMinute(TaskHexID As String) As DataTable
    ''' <summary>
    ''' ForceRefresh has no default, so every caller must decide whether cached data may be reused.
    ''' </summary>
    Function GetFullDataForWBS(ForceRefresh As Boolean) As DataTable
    Function GetGlobalVariableNames() As IList(Of String)
    ''' <summary>
    ''' VariableName is passed ByRef, so the caller's string variable may be changed by the
    ''' implementation.
    ''' </summary>
    Function GetGlobalVariableValue(ByRef VariableName As String) As Object
    ''' <summary>
    ''' Version defaults to 0 when omitted.
    ''' </summary>
    Function GetHeadingsInWBS(FieldMnemonic As String, Optional Version As Integer = 0) As QDVAPIFunctions.WBSHeadings
    Function GetHexIDDepthLevel(HexID24Chars As String) As Integer
    Function GetHexIDForScope(Scope As String, Optional GetAlsoChapters As Boolean = False) As List(Of String)
    Function GetLargestDescriptionForReference(Reference As String) As String
    ''' <summary>
    ''' The result maps each requested column name to an inner dictionary keyed by Integer, covering
    ''' rows FromRow to ToRow of the minute of HexID.
    ''' </summary>
    Function GetMinuteFieldsValues(HexID As String, FromRow As Integer, ToRow As Integer, ColumnNames As List(Of String), Optional CollapsedSets As Boolean = False, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Dictionary(Of String, Dictionary(Of Integer, Object))
    Function GetMinuteFieldValue(HexID As String, LineNr As Integer, ColumnName As String) As Object
    Function GetMinuteRowsCount(HexID As String) As Integer
    Function GetMinuteValue(TaskNr As String, MinuteLineNr As Integer, ColumnName As String) As String
    Function GetMultipleTaskInGanttAssignation(HexID As String, LineNr As Integer, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As QDVAPIFunctions.GanttTasksAssignation
    Function GetTaskOrBranchValue(HexID As String, ColumnName As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Object
    ''' <summary>
    ''' The Obsolete message points callers to GetTaskOrBranchValue, which returns Object rather
    ''' than String. EditorBrowsable Never also hides this member from IntelliSense, but existing
    ''' calls still compile with a warning.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("You should no longer use this function because it returns only texts. Use GetTaskOrBranchValue instead which returns objects.")>
    Function GetTaskValue(TaskItem As String, ColumnName As String) As String
    ''' <summary>
    ''' Returns a String-to-Object dictionary holding the requested ColumnIDs of the task HexID.
    ''' </summary>
    Function GetWBSFieldsValues(HexID As String, ColumnIDs As List(Of String), Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Dictionary(Of String, Object)
    Sub InsertRowsIntoMinute(HexID As String, RowToInsertAfter As Integer, Optional NumberOfRows As Integer = 1, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")
    ''' <summary>
    ''' BeforeColumn defaults to 0.
    ''' </summary>
    Function InsertWBSColumnIntoWorkbook(ColumnID As String, Optional BeforeColumn As Integer = 0, Optional ErrorMessage As String = "") As Integer
    Function IsCurrentVersionFrozen() As Boolean
    Function IsProgress() As Integer
    ''' <summary>
    ''' Hidden from IntelliSense but still callable; it returns a Boolean.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Function PreLoadAllMinuteForABranch(TaskHexID As String) As Boolean
    ''' <summary>
    ''' PushNewProgress and PushNewVersion share the same parameters. By default both save the BoQ
    ''' (SaveBoQ True) and skip the Word templates.
    ''' </summary>
    Function PushNewProgress(Optional ClosingComment As String = "", Optional OpeningComment As String = "", Optional SaveBoQ As Boolean = True, Optional SaveWordTemplates As Boolean = False, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean
    Function PushNewVersion(Optional ClosingComment As String = "", Optional OpeningComment As String = "", Optional SaveBoQ As Boolean = True, Optional SaveWordTemplates As Boolean = False, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean
    ''' <summary>
    ''' DontRefreshMinutesAndWBSLayouts defaults to False, so a bare call refreshes minutes and WBS
    ''' layouts as well.
    ''' </summary>
    Sub RefreshAll(Optional ByVal DontRefreshMinutesAndWBSLayouts As Boolean = False)
    Function SaveTaskInfo(ColumnName As String, NewValue As String) As Boolean
    Sub SetGlobalVariableValue(VariableName As String, VariableValue As Object, VariableType As Integer)
    ''' <summary>
    ''' All three criteria dictionaries map String to Object, and Excludefields defaults to Nothing.
    ''' Here ErrorMessage comes before ErrorNumber, the reverse of DeleteRowFromMinute and
    ''' GetMinuteFieldsValues, which matters to positional callers.
    ''' </summary>
    Function SetMinuteFieldValueUponCriteria(IdentifyFields As Dictionary(Of String, Object), Updatefields As Dictionary(Of String, Object), Optional Excludefields As Dictionary(Of String, Object) = Nothing, Optional ComputeRowsDirectly As Boolean = False, Optional ByRef ErrorMessage As String = "", Optional ByRef ErrorNumber As Integer = 0) As Integer
    ''' <summary>
    ''' Two overloads exist: this one writes several columns of one line from a name-to-value
    ''' dictionary, and the next writes a single column.
    ''' </summary>
    Sub SetMinutesFieldValue(HexID As String, LineNr As Integer, ColumnNamesWithValues As Dictionary(Of String, Object))
    Sub SetMinutesFieldValue(HexID As String, LineNr As Integer, ColumnName As String, NewValue As Object)
    ''' <summary>
    ''' Branches, minutes and totals are granted separately through three Booleans for the column
    ''' given by number.
    ''' </summary>
    Function SetPermissionsOfWBSColumn(ColumnNumber As Integer, AllowBranches As Boolean, AllowMinutes As Boolean, AllowTotals As Boolean, Optional ErrorMessage As String = "") As Integer
    Sub SetValueToWholeMinuteColumn(ID_Of_Column As String, Value As Object)
    Function MakeGroupsSets(PreserveSets As Boolean, Optional ErrorMessage As String = "") As Integer
    ''' <summary>
    ''' This micro-language variant takes PreserveSets as an Integer, while MakeGroupsSets takes a
    ''' Boolean and returns an Integer status.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Sub MakeGroupsSetsFromMicroLanguage(PreserveSets As Integer)
    Function RemoveAllRowsHavingNoSellingPrice(Optional ErrorMessage As String = "") As Integer
    <EditorBrowsable(EditorBrowsableState.Never)>
    Sub RemoveAllRowsHavingNoSellingPriceFromMicroLanguage()
    ''' <summary>
    ''' WriteToBranches is an Integer defaulting to 0, like AlsoBranches in
    ''' SetValueToWholeWBSColumn.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Sub CopyWholeWBSColumnForMicroLanguage(ID_Of_Source_Column As String, ID_Of_Target_Column As String, Optional WriteToBranches As Integer = 0)
    Sub SetValueToWholeWBSColumn(ID_Of_Column As String, Value As Object, Optional AlsoBranches As Integer = 0)
    Function SetWBSColumnDescription(ColumnNumber As Integer, Description As String, Optional ErrorMessage As String = "") As Integer
    ''' <summary>
    ''' WhichRow selects which title row of the column receives Formula.
    ''' </summary>
    Sub SetWBSColumnTitle(ColumnName As String, Formula As String, WhichRow As QDVAPIFunctions.WBSTitleRow, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")
    Function SetWBSColumnVisibility(ColumnNumber As Integer, IsCurrentlyVisible As Boolean, Optional ErrorMessage As String = "") As Integer
    Function SetWBSColumnCopyToQuantityFlag(ColumnID As String, CopyToQuantity As Boolean, Optional ErrorMessage As String = "") As Integer
    ''' <summary>
    ''' The estimate and progress visibilities are set together in one call, with separate Booleans
    ''' for each.
    ''' </summary>
    Function SetWBSColumnVisibleMode(ColumnID As String, VisibleInEstimate As Boolean, VisibleInProgress As Boolean, Optional ErrorMessage As String = "") As Integer
    Function SetMinuteColumnVisibleMode(ColumnID As String, VisibleInEstimate As Boolean, VisibleInProgress As Boolean, Optional ErrorMessage As String = "") As Integer
    Function SetMinuteColumnFormula(ColumnID As String, ColumnFormula As String, Optional ErrorMessage As String = "") As Integer
    Function RemoveAllLinksToDatabaseOfTheEstimate(Optional RemoveDBOfEstimateAfterward As Boolean = False, Optional WithMessages As Boolean = True, Optional ErrorMessage As String = "") As Integer
    Sub SetWBSFieldsValues(HexID As String, ColumnNamesWithValues As Dictionary(Of String, Object), Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")
    ''' <summary>
    ''' UpdateWholeEstimateFromDatabases covers the whole estimate, while UpdateRowsFromDatabases is
    ''' limited to rows FromRow to ToRow of HexIndex. In both, CheckFields and RestrictToDatabases
    ''' default to Nothing.
    ''' </summary>
    Function UpdateWholeEstimateFromDatabases(FieldsToBeUpdated As List(Of String), Optional CheckFields As List(Of String) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing, Optional ByRef ErrorMessage As String = "") As Integer
    Function UpdateRowsFromDatabases(HexIndex As String, FromRow As Integer, ToRow As Integer, FieldsToBeUpdated As List(Of String), Optional CheckFields As List(Of String) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing, Optional ByRef ErrorMessage As String = "") As Integer
    Function RemoveTotalModeEverywhere(Optional ByRef ErrorMessage As String = "") As Integer
End Interface
