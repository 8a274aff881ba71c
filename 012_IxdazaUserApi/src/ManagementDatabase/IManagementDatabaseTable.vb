' Common part of management database tables: name, ID, owning database, estimate-table flag,
' column mappings, a read-only workbook copy, and Save.
Imports System.Collections.Generic
Imports SpreadsheetGear

Namespace ManagementDatabase
Public Interface IManagementDatabaseTable

    ReadOnly Property Name As String
    ReadOnly Property ID As Integer

    ReadOnly Property Database As IManagementDatabase

    ReadOnly Property IsEstimateTable As Boolean

    ReadOnly Property Columns As IEnumerable(Of IManagementDatabaseColumnMapping)

    Function GetReadOnlyCopyOfWorkbook(ByVal wbParameters As WorkbookParameters) As IWorkbook

    Sub Save()

End Interface
End Namespace
