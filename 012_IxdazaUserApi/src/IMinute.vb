' Describes the rows of one task's minute. Callers read and write field values by row number and
' field mnemonic; they insert, delete, clear and group rows; and they store blobs and set images
' per row. Task links back to the owning WBS task, which reaches this object through ITask.Minute.
' The range calls take a first row and a last row, while DeleteRow takes a first row and a count,
' with rowsCount defaulting to 1 and recalcTask to True.
Imports SpreadsheetGear
Imports Ixdaza.CommonApi.SetImageManagement
Imports Ixdaza.UserApi.Fields
Imports Ixdaza.UserApi.DistributionCurves


#Region "User API - Minute"

''' <summary>
''' Represents the minute data available for an estimate under the form of a structured object
''' </summary>
''' <remarks></remarks>
Public Interface IMinute
    ReadOnly Property Task As ITask
    Sub DeleteRow(firstRow As Integer, Optional rowsCount As Integer = 1, Optional recalcTask As Boolean = True)
    Sub ClearRowValues(row As Integer)
    ''' <summary>
    ''' The result is a String-keyed dictionary of Integer-keyed dictionaries, which matches the
    ''' fieldNames list and the firstRow-to-lastRow range; collapsedSets defaults to False.
    ''' </summary>
    Function GetFieldsValues(firstRow As Integer, lastRow As Integer, fieldNames As List(Of String), Optional collapsedSets As Boolean = False) As Dictionary(Of String, Dictionary(Of Integer, Object))
    Function GetFieldValue(row As Integer, fieldMnemonic As String) As Object
    Function GetRowsCount() As Integer
    Function GetFullData() As DataTable
    Sub InsertRows(rowToInsertAfter As Integer, Optional rowsCount As Integer = 1)
    ''' <summary>
    ''' pathNumber is the same Integer path number as in IIxdazaEnvironment.GetDatabasePath.
    ''' </summary>
    Sub InsertSetAtRow(pathNumber As Integer, databaseName As String, row As Integer, setReference As String, setQuantity As Double)
    ''' <summary>
    ''' The overload below writes several fields of one row in one call from a mnemonic-to-value
    ''' dictionary.
    ''' </summary>
    Sub SetFieldValue(row As Integer, fieldMnemonic As String, value As Object)
    Sub SetFieldValue(row As Integer, fieldValues As Dictionary(Of String, Object))
    ''' <summary>
    ''' fileName is ByRef, so the caller can read it after the call; StoreBlob takes the same name
    ''' as an optional input.
    ''' </summary>
    Function GetBlob(row As Integer, fieldMnemonic As String, Optional ByRef fileName As String = "") As Byte()
    Sub StoreBlob(row As Integer, fieldMnemonic As String, blob As Byte(), Optional fileName As String = "")
    ''' <summary>
    ''' Uses the same where arguments as IEstimateVersion.UpdateMinuteValues, limited to this
    ''' minute, and returns a Boolean.
    ''' </summary>
    Function UpdateValuesConditionally(fieldToUpdate As String, value As Object, whereField As String, whereValue As Object, whereType As WhereConditionType, whereIsCaseSensitive As Boolean) As Boolean
    Sub UpdateRowsFromDatabases(firstRow As Integer, lastRow As Integer, fieldsToUpdate As List(Of String), Optional identifierFields As List(Of String) = Nothing, Optional allowedDatabases As List(Of String) = Nothing)
    Function GetMultipleTaskInGanttAssignation(row As Integer) As IGanttTasksAssignation

#Region "SetImageAsObject - High level MinutesFields"
    ''' <summary>
    ''' Three views of the same row's set image: its type, an InputFieldsFromSetImage object and a
    ''' workbook. StoreSetImageAsObject writes the object form back.
    ''' </summary>
    Function GetTypeOfSetImage(row As Integer) As SetImageType
    Function GetSetImageAsObject(row As Integer) As InputFieldsFromSetImage
    Function GetSetImageAsWorkbook(row As Integer) As IWorkbook
#End Region

    Sub GroupRows(firstRow As Integer, lastRow As Integer)
    Sub UngroupRows(firstRow As Integer, lastRow As Integer)
    Sub StoreSetImageAsObject(row As Integer, inputFields As InputFieldsFromSetImage)
End Interface

#End Region
