' Settings object for nomenclatures. GroupBy and SortBy stay Nothing until set, and
' IncludedColumns defaults to Nothing rather than an empty list.
#Region "class"
Public Class NomenclaturesProperties

    Public Property GroupBy As String
    Public Property SortBy As String
    Public Property Filter As NomenclatureFilterType = NomenclatureFilterType.ArticlesWithCostAndQuantity
    Public Property Color As NomenclatureColorMarking = NomenclatureColorMarking.AllColors
    Public Property Mode As NomenclatureMode = NomenclatureMode.GroupedRows
    Public Property IncludeOverheadMinute As Boolean = False
    Public Property IncludedColumns As List(Of String) = Nothing


End Class
#End Region
