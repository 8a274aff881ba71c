' Reads a workbook chosen by BoqWorkbookType, either whole as a read-only copy shaped by
' WorkbookParameters, or one cell by row and column or by range reference.
Imports SpreadsheetGear

Public Interface IBoq
    Function GetReadOnlyCopyOfWorkbook(WhichWorkbook As BoqWorkbookType, wbParameters As WorkbookParameters) As IWorkbook
    Function GetCellValueFromWorkbook(WhichWorkbook As BoqWorkbookType, WorksheetName As String, RowNumber As Integer, ColumnNumber As Integer) As Object
    Function GetCellValueFromWorkbook(WhichWorkbook As BoqWorkbookType, WorksheetName As String, RangeReference As String) As Object
End Interface
