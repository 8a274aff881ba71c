' Describes one WBS task. It sits in a tree through ParentTask, SubTasks and DepthLevel, owns a
' minute and WBS variables, and reads or writes field values by column name, with
' PositionInWbsBranch choosing where in a branch. Comment rows are read as an ITaskCommentRows
' list and written back with SetCommentRows.
Imports SpreadsheetGear


#Region "ITask & ITaskCommentRows components"

''' <summary>
''' Represents a task of the WBS
''' </summary>
Public Interface ITask
    ReadOnly Property Kind As TaskKind
    ''' <summary>
    ''' HexID and Guid are the keys that IScenario.GetValueForTaskByHexID and GetValueForTaskByGuid
    ''' accept.
    ''' </summary>
    ReadOnly Property HexID As String
    ReadOnly Property DepthLevel As Integer
    ReadOnly Property Wbs As IWbs
    ReadOnly Property ParentTask As ITask
    ReadOnly Property SubTasks As IList(Of ITask)
    ReadOnly Property Minute As IMinute
    ReadOnly Property WbsVariables As IWbsVariables
    ReadOnly Property Guid As String
    Function CreateNewSubTask() As ITask
    Sub DeleteTask(Optional AllowMoveDataUp As Boolean = False, Optional AutoRenumbering As Boolean = True)
    Function GetFieldValue(ColumnName As String, ReadWhereForBranches As PositionInWbsBranch) As Object
    Function GetFieldsValuesFromDb(ColumnIDs As List(Of String)) As Dictionary(Of String, Object)
    Sub SetFieldsValuesToDb(ColumnNamesWithValues As Dictionary(Of String, Object))
    Sub SetFieldValue(ColumnName As String, NewValue As Object, Optional WriteWhereForBranches As PositionInWbsBranch = PositionInWbsBranch.Auto)
    Function GetBlob(columnName As String) As Byte()
    Sub StoreBlob(columnName As String, blob As Byte())
    Function GetCommentRows() As ITaskCommentRows
    Sub SetCommentRows(rows As ITaskCommentRows)
End Interface

#End Region
