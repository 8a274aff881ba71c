Namespace Quick_Devis.NET
Partial Public Class clBoq

    ''' <summary>
    ''' The fixed columns of the two sheets of the BoQ workbook that options, forced prices and
    ''' collapsed branches work on. In the expanded sheet: the level of a row (2) and its row in the
    ''' condensed sheet (5, 1-based); rows are moved whole from their first column. In the condensed
    ''' sheet: the native values (the forced expression 6, the selling price per unit 7 and the
    ''' total selling price 8, the cells a price is forced in; the last native column 27) and, beyond, the technical columns: the task index (220, whose
    ''' background keeps the colour mark of the row), the minute flag (221), the level (222), the
    ''' first row of the task (226), its number of rows (227) and the last row of its branch (228)
    ''' in the expanded sheet (1-based), the option flag (229).
    ''' </summary>
    Friend Enum Column
        Realization = 0
        TopLevel = 2
        PositionS = 5
        jsExpression = 6
        UnitPrice = 7
        Total = 8
        currencyLast = 27
        TaskIndexInCondensed = 220
        HistoOutlineInCondensed = 220
        TopLevelInCondensed = 222
        IsAMinute = 221
        ExpandedIndexInCondensed = 226
        QuantityRowsCount = 227
        ExpandedLastChildRowIndexInCondensed = 228
        IsAnOption = 229
    End Enum

End Class
End Namespace
