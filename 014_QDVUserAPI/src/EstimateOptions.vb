' Gives access to an estimate's option groups. Each group is created on first access and then
' cached, and receives both the public and the underlying estimate.
Imports Ixdaza.UserApi
Imports QDAPI

Friend Class EstimateOptions
    Implements IEstimateOptions

    Private underlyingEstimate As QDAPI.Estimate

    Public ReadOnly Property Estimate As IEstimate Implements IEstimateOptions.Estimate
    Private _Calculation As ICalculationOptions = Nothing

    Public ReadOnly Property Calculation As ICalculationOptions Implements IEstimateOptions.Calculation
        Get
            ' Built only once, so every read returns the same object.
            If _Calculation Is Nothing Then _Calculation = New CalculationOptions(Estimate, underlyingEstimate)
            Return _Calculation
        End Get
    End Property

    Private _Rounding As IRoundingOptions = Nothing

    Public ReadOnly Property Rounding As IRoundingOptions Implements IEstimateOptions.Rounding
        Get
            If _Rounding Is Nothing Then _Rounding = New RoundingOptions(Estimate, underlyingEstimate)
            Return _Rounding
        End Get
    End Property


    Friend Sub New(estimate As IEstimate, underlyingEstimate As QDAPI.Estimate)
        _Estimate = estimate
        Me.underlyingEstimate = underlyingEstimate
    End Sub
End Class
