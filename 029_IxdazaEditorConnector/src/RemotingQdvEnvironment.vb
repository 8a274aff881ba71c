''' <summary>
''' The environment of the program handed to the editor's process: each call is answered here, in
''' the program, from its API.
''' </summary>
Public Class RemotingQdvEnvironment
    Inherits MarshalByRefObject
    Implements IQdvEnvironment

    ''' <summary>
    ''' Answers most members. UserData, the process id, the executable path and
    ''' GetLatestDatabaseInDirectory do not use it. The constructor rejects Nothing.
    ''' </summary>
    Private ReadOnly qdvApi As QDAPI.Common
    ''' <summary>
    ''' The same dictionary is returned on every call. No locking is done here around it.
    ''' </summary>
    Private ReadOnly _UserData As New Dictionary(Of String, Object)

    Public Sub New(qdvApi As QDAPI.Common)
        If qdvApi Is Nothing Then Throw New ArgumentNullException(NameOf(qdvApi))
        Me.qdvApi = qdvApi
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

    Public Function GetIxdazaTempFileName(Optional extension As String = ".tmp", Optional filePrefix As String = "QDVtemp_", Optional getAlternateTemp As Boolean = False) As String Implements IQdvEnvironment.GetIxdazaTempFileName
        Return qdvApi.GetIxdazaTempFileName(extension, filePrefix, getAlternateTemp)
    End Function

    Public Function GetDatabasePath(PathNumber As Integer) As String Implements IQdvEnvironment.GetDatabasePath
        ' Only the path number comes from the caller; both trailing flags are always False.
        Return qdvApi.GetDatabasePath(PathNumber, False, False)
    End Function

    Public Function GetLatestDatabaseInDirectory(FullPathToDatabase As String) As String Implements IQdvEnvironment.GetLatestDatabaseInDirectory
        ' Static call that does not touch qdvApi.
        Return QDAPI.Common.GetLatestDatabaseInDirectory(FullPathToDatabase)
    End Function

    ''' <summary>
    ''' Nothing gives the remoting lease no expiry.
    ''' </summary>
    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function


    Public ReadOnly Property MainApplicationProcessId As Integer Implements IQdvEnvironment.MainApplicationProcessId
        Get
            ' Runs in the program's process, so this is the program's id, not the editor's.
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
