''' <summary>
''' The exception thrown when the database is not accessible.
''' </summary>
Public Class DatabaseNotAccessibleException
    Inherits ApplicationException

    Private _ServerName As String
    Private _DatabaseName As String
    Private _IsFileDatabase As Boolean

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="serverName"></param>
    ''' <param name="databaseName"></param>
    ''' <param name="isFileDatabase"></param>
    ''' <param name="innerEx"></param>
    Public Sub New(serverName As String,
                   databaseName As String,
                   isFileDatabase As Boolean,
                   innerEx As Exception)
        ' The message depends on isFileDatabase: the file form has a single slot, filled by the
        ' first format argument, serverName, while the server form names both server and database;
        ' innerEx becomes InnerException.
        MyBase.New(If(isFileDatabase _
                        , String.Format("Database '{0}' is not accessible.", serverName, databaseName) _
                        , String.Format("Server '{0}', Database '{1}' is not accessible.", serverName, databaseName)), innerEx)

        ' The values are also kept in properties so handlers need not parse Message; the setters
        ' are public, but changing them later leaves Message as built here.
        Me.ServerName = serverName
        Me.DatabaseName = databaseName
        Me.IsFileDatabase = isFileDatabase
    End Sub

    Public Property ServerName() As String
        Get
            Return _ServerName
        End Get
        Set(value As String)
            _ServerName = value
        End Set
    End Property

    Public Property DatabaseName() As String
        Get
            Return _DatabaseName
        End Get
        Set(value As String)
            _DatabaseName = value
        End Set
    End Property

    Public Property IsFileDatabase() As Boolean
        Get
            Return _IsFileDatabase
        End Get
        Set(value As Boolean)
            _IsFileDatabase = value
        End Set
    End Property
End Class
