Public Enum PositionInWbsBranch
    ''' <summary>
    ''' Auto is 0 and is the default branch position in IWbs column writes.
    ''' </summary>
    Auto
    Top
    Bottom
End Enum
