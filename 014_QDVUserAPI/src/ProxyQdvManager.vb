' Creates and caches one user-API manager per QDAPI.Common instance, giving macros environment,
' estimate, database, worksheet, directory and zip services. GetOrCreateQdvManager looks up the
' manager registered for the api. On a miss it constructs a ProxyQdvManager, registers it and
' calls Initialize, which builds the service objects from the api, the internal estimate factory
' and the license manager. On a hit it calls Initialize again only when a non-Nothing factory or
' license manager differs by reference from the one held. QdvEnvironment wraps the api for locale,
' paths and temp files, rethrowing failures as QdvApiException.
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi

Friend Class ProxyQdvManager
    Inherits Global.Ixdaza.UserApi.IxdazaManager

#Region "Class constructors and initializer"

    ''' <summary>
    ''' Private, so instances come only from GetOrCreateQdvManager, which registers each one it
    ''' creates.
    ''' </summary>
    Private Sub New(ByVal api As QDAPI.Common)
        _QdvApi = api
    End Sub

#End Region

#Region "Public properties"

    Public ReadOnly Property QdvApi() As QDAPI.Common

#End Region

#Region "Public methods"

#End Region

#Region "QdvManager overridden properties"

    ''' <summary>
    ''' Falls back to a NullLicenceManager when the field is Nothing and caches it, so later reads
    ''' return that same instance.
    ''' </summary>
    Private ReadOnly Property LicenseManager As ILicenseManager
        Get
            If _LicenseManager Is Nothing Then
                _LicenseManager = New NullLicenceManager
            End If
            Return _LicenseManager
        End Get
    End Property

    Private _LicenseManager As ILicenseManager = Nothing

    ''' <summary>
    ''' When the field is Nothing, builds a factory from QdvApi and caches it; Initialize and
    ''' GetOrCreateQdvManager can overwrite the field.
    ''' </summary>
    Private ReadOnly Property InternalEstimateFactory() As InternalEstimateFactory
        Get
            If _InternalEstimateFactory Is Nothing Then
                _InternalEstimateFactory = New InternalEstimateFactory(QdvApi)
            End If
            Return _InternalEstimateFactory
        End Get
    End Property

    Private _InternalEstimateFactory As InternalEstimateFactory = Nothing

    ''' <summary>
    ''' This and the other service properties below return Nothing until Initialize has run.
    ''' </summary>
    Public Overrides ReadOnly Property Environment As IQdvEnvironment
        Get
            Return _Environment
        End Get
    End Property

    Private _Environment As IQdvEnvironment = Nothing

    Public Overrides ReadOnly Property EstimateFactory As IEstimateFactory
        Get
            Return _EstimateFactory
        End Get
    End Property

    Private _EstimateFactory As IEstimateFactory = Nothing

    Public Overrides ReadOnly Property ArticleDatabaseFactory As IArticleDatabaseFactory
        Get
            Return _ArticleDatabaseFactory
        End Get
    End Property

    Private _ArticleDatabaseFactory As IArticleDatabaseFactory = Nothing

    Public Overrides ReadOnly Property SetDatabaseFactory As ISetDatabaseFactory
        Get
            Return _SetDatabaseFactory
        End Get
    End Property

    Private _SetDatabaseFactory As ISetDatabaseFactory

    Public Overrides ReadOnly Property WorksheetManager As IWorksheetManager
        Get
            Return _WorksheetManager
        End Get
    End Property

    Private _WorksheetManager As IWorksheetManager = Nothing

    Public Overrides ReadOnly Property ActiveDirectoryManager As IActiveDirectoryManager
        Get
            ' Built on first use, so the directory types (System.DirectoryServices.AccountManagement,
            ' which mono does not ship) are loaded only by the macros that use the directory.
            If _ActiveDirectoryManager Is Nothing Then _ActiveDirectoryManager = New QDVAPIFunctions(Me.QdvApi)
            Return _ActiveDirectoryManager
        End Get
    End Property

    Private _ActiveDirectoryManager As IActiveDirectoryManager = Nothing

    Public Overrides ReadOnly Property ZipFileManager As IZipFile
        Get
            Return _ZipFileManager
        End Get
    End Property

    Private _ZipFileManager As IZipFile = Nothing

    Public Shared Function GetOrCreateQdvManager(ByVal api As QDAPI.Common, ByVal internalFactory As InternalEstimateFactory, ByVal licenseMgr As ILicenseManager) As QdvManager
        Dim res As QdvManager = QdvManager.GetRegisteredManager(api)
        If res Is Nothing Then
            Dispatcher.Logger.LogEventToAzure("after GetRegisteredManager1", Nothing, Nothing)

            Dim proxyRes As New ProxyQdvManager(api)
            ' Registration happens before Initialize, so if Initialize throws, the manager is
            ' already registered and later calls for the same api take the lookup branch.
            QdvManager.RegisterManager(api, proxyRes)
            proxyRes.Initialize(internalFactory, licenseMgr)
            Dispatcher.Logger.LogEventToAzure("after proxyRes.Initialize", Nothing, Nothing)

            res = proxyRes
        Else
            Dispatcher.Logger.LogEventToAzure("after GetRegisteredManager2", Nothing, Nothing)

            ' A registered manager that is not a ProxyQdvManager is returned as it is, with no
            ' update.
            Dim proxyRes As ProxyQdvManager = TryCast(res, ProxyQdvManager)
            If proxyRes IsNot Nothing Then
                Dim changed As Boolean = False
                ' A Nothing argument never triggers a change. But if the other argument changed,
                ' Initialize receives both arguments as passed, so the Nothing one then overwrites
                ' its stored field.
                If internalFactory IsNot Nothing AndAlso (proxyRes._InternalEstimateFactory Is Nothing OrElse Not Object.ReferenceEquals(proxyRes._InternalEstimateFactory, internalFactory)) Then
                    proxyRes._InternalEstimateFactory = internalFactory
                    changed = True
                End If

                Dispatcher.Logger.LogEventToAzure("after GetRegisteredManager2 A", Nothing, Nothing)
                If licenseMgr IsNot Nothing AndAlso (proxyRes._LicenseManager Is Nothing OrElse Not Object.ReferenceEquals(proxyRes._LicenseManager, licenseMgr)) Then
                    proxyRes._LicenseManager = licenseMgr
                    changed = True
                End If

                Dispatcher.Logger.LogEventToAzure("after GetRegisteredManager2 B", Nothing, Nothing)
                If changed Then
                    Dispatcher.Logger.LogEventToAzure("before GetRegisteredManager Initialize", Nothing, Nothing)
                    proxyRes.Initialize(internalFactory, licenseMgr)
                End If
            End If
        End If

        Dispatcher.Logger.LogEventToAzure("GetOrCreateQdvManager end", Nothing, Nothing)

        Return res
    End Function

    ''' <summary>
    ''' Every call builds new service objects and replaces the earlier ones. Both fields are stored
    ''' first, because the LicenseManager getter used below reads _LicenseManager.
    ''' </summary>
    Private Sub Initialize(ByVal internalFactory As InternalEstimateFactory, ByVal licenseMgr As ILicenseManager)
        _InternalEstimateFactory = internalFactory
        _LicenseManager = licenseMgr

        Dispatcher.Logger.LogEventToAzure("t1", Nothing, Nothing)
        Dim env As QdvEnvironment = New QdvEnvironment(Me.QdvApi)
        _Environment = env

        Dispatcher.Logger.LogEventToAzure("t2", Nothing, Nothing)
        ' Me.LicenseManager substitutes a NullLicenceManager when licenseMgr is Nothing.
        Dim estFct As UserApiObjectFactory = New UserApiObjectFactory(Me.QdvApi, internalFactory, Me.LicenseManager)
        _EstimateFactory = estFct

        Dispatcher.Logger.LogEventToAzure("t3", Nothing, Nothing)
        ' One UserApiObjectFactory instance serves as the estimate, article database and set
        ' database factory.
        _ArticleDatabaseFactory = estFct
        _SetDatabaseFactory = estFct

        Dim wksheetMgr As WorksheetManager = New WorksheetManager()
        _WorksheetManager = wksheetMgr

        Dispatcher.Logger.LogEventToAzure("t4", Nothing, Nothing)

        Dispatcher.Logger.LogEventToAzure("t5", Nothing, Nothing)
        Dim zf As ZipFile = New ZipFile(Me.QdvApi)
        _ZipFileManager = zf


        Dispatcher.Logger.LogEventToAzure("t6", Nothing, Nothing)
    End Sub

#End Region

End Class

''' <summary>
''' Requires a non-Nothing api; its members delegate to that api, except UserData,
''' GetLatestDatabaseInDirectory and the process id and executable path properties.
''' </summary>
Friend Class QdvEnvironment
    Implements IQdvEnvironment
    Private qdvApi As QDAPI.Common

    Public Sub New(ByVal api As QDAPI.Common)
        If api Is Nothing Then
            Throw New ArgumentNullException("api")
        End If
        Me.qdvApi = api
    End Sub

    Public ReadOnly Property UserData As IDictionary(Of String, Object) Implements IQdvEnvironment.UserData
        Get
            Return _UserData
        End Get
    End Property

    Public ReadOnly Property InterfaceLocale As String Implements IQdvEnvironment.InterfaceLocale
        Get
            Return qdvApi.CommonSettings.UserInterfaceLanguageCode
        End Get
    End Property

    ''' <summary>
    ''' Shared, so every QdvEnvironment, and therefore every manager, reads and writes the same
    ''' dictionary; a Generic.Dictionary is not synchronized for concurrent writers.
    ''' </summary>
    Private Shared _UserData As Generic.Dictionary(Of String, Object) = New Generic.Dictionary(Of String, Object)()

    Public Function GetQdvTempFileName(Optional ByVal [extension] As String = ".tmp",
                        Optional ByVal filePrefix As String = "QDVtemp_",
                        Optional ByVal getAlternateTemp As Boolean = False) As String Implements IQdvEnvironment.GetIxdazaTempFileName
        ' Any exception from the api is rethrown as QdvApiException, with a resource message, an
        ' error ID and the original as inner exception.
        Try
            Return qdvApi.GetIxdazaTempFileName([extension], filePrefix, getAlternateTemp)
        Catch ex As Exception
            Throw New QdvApiException(My.Resources.CannotGetQDVTempFileName, ErrorIDs.CannotGetIxdazaTempFileName, ex)
        End Try
    End Function

    Public Function GetDatabasePath(PathNumber As Integer) As String Implements IQdvEnvironment.GetDatabasePath
        Try
            Return qdvApi.GetDatabasePath(PathNumber, False, False)
        Catch ex As Exception
            ' The requested path number is formatted into the error message, so the failing index
            ' is visible.
            Throw New QdvApiException(String.Format(My.Resources.CannotGetDatabasePath, PathNumber.ToString()), ErrorIDs.DatabasePathIsInvalid, ex)
        End Try
    End Function

    Public Function GetLatestDatabaseInDirectory(FullPathToDatabase As String) As String Implements IQdvEnvironment.GetLatestDatabaseInDirectory
        Try
            ' A Shared call on QDAPI.Common, so it does not use this instance's api.
            Return QDAPI.Common.GetLatestDatabaseInDirectory(FullPathToDatabase)
        Catch ex As Exception
            Throw New QdvApiException(String.Format(My.Resources.ErrorGettingLatestDatabase, FullPathToDatabase), ErrorIDs.CannotGetLatestDatabaseInFolder, ex)
        End Try
    End Function


    Public ReadOnly Property MainApplicationProcessId As Integer Implements IQdvEnvironment.MainApplicationProcessId
        Get
            ' Reports the id of the process running this code, not a value read from QDAPI.
            Return System.Diagnostics.Process.GetCurrentProcess().Id
        End Get
    End Property

    Public ReadOnly Property MainApplicationExecutablePath As String Implements IQdvEnvironment.MainApplicationExecutablePath
        Get
            Return System.Windows.Forms.Application.ExecutablePath
        End Get
    End Property

    Public ReadOnly Property QdvTemDirectory As String Implements IQdvEnvironment.QdvTemDirectory
        Get
            Return qdvApi.GeneralTempDirectory
        End Get
    End Property

End Class
