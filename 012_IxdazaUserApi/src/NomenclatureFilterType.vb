''' <summary>
''' Nomenclature row filters numbered 1 to 8, from costed articles with quantity to all rows.
''' </summary>
Public Enum NomenclatureFilterType
    ArticlesWithCostAndQuantity = 1
    ArticlesFromDatabasesWithQuantity = 2
    AllRowsWithValuesAndQuantities = 3
    AllRowsWithQuantity = 4
    ArticlesWithCost = 5
    ArticlesFromDatabases = 6
    AllRowsWithValues = 7
    AllRows = 8
End Enum
