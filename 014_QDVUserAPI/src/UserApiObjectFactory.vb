' Wraps internal QDAPI objects (estimates, article databases, group databases and management
' databases) in the user API types, and serves as the factory behind the estimate, article
' database and set database interfaces. Two collaborators, the internal estimate factory and the
' license manager, may be supplied at construction or are created lazily on first use. When an
' estimate or set database is opened through an instance, its execution context is first told not
' to fire events and is given an entry on its executing macros stack, so the opened object behaves
' as if driven by a macro.
Imports Ixdaza.CommonApi

Imports Ixdaza.UserApi

Imports Dispatcher

<Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
Public Class UserApiObjectFactory
    Implements IEstimateFactory
    Implements IArticleDatabaseFactory
    Implements ISetDatabaseFactory
    ''' <summary>
    ''' Set only in the constructor; used to build the default internal estimate factory, to open
    ''' article databases and to open group databases.
    ''' </summary>
    Private ReadOnly qdvApi As QDAPI.Common

    Private _InternalEstimateFactory As InternalEstimateFactory = Nothing
    ''' <summary>
    ''' If the constructor received Nothing, a factory built from qdvApi is created on first access
    ''' and reused afterwards.
    ''' </summary>
    Private ReadOnly Property InternalEstimateFactory As InternalEstimateFactory
        Get
            If _InternalEstimateFactory Is Nothing Then
                _InternalEstimateFactory = New InternalEstimateFactory(qdvApi)
            End If
            Return _InternalEstimateFactory
        End Get
    End Property

    Private _LicenseManager As ILicenseManager = Nothing
    ''' <summary>
    ''' Falls back to a NullLicenceManager, created once, when the constructor was given Nothing.
    ''' </summary>
    Private ReadOnly Property LicenseManager As ILicenseManager
        Get
            If _LicenseManager Is Nothing Then
                _LicenseManager = New NullLicenceManager
            End If
            Return _LicenseManager
        End Get
    End Property

    ''' <summary>
    ''' Either collaborator may be Nothing; the lazy properties above then supply the defaults.
    ''' </summary>
    Friend Sub New(ByVal internalApi As QDAPI.Common, internalEstimateFactory As InternalEstimateFactory, licenseMgr As ILicenseManager)
        _InternalEstimateFactory = internalEstimateFactory
        _LicenseManager = licenseMgr
        qdvApi = internalApi
    End Sub

    ''' <summary>
    ''' The wrapper receives the estimate's own MyAPI rather than a factory's qdvApi, which is why
    ''' this can be shared and needs no instance.
    ''' </summary>
    Public Shared Function CreateQdvEstimate(ByVal es As QDAPI.Estimate, licenseMgr As ILicenseManager) As QDVEstimate
        Return New QDVEstimate(es, es.MyAPI, licenseMgr)
    End Function

    Public Shared Function CreateQdvArticleDatabase(ByVal articleDatabase As QDAPI.ArticleDatabase) As QDVArticleDatabase
        Return New QDVArticleDatabase(articleDatabase)
    End Function

    Public Shared Function CreateQdvSetDatabase(ByVal setDB As QDAPI.GroupDatabase, ByVal callingContextProvider As IExecutionContextProvider) As QdvSetDatabase
        Return New QdvSetDatabaseClass(setDB, callingContextProvider)
    End Function

    Public Shared Function CreateManagementDatabase(ByVal managementDb As Database_Management_API.DB_API, qdvApi As QDAPI.Common, ByVal callingContextProvider As IExecutionContextProvider) As Ixdaza.UserApi.ManagementDatabase.IManagementDatabase
        ' Called before wrapping, so the management database is prepared for macros before the
        ' wrapper is built on it.
        managementDb.AddMacroSupportIfNeeded
        Return New ManagementDatabase(managementDb, qdvApi, callingContextProvider)
    End Function

    ''' <summary>
    ''' This overload always opens with forReadOnly False.
    ''' </summary>
    Friend Function GetEstimate(ByVal [file] As String) As Ixdaza.UserApi.IEstimate
        Logger.LogEventToAzure("in QDV_Proxy", Nothing, Nothing)
        Return GetEstimate([file], False)
    End Function

    Private Function IEstimateFactory_GetEstimate(ByVal [file] As String) As Ixdaza.UserApi.IEstimate Implements IEstimateFactory.GetEstimate
        Return GetEstimate([file])
    End Function

    ''' <summary>
    ''' The internal factory opens the file, then the estimate is wrapped with the license manager;
    ''' events are suppressed and the macro stack marker pushed only when the estimate's form
    ''' implements IExecutionContextProvider, otherwise the estimate is returned unchanged.
    ''' </summary>
    Friend Function GetEstimate(ByVal [file] As String, ByVal forReadOnly As Boolean) As Ixdaza.UserApi.IEstimate
        Logger.LogEventToAzure("in QDV_Proxy2", Nothing, Nothing)
        Dim apiEstimate = Me.InternalEstimateFactory.GetEstimate([file], forReadOnly)
        Logger.LogEventToAzure("after Me.InternalEstimateFactory.GetEstimate", Nothing, Nothing)
        Dim executionCtxProvider = TryCast(apiEstimate._InterfaceFrmEstimate, IExecutionContextProvider)
        If executionCtxProvider IsNot Nothing Then
            executionCtxProvider.QdvProxy.DoNotFireEvents = True
            executionCtxProvider.QdvProxy.ExecutingMacrosStack.Push("Some macro in another estimate or a code in an external client.")
        End If

        Return CreateQdvEstimate(apiEstimate, LicenseManager)
    End Function

    Private Function IEstimateFactory_GetEstimate(ByVal [file] As String, ByVal forReadOnly As Boolean) As Ixdaza.UserApi.IEstimate Implements IEstimateFactory.GetEstimate
        Return GetEstimate([file], forReadOnly)
    End Function

    ''' <summary>
    ''' getExclusiveLock defaults to False; opening the file is left to the QDVArticleDatabase
    ''' constructor together with qdvApi.
    ''' </summary>
    Private Function GetArticleDatabase(filePath As String, Optional getExclusiveLock As Boolean = False) As IArticleDatabase Implements IArticleDatabaseFactory.GetArticleDatabase
        Return New QDVArticleDatabase(filePath, qdvApi, getExclusiveLock)
    End Function

    Private Function GetSetDatabase(filePath As String) As ISetDatabase Implements ISetDatabaseFactory.GetSetDatabase
        Dim setDB As QDAPI.GroupDatabase = qdvApi.OpenGroupDatabase(filePath, False)
        ' A new context provider not tied to any estimate is created for each call, then given the
        ' same event suppression and stack marker as in GetEstimate.
        Dim executionCtxProvider As IExecutionContextProvider = New NoContextExecutionContextProvider(qdvApi)
        executionCtxProvider.QdvProxy.DoNotFireEvents = True

        executionCtxProvider.QdvProxy.ExecutingMacrosStack.Push("Some macro or a code in an external client.")
        Return New QdvSetDatabaseClass(setDB, executionCtxProvider)
    End Function
End Class
