Imports System.Windows.Forms
Imports QDAPI
Imports Ixdaza.CommonApi

''' <summary>
''' The type of access for a global variable when added or retrieved from a lorsatro workbook
''' </summary>
Public Enum EGlobalVarAccess
	''' <summary>
	''' When passed to the 'SetGlobalVariable'callback, this function will be able to read and write the value
	''' when passed as parameter to 'GetGlobalVariable', the variable may be already defined as RW, or if not defined its value as read only can be retrieved
	''' </summary>
	Access_ReadWrite

	''' <summary>
	''' The variable could be retrieved but its value will not be allowed to be modified in the SetGlobalVariable callback.
	''' </summary>
	Access_ReadOnly

	''' <summary>
	''' When passed to the 'SetGlobalVariable'callback, this function will be able to read and write the value a new variable if necessary
	''' When passed to the 'GetGlobalVariable' callback, this function will not be retrieved, the value to be passed by the 'SetGlobalVariable' will be considered as new
	''' </summary>
	Access_WriteOnly

	''' <summary>
	''' The variable will only get and set if change in value between Get and Set call.
	''' If never set until NoChange flag, use a console interface to decide if new variable is to be created.
	''' </summary>
	Access_NoChange

End Enum

''' <summary>
''' The type that can be expected for a QDV global variable value
''' </summary>
Public Enum EGlobalVarType
	''' <summary>
	''' free string with any kind of characters or formatting
	''' </summary>
	TypeString

	''' <summary>
	''' normalized decimal numeric value in international format (1234.56 format)
	''' </summary>
	TypeNumeric

	''' <summary>
	''' format yyyy/MM/dd (ISO8601)
	''' </summary>
	TypeDate

End Enum

''' <summary>
''' This structure is used to return information regarding a global variable contained in the currently loaded estimate.
''' </summary>
Public Structure GlobalVariableInfo
	''' <summary>
	''' Name of the global variable, unique in the workbook
	''' </summary>
	Public VarName As String

	''' <summary>
	''' type of the underlying value
	''' </summary>
	Public VarType As EGlobalVarType

	''' <summary>
	''' value of the variable or Nothing if empty
	''' </summary>
	Public Value As Object

	''' <summary>
	''' Access ready only or read write depending on the write conditions and allowed option from the script
	''' </summary>
	Public Access As EGlobalVarAccess
End Structure

''' <summary>
''' Interfaces to be implemented by classes that depends on the 'CurrentEstimate' property
''' </summary>
Friend Interface IInternalEstimateDependency
	''' <summary>
	''' access to the current estimate, if no estimate loaded the value will be nothing
	''' </summary>
	''' <returns></returns>
	ReadOnly Property CurrentEstimate As QDAPI.Estimate
End Interface

