' Entry point to an estimate's scenarios. Both public methods first require the current estimate
' version to be editable. Both then use one clScenarios object, which is created on first use for
' the estimate's CurrentEstimate. GetScenarios wraps each available scenario in a new Scenario
' that shares this clScenarios and the WBS taken at construction.
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi

Friend Class Scenarios
    Implements IScenarios

    Public ReadOnly Property Estimate As IEstimate Implements IScenarios.Estimate
        Get
            Return _Estimate
        End Get
    End Property

    Private _Estimate As QDVEstimate

    Friend Sub New(estimate As QDVEstimate)
        ' The WBS is taken once; later changes to the estimate's CurrentWBS are not followed.
        _Estimate = estimate : Me.Wbs = estimate.CurrentWBS.WbsInternal
    End Sub

    Public Function GetScenarios() As IEnumerable(Of IScenario) Implements IScenarios.GetScenarios
        ' The check runs even though this call only lists scenarios.
        Wbs.EnsureEstimateVersionIsEditable(Wbs.Version)
        Dim result As New List(Of IScenario)
        Dim availableScenarios = UnderlyingScenarios.GetAvailableScenarios

        For Each info In availableScenarios.Values
            ' New Scenario objects on every call, so their cached values are never shared between
            ' calls.
            Dim s As New Scenario(info.scenarioName, info.scenarioParentName, UnderlyingScenarios, Me.Wbs)
            result.Add(s)
        Next

        Return result
    End Function

    Public Function ApplyScenarioToQuantityColumn(scenario As IScenario) As ScenarioApplyToQuantityResult Implements IScenarios.ApplyScenarioToQuantityColumn
        Wbs.EnsureEstimateVersionIsEditable(Wbs.Version)
        Return UnderlyingScenarios.ApplyScenarioToQuantityColumn(GetScenarioIdentifier(scenario), False)
    End Function

    Private Function GetScenarioIdentifier(scenario As IScenario) As String
        ' Must produce the same upper-case "PARENT / NAME" key as Scenario.Identifier, or the
        ' scenario would be looked up under a different key.
        Return scenario.ParentName.ToUpper & " / " & scenario.Name.ToUpper
    End Function

    Protected ReadOnly Wbs As Wbs

    Protected ReadOnly Property UnderlyingScenarios As QDAPI.clScenarios
        Get
            If _UnderlyingScenarios Is Nothing Then
                ' Created on first use and kept for the lifetime of this object.
                _UnderlyingScenarios = New QDAPI.clScenarios(_Estimate.CurrentEstimate, Nothing)
            End If
            Return _UnderlyingScenarios
        End Get
    End Property

    Private _UnderlyingScenarios As QDAPI.clScenarios = Nothing
End Class
