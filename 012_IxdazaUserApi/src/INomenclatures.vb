' Describes a nomenclatures recordset. ColumnMappings and the two GetAvailableColumns lists
' provide IColumnMapping entries, GetProperties returns NomenclaturesProperties, and GetWorkbook
' renders a workbook from such properties, with optional scope, formula, font, grid-line and
' header-colour settings.
Imports SpreadsheetGear


#Region "INomenclatures"

''' <summary>
''' Represents a nomenclatures recordset
''' </summary>
''' <remarks></remarks>
Public Interface INomenclatures
    Property ColumnMappings As List(Of IColumnMapping)
    Function GetProperties() As NomenclaturesProperties
    Function GetAvailableColumnsForGrouping() As List(Of IColumnMapping)
    Function GetAvailableColumnsForSorting() As List(Of IColumnMapping)
    Sub Refresh()
    Function GetWorkbook(properties As NomenclaturesProperties, Optional Scope As String = "001000000000000000000000", Optional WithFormulas As Boolean = False, Optional FontName As String = "Calibri", Optional FontSize As Integer = 11, Optional ShowGridLines As Boolean = True, Optional HeadColor As Integer = 13619151) As IWorkbook
    Function GetReadOnlyCopyOfWorkbook(wbParameters As WorkbookParameters) As IWorkbook
End Interface

#End Region