''' <summary>
''' Most members report errors through optional ByRef ErrorNumber and ErrorMessage. A caller who
''' needs them must pass its own variables, because an omitted argument cannot be read after the
''' call.
''' </summary>
Friend Interface ILegacyQdvGantt
	Sub AddChildToGroup(ByVal IdentifierToParentGroup As String, ByVal IdentifierToChildItem As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")
	Sub ClearAllChildFromGroup(ByVal IdentifierToParentGroup As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")
	Sub GanttResumeLayout()
	''' <summary>
	''' Suspend and resume are separate members with no scope object. Pairing them on every
	''' path, including exceptions, is left to the caller.
	''' </summary>
	Sub GanttSuspendLayout()
	Function EmptyGantt(ByVal PostConfirmationMessage As Boolean, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean
	Function GanttDisplaysAsWBS() As Boolean
	Function GetAllGanttItems(Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As List(Of QDVGantt.GanttItemInfo)
	Function GetEstimateRootUserPath() As String
	Function GetGanttItemFromIdentifier(ByVal UniqueIdentifier As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As QDVGantt.GanttItemInfo
	Function GetGanttItemIdentifierAtPosition(ByVal RowPosition As Integer, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As String
	Function GetChildIDsOfGroup(ByVal IdentifierToParentGroup As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As List(Of String)
	Function GetSelectedGanttItems(Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As List(Of QDVGantt.GanttItemInfo)
	Sub RefreshGanttDiagram()
	''' <summary>
	''' Two overloads; this one takes a confirmation flag and the next one does not. Both return
	''' Integer and report only ErrorMessage, with no ErrorNumber.
	''' </summary>
	Function RemoveGanttItem(ByVal ShowConfirmationMessage As Boolean, ByVal UniqueIdentifier As String, Optional ByRef ErrorMessage As String = "") As Integer
	Function RemoveGanttItem(ByVal UniqueIdentifier As String, Optional ByRef ErrorMessage As String = "") As Integer
	Sub RemoveChildFromGroup(ByVal IdentifierToParentGroup As String, ByVal IdentifierToChildItem As String, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")
	Sub RenumberAllGanttTasksAccordingToCurrentDisplayOrder()
	Sub SaveGanttDiagram()
	Sub UpdateClassData()
	''' <summary>
	''' AdaptParentInWBS defaults to True, so callers that omit it get that behaviour.
	''' </summary>
	Function WriteGanttAssignationToWBS(ByVal UniqueIDToGanttTask As String, ByVal WBSHexTaskIndex As String, ByVal Propagation As QDVGantt.PropagationMode, Optional AdaptParentInWBS As Boolean = True, Optional ByRef ErrorMessage As String = "") As Integer
	Function WriteItemToGanttDiagram(ByVal Item As QDVGantt.GanttItemInfo, Optional ByVal UniqueIdentifierToExistingItem As String = "", Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As String
End Interface

   ''' <summary>
   ''' The base interface for all QDV callbacks that needs to be executed in a context only known by current QDV process and not by the macro implementing this callback.
   ''' </summary>
   Public Interface IExecutionContextProvider
       ''' <summary>
       ''' The token is read-only here. Cancellation goes through CancelExecution, not through the
       ''' token source.
       ''' </summary>
       ReadOnly Property CancellationToken As System.Threading.CancellationToken
       Sub MakeExecutionCancelable(debugMode As Boolean)
       Sub CancelExecution()

       ''' <summary>
       ''' Initialize new or re-initialize state of Macro buttons regarding Macro metadata and calling context. Return false if timeout and execution was stopped
       ''' </summary>
       ''' <returns></returns>
       Function OnAfterExecutionCanceled() As Boolean

       ReadOnly Property QdvProxy As QdvProxy

       Function GetCallingContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As Ixdaza.UserApi.ICommonCallingContext

       ''' <summary>
       ''' Both hooks take the same ICommonCallingContext type that GetCallingContextForUserMacros
       ''' returns, so one context object can be passed from creation through both calls.
       ''' </summary>
       Sub OnBeforeMacroExecute(ByVal context As Ixdaza.UserApi.ICommonCallingContext)
       Sub OnAfterMacroExecute(ByVal context As Ixdaza.UserApi.ICommonCallingContext)

       Sub UpdateMacroButton(macroButtonNumber As Integer, macroButtonNewData As QDAPI.Estimate.ButtonMacros)
   End Interface

''' <summary>
''' These members use the QDVAPIFunctions enum types, while WorksheetManager uses the
''' Qdv.UserApi ones. Values must be mapped between the two; the types are not interchangeable.
''' </summary>
Friend Interface ILegacyQDVAPIFunctions
	Function GetNativeWorksheet(ByVal OverheadWorkbook As SpreadsheetGear.IWorkbook, ByVal TypeOfSheet As QDVAPIFunctions.NativeSheetType, Optional ByVal FieldID As String = "") As SpreadsheetGear.IWorksheet
	Function GetRowPositionsInNativeSheet(ByVal Sheet As SpreadsheetGear.IWorksheet) As Dictionary(Of QDVAPIFunctions.PositionsInNativeSheets, Integer)
	Function GetUserPrincipalInfo(ByVal samAccountName As String) As Ixdaza.CommonApi.UserPrincipalInfo
End Interface

Friend Interface ILegacyQDVArticleDatabase
	''' <summary>
	''' This is a default property, so an instance can be indexed directly as db(rowID,
	''' columnName). GetArticleFieldValue and SetArticleFieldValue take the same arguments.
	''' Values are typed Object, so callers must convert them themselves.
	''' </summary>
	Default Property ArticleFieldValue(ByVal articleRowID As Long, ByVal columnName As String) As Object
	''' <summary>
	''' ChangedFieldsCount can only be cleared through ResetChangedDataCount.
	''' </summary>
	ReadOnly Property ChangedFieldsCount As Integer
	Sub CloseArticleDatabase()
	Sub DeleteArticle(ByVal articleRowID As Long)
	Sub ExportToExcel(ByVal FileToExportTo As String)
	Sub ResetChangedDataCount()
	Sub SetArticleFieldValue(ByVal articleRowID As Long, ByVal columnName As String, ByVal value As Object)
	Function GetAllArticleRowIDs() As IList(Of Long)
	Function GetArticleFieldValue(ByVal articleRowID As Long, ByVal columnName As String) As Object
	Function GetArticleInfo(ByVal articleRowID As Long) As QdvArticleInfo
End Interface

Friend Interface ILegacyQDVSharing
	Function GetFullInformationForAllUsers(ByVal WhichInformation As clQDVSharing.WhichUserInformation) As List(Of clQDVSharing.UserInformation)
End Interface

Friend Interface ILegacyQdvEstimate

	ReadOnly Property EstimateVersions As Dictionary(Of String, Integer)
	''' <summary>
	''' These are declared as read-only properties despite their Get names, so they are read
	''' without parentheses or arguments.
	''' </summary>
	ReadOnly Property GetAnomalyList() As Dictionary(Of String, String)
	ReadOnly Property GetCounterFieldsWritten() As Integer
	ReadOnly Property GetCounterGLVWritten() As Integer
	ReadOnly Property LastErrorText As String

	'returns a dictionnary of all macros and events linked to
	ReadOnly Property MacroList() As Dictionary(Of String, String)

	Sub AppendToAnomalyList(ByVal HexID As String, ByVal LineNumber As Integer, ByVal Message As String)
	Sub ClearAnomalyList()
	Sub ClearRowValues(ByVal HexIndex As String, ByVal LineNumber As Integer)
	Sub CloseEstimate()
	''' <summary>
	''' The force flags are Integers defaulting to 0, not Booleans. Repaint_Current_View takes
	''' the same pair.
	''' </summary>
	Sub ComputeAll(Optional ByVal ForceComputeAll As Integer = 0, Optional ByVal ForceSynchroManagement As Integer = 0)
	Sub ComputeCostsOnly()
	Sub ForceSellingPrices(ByVal MustForceWhat As QDVAPIFunctions.MustForceWhat)
	''' <summary>
	''' Overloaded with an Integer version below. This enum version is type-checked; the Integer
	''' version accepts any value.
	''' </summary>
	Sub ChangeCalculationMode(ByVal CalculationMode As QDVAPIFunctions.CalculationMode, ByVal RestoreWhat As QDVAPIFunctions.RestoreWhatOnCalculationChange)
	Function EstimateHasBOQ() As Boolean
	Function GetActiveMinuteWorkbook(ByVal WithoutHiddenColumns As Boolean) As SpreadsheetGear.IWorkbook
	''' <summary>
	''' Every parameter after SortBy is optional. Named arguments let a caller set a late
	''' parameter, such as VersionIndex, without restating the defaults before it.
	''' </summary>
	Function GetNomenclaturesWorkbook(ByVal GroupBy As String, ByVal SortBy As String, Optional ByVal MnemonicsOfFields As List(Of String) = Nothing, Optional ByVal Filter As QDVAPIFunctions.NomenclatureFilterIDs = QDVAPIFunctions.NomenclatureFilterIDs.ArticlesWithCostAndQuantity, Optional ByVal Color As QDVAPIFunctions.NomenclatureColorMarking = QDVAPIFunctions.NomenclatureColorMarking.AllColors, Optional ByVal Mode As QDVAPIFunctions.NomenclatureModeIds = QDVAPIFunctions.NomenclatureModeIds.GroupedRows, Optional ByVal Scope As String = "001000000000000000000000", Optional ByVal IncludeOverheadMinute As Boolean = False, Optional ByVal WithFormulas As Boolean = False, Optional ByVal FontName As String = "Calibri", Optional ByVal FontSize As Integer = 11, Optional ByVal ShowGridLines As Boolean = True, Optional ByVal HeadColor As Integer = 13619151, Optional ByVal VersionIndex As Integer = 0) As SpreadsheetGear.IWorkbook
	Function GetWorkbookFromProfile(ByVal ExportType As QDAPI.IExportType, ByVal FullPathToProfile As String, Optional ByVal ProfileInfo As Dictionary(Of String, Object) = Nothing) As SpreadsheetGear.IWorkbook
	Sub ChangeCalculationMode(ByVal CalculationMode As Integer, ByVal RestoreWhat As Integer)
	Sub Check_And_Repaint()
	Sub MoveCursorToMinuteRowColumn(Optional ByVal HexID As String = "", Optional ByVal RowNumber As Integer = -1, Optional ByVal ColumnID As String = "")
	Sub RecordArticle(ByVal taskindex As String, ByVal linenr As Integer, ByVal DatabasePath As Integer, ByVal DatabaseSource As String, Optional ByVal OverwriteIfExist As Boolean = True)
	Sub RefreshAll(Optional ByVal DontRefreshMinutesAndWBSLayouts As Boolean = False)
	Sub ReleaseLocksOnAllWorkbooks()
	Sub Repaint_Current_View(Optional ByVal ForceComputeAll As Integer = 0, Optional ByVal ForceSynchroManagement As Integer = 0)
	Sub ResetCounterDataWritten()
	Sub ResetRestrictFieldsToSpeedUp()
	''' <summary>
	''' Paired with ResetRestrictFieldsToSpeedUp, which takes no arguments.
	''' </summary>
	Sub RestrictFieldsToSpeedUp(ByVal WBSFields As List(Of String), ByVal MinuteFields As List(Of String))
	Sub SetMacroButton(ByVal ButtonNumber As Integer, ByVal ButtonVisible As Integer, ByVal ButtonName As String, ByVal ButtonToolTip As String, ByVal FullPathToPNGImage As String, ByVal Size As Integer)
	Function ReadFromManagementDatabase() As Boolean
	''' <summary>
	''' GlobalVariablesInError is ByRef and defaults to Nothing. To receive the list, the caller
	''' passes a variable.
	''' </summary>
	Function WriteToManagementDatabase(Optional ByRef GlobalVariablesInError As List(Of String) = Nothing) As Boolean
	''' <summary>
	''' FullPath is ByRef, so the caller's variable may be changed by the call.
	''' OverwriteExistingFile defaults to False.
	''' </summary>
	Function SaveEstimateToDisk(Optional ByRef FullPath As String = "", Optional ByVal OverwriteExistingFile As Boolean = False) As Boolean
	Function IsConnectedToManagement() As Boolean
	''' <summary>
	''' Stored files are addressed by String IDs: PassedID here, and IDofFile in the extract and
	''' remove members.
	''' </summary>
	Function StoreFileToEstimate(ByVal FullPathToFile As String, Optional ByVal PassedID As String = "", Optional ByVal DisplayName As String = "", Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As String
	Function ExtractFileFromEstimate(ByVal IDofFile As String, ByVal FullPathToFile As String, ByVal ReplaceIfExist As Boolean, Optional ByRef ErrorMessage As String = "") As Integer
	Function RemoveFileFromEstimate(ByVal IDofFile As String, Optional ByRef ErrorMessage As String = "") As Integer
	Function GetListOfEmbeddedFiles(Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Dictionary(Of String, String)
	Function GetSetOfFieldsInfo() As Dictionary(Of String, SetOfFieldsInformation)
End Interface
