' Variables attached to one task: list their names, with or without inherited ones, read a value
' or its WbsVariableInfo, set a variable by name, value and VariableType or by info, and delete
' it.
Imports Ixdaza.CommonApi

Public Interface IWbsVariables

    ReadOnly Property Task As ITask

    Function GetWbsVariableNames() As IEnumerable(Of String)

    Function GetWbsVariableNames(ByVal ignoreInherited As Boolean) As IEnumerable(Of String)

    Function GetVariableValue(ByVal variableName As String) As Object

    Function GetVariableInfo(ByVal variableName As String) As WbsVariableInfo

    Function SetVariable(ByVal variableName As String, ByVal variableValue As Object, ByVal variableType As VariableType) As Boolean

    Function SetVariable(ByVal variableInfo As WbsVariableInfo) As Boolean

    Sub DeleteVariable(ByVal variableName As String)

End Interface
