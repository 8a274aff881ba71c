Namespace DistributionCurves
''' <summary>
''' Explicit values 0 to 4 keep each member's number fixed if the lines are reordered.
''' </summary>
Public Enum DistributionCurveType
    Graphic = 0
    Points = 1
    RelativePercent = 2
    MonthlyPercent = 3
    Peaks = 4
    ' Names the user API implementation (014) uses for the kinds of curves of the estimate.
    None = 5
    PeaksDistributed = 6
    PeaksPresence = 7
    PeaksPercent = 8
    Periods = 9
End Enum
End Namespace
