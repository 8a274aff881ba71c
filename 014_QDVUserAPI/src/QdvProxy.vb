''' <summary>
''' Holds the internal API object and the manager object that the user API exposes. The constructor
''' builds both once through ProxyQdvManager.GetOrCreateQdvManager. The class also carries a stack
''' of strings for executing macros and a flag that suppresses events. Friend code reads and changes
''' this shared state.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
Public Class QdvProxy

    Private _QdvManager As Ixdaza.UserApi.IxdazaManager = Nothing
    Private _QdvApi As QDAPI.Common
    ''' <summary>
    ''' Created once and never replaced, so every caller of ExecutingMacrosStack pushes onto and
    ''' pops from the same instance.
    ''' </summary>
    Private _ExecutingMacrosStack As Stack(Of String) = New Stack(Of String)

    Private _DoNotFireEvents As Boolean = False

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property QdvManager As Ixdaza.UserApi.IxdazaManager
        Get
            Return _QdvManager
        End Get
    End Property
    Friend ReadOnly Property QdvApi As QDAPI.Common
        Get
            Return _QdvApi
        End Get
    End Property

    Friend ReadOnly Property ExecutingMacrosStack As Stack(Of String)
        Get
            Return _ExecutingMacrosStack
        End Get
    End Property

    Friend Property DoNotFireEvents As Boolean
        Get
            Return _DoNotFireEvents
        End Get
        Set(value As Boolean)
            _DoNotFireEvents = value
        End Set
    End Property

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Sub New(ByVal internalApi As QDAPI.Common, internalEstimateFactory As InternalEstimateFactory, licenseMgr As ILicenseManager)

        _QdvApi = internalApi
        ' The internal API is stored before the manager is requested.
        Dispatcher.Logger.LogEventToAzure("before GetOrCreateQdvManager", Nothing, Nothing)
        _QdvManager = ProxyQdvManager.GetOrCreateQdvManager(internalApi, internalEstimateFactory, licenseMgr)
    End Sub

End Class
