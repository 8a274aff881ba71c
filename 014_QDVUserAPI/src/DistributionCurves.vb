' Builds, on demand, the list of DistributionCurve objects for an estimate. The first read of
' Curves loads them from the estimate's curve reader. Refresh reloads them and reuses instances
' whose full mnemonic still matches, so curve objects held by callers are updated in place. Curves
' no longer defined are dropped.
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.DistributionCurves
Imports QDAPI

Friend Class DistributionCurves
    Implements IDistributionCurves

    Protected ReadOnly underlyingEstimate As QDAPI.Estimate

    Public ReadOnly Property Estimate As IEstimate Implements IDistributionCurves.Estimate

    Public ReadOnly Property Curves As IEnumerable(Of IDistributionCurve) Implements IDistributionCurves.Curves
        Get
            ' Once loaded, the list is kept until Refresh. Later changes to the estimate's curves
            ' are not seen before then.
            If _Curves Is Nothing Then _Curves = RetrieveCurves()
            Return _Curves
        End Get
    End Property

    Public ReadOnly Property LinearCurve As IDistributionCurve Implements IDistributionCurves.LinearCurve
        Get
            ' Compares against the stored mnemonic, which has no backslash, so a system curve
            ' named LINEAR matches too. Returns Nothing if none exists.
            Return GetCurveByMnemonic("LINEAR")
        End Get
    End Property

    Friend Sub New(underlyingEstimate As QDAPI.Estimate, apiEstimate As IEstimate)
        Me.underlyingEstimate = underlyingEstimate
        _Estimate = apiEstimate
    End Sub

    Public Function GetCurveByMnemonic(mnemonic As String) As IDistributionCurve Implements IDistributionCurves.GetCurveByMnemonic
        ' Returns the first curve whose mnemonic equals the argument, or Nothing.
        Return Me.Curves.FirstOrDefault(Function(curve) curve.Mnemonic = mnemonic)
    End Function

    Private Function RetrieveCurves() As IEnumerable(Of DistributionCurve)
        Dim existingCurves As IEnumerable(Of DistributionCurve)

        If _Curves Is Nothing Then
            existingCurves = New List(Of DistributionCurve)()
        Else
            existingCurves = _Curves
        End If
        Dim result As New List(Of DistributionCurve)

        underlyingEstimate.EsClReadCurves.EnsureRepartitionCurvesAreLoaded(underlyingEstimate)

        For Each curveDef In underlyingEstimate.EsClReadCurves.DataCurve
            ' Definitions with an empty mnemonic are skipped.
            If curveDef.CurveMnemonic = "" Then
            Else

                Dim curv As DistributionCurve
                ' Puts the backslash back for system curves so the match uses the raw definition
                ' name. A system curve and a user curve with the same name therefore stay
                ' separate.
                Dim existingCurve = existingCurves.FirstOrDefault(Function(curv2) If(curv2.IsSystemCurve, "\", "") & curv2.Mnemonic = curveDef.CurveMnemonic)
                If existingCurve IsNot Nothing Then
                    curv = existingCurve
                    curv.LoadFromCurveDefinition(curveDef)
                Else
                    curv = DistributionCurve.FromCurveDefinition(curveDef, underlyingEstimate)
                End If
                result.Add(curv)
            End If
        Next
        Return result
    End Function

    Private _Curves As IEnumerable(Of DistributionCurve) = Nothing

    Public Sub Refresh() Implements IDistributionCurves.Refresh
        _Curves = RetrieveCurves()
    End Sub

End Class
