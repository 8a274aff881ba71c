Imports System.IO
Imports SpreadsheetGear

Namespace QDAPI

    ''' <summary>
    ''' The API of the program: settings, paths, estimates and databases. The start of the program
    ''' creates one instance; every later SingleAPI call returns it.
    ''' </summary>
    Partial Public Class Common

        Private Shared _SingleAPI As Common

        ''' <summary>How the API is used (main program, macros, a tool...). Set by InitializeAPI.</summary>
        Public Shared Property UsageOfAPI As Usage = Usage.MainApplication

        ''' <summary>The API of this process; created with default settings on first use.</summary>
        Public Shared Function SingleAPI() As Common
            If _SingleAPI Is Nothing Then _SingleAPI = New Common()
            Return _SingleAPI
        End Function

        Public Sub New()
            If _SingleAPI Is Nothing Then _SingleAPI = Me
            LoadQDVSettings()
        End Sub

        ''' <summary>
        ''' Sets how the API is used and where its files go. Empty strings keep the defaults; the
        ''' application name and version are kept for the log and the settings folder.
        ''' </summary>
        Public Sub InitializeAPI(settingsPath As String, applicationName As String, applicationVersion As String, tempPath As String,
                                 cachePath As String, databasesPath As String, logPath As String, usage As Usage,
                                 silent As Boolean, withoutGui As Boolean, licenseIdentifier As String)
            If applicationName <> "" Then Me.ApplicationName = applicationName
            If applicationVersion <> "" Then Me.ApplicationVersion = applicationVersion
            If settingsPath <> "" Then _UserPath = WithBackslash(settingsPath)
            If tempPath <> "" Then _GeneralTempDirectory = WithBackslash(tempPath)
            If cachePath <> "" Then _CacheDir = WithBackslash(cachePath)
            If databasesPath <> "" Then _DatabasesDir = WithBackslash(databasesPath)
            If logPath <> "" Then _LogDir = WithBackslash(logPath)
            UsageOfAPI = usage
            If silent Then MustBeSilent = True
            If licenseIdentifier <> "" Then Common.LicenseIdentifier = licenseIdentifier
            LoadQDVSettings()
        End Sub

        Public Property ApplicationName As String = "Ixdaza"
        Public Property ApplicationVersion As String = "1.0.0.0"

        ''' <summary>The main window (set by the main window when it is created; one per process; without it, a wrapper of no window).</summary>
        Public Shared Property Mainform As clGuiWrapper = New clGuiWrapper(Nothing, Nothing)
        ''' <summary>The waiting bar of the main window.</summary>
        Public Property MainWaitingBar As INotifyProgress
        ''' <summary>The main window itself, for the menus the API lists to macros.</summary>
        Public Property _InterfaceMDIForm As IGuiInterface

        Public ReadOnly Property MyBlobManager As New BlobManager

        ' Debugging of the opening of estimates (DebugNr 4 and 5 record timings).
        Public Property DebugNr As Integer
        Public Property StopWatch As Stopwatch
        Public Property StoredDebugInfo As List(Of String)

        ''' <summary>Licence server identifier, set by the main window after the licence check.</summary>
        Public Shared Property LicenseIdentifier As String = ""
        ''' <summary>Suppresses every message box; messages go to the silent message stack.</summary>
        Public Shared Property MustBeSilent As Boolean
        Public Shared Property DontDowngradeOfUpgrade As Boolean
        Public Shared Property PreventEstimatesDowngradeOrUpgrade As Boolean
        Public Shared Property ProjectManagementDisabled As Boolean

        ''' <summary>Raised while estimates are read in a loop (LoadingData with the file read), as Estimate.Progress is by one estimate.</summary>
        Public Shared Event Progress(ByVal ProgressId As Estimate.ProgressEvents, ByVal Text As String)
        ''' <summary>Raised when an opened estimate uses fixed durations: the handler chooses the mode.</summary>
        Public Shared Event FixedDurationUsed(ByRef UseNewMode As Boolean)

        Friend Shared Sub RaiseProgress(progressId As Estimate.ProgressEvents, text As String)
            RaiseEvent Progress(progressId, text)
        End Sub

        Friend Shared Function AskFixedDurationMode() As Boolean
            Dim useNewMode As Boolean = True
            RaiseEvent FixedDurationUsed(useNewMode)
            Return useNewMode
        End Function

#Region "Folders"

        Private _UserPath As String
        Private _GeneralTempDirectory As String
        Private _CacheDir As String
        Private _DatabasesDir As String
        Private _LogDir As String

        Friend Shared Function WithBackslash(path As String) As String
            If path = "" Then Return path
            If path.EndsWith("\") OrElse path.EndsWith("/") Then Return path
            Return path & IO.Path.DirectorySeparatorChar
        End Function

        Private Shared Function EnsureFolder(path As String) As String
            If Not Directory.Exists(path) Then Directory.CreateDirectory(path)
            Return WithBackslash(path)
        End Function

        ''' <summary>The settings folder of the user (roaming application data).</summary>
        Public Function GetUserPath() As String
            If _UserPath = "" Then _UserPath = EnsureFolder(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "LorsaTro", ApplicationName))
            Return _UserPath
        End Function

        ''' <summary>The profile folder of the user (licence files, derogation menus...).</summary>
        Public Function GetUserProfilePath() As String
            Return GetUserPath()
        End Function

        ''' <summary>The local (not roaming) folder of the user.</summary>
        Public Function GetUserLocalProfilePath() As String
            Return EnsureFolder(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "LorsaTro", ApplicationName))
        End Function

        ''' <summary>The folder of the temporary files of this user.</summary>
        Public ReadOnly Property GeneralTempDirectory As String
            Get
                If _GeneralTempDirectory = "" Then _GeneralTempDirectory = EnsureFolder(Path.Combine(Path.GetTempPath(), "QDVTempFilesMain"))
                Return EnsureFolder(_GeneralTempDirectory)
            End Get
        End Property

        ''' <summary>The cache of the working copies of the open estimates.</summary>
        Public ReadOnly Property GetCacheDir As String
            Get
                If _CacheDir = "" Then _CacheDir = EnsureFolder(Path.Combine(GetUserLocalProfilePath(), "Cache"))
                ' the folders "Unknown" and "lastsaved" are kept beside the cache
                Dim beside As String = New DirectoryInfo(_CacheDir).Parent.FullName
                EnsureFolder(Path.Combine(beside, "Unknown"))
                EnsureFolder(Path.Combine(beside, "lastsaved"))
                Return EnsureFolder(_CacheDir)
            End Get
        End Property

        ''' <summary>The default folder of the article and set databases.</summary>
        Public ReadOnly Property GetDatatabasesDir As String
            Get
                If _DatabasesDir = "" Then _DatabasesDir = EnsureFolder(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "LorsaTro", "Databases"))
                Return EnsureFolder(_DatabasesDir)
            End Get
        End Property

        ''' <summary>How many working copies the cache keeps before the oldest are removed.</summary>
        Public Shared ReadOnly Property GetMaxNumberOfFileInCache As Integer = 20

        ''' <summary>The full path of the program's executable.</summary>
        Public Shared Function GetQdvApplicationExecutablePath() As String
            Dim entry = Reflection.Assembly.GetEntryAssembly()
            If entry IsNot Nothing Then Return entry.Location
            Return Reflection.Assembly.GetExecutingAssembly().Location
        End Function

        ''' <summary>The log file of the given usage of the API (one per usage, in the local profile).</summary>
        Public Shared Function GetLogFileName(usage As Usage) As String
            Dim dir As String = SingleAPI()._LogDir
            If dir = "" Then dir = EnsureFolder(Path.Combine(SingleAPI().GetUserLocalProfilePath(), "Logs"))
            Return Path.Combine(dir, usage.ToString() & ".log")
        End Function

        ''' <summary>The file the error handlers of the given usage of the API append their reports to (beside its log).</summary>
        Public Shared Function GetErrorFileName(usage As Usage) As String
            Return Path.Combine(Path.GetDirectoryName(GetLogFileName(usage)), usage.ToString() & "Errors.log")
        End Function

        ''' <summary>The file the error handlers of this usage of the API append their reports to.</summary>
        Public Shared ReadOnly Property ErrorFileName As String
            Get
                Return GetErrorFileName(UsageOfAPI)
            End Get
        End Property

#End Region

    End Class

End Namespace
