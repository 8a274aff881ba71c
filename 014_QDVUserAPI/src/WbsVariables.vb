Imports System.Collections.Generic
Imports System.Linq
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.Fields

''' <summary>
''' Variables of a single task. Names must start with "wbv_" in any letter case, and every name
''' comparison in this class ignores case.
''' </summary>
Friend Class WbsVariables
    Implements IWbsVariables

    Protected ReadOnly underlyingEstimate As QDAPI.Estimate

    Public ReadOnly Property Task As ITask Implements IWbsVariables.Task
    ''' <summary>
    ''' Neither argument is checked. A Nothing task or estimate fails only when a member first
    ''' uses it.
    ''' </summary>
    Public Sub New(task As ITask, underlyingEstimate As QDAPI.Estimate)
        Me.Task = task
        Me.underlyingEstimate = underlyingEstimate
    End Sub

#Region "IWbsVariables Members"

    ''' <summary>
    ''' Called to delete a variable instance in the WBS.
    ''' </summary>
    ''' <param name="variableName">The name of the variable to delete.</param>
    Sub DeleteVariable(variableName As String) Implements IWbsVariables.DeleteVariable

        ' The editability check comes before argument validation. On a locked version, even a
        ' null name reports the version error first.
        Wbs.EnsureEstimateVersionIsEditable(Task.Wbs.Version)

        If variableName Is Nothing Then
            Throw New ArgumentNullException("variableName")
        End If

        ' The comparison ignores case, so "WBV_Cost" and "wbv_cost" are both accepted.
        If Not variableName.StartsWith("wbv_", StringComparison.CurrentCultureIgnoreCase) Then
            Throw New ArgumentException(String.Format("Invalid WBS variable name {0}. It must start with a 'WBV_' prefix.", variableName))
        End If

        'The variable name must exist, otherwise an exception is thrown.
        If Not VariableExistsInThisTask(variableName) Then
            Throw New ArgumentException(String.Format("The WBS variable {0} doesn't exist in task {1}.", variableName, Task.HexID))
        End If
        ' Only variables defined directly on this task get here, because
        ' VariableExistsInThisTask ignores inherited ones. A variable from a parent branch
        ' cannot be removed through a child task.
        underlyingEstimate.RemoveWBSVariableFromBranchOrTask(variableName, Task.HexID)
    End Sub

    ''' <summary>
    ''' Gets the names if WBS variables. Includes the inherits variables from parent branches.
    ''' </summary>
    ''' <returns></returns>
    Function GetWbsVariableNames() As IEnumerable(Of String) Implements IWbsVariables.GetWbsVariableNames
        Return GetWbsVariableNames(False)
    End Function

    ''' <summary>
    ''' Gets the names if WBS variables. Includes the inherits variables from parent branches.
    ''' </summary>
    ''' <param name="ignoreInherited">If <c>true</c>, it will ignore the variables coming from parent branches.</param>
    ''' <returns></returns>
    Function GetWbsVariableNames(ignoreInherited As Boolean) As IEnumerable(Of String) Implements IWbsVariables.GetWbsVariableNames
        ' With ignoreInherited False the result also holds variables from parent branches.
        ' Only the dictionary keys are returned to the caller.
        Dim result As Dictionary(Of String, QDAPI.Estimate.WBSVarInfo) = underlyingEstimate.GetWBSVariablesForBranchOrTask(Task.HexID, ignoreInherited, Task.Wbs.Version.Version, False)
        Return result.Keys
    End Function

    ''' <summary>
    ''' Gets the value of a WBS variable.
    ''' </summary>
    ''' <param name="variableName">The variable name.</param>
    ''' <returns>The WBS variable value.</returns>
    Public Function GetVariableValue(variableName As String) As Object Implements IWbsVariables.GetVariableValue
        ' This throws for an unknown name instead of returning Nothing, because
        ' GetVariableInfo validates first.
        Return GetVariableInfo(variableName).Value
    End Function

    ''' <summary>
    ''' Gets a sanitized <see cref="WbsVariableInfo"/> instance for a particular variable name.
    ''' </summary>
    ''' <param name="variableName">The variable name.</param>
    ''' <returns>The variable definition.</returns>
    ''' <exception cref="QdvApiException"></exception>
    Function GetVariableInfo(variableName As String) As WbsVariableInfo Implements IWbsVariables.GetVariableInfo

        If variableName Is Nothing Then
            Throw New ArgumentNullException("variableName")
        End If

        If Not variableName.StartsWith("wbv_", StringComparison.CurrentCultureIgnoreCase) Then
            Throw New ArgumentException(String.Format("Invalid WBS variable name {0}. It must start with a 'WBV_' prefix.", variableName))
        End If

        ' Parent branches are included here, unlike in DeleteVariable, so inherited values
        ' stay readable from any child task.
        If Not VariableExistsInThisTaskOrParent(variableName) Then
            Throw New ArgumentException(String.Format("The WBS variable {0} doesn't exist in task {1} or some parent branch.", variableName, Task.HexID))
        End If

        Try

            ' The match is made on each value's VarName, ignoring case. First throws if
            ' nothing matches, and that is wrapped into the QdvApiException below.
            Dim internalVariable As QDAPI.Estimate.WBSVarInfo = underlyingEstimate.GetWBSVariablesForBranchOrTask(Task.HexID, False, Task.Wbs.Version.Version, False).Values.First(Function([var]) [var].VarName.Equals(variableName, StringComparison.CurrentCultureIgnoreCase))

            Return ConvertFromInternalFormat(internalVariable)

        Catch ex As Exception
            Throw New QdvApiException(String.Format("Couldn't read the WBS variable {0}.", variableName), ErrorIDs.CannotReadWbsVariable, ex)
        End Try

    End Function

    ''' <summary>
    ''' Called to set the value for a new variable instance in the WBS.
    ''' </summary>
    ''' <param name="variableName">The name of the variable to create.</param>
    ''' <param name="variableValue">The variable value.</param>
    ''' <param name="variableType">Type of the variable.</param>
    ''' <returns><c>True</c> if the variable was changed, <c>false</c> otherwise.</returns>
    ''' <exception cref="System.ArgumentNullException">variableInfo</exception>
    ''' <exception cref="System.ArgumentException">variableInfo.Name is null;variableInfo</exception>
    ''' Invalid WBS variable name  + variableInfo.Name + . It must start with a 'WBV_' prefix.
    Public Overloads Function SetVariable(ByVal variableName As String, variableValue As Object, ByVal variableType As VariableType) As Boolean Implements IWbsVariables.SetVariable

        ' The info is always built for this task, so the variable is created or overwritten on
        ' this task even if a parent branch defines the same name.
        Dim variableInfo As New WbsVariableInfo(Task)
        variableInfo.Name = variableName
        variableInfo.Value = variableValue
        variableInfo.Type = variableType

        Return SetVariable(variableInfo)

    End Function

    ''' <summary>
    ''' Called to set the value for a new variable instance in the WBS.
    ''' </summary>
    ''' <param name="variableInfo">The variable info.</param>
    ''' <returns><c>True</c> if the variable was changed or created, <c>false</c> otherwise.</returns>
    ''' <exception cref="System.ArgumentNullException">variableInfo</exception>
    ''' <exception cref="System.ArgumentException">variableInfo.Name is null;variableInfo</exception>
    ''' Invalid WBS variable name  + variableInfo.Name + . It must start with a 'WBV_' prefix.
    Public Overloads Function SetVariable(ByVal variableInfo As WbsVariableInfo) As Boolean Implements IWbsVariables.SetVariable

        Wbs.EnsureEstimateVersionIsEditable(Task.Wbs.Version)

        If variableInfo Is Nothing Then
            Throw New ArgumentNullException("variableInfo")
        End If

        If variableInfo.Name Is Nothing Then
            Throw New ArgumentException("variableInfo.Name is null")
        End If

        If Not variableInfo.Name.StartsWith("wbv_", StringComparison.CurrentCultureIgnoreCase) Then
            Throw New ArgumentException(String.Format("Invalid WBS variable name {0}. It must start with a 'WBV_' prefix.", variableInfo.Name))
        End If

        ' ConvertToInternalFormat takes the owner from variableInfo.Task. The next line
        ' replaces it with this task, so an info built for another task is still written here.
        Dim internalVariable As QDAPI.Estimate.WBSVarInfo = ConvertToInternalFormat(variableInfo)
        internalVariable.HexIDItBelongs = Task.HexID

        Try
            Dim valueChanged As Boolean = False

            ' No existence check is made, so this call both creates and overwrites. The
            ' returned Boolean is the one from WriteWBSVariableToBranchOrTask.
            Return underlyingEstimate.WriteWBSVariableToBranchOrTask(internalVariable, Task.HexID, False, valueChanged)

        Catch ex As Exception

            Throw New QdvApiException(String.Format("Couldn't set the WBS variable {0}.", variableInfo.Name), ErrorIDs.WBSVariable_SetFailed, ex)

        End Try

    End Function

    ''' <summary>
    ''' Converts <see cref="WbsVariableInfo"/> to internal format.
    ''' </summary>
    ''' <param name="variableInfo">The instance to convert.</param>
    ''' <returns>The converted instance.</returns>
    Private Shared Function ConvertToInternalFormat(variableInfo As WbsVariableInfo) As QDAPI.Estimate.WBSVarInfo

        Dim result As QDAPI.Estimate.WBSVarInfo = New QDAPI.Estimate.WBSVarInfo()
        result.HexIDItBelongs = variableInfo.Task.HexID
        result.Value = variableInfo.Value
        result.VarName = variableInfo.Name
        ' There is no Case Else. Any other VariableType leaves VarType at the value New
        ' WBSVarInfo gives it.
        Select Case variableInfo.Type
            Case VariableType.CommentZone : result.VarType = QDAPI.Estimate.EGlobalVarType.Comment
            Case VariableType.DateZone : result.VarType = QDAPI.Estimate.EGlobalVarType.Date
            Case VariableType.ValueZone : result.VarType = QDAPI.Estimate.EGlobalVarType.Value
        End Select

        Return result

    End Function

    ''' <summary>
    ''' Converts <see cref="WbsVariableInfo"/> from internal format.
    ''' </summary>
    ''' <param name="variableInfo">The instance to convert.</param>
    ''' <returns>The converted instance.</returns>
    Private Function ConvertFromInternalFormat(variableInfo As QDAPI.Estimate.WBSVarInfo) As WbsVariableInfo

        ' An inherited variable is attached to the branch that defines it, found by hex ID
        ' ignoring case. A variable defined on this task keeps Me.Task.
        Dim task As ITask = Me.Task

        If Not variableInfo.HexIDItBelongs.Equals(Me.Task.HexID, StringComparison.OrdinalIgnoreCase) Then

            task = Me.Task.Wbs.GetTask(variableInfo.HexIDItBelongs)

        End If

        Dim result As New WbsVariableInfo(task)

        result.Name = variableInfo.VarName
        result.Value = variableInfo.Value

        Select Case variableInfo.VarType
            Case QDAPI.Estimate.EGlobalVarType.Comment : result.Type = VariableType.CommentZone
            Case QDAPI.Estimate.EGlobalVarType.Date : result.Type = VariableType.DateZone
            Case QDAPI.Estimate.EGlobalVarType.Value : result.Type = VariableType.ValueZone
        End Select

        Return result

    End Function

    ''' <summary>
    ''' Verifies if a WBS variable with a specified name exists in the current task.
    ''' </summary>
    ''' <param name="variableName">The variable name to verify.</param>
    ''' <returns><c>True</c> if variable exists, <c>false</c> otherwise.</returns>
    Private Function VariableExistsInThisTask(variableName As String) As Boolean

        ' True restricts the search to variables defined on this task itself.
        Return GetWbsVariableNames(True).FirstOrDefault(Function([var]) [var].Equals(variableName, StringComparison.CurrentCultureIgnoreCase)) IsNot Nothing

    End Function

    ''' <summary>
    ''' Verifies if a WBS variable with a specified name exists in the current task and parent branches.
    ''' </summary>
    ''' <param name="variableName">The variable name to verify.</param>
    ''' <returns><c>True</c> if variable exists, <c>false</c> otherwise.</returns>
    Private Function VariableExistsInThisTaskOrParent(variableName As String) As Boolean

        Return GetWbsVariableNames(False).FirstOrDefault(Function([var]) [var].Equals(variableName, StringComparison.CurrentCultureIgnoreCase)) IsNot Nothing

    End Function

#End Region

End Class
