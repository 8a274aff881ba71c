<Flags>
Public Enum WbsSheets
    None = 0
    CondensedWbs = 1
    ExpandedWbs = 2
    ''' <summary>
    ''' Equals CondensedWbs Or ExpandedWbs (1 Or 2 = 3), so HasFlag works on combined values.
    ''' </summary>
    CondensedAndExpandedWbs = 3
    ' Names the user API implementation (014) uses for these values.
    SheetCondensed = CondensedWbs
    SheetExpanded = ExpandedWbs
    MinutesView = CondensedAndExpandedWbs
    ' Names the outside interface (026) uses for these values.
    Condensed = CondensedWbs
    Expanded = ExpandedWbs
    All = CondensedAndExpandedWbs
End Enum
