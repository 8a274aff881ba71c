' Gives access to the overhead workbook of an estimate version. Callers can take and release a
' lock on it, get the workbook or a read-only copy, and read single cells either by row and column
' numbers or by a range reference. Currency rates are read and replaced as a dictionary keyed by
' String, and SetCurrencyRates returns an Integer.
Imports System.ComponentModel
Imports SpreadsheetGear
Imports Ixdaza.UserApi.Fields
Imports Ixdaza.UserApi.DistributionCurves


#Region "Interface IOverhead"


''' <summary>
''' Represents overhead components of a specific estimate version (EC1, EC2, ...)
''' </summary>
Public Interface IOverhead
    Function GetLockOnWorkbook() As Boolean
    Function ReleaseLockOnWorkbook() As Boolean
    Function GetWorkbook() As IWorkbook
    Function GetReadOnlyCopyOfWorkbook(wbParameters As WorkbookParameters) As IWorkbook
    Function GetCellValueFromWorkbook(WorksheetName As String, RowNumber As Integer, ColumnNumber As Integer) As Object
    Function GetCellValueFromWorkbook(WorksheetName As String, RangeReference As String) As Object
    Function GetCurrencyRates() As Dictionary(Of String, Double)
    Function SetCurrencyRates(CurrencyRates As Dictionary(Of String, Double)) As Integer
    Function GetCurrencyOfEstimate() As String
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use IOverhead.EnsureAllSheetsRefreshed instead.")>
    Sub RefreshPlannerAndCashDataSheets()
    ''' <summary>
    ''' Replacement named by the Obsolete RefreshPlannerAndCashDataSheets.
    ''' </summary>
    Sub EnsureAllSheetsRefreshed()
End Interface

#End Region
