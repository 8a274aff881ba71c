' Describes one named scenario, which has a parent name and per-task ScenarioTaskItem values that
' can be looked up by ITask, by hex ID or by GUID string.
Imports Ixdaza.CommonApi

#Region "IScenario"

''' <summary>
''' Represents a scenario of an estimate
''' </summary>
Public Interface IScenario
    ReadOnly Property Name As String
    ReadOnly Property ParentName As String
    ReadOnly Property Values As IEnumerable(Of ScenarioTaskItem)
    Function GetValueForTask(task As ITask) As ScenarioTaskItem
    Function GetValueForTaskByHexID(hexID As String) As ScenarioTaskItem
    Function GetValueForTaskByGuid(guid As String) As ScenarioTaskItem
End Interface

#End Region
