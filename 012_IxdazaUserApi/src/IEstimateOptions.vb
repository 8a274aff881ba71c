#Region "Estimate options"


''' <summary>
''' Represents options of an estimate
''' </summary>
Public Interface IEstimateOptions

    ''' <summary>
    ''' Estimate to which the options are bound
    ''' </summary>
    ''' <value>A <see cref="IEstimate"/> instance</value>
    ''' <returns>A <see cref="IEstimate"/> instance</returns>
    ReadOnly Property Estimate As IEstimate

    ''' <summary>
    ''' Calculation options
    ''' </summary>
    ''' <value>An instance of <see cref="ICalculationOptions"/></value>
    ''' <returns>An instance of <see cref="ICalculationOptions"/></returns>
    ReadOnly Property Calculation As ICalculationOptions

    ReadOnly Property Rounding As IRoundingOptions
End Interface

#End Region
