''' <summary>
''' Values are explicit from 0. OverheadOnly is therefore also the value of any unset variable.
''' </summary>
Public Enum CalculationMode
    OverheadOnly = 0
    OverheadAndFactors = 1
    FixedFactors = 2
    CalculatedFactors = 3
    ' Names the user API implementation (014) uses for these values.
    NoMargin = OverheadOnly
    WithDiscount = OverheadAndFactors
    WithMargin = FixedFactors
    Gross = CalculatedFactors
End Enum
