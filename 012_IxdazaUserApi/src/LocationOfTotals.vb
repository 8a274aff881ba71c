''' <summary>
''' TotalsOnTop is implicitly 0, although GetFullData defaults to TotalsBelowChapters.
''' </summary>
Public Enum LocationOfTotals
    TotalsOnTop
    TotalsBelowChapters
    ' Names the user API implementation (014) uses for these values.
    Visible = TotalsBelowChapters
    NewLocation = TotalsBelowChapters
    Collapsed = TotalsOnTop
End Enum
