' Main access to the Wbs of an estimate version: its root task and task tree, creating, copying,
' pasting and deleting tasks, links between tasks, writing, copying and summing whole columns,
' reading cells, and a read-only copy of the workbook. The Obsolete column members point callers
' to the field repository and to IWbsField properties instead. Tasks can be found by hex id, GUID,
' worksheet row or scope, and UpdateTaskTree reads the tree again.
Imports SpreadsheetGear
Imports System.Drawing
Imports Ixdaza.CommonApi

Public Interface IWbs
    ReadOnly Property Version As IEstimateVersion

    <Obsolete("Use Ixdaza.UserApi.IEstimate.WbsFieldsRepository instead. This is a newer and more flexible API that was introduced in IXDAZA 7.18.655.")>
    ReadOnly Property ColumnMappings() As List(Of IColumnMapping)
    ReadOnly Property Root As ITask

    Sub Refresh()
    Sub RefreshValidationLists()

    ''' <summary>
    ''' Returns a SpreadsheetGear IWorkbook copy. sheetsToInclude is a WbsSheets flags value, so
    ''' CondensedAndExpandedWbs (3) is CondensedWbs (1) Or ExpandedWbs (2).
    ''' </summary>
    Function GetReadOnlyCopyOfWorkbook(ByVal wbParameters As WorkbookParameters, ByVal sheetsToInclude As WbsSheets, ByVal keepHiddenInfo As Boolean) As IWorkbook

    ''' <summary>
    ''' Looks up a task by its hex id string; GetTaskByGuid takes a GUID string instead.
    ''' </summary>
    Function GetTask(ByVal hexId As String) As ITask
    ''' <summary>
    ''' forExpandedSheet tells which of the two sheets the row number refers to.
    ''' </summary>
    Function GetTaskFromWorksheetRow(ByVal rowNumber As Integer, forExpandedSheet As Boolean) As ITask

    ''' <summary>
    ''' CreateNewSubTask takes the parent of the new task, while CreateNewTask takes the task the
    ''' new one is made from.
    ''' </summary>
    Function CreateNewSubTask(ByVal ParentTask As ITask) As ITask
    Function CreateNewTask(ByVal FromTask As ITask) As ITask
    ''' <summary>
    ''' CopyBranch returns nothing and PasteBranch takes no source task, so the copied branch is
    ''' held between the two calls. PasteBranch pastes after pasteAfterTask, one level down when
    ''' pasteToNextLevel is True.
    ''' </summary>
    Sub CopyBranch(task As ITask)
    Function PasteBranch(ByVal pasteAfterTask As ITask, ByVal pasteToNextLevel As Boolean) As ITask
    ''' <summary>
    ''' Same paste, keyed by a hex id string and returning a String instead of an ITask.
    ''' </summary>
    Function PasteBranchWithoutRefresh(ByVal pasteAfterTaskHexId As String, ByVal pasteToNextLevel As Boolean) As String
    Sub DeleteTask(ByVal task As ITask, Optional ByVal AllowMoveDataUp As Boolean = False, Optional ByVal AutoRenumbering As Boolean = True)

    ' Helper functions on Columns and the datatable useful for displaying data
    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.FieldName and Ixdaza.UserApi.Fields.IWbsField.SubHeader instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Function GetColumnHeading(ByVal FieldMnemonic As String) As ColumnHeading
    ''' <summary>
    ''' totalsLocation defaults to TotalsBelowChapters (1), which is the same value as Visible and
    ''' NewLocation. Collapsed equals TotalsOnTop (0).
    ''' </summary>
    Function GetFullData(ByVal forceRefresh As Boolean, Optional ByVal totalsLocation As LocationOfTotals = LocationOfTotals.TotalsBelowChapters) As DataTable
    ''' <summary>
    ''' Chapters come back as well only when GetAlsoChapters is True.
    ''' </summary>
    Function GetTasksForScope(ByVal Scope As String, Optional ByVal GetAlsoChapters As Boolean = False) As List(Of ITask)

    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsFieldsRepository.AddField instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Sub InsertColumnIntoWorkbook(ByVal ColumnID As String, Optional ByVal BeforeColumn As Integer = 0)
    ''' <summary>
    ''' WriteWhereForBranches takes a PositionInWbsBranch value. Auto (0) is also InTheHead,
    ''' entireBranch and CurrentTaskOnly; Top (1) is CalculationRow; Bottom (2) is TotalRow and
    ''' InTheRow; InBoth is 3.
    ''' </summary>
    Sub SetValueToWholeColumn(ByVal ColumnName As String, ByVal Value As Object, Optional ByVal WriteToBranchesToo As Boolean = True, Optional ByVal WriteWhereForBranches As PositionInWbsBranch = PositionInWbsBranch.Auto)

    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.ReturnValueToQuantityOfProgress instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Sub SetColumnCopyToQuantityFlag(ByVal ColumnID As String, ByVal CopyToQuantity As Boolean)
    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.FieldName instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Sub SetColumnDescription(ByVal ColumnNumber As Integer, ByVal Description As String)
    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.FieldName and Ixdaza.UserApi.Fields.IWbsField.SubHeader instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Sub SetColumnTitle(ByVal ColumnName As String, ByVal Title As String, ByVal WhichRow As WbsTitleRowPosition)
    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.Formatting property and then set HiddenByAdmin property instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Sub SetColumnVisibility(ByVal ColumnNumber As Integer, ByVal Visible As Boolean)
    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.VisibleInEstimate and Ixdaza.UserApi.Fields.IWbsField.VisibleInProgress properties instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Sub SetColumnVisibleMode(ByVal ColumnID As String, ByVal VisibleInEstimate As Boolean, ByVal VisibleInProgress As Boolean)
    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.EditContext instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Sub SetPermissionsOfColumn(ByVal ColumnNumber As Integer, ByVal AllowBranches As Boolean, ByVal AllowMinutes As Boolean, ByVal AllowTotals As Boolean)

    ''' <summary>
    ''' ColumnNamesToSum is one string naming the columns summed into TargetColumnName. Branches
    ''' follow the same PositionInWbsBranch options as SetValueToWholeColumn.
    ''' </summary>
    Sub SumColumnsGlobally(ByVal ColumnNamesToSum As String, ByVal TargetColumnName As String, Optional ByVal SumAlsoBranches As Boolean = True, Optional ByVal SumWhereForBranches As PositionInWbsBranch = PositionInWbsBranch.Auto)
    Sub CopyWholeColumnValues(ByVal SourceColumnName As String, ByVal TargetColumnName As String, Optional ByVal WriteToBranchesToo As Boolean = True, Optional ByVal WriteWhereForBranches As PositionInWbsBranch = PositionInWbsBranch.Auto)
    ''' <summary>
    ''' Reads a cell by worksheet name and row and column numbers; the overload below reads it by a
    ''' range reference string.
    ''' </summary>
    Function GetCellValueFromWorkbook(ByVal WorksheetName As String, ByVal RowNumber As Integer, ByVal ColumnNumber As Integer) As Object
    Function GetCellValueFromWorkbook(ByVal WorksheetName As String, ByVal RangeReference As String) As Object

    Sub RemoveAllLinks(ByVal copyContentsToLinkedTasks As Boolean)
    ''' <summary>
    ''' Links childTask under parentTask. DeleteLink takes a new parent and returns an ITask, and
    ''' GetLinkParentTask finds a child's link parent.
    ''' </summary>
    Sub CreateLink(ByVal parentTask As ITask, ByVal childTask As ITask, ByVal recalculate As Boolean)
    Function DeleteLink(ByVal task As ITask, ByVal newParent As ITask) As ITask
    Function GetLinkParentTask(ByVal childTask As ITask) As ITask

    ' This functions will be removed in a future update. Because of those, NO NEW columns are currently supported by these functions.
    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.Formatting property and then set DataFormatting.BackgroundColor property instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Sub SetColumnBackgroundColor(ByVal columnNameOrUniqueIdentifier As String, ByVal backgroundColor As System.Drawing.Color, Optional ByVal useUniqueIdentifierInstead As Boolean = False)
    ''' <summary>
    ''' useUniqueIdentifierInstead makes columnNameOrUniqueIdentifier be read as a unique identifier
    ''' rather than a name.
    ''' </summary>
    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.Formula instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Sub SetColumnFormula(ByVal columnNameOrUniqueIdentifier As String, ByVal formulaInEnglish As String, Optional ByVal useUniqueIdentifierInstead As Boolean = False)
    <Obsolete("Use Ixdaza.UserApi.Fields.IWbsField.Formatting property and then get ColumnPosition property instead." & vbCrLf & "This is a newer and more flexible API that was introduced in IXDAZA 7.18.655. Access the WBS fields via Ixdaza.UserApi.IEstimate.WbsFieldsRepository property.")>
    Function GetColumnPosition(ByVal columnNameOrUniqueIdentifier As String, Optional ByVal useUniqueIdentifierInstead As Boolean = False) As Integer
    Function GetTaskByGuid(guid As String) As ITask
    ''' <summary>
    ''' Reads the task tree of the WBS again from the estimate.
    ''' </summary>
    Sub UpdateTaskTree()
End Interface
