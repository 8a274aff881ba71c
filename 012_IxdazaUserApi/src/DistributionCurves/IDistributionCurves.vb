' Gives the distribution curves of one estimate, a lookup by mnemonic, a linear curve and a
' Refresh call.
Imports Ixdaza.CommonApi

Namespace DistributionCurves
Public Interface IDistributionCurves

    ReadOnly Property Estimate As IEstimate
    ReadOnly Property Curves As IEnumerable(Of IDistributionCurve)

    ' helper function
    ReadOnly Property LinearCurve As IDistributionCurve
    Function GetCurveByMnemonic(mnemonic As String) As IDistributionCurve

    Sub Refresh()
End Interface
End Namespace
