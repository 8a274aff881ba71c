' Describes one distribution curve: its mnemonic, names, display mode and type, its shape held as
' graphic bytes or as PointD points, and two ways to split a value over periods along that curve.
Imports Ixdaza.CommonApi

Namespace DistributionCurves
Public Interface IDistributionCurve

    ReadOnly Property Mnemonic As String
    ReadOnly Property DisplayName As String
    ReadOnly Property IsSystemCurve As Boolean
    ReadOnly Property DisplayMode As DistributionCurveDisplayMode
    ReadOnly Property Type As DistributionCurveType

    ' curva grafica
    ReadOnly Property GraphicalData As IReadOnlyList(Of Byte)

    ReadOnly Property Points As IReadOnlyList(Of PointD)

    ''' <summary>
    ''' Returns a Double array for value spread over periodsCount periods, given the parts of the
    ''' first and last period.
    ''' </summary>
    Function SplitValueAccordingToCurve(ByVal value As Double,
                                        ByVal periodsCount As Integer,
                                        ByVal firstPeriodPart As Double,
                                        ByVal endPeriodPart As Double) As Double()

    ''' <summary>
    ''' Same split, with a PeakCurveUnit passed in as well.
    ''' </summary>
    Function SplitValueAccordingToCurve(ByVal value As Double,
                                        ByVal periodsCount As Integer,
                                        ByVal firstPeriodPart As Double,
                                        ByVal endPeriodPart As Double,
                                        ByVal unit As PeakCurveUnit) As Double()

End Interface
End Namespace
