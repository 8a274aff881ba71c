''' <summary>
''' Values are implicit from 0, so an unset variable holds WBSPrices.
''' </summary>
Public Enum ForceSellingPricesKind
    WBSPrices
    WBSIncidence
    MinutesPrices
    MinutePricesWithGroups
End Enum
