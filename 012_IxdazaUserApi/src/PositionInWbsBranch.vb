Public Enum PositionInWbsBranch
    ''' <summary>
    ''' Auto is 0 and is the default branch position in IWbs column writes.
    ''' </summary>
    Auto
    Top
    Bottom
    ' Names the user API implementation (014) uses for these values.
    InTheHead = Auto
    entireBranch = Auto
    CurrentTaskOnly = Auto
    CalculationRow = Top
    TotalRow = Bottom
    InTheRow = Bottom
    InBoth = 3
End Enum
