''' <summary>
''' Values are implicit from 0, so an unset variable holds WBSPrices.
''' </summary>
Public Enum ForceSellingPricesKind
    WBSPrices
    WBSIncidence
    MinutesPrices
    MinutePricesWithGroups
    ' Names the user API implementation (014) uses for these values.
    AllTotals = WBSPrices
    EntireEstimate = WBSIncidence
    AllMinutes = MinutesPrices
    SelectedMinutes = MinutePricesWithGroups
End Enum
