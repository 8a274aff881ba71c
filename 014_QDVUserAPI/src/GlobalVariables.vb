' Exposes one estimate version's global variables to API callers and to mini-macros, on top of the
' underlying estimate. Every read asks the estimate for the version's variable dictionary through
' GetVariables, so no variable list is kept here. Every write goes through WriteVariable, which
' checks that the version is editable, enforces read-only access, converts failures into
' QdvApiException, and increments the API estimate's change counter. The shared helpers at the end
' map the API's type and access enums to the estimate's enums and back.
Imports Ixdaza.UserApi

''' <summary>
''' The global variables of one version of an estimate (IEstimateVersion.GlobalVariables). Only
''' the current version is written; every write is counted in the estimate's written-variables
''' counter (ModifiedGlobalVarsCount). Names are compared ignoring case.
''' </summary>
Friend Class GlobalVariables
    Implements MicroLanguageApi.IGlobalVariablesForMicroLang

    Private ReadOnly apiEstimate As QDVEstimate
    Private ReadOnly underlyingEstimate As QDAPI.Estimate
    Private ReadOnly version As IEstimateVersion

    Friend Sub New(apiEstimate As QDVEstimate, underlyingEstimate As QDAPI.Estimate, version As IEstimateVersion)
        Me.apiEstimate = apiEstimate
        Me.underlyingEstimate = underlyingEstimate
        Me.version = version
    End Sub

    ''' <summary>
    ''' The variables of the version (version 0 of the API is the current one of the estimate).
    ''' </summary>
    Private Function GetVariables() As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo)
        ' A missing version or version 0 is sent to the estimate as index -1, and any other
        ' version number is passed unchanged (version 3 → 3).
        Dim versionIndex As Integer = If(version Is Nothing OrElse version.Version = 0, -1, version.Version)
        Return underlyingEstimate.GetGlobalVariables(versionIndex)
    End Function

    Private Function GetExistingVariable(variableName As String) As QDAPI.Estimate.GlobalVarInfo
        ' The null check comes first, so a null name fails here with this parameter name instead
        ' of inside the dictionary lookup.
        If variableName Is Nothing Then Throw New ArgumentNullException("variableName")
        Dim variables = GetVariables()
        If Not variables.ContainsKey(variableName) Then
            ' A missing name is reported with the CannotReadGlobalVariable ID, so the getters and
            ' DeleteVariable fail the same way for an unknown variable.
            Throw New QdvApiException(String.Format(My.Resources.InvalidGLV, variableName), ErrorIDs.CannotReadGlobalVariable)
        End If
        Return variables(variableName)
    End Function

    Public Function GetGlobalVariableNames() As IList(Of String) Implements IGlobalVariables.GetGlobalVariableNames
        ' ToList copies the keys into a new list, so the caller never holds the estimate's
        ' dictionary.
        Return GetVariables().Keys.ToList()
    End Function

    Public Function GetVariableValue(variableName As String) As Object Implements IGlobalVariables.GetVariableValue
        Return GetExistingVariable(variableName).Value
    End Function

    Public Function GetVariableInfo(variableName As String) As Ixdaza.UserApi.GlobalVariableInfo Implements IGlobalVariables.GetVariableInfo
        Dim variable = GetExistingVariable(variableName)
        ' The name is taken from the stored entry rather than the argument, and the type and
        ' access are converted by ToApiType and ToApiAccess.
        Return New Ixdaza.UserApi.GlobalVariableInfo With {.Name = variable.VarName, .Type = ToApiType(variable.VarType), .Access = ToApiAccess(variable.Access), .Value = variable.Value}
    End Function

    ''' <summary>
    ''' Writes the value, creating the variable (read-write) when it doesn't exist. A read-only
    ''' variable is not written.
    ''' </summary>
    Public Sub SetVariableValue(variableName As String, variableValue As Object, variableType As GlobalVariableType) Implements IGlobalVariables.SetVariableValue
        If variableName Is Nothing Then Throw New ArgumentNullException("variableName")
        ' A new variable is created read-write, while an existing one keeps its access; because
        ' accessGiven is False below, writing an existing read-only variable throws. The type
        ' always comes from the caller.
        Dim access As QDAPI.Estimate.EGlobalVarAccess = QDAPI.Estimate.EGlobalVarAccess.ReadWrite
        Dim variables = GetVariables()
        If variables.ContainsKey(variableName) Then access = variables(variableName).Access
        WriteVariable(variableName, ToInternalType(variableType), variableValue, access, False)
    End Sub

    Public Function SetVariable(variableInfo As Ixdaza.UserApi.GlobalVariableInfo) As Boolean Implements IGlobalVariables.SetVariable
        If variableInfo Is Nothing Then Throw New ArgumentNullException("variableInfo")
        ' accessGiven is True here, so the read-only check is skipped and the caller's access is
        ' written with the value. This call returns True or throws; it never returns False.
        Return WriteVariable(variableInfo.Name, ToInternalType(variableInfo.Type), variableInfo.Value, ToInternalAccess(variableInfo.Access), True)
    End Function

    Public Sub DeleteVariable(variableName As String) Implements IGlobalVariables.DeleteVariable
        ' The editability check runs before the existence check, so a non-editable version fails
        ' even when the name is unknown.
        Wbs.EnsureEstimateVersionIsEditable(version)
        GetExistingVariable(variableName)
        Try
            underlyingEstimate.DeleteGlobalVariable(variableName)
        Catch ex As Exception
            Throw New QdvApiException(ex.Message, ErrorIDs.CannotDeleteGlobalVariable, ex)
        End Try
        ' The counter is incremented only after the estimate's delete call succeeds.
        apiEstimate._CounterGLVChanged += 1
    End Sub

    ''' <summary>
    ''' The variables are read again from the estimate at the next call.
    ''' </summary>
    Public Sub Refresh() Implements IGlobalVariables.Refresh
        ' The estimate drops its cached variables; the next GetVariables call reads them again.
        underlyingEstimate.InvalidateGlobalVariables()
    End Sub

    ''' <summary>
    ''' As GetVariableValue, for the names the mini-macros use ("." written "___"); Nothing when the
    ''' variable doesn't exist.
    ''' </summary>
    Public Function GetVariableValueForMicroLang(VariableName As String) As Object Implements MicroLanguageApi.IGlobalVariablesForMicroLang.GetVariableValueForMicroLang
        If VariableName Is Nothing Then Return Nothing
        Dim variables = GetVariables()
        ' The unescaped name is tried first; if no variable has it, the name as written is tried,
        ' and Nothing is returned when neither matches.
        Dim name As String = MiniMacroPreprocessor.UnescapeGlobalVarName(VariableName)
        If variables.ContainsKey(name) Then Return variables(name).Value
        If variables.ContainsKey(VariableName) Then Return variables(VariableName).Value
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes the value of a variable, keeping the type of an existing one (a new one is text).
    ''' </summary>
    Friend WriteOnly Property SetGlobalVariableByProperty(VariableName As String) As Object
        Set(value As Object)
            Dim variables = GetVariables()
            ' An unknown name is written as a read-write String variable. An existing one keeps
            ' its type and access, so a read-only variable throws in WriteVariable.
            Dim kind As QDAPI.Estimate.EGlobalVarType = QDAPI.Estimate.EGlobalVarType.String
            Dim access As QDAPI.Estimate.EGlobalVarAccess = QDAPI.Estimate.EGlobalVarAccess.ReadWrite
            If variables.ContainsKey(VariableName) Then
                kind = variables(VariableName).VarType
                access = variables(VariableName).Access
            End If
            WriteVariable(VariableName, kind, value, access, False)
        End Set
    End Property

    Private Function WriteVariable(variableName As String, kind As QDAPI.Estimate.EGlobalVarType, value As Object, access As QDAPI.Estimate.EGlobalVarAccess, accessGiven As Boolean) As Boolean
        Wbs.EnsureEstimateVersionIsEditable(version)
        ' Read-only access blocks the write only when the access came from the stored variable,
        ' not when the caller supplied it through SetVariable.
        If Not accessGiven AndAlso access = QDAPI.Estimate.EGlobalVarAccess.ReadOnly Then
            Throw New QdvApiException(String.Format(My.Resources.CannotWriteToGLV, variableName), ErrorIDs.CannotSetGlobalVariable)
        End If
        Dim hasError As Boolean = False
        Dim written As Boolean
        Try
            ' Failure can show in three ways: an exception, a False result, or hasError set
            ' through the ByRef argument. All three lead to the same CannotSetGlobalVariable
            ' error; only the exception is kept as the inner exception.
            written = underlyingEstimate.WriteGlobalVariable(variableName, kind, value, access, False, True, True, hasError)
        Catch ex As Exception
            Throw New QdvApiException(String.Format(My.Resources.CannotWriteToGLV, variableName), ErrorIDs.CannotSetGlobalVariable, ex)
        End Try
        If Not written OrElse hasError Then
            Throw New QdvApiException(String.Format(My.Resources.CannotWriteToGLV, variableName), ErrorIDs.CannotSetGlobalVariable)
        End If
        ' The counter is incremented exactly once per successful write, whether the variable was
        ' created or updated.
        apiEstimate._CounterGLVChanged += 1
        Return True
    End Function

    Private Shared Function ToInternalType(variableType As GlobalVariableType) As QDAPI.Estimate.EGlobalVarType
        ' TypeNumeric becomes Double and TypeDate becomes Date; any other value, including unknown
        ' ones, becomes String.
        Select Case variableType
            Case GlobalVariableType.TypeNumeric
                Return QDAPI.Estimate.EGlobalVarType.Double
            Case GlobalVariableType.TypeDate
                Return QDAPI.Estimate.EGlobalVarType.Date
            Case Else
                Return QDAPI.Estimate.EGlobalVarType.String
        End Select
    End Function

    Private Shared Function ToApiType(variableType As QDAPI.Estimate.EGlobalVarType) As GlobalVariableType
        ' This mirrors ToInternalType, so a round trip keeps the type: TypeNumeric → Double →
        ' TypeNumeric. An unlisted internal type is reported as TypeString.
        Select Case variableType
            Case QDAPI.Estimate.EGlobalVarType.Double
                Return GlobalVariableType.TypeNumeric
            Case QDAPI.Estimate.EGlobalVarType.Date
                Return GlobalVariableType.TypeDate
            Case Else
                Return GlobalVariableType.TypeString
        End Select
    End Function

    Private Shared Function ToInternalAccess(access As GlobalVariableAccess) As QDAPI.Estimate.EGlobalVarAccess
        ' ReadOnly and WriteOnly map one to one; any other value gives ReadWrite.
        Select Case access
            Case GlobalVariableAccess.ReadOnly
                Return QDAPI.Estimate.EGlobalVarAccess.ReadOnly
            Case GlobalVariableAccess.WriteOnly
                Return QDAPI.Estimate.EGlobalVarAccess.WriteOnly
            Case Else
                Return QDAPI.Estimate.EGlobalVarAccess.ReadWrite
        End Select
    End Function

    Private Shared Function ToApiAccess(access As QDAPI.Estimate.EGlobalVarAccess) As GlobalVariableAccess
        ' This mirrors ToInternalAccess; an internal access other than ReadOnly or WriteOnly is
        ' reported as ReadWrite.
        Select Case access
            Case QDAPI.Estimate.EGlobalVarAccess.ReadOnly
                Return GlobalVariableAccess.ReadOnly
            Case QDAPI.Estimate.EGlobalVarAccess.WriteOnly
                Return GlobalVariableAccess.WriteOnly
            Case Else
                Return GlobalVariableAccess.ReadWrite
        End Select
    End Function

End Class
