' Maps an estimate's rounding settings onto properties. Every getter reads the settings afresh
' through GetRoundingLevels. Every setter reads the whole record, changes one part, writes it back
' with SetRoundingLevels, and then recomputes the shown decimals for the affected area. The ten
' proportional rounding entries are created once, one per quantity threshold. A handler writes
' edits to those entries back into the estimate. The WbsProportionalRoundings getter refreshes the
' entries from the estimate and suppresses that handler meanwhile, so it does not write back
' values it has just read.
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.Fields

Friend Class RoundingOptions
    Implements IRoundingOptions

    ''' <summary>
    ''' The estimate holds the actual settings; the only local copy is the list of proportional
    ''' rounding entries.
    ''' </summary>
    Private underlyingEstimate As QDAPI.Estimate

    Public ReadOnly Property Estimate As IEstimate Implements IRoundingOptions.Estimate

    ''' <summary>
    ''' A value of -1 stands for the NoRoundInMinutes flag; 0 to 4 are the detail rounding decimals.
    ''' </summary>
    Public Property MinutesRoundingDecimals As Integer Implements IRoundingOptions.MinutesRoundingDecimals
        Get
            Dim roundings As QDAPI.Estimate.RoundingsStruc = underlyingEstimate.GetRoundingLevels

            If roundings.NoRoundInMinutes Then
                Return -1
            Else
                Return roundings.RoundingDecimalsInDetail
            End If
        End Get

        Set(value As Integer)
            ' The exception carries an ID under the "QdvExceptionID" data key, as the WBS rounding
            ' setter does.
            If value < -1 Or value > 4 Then
                Dim ex As New ArgumentOutOfRangeException(NameOf(MinutesRoundingDecimals), "The value must be in the range from -1 to 4.")
                ex.Data.Add("QdvExceptionID", ErrorIDs.ValueOutOfRange)
                Throw ex
            End If

            ' The comparison goes through the getter. Setting -1 when rounding is already off does
            ' nothing. Setting 2 while rounding is off still writes, because the getter reports -1
            ' and not the stored 2.
            If MinutesRoundingDecimals <> value Then
                Dim roundings As QDAPI.Estimate.RoundingsStruc = underlyingEstimate.GetRoundingLevels
                If value = -1 Then
                    ' The stored decimals are reset to 2 when rounding is turned off, and
                    ' UpdateMinutesDisplayedDecimals shows 2 decimals in that case.
                    roundings.NoRoundInMinutes = True : roundings.RoundingDecimalsInDetail = 2
                Else
                    roundings.NoRoundInMinutes = False : roundings.RoundingDecimalsInDetail = value
                End If
                underlyingEstimate.SetRoundingLevels(roundings)
                ' Must run after SetRoundingLevels, because it reads the settings again and would
                ' otherwise see the old values.
                UpdateMinutesDisplayedDecimals()
            End If
        End Set
    End Property

    ''' <summary>
    ''' No setter: the value changes only as a side effect of the minutes rounding setter.
    ''' </summary>
    Public ReadOnly Property MinutesDisplayedDecimals As Integer Implements IRoundingOptions.MinutesDisplayedDecimals
        Get
            Return underlyingEstimate.GetRoundingLevels.ShownDecimalsInDetail
        End Get
    End Property

    Public Property WbsUsesProportionalRounding As Boolean Implements IRoundingOptions.WbsUsesProportionalRounding
        Get
            Return underlyingEstimate.GetRoundingLevels.ProportionalRounding
        End Get

        Set(value As Boolean)
            Dim roundings As QDAPI.Estimate.RoundingsStruc = underlyingEstimate.GetRoundingLevels
            If roundings.ProportionalRounding <> value Then
                roundings.ProportionalRounding = value
                underlyingEstimate.SetRoundingLevels(roundings)
                ' Toggling changes which source UpdateWbsDisplayedDecimals uses, so the shown
                ' decimals may change even though no rounding value did.
                UpdateWbsDisplayedDecimals()
            End If
        End Set
    End Property

    Public Property WbsRounding As Integer Implements IRoundingOptions.WbsRounding
        Get
            Return underlyingEstimate.GetRoundingLevels.RoundingDecimalsInBoQ
        End Get

        Set(value As Integer)
            ' Negative values are accepted. The shown decimals use Math.Max(0, value), so for
            ' example -3 shows 0 decimals.
            If value < -6 Or value > 4 Then
                Dim ex As New ArgumentOutOfRangeException(NameOf(WbsRounding), "The value must be in the range from -6 to 4.")
                ex.Data.Add("QdvExceptionID", ErrorIDs.ValueOutOfRange)
                Throw ex
            End If
            Dim roundings As QDAPI.Estimate.RoundingsStruc = underlyingEstimate.GetRoundingLevels
            If roundings.RoundingDecimalsInBoQ <> value Then
                roundings.RoundingDecimalsInBoQ = value
                underlyingEstimate.SetRoundingLevels(roundings)
                UpdateWbsDisplayedDecimals()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each read copies the estimate's current values into the same entry objects, so changes made
    ''' elsewhere become visible.
    ''' </summary>
    Public ReadOnly Property WbsProportionalRoundings As IReadOnlyList(Of WbsProportionalRounding) Implements IRoundingOptions.WbsProportionalRoundings
        Get
            Try
                ignoreProportionalRoundingChange = True
                Dim roundings As QDAPI.Estimate.RoundingsStruc = underlyingEstimate.GetRoundingLevels
                ' List position i corresponds to ProportionalRoundings(i), because the constructor
                ' built the list in that order.
                For i As Integer = 0 To _WbsProportionalRoundings.Count - 1
                    Dim rounding As Integer = roundings.ProportionalRoundings(i)
                    _WbsProportionalRoundings(i).Rounding = rounding
                Next
            Finally
                ' Reset in Finally so that a failed read does not leave later edits to the entries
                ' ignored.
                ignoreProportionalRoundingChange = False
            End Try

            ' Always the same list instance; callers change roundings through its entries.
            Return _WbsProportionalRoundings
        End Get
    End Property

    Private _WbsProportionalRoundings As List(Of WbsProportionalRounding)

    Public ReadOnly Property WbsDisplayedDecimals As Integer Implements IRoundingOptions.WbsDisplayedDecimals
        Get
            Return underlyingEstimate.GetRoundingLevels.ShownDecimalsInBoQ
        End Get
    End Property

    Friend Sub New(estimate As IEstimate, underlyingEstimate As QDAPI.Estimate)
        Me._Estimate = estimate : Me.underlyingEstimate = underlyingEstimate

        _WbsProportionalRoundings = New List(Of WbsProportionalRounding)

        Dim roundings As QDAPI.Estimate.RoundingsStruc = underlyingEstimate.GetRoundingLevels

        ' Ten quantity thresholds: powers of ten from 1 to 100000000, then Long.MaxValue. Entry i
        ' takes ProportionalRoundings(i) as its starting rounding.
        Dim possibleQuantities() As Long = {1, 10, 100, 1000, 10000, 100000, 1000000, 10000000, 100000000, Long.MaxValue}

        For i As Integer = 0 To possibleQuantities.Length - 1
            Dim quantity As Long = possibleQuantities(i)
            Dim rounding As Integer = roundings.ProportionalRoundings(i)
            Dim proportionalRounding As New WbsProportionalRounding(quantity, rounding)
            ' Wired once per entry. The list is never replaced, so each entry keeps exactly one
            ' handler.
            AddHandler proportionalRounding.RoundingChanged, New EventHandler(AddressOf ProportionalRoundingChangedHandler)
            _WbsProportionalRoundings.Add(proportionalRounding)
        Next

    End Sub

    ''' <summary>
    ''' Example: rounding off gives 2 shown decimals; 3 rounding decimals gives 3. The estimate is
    ''' written only when the result differs from the stored value.
    ''' </summary>
    Private Sub UpdateMinutesDisplayedDecimals()
        Dim roundings As QDAPI.Estimate.RoundingsStruc = underlyingEstimate.GetRoundingLevels
        Dim oldShownDecimals As Integer = roundings.ShownDecimalsInDetail
        Dim newShownDecimals As Integer
        If roundings.NoRoundInMinutes Then
            newShownDecimals = 2
        Else
            newShownDecimals = Math.Max(0, roundings.RoundingDecimalsInDetail)
        End If

        If newShownDecimals <> oldShownDecimals Then
            roundings.ShownDecimalsInDetail = newShownDecimals
            underlyingEstimate.SetRoundingLevels(roundings)
        End If
    End Sub

    Private Sub UpdateWbsDisplayedDecimals()
        Dim roundings As QDAPI.Estimate.RoundingsStruc = underlyingEstimate.GetRoundingLevels
        Dim oldShownDecimals As Integer = roundings.ShownDecimalsInBoQ
        Dim newShownDecimals As Integer
        ' Example: proportional roundings with a maximum of 2 show 2 decimals; if they are all
        ' negative, 0 is shown. Otherwise the value follows RoundingDecimalsInBoQ, clamped at 0.
        If roundings.ProportionalRounding Then
            newShownDecimals = Math.Max(0, roundings.ProportionalRoundings.Max)
        Else
            newShownDecimals = Math.Max(0, roundings.RoundingDecimalsInBoQ)
        End If

        If newShownDecimals <> oldShownDecimals Then
            roundings.ShownDecimalsInBoQ = newShownDecimals
            underlyingEstimate.SetRoundingLevels(roundings)
        End If
    End Sub

    ''' <summary>
    ''' True only while the WbsProportionalRoundings getter copies values into the entries.
    ''' </summary>
    Private ignoreProportionalRoundingChange As Boolean = False

    Private Sub ProportionalRoundingChangedHandler(sender As Object, e As EventArgs)
        If ignoreProportionalRoundingChange Then Exit Sub

        ' Senders that are not entries of this object's list are ignored.
        Dim r As WbsProportionalRounding = TryCast(sender, WbsProportionalRounding)
        If r Is Nothing Then Exit Sub

        ' The entry's position in the list is its slot in ProportionalRoundings.
        Dim changedIndex As Integer = _WbsProportionalRoundings.IndexOf(r)
        If changedIndex < 0 Then Exit Sub

        Dim roundings As QDAPI.Estimate.RoundingsStruc = underlyingEstimate.GetRoundingLevels
        roundings.ProportionalRoundings(changedIndex) = r.Rounding
        underlyingEstimate.SetRoundingLevels(roundings)

        ' Also runs when proportional rounding is off; the shown decimals then come from
        ' RoundingDecimalsInBoQ and stay unchanged.
        UpdateWbsDisplayedDecimals()
    End Sub
End Class
