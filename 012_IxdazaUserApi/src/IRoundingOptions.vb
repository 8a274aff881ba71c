''' <summary>
''' The rounding of an estimate: decimals the minutes round to (-1: none), the rounding of the WBS
''' (a fixed number of decimals, or proportional to the quantity), and the decimals shown for each.
''' </summary>
Public Interface IRoundingOptions
    ReadOnly Property Estimate As IEstimate
    ''' <summary>
    ''' From -1 (no rounding in the minutes) to 4.
    ''' </summary>
    Property MinutesRoundingDecimals As Integer
    ReadOnly Property MinutesDisplayedDecimals As Integer
    Property WbsUsesProportionalRounding As Boolean
    ''' <summary>
    ''' From -6 (to the million) to 4 decimals; used when the rounding is not proportional.
    ''' </summary>
    Property WbsRounding As Integer
    ''' <summary>
    ''' One rounding per quantity threshold (1, 10, 100, ... and above), used when the rounding is
    ''' proportional; setting an item's Rounding writes it to the estimate.
    ''' </summary>
    ReadOnly Property WbsProportionalRoundings As IReadOnlyList(Of WbsProportionalRounding)
    ReadOnly Property WbsDisplayedDecimals As Integer
End Interface
