' Holds a read-only snapshot of one distribution curve taken from the estimate's curve
' definitions, and splits values across periods by delegating to the estimate's curve reader.
' LoadFromCurveDefinition copies and converts every field, so the collection can refresh an
' existing instance in place. New instances come only from FromCurveDefinition, because the
' constructor is private.
Imports Ixdaza.UserApi
Imports QDAPI
Imports Ixdaza.UserApi.DistributionCurves
Imports QDAPI.clReadCurves

Friend Class DistributionCurve
    Implements IDistributionCurve

    ''' <summary>
    ''' Used only when splitting values. The curve data itself is copied at load time.
    ''' </summary>
    Protected ReadOnly underlyingEstimate As QDAPI.Estimate


    Public ReadOnly Property Mnemonic As String Implements IDistributionCurve.Mnemonic

    Public ReadOnly Property DisplayName As String Implements IDistributionCurve.DisplayName

    Public ReadOnly Property IsSystemCurve As Boolean Implements IDistributionCurve.IsSystemCurve

    Public ReadOnly Property DisplayMode As DistributionCurveDisplayMode Implements IDistributionCurve.DisplayMode

    Public ReadOnly Property Type As DistributionCurveType Implements IDistributionCurve.Type
    Public ReadOnly Property GraphicalData As IReadOnlyList(Of Byte) Implements IDistributionCurve.GraphicalData
    Public ReadOnly Property Points As IReadOnlyList(Of PointD) Implements IDistributionCurve.Points


    Private Sub New(underlyingEstimate As QDAPI.Estimate)
        Me.underlyingEstimate = underlyingEstimate
    End Sub

    Friend Shared Function FromCurveDefinition(internalCurve As CurveDefinition, underlyingEstimate As QDAPI.Estimate) As DistributionCurve
        Dim result As New DistributionCurve(underlyingEstimate)
        result.LoadFromCurveDefinition(internalCurve)
        Return result
    End Function

    Friend Sub LoadFromCurveDefinition(internalCurve As CurveDefinition)
        _Mnemonic = internalCurve.CurveMnemonic
        _IsSystemCurve = False
        ' A leading backslash marks a system curve. For example, "\X1" is stored as Mnemonic "X1"
        ' with IsSystemCurve True.
        If _Mnemonic.StartsWith("\") Then
            _Mnemonic = _Mnemonic.Substring(1)
            _IsSystemCurve = True
        End If
        _DisplayName = internalCurve.CurveFullName

        ' A CurveMode not listed leaves _Type unchanged: its default value on a first load, or the
        ' previous value on a reload.
        Select Case internalCurve.CurveMode
            Case TypeOfRepartitionCurve.none ' Cas particulier de la courbe LINEAR
                _Type = DistributionCurveType.None
            Case TypeOfRepartitionCurve.paints
                _Type = Ixdaza.UserApi.DistributionCurves.DistributionCurveType.PeaksDistributed
            Case TypeOfRepartitionCurve.pics
                _Type = Ixdaza.UserApi.DistributionCurves.DistributionCurveType.PeaksPresence
            Case TypeOfRepartitionCurve.percentages
                _Type = Ixdaza.UserApi.DistributionCurves.DistributionCurveType.PeaksPercent
            Case TypeOfRepartitionCurve.periods
                _Type = Ixdaza.UserApi.DistributionCurves.DistributionCurveType.Periods
        End Select

        ' A CurveType of 0 means manual, and any other number means visual.
        Select Case internalCurve.CurveType
            Case 0
                _DisplayMode = DistributionCurveDisplayMode.Manual
            Case Else
                _DisplayMode = DistributionCurveDisplayMode.Visual
        End Select

        ' A missing array gives Nothing, not an empty list. Each height is rounded with
        ' Math.Round, which rounds halves to even, and then clamped. For example, 12.5 becomes 12,
        ' 13.5 becomes 14, -3 becomes 0 and 300 becomes 255.
        If internalCurve.CurveData Is Nothing Then
            _GraphicalData = Nothing
        Else
            ' ToList copies the heights (0..clReadCurves.CurveHeight, kept as doubles by the API) as bytes, so later changes to CurveData are not seen here.
            _GraphicalData = internalCurve.CurveData.Select(Function(height) CByte(Math.Max(0, Math.Min(255, Math.Round(height))))).ToList()
        End If

        ' Each row of the two-dimensional array gives one PointD from its columns 0 and 1. The
        ' loop reads the actual bounds, so a non-zero lower bound also works.
        If internalCurve.CurveAsPoints Is Nothing Then
            _Points = Nothing
        Else
            Dim result As New List(Of PointD)
            For i = internalCurve.CurveAsPoints.GetLowerBound(0) To internalCurve.CurveAsPoints.GetUpperBound(0)
                Dim point As New PointD(internalCurve.CurveAsPoints(i, 0), internalCurve.CurveAsPoints(i, 1))
                result.Add(point)
            Next
            _Points = result
        End If
    End Sub


    Public Function SplitValueAccordingToCurve(value As Double, periodsCount As Integer, firstPeriodPart As Double, endPeriodPart As Double) As Double() Implements IDistributionCurve.SplitValueAccordingToCurve
        ' The overload without a unit uses PeakCurveUnit.Boolean.
        Return SplitValueAccordingToCurveInternal(value, periodsCount, firstPeriodPart, endPeriodPart, Ixdaza.CommonApi.PeakCurveUnit.Boolean)
    End Function

    Public Function SplitValueAccordingToCurve(value As Double, periodsCount As Integer, firstPeriodPart As Double, endPeriodPart As Double, unit As Ixdaza.CommonApi.PeakCurveUnit) As Double() Implements IDistributionCurve.SplitValueAccordingToCurve
        Return SplitValueAccordingToCurveInternal(value, periodsCount, firstPeriodPart, endPeriodPart, unit)
    End Function

    Private Function SplitValueAccordingToCurveInternal(value As Double, periodsCount As Integer, firstPeriodPart As Double, endPeriodPart As Double, unit As Ixdaza.CommonApi.PeakCurveUnit) As Double()
        ' Clamps the count to 1..1000. For example, 0 becomes 1 and 5000 becomes 1000.
        If periodsCount < 1 Then
            periodsCount = 1 ' Selon la doc, la méthode est identique à la méthode de l'Estimate.
        ElseIf periodsCount > 1000 Then
            periodsCount = 1000
        End If

        Try
            ' The curves are loaded before FillPeriods looks this curve up by its stored Mnemonic.
            ' The dataRead output is discarded.
            underlyingEstimate.EsClReadCurves.EnsureRepartitionCurvesAreLoaded(underlyingEstimate)
            Dim dataRead As Boolean = False
            Return underlyingEstimate.EsClReadCurves.FillPeriods(underlyingEstimate, value, Mnemonic, periodsCount, firstPeriodPart, endPeriodPart, dataRead, unit)
        Catch ex As Exception
            ' Every failure is wrapped, and the inner message is added to the text.
            Throw New QdvApiException("Cannot split value according to distribution curve: " & ex.Message, ErrorIDs.CannotSplitValueAccordingToDistributionCurve, ex)
        End Try
    End Function
End Class
