' Declares a contract of spreadsheet layout and formatting commands, plus a set of zoom modes;
' neither carries logic of its own.
Option Explicit On
Namespace Quick_Devis.NET
Public Interface ISpecialCommands
    Sub AdaptSpacing()
    Sub SetCalculationOptions(Optional ByVal OldFreeAreaSize As Integer = -1)
    Sub FormatCellsSpecial()
    Sub FormatAllTotalRows()
    Sub InsertColumnsSpecial(ByVal InsertedRange As SpreadsheetGear.IRange, ByVal ColumnID As String)
    Sub UnMergeHeader()
    Sub FillColumnHeaders()
    Sub FillColumnTables()

End Interface

Enum ZoomMode
    ActualSize = 0
    ''' <summary>
    ''' Each value is set explicitly, so reordering members keeps stored numbers; Custom stays 4
    ''' though listed second.
    ''' </summary>
    Custom = 4
    FullPage = 1
    PageWidth = 2
    TwoPages = 3


End Enum
End Namespace
