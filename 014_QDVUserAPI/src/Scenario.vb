' Represents one scenario and matches its quantity values to tasks of the WBS. Values are fetched
' with the key "PARENT / NAME", both parts in upper case, on first access and then cached. Lookups
' resolve a task and then search those cached values.
Imports Ixdaza.UserApi

Friend Class Scenario
    Implements IScenario

    Public ReadOnly Property Name As String Implements IScenario.Name
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property ParentName As String Implements IScenario.ParentName
        Get
            Return _ParentName
        End Get
    End Property

    Public ReadOnly Property Values As IEnumerable(Of ScenarioTaskItem) Implements IScenario.Values
        Get
            ' Loaded once per instance; later changes to the scenario are not seen by this object.
            If _Values Is Nothing Then
                _Values = New List(Of ScenarioTaskItem)
                Dim scenarioValues = underlyingScenarios.GetScenarioQuantityValues(Identifier)
                For Each scenarioValue In scenarioValues
                    Dim task As ITask = Wbs.GetTaskByGuid(scenarioValue.Key)

                    ' Values whose GUID matches no task are dropped silently.
                    If task IsNot Nothing Then _Values.Add(New ScenarioTaskItem(task, scenarioValue.Value))
                Next
            End If

            Return _Values
        End Get
    End Property

    Private ReadOnly Property Identifier As String
        Get
            ' Example: parent "Site" and name "Phase 1" give "SITE / PHASE 1". This must match the
            ' key that Scenarios builds when it applies a scenario.
            Return ParentName.ToUpper & " / " & Name.ToUpper
        End Get
    End Property

    Public Function GetValueForTask(task As ITask) As ScenarioTaskItem Implements IScenario.GetValueForTask
        ' Linear search by HexID. The task argument must not be Nothing, because its HexID is
        ' read.
        Dim foundItem As ScenarioTaskItem = Values.FirstOrDefault(Function(v) v.Task.HexID = task.HexID)
        If foundItem Is Nothing Then
            ' A task with no value gets a new item holding NegativeInfinity. The item is not added
            ' to the cache.
            foundItem = New ScenarioTaskItem(task, Double.NegativeInfinity)
        End If

        Return foundItem
    End Function

    Public Function GetValueForTaskByHexID(hexID As String) As ScenarioTaskItem Implements IScenario.GetValueForTaskByHexID
        Dim task As ITask = Wbs.GetTask(hexID)
        ' An unknown id throws, whereas a known task with no value returns the NegativeInfinity
        ' item.
        If task Is Nothing Then Throw New ArgumentOutOfRangeException(NameOf(hexID), $"No task with hexID={hexID} was found.")

        Return GetValueForTask(task)
    End Function

    Public Function GetValueForTaskByGuid(guid As String) As ScenarioTaskItem Implements IScenario.GetValueForTaskByGuid
        Dim task As ITask = Wbs.GetTaskByGuid(guid)
        If task Is Nothing Then Throw New ArgumentOutOfRangeException(NameOf(guid), $"No task with GUID={guid} was found.")

        Return GetValueForTask(task)
    End Function

    Friend Sub New(name As String, parentName As String, underlyingScenarios As QDAPI.clScenarios, wbs As Wbs)
        _Name = name : _ParentName = parentName
        Me.underlyingScenarios = underlyingScenarios : Me.Wbs = wbs
    End Sub

    Protected ReadOnly underlyingScenarios As QDAPI.clScenarios, Wbs As Wbs

    Private _Name As String, _ParentName As String
    Private _Values As List(Of ScenarioTaskItem) = Nothing
End Class
