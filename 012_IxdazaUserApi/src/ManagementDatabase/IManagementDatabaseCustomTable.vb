' User-defined table of the management database. Each table can have a parent table and a child
' table, and rows are inserted under a parent row GUID and found by their own GUID or by parent.
Imports System.Collections.Generic
Imports SpreadsheetGear

Namespace ManagementDatabase
Public Interface IManagementDatabaseCustomTable
    Inherits IManagementDatabaseTable

    ReadOnly Property Rows As IEnumerable(Of IManagementDatabaseTableRow)

    ReadOnly Property ParentTable As IManagementDatabaseCustomTable
    ReadOnly Property ChildTable As IManagementDatabaseCustomTable

    Function InsertRow(ByVal parentRowGuid As String) As IManagementDatabaseTableRow
    Sub DeleteRow(ByVal rowGuid As String)

    ' rows helpers
    Function GetAllRowGuids() As IEnumerable(Of String)
    Function GetRow(ByVal rowGuid As String) As IManagementDatabaseTableRow
    Function GetRowsForParentRow(ByVal parentRowGuid As String) As IEnumerable(Of IManagementDatabaseTableRow)

End Interface
End Namespace
