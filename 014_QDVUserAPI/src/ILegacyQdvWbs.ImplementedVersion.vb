Imports System.ComponentModel
Imports System.Runtime.InteropServices.ComTypes
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi

''' <summary>
''' Legacy interface for the WBS functionality of the QDV CAD Form.
''' Use the interfaces of Qdv.UserAPI namespace for a modern API.
''' </summary>
Friend Interface ILegacyQdvWbs
    Inherits IEstimateVersion

    ''' <summary>
    ''' Currently loaded column list of the WBS;
    ''' Fieldnames marked with key will be DB of estimate;
    '''
    ''' </summary>
    ''' <returns uidgen="" >
    ''' Do Not Translate
    ''' </returns>
    ''' <remarks></remarks>
    ReadOnly Property Fieldnames As List(Of IQDVWBSColumn)

    ''' <summary>
    ''' Currently loaded column list of the minutes.
    ''' </summary>
    ''' <returns></returns>
    Shadows ReadOnly Property MinutesMapping As List(Of QDVAPIFunctions.Mapping)

    ''' <summary>
    ''' Currently loaded column list of the WBS.
    ''' </summary>
    ''' <returns></returns>
    Shadows ReadOnly Property WBSMapping As List(Of QDVAPIFunctions.Mapping)

    ''' <summary>
    ''' Currently loaded tasks
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Tasks As List(Of IQDVMinute)

    ''' <summary>
    ''' Get the full table of the WBS worksheet (only cells formatted as text are readed)
    ''' </summary>
    ''' <param name="ForceRefresh">Refresh data from worksheet</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetFullDataForWBS(ForceRefresh As Boolean) As DataTable

    ''' <summary>
    ''' Get the full table of a minute
    ''' </summary>
    ''' <param name="TaskHexID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetFullDataForMinute(TaskHexID As String) As DataTable

    ''' <summary>
    ''' This function call sets the value of a parameter programmed in the GlobalVariable Userform
    ''' </summary>
    ''' <param name="VariableName">user friendly name of the field as seen in the globalvariables user interface</param>
    ''' <remarks></remarks>
    WriteOnly Property SetGlobalVariableByProperty(VariableName As String) As Object

    ''' <summary>
    ''' This function call retrieves all user friendly names of the parameters programmed in the GlobalVariable Userform
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <exclude/>
    <EditorBrowsable(EditorBrowsableState.Never)>
    Function GetGlobalVariableNames() As IList(Of String)

    ''' <summary>
    ''' Retrieves the value of a given global variable. For a still possible but deprecated approach,
    ''' <see cref="IGlobalVariablesForMicroLang.GetVariableValueForMicroLang"/> function.
    ''' </summary>
    ''' <param name="VariableName">Variable name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Instead, use Qdv.UserApi.IGlobalVariables.GetVariableValue.
    The IGlobalVariables can be obtained from the Qdv.UserApi.IEstimateVersion.GlobalVariables property.
   ")>
    Function GetGlobalVariableValue(ByRef VariableName As String) As Object

    ''' <summary>
    ''' Sets the value of the global variable specified by variableName
    ''' </summary>
    ''' <param name="VariableName">Variable name</param>
    ''' <param name="VariableValue">Value of variable</param>
    ''' <param name="VariableType">Type as integer</param>
    ''' <remarks>
    ''' Obsoleted by <see cref="IGlobalVariables.SetVariableValue"/>.
    ''' </remarks>
    <Obsolete("Instead, use Qdv.UserApi.IGlobalVariables.SetVariableValue.
    The IGlobalVariables can be obtained from the Qdv.UserApi.IEstimateVersion.GlobalVariables property.
   ")>
    Sub SetGlobalVariableValue(VariableName As String, VariableValue As Object, VariableType As Integer)

    ''' <summary>
    ''' This function is used by OF_ function to get wanted cell value
    ''' </summary>
    ''' <param name="WhichWorkbook">selects between the overhead, WBS or BOQ workbook</param>
    ''' <param name="WorksheetName">name of the source worksheet inside the workbook, lowercase and uppercase accents Is Not relevant</param>
    ''' <param name="RangeReference">source cell As first row / first column format, a ; And / Or Next column separator And / Or carriage return are allowed  </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IOverhead.GetCellValueFromWorkbook, Qdv.UserApi.IBoq.GetCellValueFromWorkbook and Qdv.UserApi.IWbs.GetCellValueFromWorkbook()
    You can obtain these objects from Qdv.UserApi.IEstimateVersion.Overhead, Boq and Wbs properties.
   ")>
    Function GetCellValueFromWorkbook(WhichWorkbook As QDVEstimate.SelectWorkbook, WorksheetName As String, RangeReference As String) As Object

    ''' <summary>
    ''' This function is used by OF_ function to get wanted cell value having only numerical reference
    ''' </summary>
    ''' <param name="WhichWorkbook">selects between the overhead, WBS or BOQ workbook</param>
    ''' <param name="WorksheetName">name of the source worksheet inside the workbook, lowercase and uppercase accents Is Not relevant</param>
    ''' <param name="RowNumber">reference of the source cell RowNumber</param>
    ''' <param name="ColumnNumber">reference of the source cell ColumnNumber</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IOverhead.GetCellValueFromWorkbook, Qdv.UserApi.IBoq.GetCellValueFromWorkbook and Qdv.UserApi.IWbs.GetCellValueFromWorkbook()
    You can obtain these objects from Qdv.UserApi.IEstimateVersion.Overhead, Boq and Wbs properties.
   ")>
    Function GetCellValueFromWorkbook(WhichWorkbook As QDVEstimate.SelectWorkbook, WorksheetName As String, RowNumber As Integer, ColumnNumber As Integer) As Object

    ''' <summary>
    ''' Removes specified task
    ''' </summary>
    ''' <param name="TaskIndex"></param>
    ''' <param name="AllowMoveDataUP"></param>
    ''' <param name="AutoRenumbering"></param>
    ''' <param name="ErrorMessage"></param>
    ''' <returns>QDVAPIFunctions.ErrorCode constants declared in Qdvapi.dll</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.ITask.DeleteTask or Qdv.UserApi.IWbs.DeleteTask instead.")>
    Function DeleteTask(TaskIndex As String, Optional ByVal AllowMoveDataUP As Boolean = False,
                        Optional ByVal AutoRenumbering As Boolean = True,
                        <System.Runtime.InteropServices.Out()> Optional ByRef ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' Creates a task task below the task provided as argument. The parameter is the HEXID of the target task.
    ''' If AllowExtBranchesCopy Is true And the task Is a branch (task with child tasks) the branch will be copied
    ''' </summary>
    ''' <param name="FromTaskIndex"></param>
    ''' <returns>QDVAPIFunctions.ErrorCode.UnknownError = 99999 if the function Is called outside the QDV:WBS form</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.CreateNewTask instead.")>
    Function CreateNewTask(FromTaskIndex As String, Optional ByRef ErrorNumber As Integer = 0,
                           Optional ByRef ErrorMessage As String = "") As String

    ''' <summary>
    ''' Creates a task sub-task below the task provided as argument. The parameter is the HEXID of the target task.
    ''' It must be a leaf minute, And the estimate minute Is emptied.
    '''  from the target task (target task Is replaced as a branch)
    ''' </summary>
    ''' <param name="FromTaskIndex"></param>
    ''' <returns>QDVAPIFunctions.ErrorCode.UnknownError = 99999 if the function Is called outside the QDV:WBS form</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.ITask.CreateNewSubTask or Qdv.UserApi.IWbs.CreateNewSubTask instead.")>
    Function CreateNewSubTask(FromTaskIndex As String, Optional ByRef ErrorNumber As Integer = 0,
                              Optional ByRef ErrorMessage As String = "") As String

    ''' <summary>
    ''' Returns a list of hexId for a predefined scope From the WBS.
    ''' This function permits to get the list Of all hexId For a branch ot tha whole WBS
    ''' </summary>
    ''' <param name="Scope">Predefined scope selector</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.GetTasksForScope instead.")>
    Function GetHexIDForScope(Scope As String, Optional GetAlsoChapters As Boolean = False) As List(Of String)

    ''' <summary>
    ''' Gets the depth level of the specified task task (0 for a root branch) or minus 1 if task id does not match any task
    ''' </summary>
    ''' <param name="HexID24Chars"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.ITask.DepthLevel instead.")>
    Function GetHexIDDepthLevel(HexID24Chars As String) As Integer

    ''' <summary>
    ''' This function call return information about cosen row
    ''' </summary>
    ''' <param name="TaskItem">Hexadecimal id of selected Task</param>
    ''' <param name="ColumnName">Match with database field</param>
    ''' <returns>Empty string if any error</returns>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("You should no longer use this function because it returns only texts. Use Qdv.UserApi.ITask.GetFieldValue() instead.")>
    Function GetTaskValue(TaskItem As String, ColumnName As String) As String

    ''' <summary>
    ''' This function select cosen row and copies it in the estimate
    ''' </summary>
    ''' <param name="HexID">Hexadecimal id of selected Task</param>
    ''' <param name="ColumnName">Match with database field</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>Empty string if any error</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.ITask.GetFieldValue() instead.")>
    Function GetTaskOrBranchValue(HexID As String, ColumnName As String, Optional ByRef ErrorNumber As Integer = 0,
                                  Optional ByRef ErrorMessage As String = "") As Object

    ''' <summary>
    ''' This member carries no Obsolete attribute, unlike the members around it. The QDVWBS
    ''' implementation is marked Obsolete with the message "Removed.". A call made through this
    ''' interface binds to the interface member, so it produces no obsolete warning.
    ''' </summary>
    Function SaveTaskInfo(ColumnName As String, NewValue As String) As Boolean

    ''' <summary>
    ''' This function selects cosen row and copies it in the estimate
    ''' </summary>
    ''' <param name="HexID">Hexadecimal id of selected Task</param>
    ''' <param name="ColumnName">Match with database field</param>
    ''' <param name="ReadWhereForBranches">default: automatically get the correct locations where to look at for each task</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>Empty string if any error</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.ITask.GetFieldValue() instead.")>
    Function GetTaskOrBranchValue(HexID As String, ColumnName As String, ByVal ReadWhereForBranches As QDVWBS.WhereInWBSBranches,
                                  Optional ByRef ErrorNumber As Integer = 0,
                                  Optional ByRef ErrorMessage As String = "") As Object

    ''' <summary>
    ''' This function selects cosen row and Set a value in the estimate
    ''' </summary>
    ''' <param name="HexID">Hexadecimal id of selected Task</param>
    ''' <param name="ColumnName">Match with database field</param>
    ''' <param name="NewValue">value (for text, do Not put it into quoting marks)</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.ITask.SetFieldValue instead.")>
    Sub SetWBSFieldValue(HexID As String, ColumnName As String, NewValue As Object, Optional ByRef ErrorNumber As Integer = 0,
                         Optional ByRef ErrorMessage As String = "", Optional WriteWhereForBranches As QDVWBS.WhereInWBSBranches = QDVWBS.WhereInWBSBranches.Auto)

    ''' <summary>
    ''' This function sets the title of selected column
    ''' </summary>
    ''' <param name="ColumnName">Match with database field</param>
    ''' <param name="Formula">formula To use As the title of the field</param>
    ''' <param name="WhichRow">WBS_TITLE_LINE_LOW_CELL Or WBS_TITLE_LINE_MEDIUM_CELL, row in which you want To write the value</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.SetColumnTitle instead.")>
    Sub SetWBSColumnTitle(ColumnName As String, Formula As String, WhichRow As QDVAPIFunctions.WBSTitleRow, Optional ByRef ErrorNumber As Integer = 0,
                          Optional ByRef ErrorMessage As String = "")

    ''' <summary>
    ''' This function select cosen row And take all specified values from DB
    ''' </summary>
    ''' <param name="HexID">Hexadecimal id of selected Task</param>
    ''' <param name="ColumnIDs">columns that have to be get from the DB</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>take specific values from DB</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.ITask.GetFieldsValuesFromDb instead.")>
    Function GetWBSFieldsValues(HexID As String, ColumnIDs As List(Of String), Optional ByRef ErrorNumber As Integer = 0,
                                Optional ByRef ErrorMessage As String = "") As Dictionary(Of String, Object)

    ''' <summary>
    ''' This function select cosen row And Set specified values from DB
    ''' </summary>
    ''' <param name="HexID">Hexadecimal id of selected Task</param>
    ''' <param name="ColumnNamesWithValues">columns that have to be set into the DB</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.ITask.SetFieldsValuesToDb instead.")>
    Sub SetWBSFieldsValues(HexID As String, ColumnNamesWithValues As Dictionary(Of String, Object),
                           Optional ByRef ErrorNumber As Integer = 0,
                           Optional ByRef ErrorMessage As String = "")

    ''' <summary>
    ''' This function deletes a row from the minute array
    ''' </summary>
    ''' <param name="HexID">ID of the minute to delete</param>
    ''' <param name="RowToDeleteFrom"></param>
    ''' <param name="NumberOfRows"></param>
    ''' <param name="RecalcTask"></param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IMinute.DeleteRow instead.")>
    Sub DeleteRowFromMinute(HexID As String, RowToDeleteFrom As Integer, Optional NumberOfRows As Integer = 1, Optional RecalcTask As Boolean = True, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")

    ''' <summary>
    ''' This function adds a row to the minute array
    ''' </summary>
    ''' <param name="HexID">ID of the minute to modify</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IMinute.InsertRows instead.")>
    Sub InsertRowsIntoMinute(HexID As String, RowToInsertAfter As Integer, Optional NumberOfRows As Integer = 1, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")

    ''' <summary>
    ''' This function set values in the minute identified by its ID at the line LineNr
    ''' </summary>
    ''' <param name="HexID">ID of the minute to modify</param>
    ''' <param name="LineNr">Row to be written</param>
    ''' <param name="ColumnNamesWithValues">Names of the columns and their values</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IMinute.SetFieldValue instead.")>
    Sub SetMinutesFieldValue(HexID As String, LineNr As Integer, ColumnNamesWithValues As Dictionary(Of String, Object))

    ''' <summary>
    ''' This function set a single value in the minute identified by its ID at the line LineNr
    ''' </summary>
    ''' <param name="HexID">ID of the minute to modify</param>
    ''' <param name="LineNr">Row to be written</param>
    ''' <param name="ColumnName">Names of the columns</param>
    ''' <param name="NewValue">Values</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IMinute.SetFieldValue instead.")>
    Sub SetMinutesFieldValue(HexID As String, LineNr As Integer, ColumnName As String, NewValue As Object)

    ''' <summary>
    ''' This function read a value in the minute identified by its ID at the line LineNr
    ''' </summary>
    ''' <param name="HexID">ID of the minute to modify</param>
    ''' <param name="LineNr">Row to be written</param>
    ''' <param name="ColumnName">Names of the columns</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IMinute.GetFieldValue instead.")>
    Function GetMinuteFieldValue(HexID As String, LineNr As Integer, ColumnName As String) As Object

    ''' <summary>
    ''' This function gets a data structure giving the tasks and percent of these tasks in the Gant assigned to minute row LineNr
    ''' </summary>
    ''' <param name="HexID">ID of the minute to read</param>
    ''' <param name="LineNr">Row to be read</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IMinute.GetMultipleTaskInGanttAssignation instead.")>
    Function GetMultipleTaskInGanttAssignation(HexID As String, LineNr As Integer, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As QDVAPIFunctions.GanttTasksAssignation

    ''' <summary>
    ''' This function gets the number of rows of a minute
    ''' </summary>
    ''' <param name="HexID">ID of the minute to read</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IMinute.GetRowsCount instead.")>
    Function GetMinuteRowsCount(HexID As String) As Integer

    ''' <summary>
    ''' This values of the minute are updated directly from the database in which the minute is linked
    ''' </summary>
    ''' <param name="HexIndex">HexID, task index As returned by Function GetHexIDDepthLevel</param>
    ''' <param name="FromRow">row number from which to start updating values For fields that are linked To a column of a database</param>
    ''' <param name="ToRow">row number To which to stop updating values for fields that are linked To a column of a database</param>
    ''' <param name="FieldsToBeUpdated">STRING_LIST_SPARATOR separated list of fields that will get updated If they are linked To a column of a database Or Null So that all columns will be updated </param>
    ''' <param name="CheckFields">STRING_LIST_SPARATOR separated list of fields that will be used For checking For equality Or Null if a resancync will be processed</param>
    ''' <param name="RestrictToDatabases">if not nothing, is a list of databases ID. Only databases where the ID is found in this list will be considered for update.</param>
    ''' <param name="ErrorMessage"></param>
    ''' <returns>ErrorCode.NoProblem If no error</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IMinute.UpdateRowsFromDatabases instead.")>
    Function UpdateRowsFromDatabases(HexIndex As String, FromRow As Integer, ToRow As Integer, FieldsToBeUpdated As List(Of String), Optional CheckFields As List(Of String) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing, Optional ByRef ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' This function retrieve values from an array of minutes
    ''' </summary>
    ''' <param name="HexID">ID of the minutes to read</param>
    ''' <param name="FromRow">Row from which to start reading data</param>
    ''' <param name="ToRow">Row at which to end reading data</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IMinute.GetFieldsValues instead.")>
    Function GetMinuteFieldsValues(HexID As String, FromRow As Integer, ToRow As Integer, ColumnNames As List(Of String), Optional CollapsedSets As Boolean = False, Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Dictionary(Of String, Dictionary(Of Integer, Object))

    ''' <summary>
    ''' This function insert a column in the workbook if none exist with the same ColumnID
    ''' </summary>
    ''' <param name="ColumnID">ID of the column to insert</param>
    ''' <param name="BeforeColumn">index of the column before which the new column has To be inserted; default: at begining</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WbsFunctionsApi.CannotFindColumn(= 188)
    ''' WbsFunctionsApi.CannotWriteToWorksheet(= 73)
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.InsertColumnIntoWorkbook instead.")>
    Function InsertWBSColumnIntoWorkbook(ColumnID As String, Optional BeforeColumn As Integer = 0, Optional ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' This function sets the permissions of the columns: workbook protection must have been removed
    ''' </summary>
    ''' <param name="ColumnNumber">Number of the column that will have it's permission updated</param>
    ''' <param name="AllowBranches">permission to write into a lowest level task</param>
    ''' <param name="AllowMinutes">permission to write into a minute</param>
    ''' <param name="AllowTotals">permission to write into a total</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WbsFunctionsApi.CannotFindColumn(= 188)
    ''' WbsFunctionsApi.CannotWriteToWorksheet(= 73)
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.SetPermissionsOfColumn instead.")>
    Function SetPermissionsOfWBSColumn(ColumnNumber As Integer, AllowBranches As Boolean, AllowMinutes As Boolean, AllowTotals As Boolean, Optional ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' This function set a column description, workbook protection must have been removed
    ''' </summary>
    ''' <param name="ColumnNumber">Number of the column as if reading from colunm A, B...</param>
    ''' <param name="Description">Description of the column</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WbsFunctionsApi.CannotFindColumn(= 188)
    ''' WbsFunctionsApi.CannotWriteToWorksheet(= 73)
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.SetColumnDescription instead.")>
    Function SetWBSColumnDescription(ColumnNumber As Integer, Description As String, Optional ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' This function set a column invisible, workbook protection must have been removed
    ''' </summary>
    ''' <param name="ColumnNumber">column number starting from 1 for column Named WBS_COLUMN_ID</param>
    ''' <param name="IsCurrentlyVisible">False if the column must be hidden, True if the column must be displayed</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WbsFunctionsApi.CannotFindColumn(= 188)
    ''' WbsFunctionsApi.CannotWriteToWorksheet(= 73)
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.SetColumnVisibility instead.")>
    Function SetWBSColumnVisibility(ColumnNumber As Integer, IsCurrentlyVisible As Boolean, Optional ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' This function set column to be copied to the QUANTITY column in the minutes, workbook protection must have been removed
    ''' </summary>
    ''' <param name="ColumnID">ID of the column To hide OR Resume copy from the layout</param>
    ''' <param name="CopyToQuantity">flags to indicate a value must be copied to the quantity of the minutes when the CopyToLayout function is called</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WbsFunctionsApi.CannotFindColumn(= 188)
    ''' WbsFunctionsApi.CannotWriteToWorksheet(= 73)
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.SetColumnCopyToQuantityFlag instead.")>
    Function SetWBSColumnCopyToQuantityFlag(ColumnID As String, CopyToQuantity As Boolean, Optional ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' This function Set a column invisible, workbook protection must have been removed
    ''' </summary>
    ''' <param name="ColumnID">ID of the column to hide OR Resume the copy of from the layout</param>
    ''' <param name="VisibleInEstimate"></param>
    ''' <param name="VisibleInProgress"></param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WbsFunctionsApi.CannotFindColumn(= 188)
    ''' WbsFunctionsApi.CannotWriteToWorksheet(= 73)
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.SetColumnVisibleMode instead.")>
    Function SetWBSColumnVisibleMode(ColumnID As String, VisibleInEstimate As Boolean, VisibleInProgress As Boolean, Optional ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' This function gets the headings of a column of the WBS
    ''' </summary>
    ''' <param name="FieldMnemonic">ID of the column</param>
    ''' <param name="Version"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.GetColumnHeading instead.")>
    Function GetHeadingsInWBS(FieldMnemonic As String, Optional Version As Integer = 0) As QDVAPIFunctions.WBSHeadings

    ''' <summary>
    ''' This values of the minute are updated directly from the database in which the minute is linked
    ''' </summary>
    ''' <returns>ErrorCode.NoProblem if there is no error, this value if different in other case</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.RemoveAllLinksToDatabaseOfEstimate instead.")>
    Function RemoveAllLinksToDatabaseOfTheEstimate(Optional ByVal RemoveDBOfEstimateAfterward As Boolean = False, Optional ByVal WithMessages As Boolean = True,
                                                   Optional ByVal ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' This function copies also totals, branches and minutes but NOT overhead table
    ''' </summary>
    ''' <param name="ColumnName">Name of the column for which all values are to be changed</param>
    ''' <param name="Value">Value to be put into all selected values</param>
    ''' <param name="WriteToBranchesToo">If true, write values globally for the column to the lowest task of each branch, if false, do not touch branches</param>
    ''' <param name="WriteWhereForBranches"> default: automatically write in the correct locations for each branch (totals).</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.SetValueToWholeColumn instead.")>
    Sub SetValueToWholeWBSColumn(ColumnName As String, Value As Object,
                                 Optional ByVal WriteToBranchesToo As Boolean = True, Optional ByVal WriteWhereForBranches As QDVWBS.WhereInWBSBranches = QDVWBS.WhereInWBSBranches.Auto,
                                 Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")

    ''' <summary>
    ''' Sums the columns globally for the estimate and saves the result in TargetColumnName
    ''' </summary>
    ''' <param name="ColumnNamesToSum">List Of columns To be summed separated by |$|</param>
    ''' <param name="TargetColumnName">Column that will get the result value of the minutes, must be filled previously with copy function</param>
    ''' <param name="SumAlsoBranches">True if the values for each branches must be copied</param>
    ''' <param name="SumWhereForBranches">Default: automatically copy in the correct locations for each branch (totals),
    '''  alternatives: write values to the lowest task of each branch OR write on the same task as the field was read</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.SumColumnsGlobally instead.")>
    Sub SumWBSColumnsGlobally(ByVal ColumnNamesToSum As String, ByVal TargetColumnName As String,
                              Optional ByVal SumAlsoBranches As Boolean = True, Optional ByVal SumWhereForBranches As QDVWBS.WhereInWBSBranches = QDVWBS.WhereInWBSBranches.Auto,
                              Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")

    ''' <summary>
    ''' this function copies also totals branches and minute, but NOT overhead table
    ''' Its MicroLanguage macro name is copyWholeColumnValues.
    ''' </summary>
    ''' <param name="SourceColumnName">ID as seen in the QUANTITY Settings Of the column from which the values will be copied</param>
    ''' <param name="TargetColumnName">ID as seen in the QUANTITY Settings Of the column in which the values will be copied</param>
    ''' <param name="WriteToBranchesToo">If true, write values globally for the column to the lowest task of each branch, if false, do not touch branches</param>
    ''' <param name="WriteWhereForBranches">default: automatically write in the correct locations for each branch (totals).</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns></returns>
    ''' <remarks>source column freezed</remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.CopyWholeColumnValues instead.")>
    Sub CopyWholeWBSColumnValues(ByVal SourceColumnName As String, ByVal TargetColumnName As String,
                                 Optional ByVal WriteToBranchesToo As Boolean = True, Optional ByVal WriteWhereForBranches As QDVWBS.WhereInWBSBranches = QDVWBS.WhereInWBSBranches.Auto,
                                 Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "")

    ''' <summary>
    ''' Creates Word document using provided source and target file pathes. Also, allows to execute
    ''' previously specified macro.
    ''' </summary>
    ''' <param name="SourceFile">Template file path</param>
    ''' <param name="TargetFile">Target file path</param>
    ''' <param name="RenderThroughWordAnyway">Some templates are failing if you don't use MS Word to render them; so even if the file is DOCX, if this argument is true,
    ''' the file is rendered with MS Word</param>
    ''' <param name="MacroToBeExecuted">Macro to be executed after creation of document</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WordTemplateExtractionApi.CannotCreateOutputFolder (= 123) if the full path of output file cannot be created,
    ''' CannotSaveWordTemplates (= 52) if the template file cannot be created (because the directory does not exist or is read-only for example)
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.CreateWordDocument instead.")>
    Function CreateWordDocument(ByVal SourceFile As String, ByVal TargetFile As String,
                                Optional ByVal RenderThroughWordAnyway As Boolean = False, Optional ByVal MacroToBeExecuted As String = "", Optional ByVal ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' extract one template Of the estimate to its path Or to a temporaty folder
    ''' </summary>
    ''' <param name="NameOfWordTemplate">Template name</param>
    ''' <param name="FullPathToOutputFile">Output filepath</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WordTemplateExtractionApi.CannotLockWorkbook (= 54) If the API couldn't lock the template
    ''' WordTemplateExtractionApi.CannotSaveWordTemplates (= 52) if the template file cannot be created(because the directory does Not exist Or Is read-only For example)
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.ExtractWordTemplate instead.")>
    Function ExtractWordTemplate(ByVal NameOfWordTemplate As String, ByVal FullPathToOutputFile As String, Optional ByVal ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' empty completely the estimate, and Set it As Of version 0
    ''' and optionally empty the database of the estimate
    ''' </summary>
    ''' <param name="EmptyDatabaseOfTheEstimate">if true, empties also the DB of the estimate</param>
    ''' <param name="EmptyOverheadCostsTask">if true, empties also the Overhead Costs task</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.EmptyCompleteEstimate instead.")>
    Function EmptyCompleteEstimate(Optional ByVal EmptyDatabaseOfTheEstimate As Boolean = False,
                                   Optional ByVal EmptyOverheadCostsTask As Boolean = False, Optional ByRef ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' Push a new version of the estimate
    ''' </summary>
    ''' <param name="ClosingComment"></param>
    ''' <param name="OpeningComment"></param>
    ''' <param name="SaveBoQ"></param>
    ''' <param name="SaveWordTemplates">defaut False, set True to save templates</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimate.PushNewVersion instead.")>
    Function PushNewVersion(Optional ByVal ClosingComment As String = "", Optional ByVal OpeningComment As String = "",
                            Optional ByVal SaveBoQ As Boolean = True, Optional ByVal SaveWordTemplates As Boolean = False,
                            Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean

    ''' <summary>
    ''' Push a new progress of the estimate
    ''' </summary>
    ''' <param name="ClosingComment"></param>
    ''' <param name="OpeningComment"></param>
    ''' <param name="SaveBoQ"></param>
    ''' <param name="SaveWordTemplates">defaut False, set True to save templates</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimate.PushNewProgress instead.")>
    Function PushNewProgress(Optional ByVal ClosingComment As String = "", Optional ByVal OpeningComment As String = "",
                             Optional ByVal SaveBoQ As Boolean = True, Optional ByVal SaveWordTemplates As Boolean = False,
                             Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean

    ''' <summary>
    ''' freeze current version Of the entire estimate,
    ''' this Function forbids modifications To Set, task, minute values and overhead tables,
    ''' meanwhile still allowing to Do modifications On selling price calculation globally
    ''' </summary>
    ''' <param name="ClosingComment">a comment that is put in the history When the estimate Is frozen; language-dependant call</param>
    ''' <param name="ErrorNumber">Zero: no error occurred, non Null: an error occured</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimate.FreezeCurrentVersion instead.")>
    Function FreezeCurrentVersion(Optional ByVal ClosingComment As String = "", Optional ByRef ErrorNumber As Integer = 0, Optional ByRef ErrorMessage As String = "") As Boolean

    ''' <summary>
    ''' indicate that the version has been freeze permanently if True
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimate.IsCurrentVersionFrozen instead.")>
    Function IsCurrentVersionFrozen() As Boolean

    ''' <summary>
    ''' indicate if is progress
    ''' </summary>
    ''' <returns>0 if is estimate, 1 if is progress</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.IsProgress instead.")>
    Shadows Function IsProgress() As Integer

    ''' <summary>
    ''' Set value to all minutes satisfying restrain conditions
    ''' </summary>
    ''' <param name="IdentifyFields"></param>
    ''' <param name="Updatefields"></param>
    ''' <param name="Excludefields"></param>
    ''' <param name="ComputeRowsDirectly">set computations in SubTotal directly</param>
    ''' <returns>Number of minutes updated</returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.SetMinuteFieldValueUponCriteria instead.")>
    Function SetMinuteFieldValueUponCriteria(ByVal IdentifyFields As Dictionary(Of String, Object),
                                             ByVal Updatefields As Dictionary(Of String, Object),
                                             Optional ByVal Excludefields As Dictionary(Of String, Object) = Nothing,
                                             Optional ComputeRowsDirectly As Boolean = False,
                                             Optional ByRef ErrorMessage As String = "",
                                             Optional ByRef ErrorNumber As Integer = 0) As Integer

    ''' <summary>
    ''' Put the estimate in usage as set of each item
    ''' </summary>
    ''' <param name="PreserveSets">put the references of the minute in a list</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.MakeGroupsSets instead.")>
    Function MakeGroupsSets(PreserveSets As Boolean, Optional ByVal ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' Remove all rows having no selling price; must be used just after a call to ComputeUp
    ''' </summary>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.RemoveAllRowsHavingNoSellingPrice instead.")>
    Function RemoveAllRowsHavingNoSellingPrice(Optional ByVal ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' Set a column invisible, workbook protection must have been removed
    ''' </summary>
    ''' <param name="ColumnID">ID of the column to hide OR Resume the copy of from the layout</param>
    ''' <param name="VisibleInEstimate"></param>
    ''' <param name="VisibleInProgress"></param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WbsFunctionsApi.CannotFindColumn(= 188)
    ''' WbsFunctionsApi.CannotWriteToWorksheet(= 73)
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.SetMinuteColumnVisibleMode instead.")>
    Function SetMinuteColumnVisibleMode(ColumnID As String, VisibleInEstimate As Boolean, VisibleInProgress As Boolean, Optional ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' update minutes according to the values of a particular column
    ''' </summary>
    ''' <param name="UpdateColumnName"></param>
    ''' <param name="NewValue"></param>
    ''' <param name="WhereColumnName"></param>
    ''' <param name="WhereValue"></param>
    ''' <param name="WhereType"></param>
    ''' <param name="WhereIsCaseSensitive"></param>
    ''' <param name="Chapters"></param>
    ''' <param name="ChaptersWhereType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.UpdateMinuteValues instead.")>
    Function UpdateMinuteValues(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As QDVWBS.WhereTypeEnum,
                                WhereIsCaseSensitive As Boolean, Chapters As String, ChaptersWhereType As QDVWBS.WhereTypeEnum) As Boolean


    ''' <summary>
    ''' update minutes according to the values of a particular column
    ''' </summary>
    ''' <param name="UpdateColumnName"></param>
    ''' <param name="NewValue"></param>
    ''' <param name="WhereColumnName"></param>
    ''' <param name="WhereValue"></param>
    ''' <param name="WhereType"></param>
    ''' <param name="WhereIsCaseSensitive"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.UpdateMinuteValues instead.")>
    Function UpdateMinuteValues(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As QDVWBS.WhereTypeEnum,
                                WhereIsCaseSensitive As Boolean) As Boolean

    ''' <summary>
    ''' update minutes according to the values of a particular column
    ''' </summary>
    ''' <param name="UpdateColumnName"></param>
    ''' <param name="NewValue"></param>
    ''' <param name="WhereColumnName"></param>
    ''' <param name="WhereValue"></param>
    ''' <param name="WhereType"></param>
    ''' <param name="WhereIsCaseSensitive"></param>
    ''' <param name="HexID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.UpdateMinuteValues instead.")>
    Function UpdateMinuteValues(UpdateColumnName As String, NewValue As Object, WhereColumnName As String, WhereValue As Object, WhereType As QDVWBS.WhereTypeEnum,
                                WhereIsCaseSensitive As Boolean, HexID As String()) As Boolean

    ''' <summary>
    ''' Update whole estimate from databases
    ''' </summary>
    ''' <param name="FieldsToBeUpdated"></param>
    ''' <param name="CheckFields"></param>
    ''' <param name="RestrictToDatabases">if not Nothing, only the databases in the list will be updated from</param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WbsFunctionsApi.CannotUpdate...
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.UpdateWholeEstimateFromDatabases instead.")>
    Function UpdateWholeEstimateFromDatabases(FieldsToBeUpdated As List(Of String), Optional CheckFields As List(Of String) = Nothing, Optional RestrictToDatabases As List(Of String) = Nothing, Optional ByRef ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' Set VAT rate
    ''' </summary>
    ''' <param name="VATRate"></param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.SetVatRate instead.")>
    Function SetVATRate(VATRate As Double, Optional ByRef ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' set formula in the column Of the minutes, workbook protection must have been removed
    ''' </summary>
    ''' <param name="ColumnID"></param>
    ''' <param name="ColumnFormula"></param>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.SetMinuteColumnFormula instead.")>
    Function SetMinuteColumnFormula(ColumnID As String, ColumnFormula As String, Optional ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' this Is used by OM_ function To get the minute value that Is In the given TaskNr
    ''' </summary>
    ''' <param name="TaskNr">taskNr to look at</param>
    ''' <param name="MinuteLineNr">minute line nr to look at</param>
    ''' <param name="ColumnName">column to get value from</param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IMinute.GetFieldValue instead.")>
    Function GetMinuteValue(TaskNr As String, MinuteLineNr As Integer, ColumnName As String) As String

    ''' <summary>
    ''' copies also totals branches and minute but NO overhead table
    ''' </summary>
    ''' <param name="ID_Of_Column">Refer to the ID row in the WBS (no header or shown name)</param>
    ''' <param name="Value">Value to be put into all selected values</param>
    ''' <param name="AlsoBranches"></param>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IWbs.SetValueToWholeColumn instead.")>
    Sub SetValueToWholeWBSColumn(ID_Of_Column As String, Value As Object,
                                 Optional AlsoBranches As Integer = 0)

    ''' <summary>
    ''' MicroLanguage entry point for the previous function
    ''' </summary>
    ''' <param name="ID_Of_Column">Refer to the ID row in the WBS (no header or shown name)</param>
    ''' <param name="Value">Value to be put into all selected values</param>
    ''' <param name="AlsoBranches"></param>
    ''' <remarks></remarks>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use Qdv.UserApi.IWbs.SetValueToWholeColumn instead.")>
    Sub SetValueToWholeWBSColumnForMicroLanguage(ID_Of_Column As String, Value As Object,
                                                 Optional AlsoBranches As Integer = 0)

    ''' <summary>
    ''' Remove Total mode and formula everywhere in the estimate
    ''' </summary>
    ''' <param name="ErrorMessage">Empty string if no error, Message explaining the error in the other case</param>
    ''' <returns>
    ''' WbsFunctionsApi.CannotRemoveLink...
    ''' </returns>
    ''' <remarks></remarks>
    <Obsolete("Use Qdv.UserApi.IEstimateVersion.RemoveTotalModeEverywhere instead.")>
    Function RemoveTotalModeEverywhere(Optional ByRef ErrorMessage As String = "") As Integer

    ''' <summary>
    ''' Forces values to be recalculated
    ''' </summary>
    ''' <param name="DontRefreshMinutesAndWBSLayouts"></param>
    Shadows Sub RefreshAll(Optional DontRefreshMinutesAndWBSLayouts As Boolean = False)

    ''' <summary>
    ''' Loads the data of all minutes of a branch in a cache
    ''' </summary>
    ''' <param name="TaskHexID"></param>
    ''' <returns></returns>
    Function PreLoadAllMinuteForABranch(TaskHexID As String) As Boolean

    ''' <summary>
    ''' Gets the largest description found for a reference
    ''' </summary>
    ''' <param name="Reference"></param>
    ''' <returns></returns>
    Shadows Function GetLargestDescriptionForReference(Reference As String) As String

    ''' <summary>
    ''' Sets a value to a whole column of all minutes
    ''' </summary>
    ''' <param name="ID_Of_Column"></param>
    ''' <param name="Value"></param>
    Shadows Sub SetValueToWholeMinuteColumn(ID_Of_Column As String, Value As Object)

    ''' <summary>
    ''' MicroLanguage entry point for MakeGroupsSets
    ''' </summary>
    ''' <param name="PreserveSets"></param>
    Sub MakeGroupsSetsFromMicroLanguage(PreserveSets As Integer)

    ''' <summary>
    ''' MicroLanguage entry point for RemoveAllRowsHavingNoSellingPrice
    ''' </summary>
    Sub RemoveAllRowsHavingNoSellingPriceFromMicroLanguage()

End Interface
