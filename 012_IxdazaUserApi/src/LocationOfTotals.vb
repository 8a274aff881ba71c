''' <summary>
''' TotalsOnTop is implicitly 0, although GetFullData defaults to TotalsBelowChapters.
''' </summary>
Public Enum LocationOfTotals
    TotalsOnTop
    TotalsBelowChapters
End Enum
