Imports Ixdaza.CommonApi

#Region "IScenarios"

''' <summary>
''' Provides access to the scenarios of an estimate
''' </summary>
Public Interface IScenarios
    ReadOnly Property Estimate As IEstimate
    Function GetScenarios() As IEnumerable(Of IScenario)
    ''' <summary>
    ''' Takes an IScenario, such as one returned by GetScenarios.
    ''' </summary>
    Function ApplyScenarioToQuantityColumn(scenario As IScenario) As ScenarioApplyToQuantityResult
End Interface

#End Region
