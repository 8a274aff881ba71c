' Exposes an estimate's calculation flags as Boolean properties. Every getter reads and every
' setter writes underlyingEstimate.CalculationFlags through GetFlag and SetFlag, so the state
' lives on that estimate and is shared with anything else that uses it. After writing, each setter
' calls SetOrResetDependentFlags, which applies the SetOthersWhenSet and Only1Allowed tables held
' by the same flag object. The three compensation setters first refuse True while the estimate's
' IdiqMode is not None. CompensateInWbs also drives CompensateImmediatelyInWbs, so the order of
' their writes matters.
Imports QDAPI.clCalculationFlags
Imports Ixdaza.UserApi

Friend Class CalculationOptions
        Implements ICalculationOptions

    ''' <summary>
    ''' Holds the flags and IdiqMode that every property reads. The IEstimate passed alongside it is
    ''' used only to answer the Estimate property.
    ''' </summary>
    Private underlyingEstimate As QDAPI.Estimate

    Friend Sub New(ByVal estimate As IEstimate, ByVal underlyingEstimate As QDAPI.Estimate)
        _Estimate = estimate
        Me.underlyingEstimate = underlyingEstimate
    End Sub
#Region "Properties ICalculationOptions"
    Public ReadOnly Property Estimate() As IEstimate Implements ICalculationOptions.Estimate
        Get
            Return _Estimate
        End Get
    End Property
    Private _Estimate As IEstimate

    Public Property CompensateInWbs() As Boolean Implements ICalculationOptions.CompensateInWbs
        Get
            Return GetFlag(FL.CompensateInWbs)
        End Get
        Set(value As Boolean)
            ' True is rejected whenever IdiqMode is anything but None. False always passes this
            ' check, so the option can still be switched off in that mode.
            If Me.underlyingEstimate.IdiqMode <> QDAPI.Estimate.IdiqModeKind.None Then
                If value = True Then
                    'Not allowed when Change Control is activated. 
                    Dim notAllowedEx As New ArgumentException(My.Resources.Resources.NotAllowedWhenCoCActivated)
                    ' The id is stored in the exception's Data under the QdvExceptionID key. All
                    ' four throws in this class use the same key and the same
                    ' CannotDeactivateOption id.
                    notAllowedEx.Data.Add("QdvExceptionID", ErrorIDs.CannotDeactivateOption)
                    Throw notAllowedEx
                End If
            End If
            ' This flag must be written before CompensateImmediatelyInWbs is assigned, because
            ' that setter rejects True unless CompensateInWbs already reads True. Turning both on
            ' from off: this SetFlag makes CompensateInWbs True, then the immediate setter passes
            ' its check and sets its own flag. Turning off clears both in the same order.
            SetFlag(FL.CompensateInWbs, value)
            CompensateImmediatelyInWbs = value ' set the same value as CompensateInWbs
            SetOrResetDependentFlags(FL.CompensateInWbs, value)
        End Set
    End Property
    Public Property CompensateImmediatelyInWbs() As Boolean Implements ICalculationOptions.CompensateImmediatelyInWbs
        Get
            ' Returns True if flags CompensateInWbs and CompensateImmediately are set
            Return GetFlag(FL.CompensateImmediatelyInWbs) AndAlso GetFlag(FL.CompensateInWbs)
        End Get
        Set(value As Boolean)
            If Me.underlyingEstimate.IdiqMode <> QDAPI.Estimate.IdiqModeKind.None Then
                If value = True Then
                    'Not allowed when Change Control is activated. 
                    Dim notAllowedEx As New ArgumentException(My.Resources.Resources.NotAllowedWhenCoCActivated)
                    notAllowedEx.Data.Add("QdvExceptionID", ErrorIDs.CannotDeactivateOption)
                    Throw notAllowedEx
                End If
            End If
            ' This runs after the IdiqMode test and reads the CompensateInWbs property. For
            ' example, with CompensateInWbs False, assigning True throws, while assigning False
            ' passes and clears the flag.
            If value AndAlso Not CompensateInWbs Then
                Dim disabledEx As New ArgumentException("Cannot enable this option when the CompensateInWbs is disabled.")
                disabledEx.Data.Add("QdvExceptionID", ErrorIDs.CannotDeactivateOption)
                Throw disabledEx
            End If
            SetFlag(FL.CompensateImmediatelyInWbs, value)
            SetOrResetDependentFlags(FL.CompensateImmediatelyInWbs, value)
        End Set
    End Property

    Public Property CompensateInMinutes() As Boolean Implements ICalculationOptions.CompensateInMinutes
        Get
            Return GetFlag(FL.CompensateInMinutes)
        End Get
        Set(value As Boolean)
            If Me.underlyingEstimate.IdiqMode <> QDAPI.Estimate.IdiqModeKind.None Then
                If value = True Then
                    'Not allowed when Change Control is activated. 
                    Dim notAllowedEx As New ArgumentException(My.Resources.Resources.NotAllowedWhenCoCActivated)
                    notAllowedEx.Data.Add("QdvExceptionID", ErrorIDs.CannotDeactivateOption)
                    Throw notAllowedEx
                End If
            End If
            SetFlag(FL.CompensateInMinutes, value)
            SetOrResetDependentFlags(FL.CompensateInMinutes, value)
        End Set
    End Property

    Public Property CalculateAfterEditingInMinutes() As Boolean Implements ICalculationOptions.CalculateAfterEditingInMinutes
        Get
            Return GetFlag(FL.CalculateAfterEditingInMinutes)
        End Get
        Set(value As Boolean)
            SetFlag(FL.CalculateAfterEditingInMinutes, value)
            SetOrResetDependentFlags(FL.CalculateAfterEditingInMinutes, value)
        End Set
    End Property

    ''' <summary>
    ''' Several properties are backed by differently named flags. This one maps to
    ''' CalculateAllAfterInsertDeleteRows, CalculateAllAfterEveryChange maps to
    ''' CalculateAllAfterEveryEdit, and CheckForSumOfGroups maps to CheckForSumInGroups.
    ''' </summary>
    Public Property CalculateAfterInsertDeleteRowsInMinutes() As Boolean Implements ICalculationOptions.CalculateAfterInsertDeleteRowsInMinutes
        Get
            Return GetFlag(FL.CalculateAllAfterInsertDeleteRows)
        End Get
        Set(value As Boolean)
            SetFlag(FL.CalculateAllAfterInsertDeleteRows, value)
            SetOrResetDependentFlags(FL.CalculateAllAfterInsertDeleteRows, value)
        End Set
    End Property

    Public Property CalculateAllAfterEveryChange() As Boolean Implements ICalculationOptions.CalculateAllAfterEveryChange
        Get
            Return GetFlag(FL.CalculateAllAfterEveryEdit)
        End Get
        Set(value As Boolean)
            SetFlag(FL.CalculateAllAfterEveryEdit, value)
            SetOrResetDependentFlags(FL.CalculateAllAfterEveryEdit, value)
        End Set
    End Property

    Public Property AlwaysCalculateBoq() As Boolean Implements ICalculationOptions.AlwaysCalculateBoq
        Get
            Return GetFlag(FL.AlwaysCalculateBoq)
        End Get
        Set(value As Boolean)
            SetFlag(FL.AlwaysCalculateBoq, value)
            SetOrResetDependentFlags(FL.AlwaysCalculateBoq, value)
        End Set
    End Property

    Public Property AlwaysLoadWbsSheet() As Boolean Implements ICalculationOptions.AlwaysLoadWbsSheet
        Get
            Return GetFlag(FL.AlwaysLoadWbsSheet)
        End Get
        Set(value As Boolean)
            SetFlag(FL.AlwaysLoadWbsSheet, value)
            SetOrResetDependentFlags(FL.AlwaysLoadWbsSheet, value)
        End Set
    End Property

    Public Property CheckForSumOfGroups() As Boolean Implements ICalculationOptions.CheckForSumOfGroups
        Get
            Return GetFlag(FL.CheckForSumInGroups)
        End Get
        Set(value As Boolean)
            SetFlag(FL.CheckForSumInGroups, value)
            SetOrResetDependentFlags(FL.CheckForSumInGroups, value)
        End Set
    End Property

    Public Property AutomaticallyRefreshOverhead() As Boolean Implements ICalculationOptions.AutomaticallyRefreshOverhead
        Get
            Return GetFlag(FL.AutomaticallyRefreshOverhead)
        End Get
        Set(value As Boolean)
            SetFlag(FL.AutomaticallyRefreshOverhead, value)
            SetOrResetDependentFlags(FL.AutomaticallyRefreshOverhead, value)
        End Set
    End Property

    Public Property NoAutomaticRefreshOfNomenclatures() As Boolean Implements ICalculationOptions.NoAutomaticRefreshOfNomenclatures
        Get
            Return GetFlag(FL.NoAutomaticRefreshOfNomenclatures)
        End Get
        Set(value As Boolean)
            SetFlag(FL.NoAutomaticRefreshOfNomenclatures, value)
            SetOrResetDependentFlags(FL.NoAutomaticRefreshOfNomenclatures, value)
        End Set
    End Property

    Public Property AllowDeletionOfMissingKinds() As Boolean Implements ICalculationOptions.AllowDeletionOfMissingKinds
        Get
            Return GetFlag(FL.AllowDeletionOfMissingKinds)
        End Get
        Set(value As Boolean)
            SetFlag(FL.AllowDeletionOfMissingKinds, value)
            SetOrResetDependentFlags(FL.AllowDeletionOfMissingKinds, value)
        End Set
    End Property

    Public Property PropagateToGroupOnCostCalculation() As Boolean Implements ICalculationOptions.PropagateToGroupOnCostCalculation
        Get
            Return GetFlag(FL.PropagateToGroupOnCostCalculation)
        End Get
        Set(value As Boolean)
            SetFlag(FL.PropagateToGroupOnCostCalculation, value)
            SetOrResetDependentFlags(FL.PropagateToGroupOnCostCalculation, value)
        End Set
    End Property

    Public Property PropagateToGroupOnSellingPriceCalculation() As Boolean Implements ICalculationOptions.PropagateToGroupOnSellingPriceCalculation
        Get
            Return GetFlag(FL.PropagateToGroupOnSellingPriceCalculation)
        End Get
        Set(value As Boolean)
            SetFlag(FL.PropagateToGroupOnSellingPriceCalculation, value)
            SetOrResetDependentFlags(FL.PropagateToGroupOnSellingPriceCalculation, value)
        End Set
    End Property

    Public Property AlwaysCalculateEmbeddedWorkbooks() As Boolean Implements ICalculationOptions.AlwaysCalculateEmbeddedWorkbooks
        Get
            Return GetFlag(FL.AlwaysCalculateEmbeddedWorkbooks)
        End Get
        Set(value As Boolean)
            SetFlag(FL.AlwaysCalculateEmbeddedWorkbooks, value)
            SetOrResetDependentFlags(FL.AlwaysCalculateEmbeddedWorkbooks, value)
        End Set
    End Property

    ''' <summary>
    ''' This property is read-only. It reports the CostAndProfileOnAllTimeFrames flag but offers no
    ''' setter, so it triggers no dependency handling.
    ''' </summary>
    Public ReadOnly Property CostAndTimeDetailsForTimeframes() As Boolean Implements ICalculationOptions.CostAndTimeDetailsForTimeframes
        Get
            Return GetFlag(FL.CostAndProfileOnAllTimeFrames)
        End Get
    End Property
#End Region

#Region "Private Methods"


    ''' <summary>
    ''' Reads straight from the estimate's flag object with no caching, so each call reflects the
    ''' currently stored value.
    ''' </summary>
    Private Function GetFlag(ByVal flag As FL) As Boolean
        Return underlyingEstimate.CalculationFlags.GetFlag(flag)
    End Function

    ''' <summary>
    ''' Writes one flag with False as the third argument and applies no dependency rules. Those
    ''' rules come only from SetOrResetDependentFlags, which each setter calls afterwards.
    ''' </summary>
    Private Function SetFlag(ByVal flag As FL, ByVal value As Boolean) As Boolean
        Return underlyingEstimate.CalculationFlags.SetFlag(flag, value, False)
    End Function

    ''' <summary>
    ''' Resets other flags if dependent on current flag
    ''' </summary>
    ''' <param name="flag"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Private Sub SetOrResetDependentFlags(ByVal flag As FL, value As Boolean)
        ' Dependencies are applied one level deep. The flags switched here go through SetFlag
        ' directly, so their own entries in the tables are not followed.
        If value Then
            ' Turning a flag on also turns on every flag listed for it in SetOthersWhenSet.
            If underlyingEstimate.CalculationFlags.SetOthersWhenSet.ContainsKey(flag) Then
                Dim othersToSet As List(Of FL) = underlyingEstimate.CalculationFlags.SetOthersWhenSet(flag)
                For Each orflag In othersToSet
                    SetFlag(orflag, True)
                Next
            End If

            ' Next, every other flag in the Only1Allowed group is turned off, skipping the flag
            ' itself. Because this step runs second, a flag that appears in both lists ends up
            ' off.
            If underlyingEstimate.CalculationFlags.Only1Allowed.ContainsKey(flag) Then
                Dim othersToUnSet As List(Of FL) = underlyingEstimate.CalculationFlags.Only1Allowed(flag)
                For Each orflag In othersToUnSet
                    If flag <> orflag Then
                        SetFlag(orflag, False)
                    End If
                Next
            End If
        Else
            ' Turning a flag off is undone when a currently set flag lists it in SetOthersWhenSet.
            ' For example, with A mapped to [B] and A on, setting B False first writes False, then
            ' this loop writes True again, so B stays on and no error is raised.
            For Each setOthersFlag In underlyingEstimate.CalculationFlags.SetOthersWhenSet.Keys
                If underlyingEstimate.CalculationFlags.SetOthersWhenSet(setOthersFlag).Contains(flag) Then
                    If GetFlag(setOthersFlag) Then
                        SetFlag(flag, True)
                    End If
                End If

            Next
        End If
    End Sub
#End Region
End Class
