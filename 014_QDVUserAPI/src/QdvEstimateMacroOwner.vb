' Ties a QDVEstimate and its underlying Estimate to the macro framework's MacroOwnerBase. Names,
' dirty state and the events-macro loading flag come from the estimate, and macro storage calls
' are forwarded to it. The other partial files use apiEstimate, underlyingEstimate and
' executionNestingLevel to compile and run macros against this estimate.
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi
Imports Ixdaza.Macro
Imports QDAPI

Friend Class QdvEstimateMacroOwner
    Inherits MacroOwnerBase

#Region "Private class variables"
    ''' <summary>
    ''' apiEstimate is the object handed to macros as Es. underlyingEstimate is its CurrentEstimate
    ''' and serves storage, fields and the window.
    ''' </summary>
    Private ReadOnly apiEstimate As QDVEstimate
    Private ReadOnly underlyingEstimate As Estimate
    ''' <summary>
    ''' Counts nested macro runs so the provider's before and after hooks fire only around the
    ''' outermost one.
    ''' </summary>
    Private executionNestingLevel As Integer = 0
#End Region

#Region "Public properties"
    Public Overrides ReadOnly Property FullName As String
        Get
            Return _FullName
        End Get
    End Property
    Private ReadOnly _FullName As String
    ''' <summary>
    ''' Reads and writes the estimate's mustrecord flag directly, so the value is shared with every
    ''' other user of the estimate.
    ''' </summary>
    Public Overrides Property IsDirty As Boolean
        Get
            Return underlyingEstimate.mustrecord
        End Get
        Set(value As Boolean)
            underlyingEstimate.mustrecord = value
        End Set
    End Property
    ''' <summary>
    ''' Passes straight through to the estimate, so every owner of the estimate (the window's, the
    ''' editors') sees an events macro saved through another one.
    ''' </summary>
    Public Overrides Property AvoidLoadingEventsMacro As Boolean
        Get
            Return underlyingEstimate.NoNeedForLoadingEventsMacro
        End Get
        Set(value As Boolean)
            underlyingEstimate.NoNeedForLoadingEventsMacro = value
        End Set
    End Property
    Public Overrides ReadOnly Property Kind As MacroContainerKinds
        Get
            Return MacroContainerKinds.Estimate
        End Get
    End Property
    Public Overrides ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property
    Private ReadOnly _Name As String
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' FullName is the estimate's RealName, and Name is its file name without extension. If the
    ''' path helper throws, Name falls back to the whole RealName.
    ''' </summary>
    Public Sub New(ByVal estimate As QDVEstimate, ByVal callingContextProvider As IExecutionContextProvider)
        MyBase.New(estimate.CurrentEstimate.MyAPI, callingContextProvider)
        Me.underlyingEstimate = estimate.CurrentEstimate
        _FullName = underlyingEstimate.RealName
        Try
            _Name = System.IO.Path.GetFileNameWithoutExtension(underlyingEstimate.RealName)
        Catch ex As Exception
            _Name = underlyingEstimate.RealName
        End Try
        Me.apiEstimate = estimate
    End Sub

    ''' <summary>
    ''' These storage calls go straight to the estimate with their arguments unchanged.
    ''' </summary>
    Public Overrides Sub GetMacroZipFile(macroID As String, savingLocation As String, Optional replace As Boolean = True)
        underlyingEstimate.GetMacroFromEstimate(macroID, savingLocation, replace)
    End Sub
    Public Overrides Sub RemoveMacro(macroID As String)
        underlyingEstimate.RemoveMacroFromEstimate(macroID)
    End Sub
    Public Overrides Sub RenameMacro(macroID As String, newMacroName As String)
        underlyingEstimate.RenameMacroInEstimate(macroID, newMacroName)
    End Sub
    Public Overrides Sub SaveMacroFromZipFile(macroID As String, sourceLocation As String, Optional displayName As String = "")
        underlyingEstimate.SaveMacroToEstimate(macroID, sourceLocation, displayName)
    End Sub
    Public Overrides Function GetAllMacros() As Dictionary(Of String, String)
        Return underlyingEstimate.GetAllMacrosFromEstimate()
    End Function
    Public Overrides Function MacroExists(macroID As String) As Boolean
        Return underlyingEstimate.CheckIfMacroExists(macroID)
    End Function

    ''' <summary>
    ''' The context comes from the execution context provider, not from the estimate; the
    ''' compile-and-run methods use it for non-foreign runs.
    ''' </summary>
    Public Overrides Function GetContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As Ixdaza.UserApi.ICommonCallingContext
        Return Me.ExecutionContextProvider.GetCallingContextForUserMacros(callingEventName, isFromEventMacro, isForeignMacro)
    End Function

#End Region
End Class
