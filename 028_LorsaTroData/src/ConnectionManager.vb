' Wraps ADO.NET access to several database engines behind one object that owns a single
' connection, an optional current transaction and a nesting counter for open and close calls. A
' constructor resolves an EProvider and its provider invariant name through the parallel
' providerNames/providers arrays, then setConnectionSettings stores the DbProviderFactory and
' credentials. The lazy Connection property builds the connection from those settings, and
' CreateCommand/CreateCommand2 feed every execution helper (ExecuteNonQuery, ExecuteScalar,
' GetDataReader, GetDataTable, adapters). Most remaining members branch on _currentProvider to
' emit dialect-specific SQL, names, wildcards and date numbers. CreateCommand2, BeginTransaction
' and BeginTranScope use _con directly, so the connection must already be open (for example
' through OpenConnection) before they run.
Imports System.Data.Common, System.Configuration, System.Data
Imports System.Transactions
Imports LorsaTro.Common.CommonUtility
Imports System.Runtime.CompilerServices

''' <summary>
''' One instance keeps one live connection at a time; helper methods that wrap work in Using Me rely
''' on Dispose only closing through the nesting counter, so the instance stays usable afterwards.
''' </summary>
Public Class ConnectionManager
    Implements IDisposable

    ''' <summary>
    ''' Read only by GetDateFncName, where it switches the SQL Server and WebServices current-time
    ''' function from getdate() to getutcdate().
    ''' </summary>
    Public UseUTCtimes As Boolean
    ''' <summary>
    ''' Only the presence of the QDV_SELECTDATABASEDIALOG key is checked, by TableExists and
    ''' ColumnExists, to answer from the cached Init lists instead of querying; the stored value is
    ''' never read here.
    ''' </summary>
    Public Properties As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Set once by setConnectionSettings; every connection, adapter and command builder comes from
    ''' it, so each constructor path must reach setConnectionSettings before any other member is
    ''' used.
    ''' </summary>
    Private _df As DbProviderFactory
    ''' <summary>
    ''' The connection every command runs on; created lazily by Connection, replaced by
    ''' CreateConnection(fileName), or supplied directly by the DbConnection constructor.
    ''' </summary>
    Private _con As DbConnection

    ''' <summary>
    ''' Filled by Init with lowercase names; only SQL Server and WebServices add entries, other
    ''' providers get an empty list.
    ''' </summary>
    Private _tablesList As List(Of String)
    Private _columnsList As List(Of String)
    ''' <summary>
    ''' Stays Other only if no settings were applied; most provider switches throw
    ''' NotImplementedException for it.
    ''' </summary>
    Private _currentProvider As EProvider = EProvider.Other
    Private _serverName As String
    Private _databaseName As String
    Private _tran As DbTransaction
    ''' <summary>
    ''' Caches the IsReadOnly answer; Nothing means not yet determined, and Init fills it for SQL
    ''' Server and WebServices.
    ''' </summary>
    Private _readOnly As Boolean?
    ''' <summary>
    ''' Filled only by Init for SQL Server and WebServices; for other providers it stays Nothing, so
    ''' ServerCollation reruns Init on every read and returns Nothing.
    ''' </summary>
    Private _serverCollation As String
    Private disposed As Boolean

    Public Const QDV_SELECTDATABASEDIALOG As String = "QDV_SELECTDATABASEDIALOG"

    ''' <summary>
    ''' Reads the provider invariant name from appSettings under the given key, lowercases it and
    ''' uses its index in providerNames to pick the EProvider at the same index in providers. For
    ''' example a setting of "System.Data.SQLite" becomes "system.data.sqlite", index 1, giving
    ''' EProvider.SQLite; a missing key or unknown name throws ArgumentException.
    ''' </summary>
    Public Sub New(providerSettingsKey As String, server As String, proxy As String, database As String, login As String, psw As String, winAuth As Boolean)
        Dim pvName = ConfigurationManager.AppSettings(providerSettingsKey)
        If pvName Is Nothing Then
            Throw New ArgumentException($"Provider {providerSettingsKey} not supported.")
        End If
        Dim index = Array.IndexOf(providerNames, pvName.ToLower)
        If index = -1 Then Throw New ArgumentException($"Provider {pvName} not supported.")
        setConnectionSettings(providers(index), pvName, server, proxy, database, login, psw, winAuth)
    End Sub
    ''' <summary>
    ''' The key is not looked up in configuration: CInt turns the text into a number taken as an
    ''' EProvider value, so it must be numeric or InvalidCastException is thrown. The file name goes
    ''' into the server slot, which the file providers use as Data Source.
    ''' </summary>
    Public Sub New(providerSettingsKey As String, databaseFileName As String)
        Me.New(CInt(providerSettingsKey), databaseFileName, "", "", "", False)
    End Sub
    ''' <summary>
    ''' File databases keep their path as the server name and an empty database name;
    ''' CreateConnection later uses that server value as the Data Source.
    ''' </summary>
    Public Sub New(provider As EProvider, databaseFileName As String)
        Me.New(provider, databaseFileName, "", "", "", False)
    End Sub
    ''' <summary>
    ''' The supplied connection's DataSource becomes the server name, and _con is assigned after the
    ''' settings call, so the Connection property keeps this object as long as its ConnectionString
    ''' is not empty.
    ''' </summary>
    Public Sub New(provider As EProvider, con As DbConnection)
        Me.New(provider, con.DataSource, "", "", "", False)
        Me._con = con
    End Sub
    ''' <summary>
    ''' Reverse of the settings-key constructor: the enum's index in providers gives the invariant
    ''' name at the same index in providerNames. Proxy is always empty on this path.
    ''' </summary>
    Public Sub New(provider As EProvider, server As String, database As String, login As String, psw As String, winAuth As Boolean)
        Dim index = Array.IndexOf(providers, provider)
        If index = -1 Then Throw New ArgumentException($"Provider {provider.ToString} not supported.")

        setConnectionSettings(provider, providerNames(index), server, "", database, login, psw, winAuth)
    End Sub
    Public Property WindowsAuthentication As Boolean
    Public Property UserName As String
    Public Property Password As String
    Public Property Proxy As String
    Public Property LogQueries As Boolean = False
    Public Property LogFileName As String = 0
    ''' <summary>
    ''' Replaces the text "RowID" in Oracle command text and parameter names; setConnectionSettings
    ''' sets it to ROW_ID for Oracle, CreateConnection sets it to Row_ID, and CreateSelectQuery and
    ''' GetAlias also emit it.
    ''' </summary>
    Public Property IDColName As String = "RowID"
    ''' <summary>
    ''' Together with ReadOnlyCheckColumnName, names the table and column IsReadOnly uses for a
    ''' no-op UPDATE probe on SQLite; when either is empty a throwaway view is created and dropped
    ''' instead.
    ''' </summary>
    Public Property ReadOnlyCheckTableName As String
    Public Property ReadOnlyCheckColumnName As String

    Public ReadOnly Property Provider As EProvider
        Get
            Return _currentProvider
        End Get
    End Property
    Public ReadOnly Property ServerName As String
        Get
            Return _serverName
        End Get
    End Property
    ''' <summary>
    ''' On an open connection the switch happens at once through ChangeDatabase. Otherwise only the
    ''' field changes, and it reaches a connection only when Connection next builds one, that is
    ''' when _con is Nothing or has an empty connection string.
    ''' </summary>
    Public Property DatabaseName As String
        Get
            Return _databaseName
        End Get
        Set(value As String)
            _databaseName = value
            If _con IsNot Nothing AndAlso _con.State = ConnectionState.Open Then
                _con.ChangeDatabase(_databaseName)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Builds the connection on first use and rebuilds it whenever its ConnectionString is empty,
    ''' for example after CreateConnection(fileName) threw for an unsupported provider; the result
    ''' is not opened here.
    ''' </summary>
    Public ReadOnly Property Connection As DbConnection
        Get
            If _con Is Nothing OrElse String.IsNullOrEmpty(_con.ConnectionString) Then
                _con = CreateConnection(_serverName, Proxy, UserName, Password, _databaseName, WindowsAuthentication)
            End If
            Return _con
        End Get
    End Property
    ''' <summary>
    ''' Triggers Init, which issues the combined SQL Server metadata query and also refreshes the
    ''' table and column caches as a side effect.
    ''' </summary>
    Public ReadOnly Property ServerCollation As String
        Get
            If _serverCollation Is Nothing Then Init()
            Return _serverCollation
        End Get
    End Property

    ''' <summary>
    ''' Oracle gets an N-prefixed single space because Oracle stores an empty string as NULL; this
    ''' matches ParameterStringValue, which maps empty strings to a space for Oracle.
    ''' </summary>
    Public ReadOnly Property SQLEmptyString As String
        Get
            Dim str As String
            If _currentProvider = EProvider.Oracle Then
                str = "n' '"
            Else
                str = "''"
            End If
            Return str
        End Get
    End Property

    ''' <summary>
    ''' Only SQLite counts as a file database here, Oledb included in the False branch; the flag is
    ''' passed into DatabaseNotAccessibleException so callers can word the error.
    ''' </summary>
    Public ReadOnly Property IsFileDatabase As Boolean
        Get
            Dim value As Boolean
            Select Case _currentProvider
                Case EProvider.SQLite
                    value = True

                Case EProvider.SQLServer, EProvider.WebServices
                    value = False

                Case Else
                    value = False
            End Select
            Return value
        End Get
    End Property

    ''' <summary>
    ''' Builds a new, unopened connection from the arguments and returns it without storing it in
    ''' _con; the Connection property is the path that stores the result.
    ''' </summary>
    Public Function CreateConnection(server As String, proxy As String, login As String, psw As String, database As String, winAuth As Boolean) As DbConnection
        Dim con As DbConnection = _df.CreateConnection()

        Select Case _currentProvider
            Case EProvider.SQLite
                ' For SQLite the server argument is the database file path.
                con.ConnectionString = String.Format("Data Source=""{0}"";PRAGMA encoding=""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay;PrepareRetries=20", server)

            Case EProvider.SQLServer
                ' Host and port given as "db01:1433" become "db01,1433", the comma form SqlClient
                ' expects for a port.
                server = server.Replace(":", ",")
                Dim connBuilder As New SqlClient.SqlConnectionStringBuilder
                connBuilder("Data Source") = server

                If Not String.IsNullOrEmpty(database) Then
                    ' A database ending in .mdf (case-insensitive) is attached as a file; any
                    ' other non-empty name selects the catalog, and an empty name adds neither
                    ' key.
                    If database.ToLower.EndsWith(".mdf") Then
                        connBuilder("AttachDbFileName") = database
                    Else
                        connBuilder("Initial Catalog") = database
                    End If
                End If

                ' With Windows authentication no credentials are written; otherwise login and
                ' password go in as SQL logins.
                If Not winAuth Then
                    connBuilder("User Id") = login
                    connBuilder("Password") = psw
                Else
                    connBuilder("Integrated Security") = winAuth
                End If
                ' MARS lets a reader returned by GetDataReader stay open while other commands run
                ' on the same connection.
                connBuilder.MultipleActiveResultSets = True

                con.ConnectionString = connBuilder.ConnectionString

            ' Same string as SQL Server, but without rewriting a colon into a comma, and with
            ' ";Proxy=" appended after the builder output; a proxy ending in ".qdb" is blanked
            ' first, so the string then ends with an empty Proxy value.
            Case EProvider.WebServices
                Dim connBuilder As New SqlClient.SqlConnectionStringBuilder
                connBuilder("Data Source") = server

                If Not String.IsNullOrEmpty(database) Then
                    If database.ToLower.EndsWith(".mdf") Then
                        connBuilder("AttachDbFileName") = database
                    Else
                        connBuilder("Initial Catalog") = database
                    End If
                End If

                If Not winAuth Then
                    connBuilder("User Id") = login
                    connBuilder("Password") = psw
                Else
                    connBuilder("Integrated Security") = winAuth
                End If
                connBuilder.MultipleActiveResultSets = True

                If Not String.IsNullOrEmpty(proxy) AndAlso proxy.EndsWith(".qdb") Then
                    proxy = ""
                End If
                con.ConnectionString = connBuilder.ConnectionString & ";Proxy=" & proxy

            Case EProvider.Oledb
                ' Jet OLE DB opens the file named by server with the fixed admin user and empty
                ' password; login and psw are not used.
                con.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & server & ";User Id=admin;Password=;"

            Case EProvider.MySQL
                ' "host:3306" becomes server "host" and port text "; Port=3306"; a colon at
                ' position 0 or 1 (posColon > 1 fails) is left in the server name and no port is
                ' added.
                Dim port = ""
                Dim posColon = server.IndexOf(":")
                If posColon > 1 Then
                    port = "; Port=" & server.Substring(posColon + 1, server.Length - posColon - 1)
                    server = server.Substring(0, posColon)
                End If

                con.ConnectionString = String.Format("server={0}{4}; uid={1}; pwd={2}; database={3}", server, login, psw, database, port)

            Case EProvider.Oracle
                ' Same split as MySQL but the port is the bare number; without a colon the
                ' descriptor carries an empty PORT= value. The database argument becomes the
                ' SERVICE_NAME.
                Dim port = ""
                Dim posColon = server.IndexOf(":")
                If posColon > 1 Then
                    port = server.Substring(posColon + 1, server.Length - posColon - 1)
                    server = server.Substring(0, posColon)
                End If

                con.ConnectionString = $"Data Source=(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST={server})(PORT={port})))(CONNECT_DATA=(SERVER=DEDICATED)(SERVICE_NAME={database})));User Id={login};Password={psw};"
                ' Overrides the ROW_ID set by setConnectionSettings each time an Oracle connection
                ' string is built.
                IDColName = "Row_ID"
        End Select

        Return con
    End Function

    ''' <summary>
    ''' Force-closes first, which resets the nesting counter and disposes any pending transaction,
    ''' then opens the new file at once. For providers other than SQLite and Oledb the throw comes
    ''' after _con was replaced by a connection with no connection string, which the Connection
    ''' property will later rebuild from the stored settings.
    ''' </summary>
    Public Sub CreateConnection(fileName As String)
        CloseConnection(True)
        _con = _df.CreateConnection()

        Select Case _currentProvider
            Case EProvider.SQLite
                _con.ConnectionString = String.Format("Data Source=""{0}"";PRAGMA encoding=""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay;PrepareRetries=20", fileName)
            Case EProvider.Oledb
                _con.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & fileName & ";User Id=admin;Password=;"
            Case Else
                Throw New NotImplementedException
        End Select
        _con.Open()
    End Sub

    Public Function CreateCommand() As DbCommand
        Return CreateCommand("", Nothing)
    End Function
    Public Function CreateCommand(cmdText As String) As DbCommand
        ' The Oracle rewrite is plain text replacement, so "select RowID from t where a=@a"
        ' becomes "select ROW_ID from t where a=:a", and any "@" or "RowID" inside string literals
        ' is changed too.
        If _currentProvider = EProvider.Oracle Then cmdText = cmdText.Replace("@", ":").Replace("RowID", IDColName)
        ' Goes through the Connection property so a missing connection is built before use; this
        ' overload neither attaches the current transaction nor touches the nesting counter.
        DataUtility.OpenConnection(Connection)
        Dim cmd = _con.CreateCommand()
        cmd.CommandText = cmdText
        Return cmd
    End Function

    ''' <summary>
    ''' Reads _con directly, so if no connection has been created yet this throws
    ''' NullReferenceException; callers open first, as the CreateView and Init paths expect.
    ''' </summary>
    Public Function CreateCommand2(cmdText As String) As DbCommand
        If _currentProvider = EProvider.Oracle Then cmdText = cmdText.Replace("@", ":").Replace("RowID", IDColName)
        'nevolanie OpenConnection za dodatocnu vykonnost
        Dim cmd = _con.CreateCommand()
        cmd.CommandText = cmdText

        Try
            ' The stored transaction is attached only when it belongs to the same connection as
            ' the command; any exception from this check leaves the command without a transaction
            ' instead of failing the call.
            If _tran IsNot Nothing AndAlso _tran.Connection IsNot Nothing AndAlso _tran.Connection.Equals(cmd.Connection) Then
                cmd.Transaction = _tran
            End If
        Catch ex As Exception
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Connection failures are rethrown as DatabaseNotAccessibleException carrying server, database
    ''' and file flag; the transaction attached is the stored _tran, under the same same-connection
    ''' check as CreateCommand2.
    ''' </summary>
    Public Function CreateCommand(cmdText As String, tran As DbTransaction) As DbCommand
        If _currentProvider = EProvider.Oracle Then cmdText = cmdText.Replace("@", ":").Replace("RowID", IDColName)
        Try
            DataUtility.OpenConnection(Connection)
        Catch ex As Exception
            Throw New DatabaseNotAccessibleException(_serverName, _databaseName, IsFileDatabase, ex)
        End Try
        Dim cmd = _con.CreateCommand()
        cmd.CommandText = cmdText

        Try
            If _tran IsNot Nothing AndAlso _tran.Connection IsNot Nothing AndAlso _tran.Connection.Equals(cmd.Connection) Then
                cmd.Transaction = _tran
            End If
        Catch ex As Exception
        End Try
        Return cmd
    End Function
    Public Function CreateDataAdapter() As DbDataAdapter
        Return _df.CreateDataAdapter()
    End Function
    Public Function CreateDataAdapter(cmdText As String) As DbDataAdapter
        Return CreateDataAdapter(cmdText, Nothing)
    End Function
    ''' <summary>
    ''' The select command is built by CreateCommand, so the connection is opened and the current
    ''' transaction attached before the adapter is returned.
    ''' </summary>
    Public Function CreateDataAdapter(cmdText As String, tran As DbTransaction) As DbDataAdapter
        Dim da = _df.CreateDataAdapter()
        Dim dacmd = CreateCommand(cmdText, tran)
        da.SelectCommand = dacmd
        Return da
    End Function
    ''' <summary>
    ''' Uses CreateCommand2, so the connection must already be open.
    ''' </summary>
    Public Function CreateDataAdapter2(cmdText As String) As DbDataAdapter
        Dim da = _df.CreateDataAdapter()
        Dim dacmd = CreateCommand2(cmdText)
        da.SelectCommand = dacmd
        Return da
    End Function
    ''' <summary>
    ''' Takes an existing command as is, keeping whatever connection, parameters and transaction the
    ''' caller set.
    ''' </summary>
    Public Function CreateDataAdapter(cmd As DbCommand) As DbDataAdapter
        Dim da = _df.CreateDataAdapter()
        da.SelectCommand = cmd
        Return da
    End Function

    Public Function CreateCommandBuilder() As DbCommandBuilder
        Return _df.CreateCommandBuilder()
    End Function
    ''' <summary>
    ''' Binding the builder to the adapter lets it derive insert, update and delete commands from
    ''' the adapter's SelectCommand.
    ''' </summary>
    Public Function CreateCommandBuilder(da As DbDataAdapter) As DbCommandBuilder
        Dim cb = _df.CreateCommandBuilder()
        cb.DataAdapter = da

        Return cb
    End Function

    ''' <summary>
    ''' Counts successful OpenConnection calls so nested callers share one open connection: Open,
    ''' Open, Close leaves the level at 1 and the connection open; the second Close reaches 0 and
    ''' really closes.
    ''' </summary>
    Private _nestedLevel As Integer = 0

    ''' <summary>
    ''' The level is raised only after the connection is open, including when it was already open,
    ''' so every successful call must be matched by one CloseConnection or Dispose.
    ''' </summary>
    Public Sub OpenConnection()
        Try
            Dim con = Connection
            If con.State <> ConnectionState.Open Then
                con.Open()
            End If
            _nestedLevel += 1
        Catch ex As Exception
            Throw New DatabaseNotAccessibleException(_serverName, _databaseName, IsFileDatabase, ex)
        End Try
    End Sub

    ''' <summary>
    ''' forceClose drops the level straight to 0; at 0 a pending transaction is disposed without
    ''' Commit before the connection is closed. Calling this at level 0 without a prior Open also
    ''' closes.
    ''' </summary>
    Public Sub CloseConnection(Optional forceClose As Boolean = False)
        If forceClose Then
            _nestedLevel = 0
        ElseIf _nestedLevel > 0 Then
            _nestedLevel -= 1
        End If
        If _nestedLevel = 0 Then
            If _tran IsNot Nothing Then
                _tran.Dispose()
                _tran = Nothing
            End If
            DataUtility.CloseConnection(_con)
        End If
    End Sub

    Public ReadOnly Property ConnectionState() As ConnectionState
        Get
            If _con IsNot Nothing Then
                Return _con.State
            End If
            Return ConnectionState.Closed
        End Get
    End Property

    ''' <summary>
    ''' Any provider not listed, MySQL included, throws here, and so do AddParameter,
    ''' UpdateParameterValue, CreateParameter and GetParameterName, which all call it.
    ''' </summary>
    Public Function ParameterPrefix() As String
        Dim prefix As String

        Select Case _currentProvider
            Case EProvider.SQLServer, EProvider.SQLite, EProvider.WebServices
                prefix = "@"
            Case EProvider.Oledb
                prefix = "?"
            Case EProvider.Oracle
                prefix = ":"
            Case Else
                Throw New NotImplementedException()
        End Select
        Return prefix
    End Function
    ''' <summary>
    ''' The SQLite query lists table names in name order; each row's first column is read as a
    ''' string.
    ''' </summary>
    Private Function getTablesList() As List(Of String)
        Dim sqlListTables As String = ""
        Select Case _currentProvider
            Case EProvider.SQLite
                sqlListTables = "SELECT name FROM sqlite_master WHERE type='table' ORDER BY name"

            Case EProvider.Oledb
                sqlListTables = "SELECT NAME FROM MSYSOBJECT WHERE TYPE = 1 AND NAME NOT LIKE 'MSYS*' ORDER BY NAME"

            Case EProvider.SQLServer, EProvider.MySQL, EProvider.Oracle, EProvider.MSSCE, EProvider.WebServices

        End Select
        Dim lst = New List(Of String)
        Using cmd = CreateCommand(sqlListTables)
            Using dr = cmd.ExecuteReader
                While dr.Read()
                    lst.Add(dr.GetString(0))
                End While
            End Using
        End Using
        Return lst
    End Function
    ''' <summary>
    ''' The table name is wrapped in square brackets, the identifier quoting SQLite, SQL Server and
    ''' Jet accept.
    ''' </summary>
    Public Function LoadDataTable(tableName As String) As DataTable
        Return GetDataTable(CreateCommand("SELECT * FROM [" & tableName & "]"))
    End Function
    'do not use
    Public Function GetDataTable(cmdText As String, Optional tran As IDbTransaction = Nothing) As DataTable
        Return GetDataTable(CreateCommand(cmdText, tran))
    End Function
    'do not user
    Public Function GetDataTableFromAdapter(cmdText As String) As DataTable
        ' Using Me makes Dispose run CloseConnection, which undoes the OpenConnection level taken
        ' on the next line; the instance itself stays usable.
        Using cmgr = Me
            cmgr.OpenConnection()
            Using cmd = cmgr.CreateCommand(cmdText)
                Using da = cmgr.CreateDataAdapter(cmd)
                    Dim dt As New DataTable
                    da.Fill(dt)
                    Return dt
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Same open-and-release pairing through Using Me, loading the result through
    ''' GetDataTable(cmd).
    ''' </summary>
    Public Function GetDataTable2(cmdText As String) As DataTable

        Using cmgr = Me
            cmgr.OpenConnection()
            Using cmd = cmgr.CreateCommand(cmdText)
                Return GetDataTable(cmd)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Passes the current transaction so the query runs inside it when that transaction belongs to
    ''' this connection.
    ''' </summary>
    Public Function GetDataTable3(cmdText As String) As DataTable

        Using cmgr = Me
            cmgr.OpenConnection()
            Using cmd = cmgr.CreateCommand(cmdText, cmgr.Transaction)
                Return GetDataTable(cmd)
            End Using
        End Using
    End Function
    ''' <summary>
    ''' The table is parked in a DataSet with constraints off so DataTable.Load does not throw on
    ''' keys or nulls inferred from the reader schema, then removed so the caller gets a standalone
    ''' table named "Table". The query is logged only after it executed.
    ''' </summary>
    Public Function GetDataTable(cmd As DbCommand) As DataTable
        Dim dt As DataTable = New DataTable("Table")

        Using ds As New DataSet() With {.EnforceConstraints = False}
            ds.Tables.Add(dt)
            Using dr = cmd.ExecuteReader()
                Log(cmd.CommandText)
                dt.Load(dr)
            End Using
            ds.Tables.Remove(dt)
        End Using
        Return dt
    End Function
    Public Function GetDataTable(cmdText As String, enforceConstraints As Boolean) As DataTable
        Return GetDataTable(cmdText, enforceConstraints, Nothing)
    End Function
    ''' <summary>
    ''' Unlike GetDataTable(cmd), the table stays inside its DataSet and constraints follow the
    ''' argument, so with True a duplicate key or null in the loaded rows throws during Load.
    ''' Logging happens before execution.
    ''' </summary>
    Public Function GetDataTable(cmdText As String, enforceConstraints As Boolean, tran As IDbTransaction) As DataTable
        Log(cmdText)
        Dim ds = New DataSet()
        Dim dt As DataTable = New DataTable("Table")
        ds.Tables.Add(dt)
        ds.EnforceConstraints = enforceConstraints
        Using cmd As IDbCommand = CreateCommand(cmdText, tran)
            Using dr As IDataReader = cmd.ExecuteReader()
                dt.Load(dr)
            End Using
        End Using
        Return dt
    End Function
    Public Function GetTableSchema(tableName As String) As DataTable
        Dim dt = New DataTable(tableName)
        Select Case _currentProvider
            Case EProvider.SQLite
                Dim sql As String = "PRAGMA table_info(""" & tableName & """)"
                Dim dr = CreateCommand(sql).ExecuteReader
                dt.Load(dr)
            Case EProvider.SQLServer, EProvider.WebServices
                Using dr = GetDataReader("select * from " & tableName & " where 1=2", _tran)
                    Return dr.GetSchemaTable
                End Using
        End Select
        Return dt
    End Function
    Public Function GetParameterName(fieldName As String) As String
        Return ParameterPrefix() & fieldName
    End Function
    ''' <summary>
    ''' Only SQL Server and WebServices honour temp, as a "#" prefix: ("Work", True) gives "#Work";
    ''' SQLite returns the name unchanged either way.
    ''' </summary>
    Public Function GetTableName(tableName As String, temp As Boolean)
        Select Case _currentProvider
            Case EProvider.SQLite
                Return tableName

            Case EProvider.SQLServer, EProvider.WebServices
                Return String.Format("{0}{1}", If(temp, "#", ""), tableName)

            Case Else
                Throw New NotImplementedException("GetTableName")
        End Select
    End Function
    ''' <summary>
    ''' Init only asks for two fixed table names, so this list holds at most those two, lowercased;
    ''' for other providers it is empty.
    ''' </summary>
    Public ReadOnly Property TablesList() As List(Of String)
        Get
            If _tablesList Is Nothing Then
                Init()
            End If
            Return _tablesList
        End Get
    End Property
    ''' <summary>
    ''' Holds at most the single lowercase "qdvpublisheddatabases.description" entry from Init.
    ''' </summary>
    Public ReadOnly Property ColumnsList() As List(Of String)
        Get
            If _columnsList Is Nothing Then
                Init()
            End If
            Return _columnsList
        End Get
    End Property
    Public Function ExecuteNonQuery(cmdText As String) As Integer
        Using cmd = CreateCommand(cmdText)
            Log(cmdText)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function ExecuteNonQuery(cmdText As String, tran As IDbTransaction) As Integer
        Using cmd = CreateCommand(cmdText, tran)
            Log(cmdText)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Uses CreateCommand2, so the connection must already be open; the current transaction is
    ''' attached when it matches.
    ''' </summary>
    Public Function ExecuteNonQuery2(cmdText As String) As Integer
        Using cmd = CreateCommand2(cmdText)
            Log(cmdText)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Function ExecuteScalar(cmdText As String, Optional tran As DbTransaction = Nothing) As Object
        Using cmd = CreateCommand(cmdText, tran)
            Log(cmd.CommandText)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Same as ExecuteScalar through CreateCommand2, without logging.
    ''' </summary>
    Public Function ExecuteScalar2(cmdText As String) As Object
        Using cmd As IDbCommand = CreateCommand2(cmdText)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' SQLite runs the whole script as one command. SQL Server and WebServices split it with
    ''' DataUtility.ParseSqlStatementBatch and run each non-empty piece separately. Other providers
    ''' only log the text.
    ''' </summary>
    Public Sub ExecuteSQLFile(fileStream As System.IO.StreamReader)
        Dim sqlStr As String
        sqlStr = fileStream.ReadToEnd
        Log(sqlStr)

        Select Case _currentProvider
            Case EProvider.SQLite
                ExecuteNonQuery(sqlStr)

            Case EProvider.SQLServer, EProvider.WebServices
                Dim cmds As String() = DataUtility.ParseSqlStatementBatch(sqlStr)
                For Each cmd In cmds
                    If Not String.IsNullOrEmpty(cmd) Then
                        ExecuteNonQuery(cmd)
                    End If
                Next
        End Select
    End Sub

    ''' <summary>
    ''' The procedure name is the command text, so on Oracle it also receives the "@" and "RowID"
    ''' rewrite.
    ''' </summary>
    Public Sub ExecuteProcedure(procedureName As String)
        Using cmd As DbCommand = CreateCommand(procedureName)
            cmd.CommandType = CommandType.StoredProcedure
            Log(procedureName)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Uses _con directly, so the connection must exist and be open. Stored in _tran, the
    ''' transaction is attached by CreateCommand2 and CreateCommand to commands on the same
    ''' connection, and ends through Commit or through CloseConnection reaching level 0.
    ''' </summary>
    Public Function BeginTransaction() As DbTransaction
        _tran = _con.BeginTransaction()
        Return _tran
    End Function

    ''' <summary>
    ''' Does nothing when no transaction is pending; after committing, the field is cleared so later
    ''' commands run without it.
    ''' </summary>
    Public Sub Commit()
        If _tran IsNot Nothing Then
            _tran.Commit()
            _tran.Dispose()
            _tran = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Creating the scope sets Transaction.Current, which is then enlisted explicitly on the
    ''' already open _con; the caller disposes the scope, calling Complete first to commit.
    ''' </summary>
    Public Function BeginTranScope() As Transactions.TransactionScope
        Dim scope = New TransactionScope()
        _con.EnlistTransaction(Transactions.Transaction.Current)
        Return scope
    End Function
    ''' <summary>
    ''' As above, with an explicit timeout and the Required option.
    ''' </summary>
    Public Function BeginTranScope(scopeTimeout As TimeSpan) As Transactions.TransactionScope
        Dim scope = New TransactionScope(TransactionScopeOption.Required, scopeTimeout)
        _con.EnlistTransaction(Transactions.Transaction.Current)
        Return scope
    End Function

    ''' <summary>
    ''' The reader is returned to the caller, who must close it; every failure, including a
    ''' connection that cannot be opened, is rethrown as ExecuteQueryFailedException carrying the
    ''' command text.
    ''' </summary>
    Public Function GetDataReader(cmdText As String) As DbDataReader
        Try
            Using cmd As DbCommand = CreateCommand(cmdText)
                Dim dr = cmd.ExecuteReader()
                Log(cmd.CommandText)
                Return dr
            End Using
        Catch ex As Exception
            Throw New ExecuteQueryFailedException(cmdText, ex)
        End Try
    End Function

    ''' <summary>
    ''' A DatabaseNotAccessibleException from CreateCommand is caught here too and wrapped in
    ''' ExecuteQueryFailedException.
    ''' </summary>
    Public Function GetDataReader(cmdText As String, transaction As DbTransaction) As DbDataReader
        Try
            Using cmd As DbCommand = CreateCommand(cmdText, transaction)
                Dim dr = cmd.ExecuteReader()
                Log(cmd.CommandText)
                Return dr
            End Using
        Catch ex As Exception
            Throw New ExecuteQueryFailedException(cmdText, ex)
        End Try
    End Function

    ''' <summary>
    ''' Uses CreateCommand2, so it needs an open connection and failures surface unwrapped.
    ''' </summary>
    Public Function ExecuteReader(cmdText As String) As DbDataReader
        Using cmd As DbCommand = CreateCommand2(cmdText)
            Dim dr = cmd.ExecuteReader()
            Log(cmd.CommandText)
            Return dr
        End Using
    End Function

    ''' <summary>
    ''' A size of -1 tells the full overload not to set Size.
    ''' </summary>
    Public Function AddParameter(cmd As DbCommand, parName As String, dbType As DbType, parValue As Object) As IDbDataParameter
        Return AddParameter(cmd, parName, dbType, -1, parValue)
    End Function

    Public Function AddParameter(cmd As DbCommand, parName As String, dbType As DbType, parSize As Integer, parValue As Object) As IDbDataParameter
        If _currentProvider = EProvider.Oracle Then parName = parName.Replace("@", ":").Replace("RowID", IDColName)
        If Not parName.StartsWith(ParameterPrefix()) Then
            parName = ParameterPrefix() & parName
        End If
        Dim p As IDbDataParameter = cmd.CreateParameter()
        With p
            .ParameterName = parName
            .DbType = dbType
            If parSize > -1 Then
                .Size = parSize
            End If
            ' For Oracle string parameters, Nothing or "" becomes a single space; AndAlso keeps
            ' CStr from running for other types or providers.
            .Value = If(dbType = DbType.String AndAlso Provider = EProvider.Oracle AndAlso String.IsNullOrEmpty(CStr(parValue)), ParameterStringValue(""), parValue)
        End With
        cmd.Parameters.Add(p)
        Return p
    End Function

    ''' <summary>
    ''' Adds every parameter with a value of Nothing, for filling later through
    ''' UpdateParameterValue; on Oracle the string ones start as a single space.
    ''' </summary>
    Public Sub AddParameters(cmd As System.Data.IDbCommand, ByVal ParamArray params As SqlParam())
        For index = 0 To params.Count - 1
            With params(index)
                AddParameter(cmd, .Name, .Type, .Size, Nothing)
            End With
        Next
    End Sub

    ''' <summary>
    ''' values is read by the same index as params, so it needs at least as many elements or an
    ''' IndexOutOfRangeException is thrown.
    ''' </summary>
    Public Sub AddParameters(cmd As System.Data.IDbCommand, params As SqlParam(), values As Object())
        For index = 0 To params.Count - 1
            With params(index)
                AddParameter(cmd, .Name, .Type, .Size, values(index))
            End With
        Next
    End Sub

    ''' <summary>
    ''' Normalises the name exactly as AddParameter does, so the lookup finds parameters added
    ''' through it; the Oracle empty-string rule is applied again on each update.
    ''' </summary>
    Public Sub UpdateParameterValue(cmd As DbCommand, parName As String, parValue As Object)
        If _currentProvider = EProvider.Oracle Then parName = parName.Replace("@", ":").Replace("RowID", IDColName)
        If Not parName.StartsWith(ParameterPrefix()) Then parName = ParameterPrefix() & parName
        Dim par = cmd.Parameters.Item(parName)
        par.Value = If(par.DbType = DbType.String AndAlso Provider = EProvider.Oracle AndAlso String.IsNullOrEmpty(CStr(parValue)), ParameterStringValue(""), parValue)
    End Sub

    ''' <summary>
    ''' Returns Nothing on success or the failure as an exception object instead of throwing.
    ''' providerName is an appSettings key, and errors such as an unknown provider are wrapped with
    ''' the file flag False. Disposing the manager releases the open level.
    ''' </summary>
    Public Shared Function TestConnection(providerName As String, server As String, proxy As String, login As String, psw As String, database As String, winAuth As Boolean, testQuery As String) As DatabaseNotAccessibleException
        Try
            Using connManager As New ConnectionManager(providerName, server, proxy, database, login, psw, winAuth)
                connManager.OpenConnection()
                If Not String.IsNullOrEmpty(testQuery) Then connManager.ExecuteNonQuery(testQuery)
            End Using
            Return Nothing
        Catch ex As DatabaseNotAccessibleException
            Return ex
        Catch ex As Exception
            Return New DatabaseNotAccessibleException(server, database, False, ex)
        End Try
    End Function

    ''' <summary>
    ''' On Oracle the name is uppercased to match user_views; when no row exists ExecuteScalar gives
    ''' Nothing and the comparison is False, and any error is swallowed. Providers not listed do
    ''' nothing.
    ''' </summary>
    Public Sub DropViewIfExists(viewName As String)
        Select Case _currentProvider
            Case EProvider.SQLite
                ExecuteNonQuery(String.Format("DROP VIEW IF EXISTS {0}", viewName))
            Case EProvider.SQLServer, EProvider.WebServices
                ExecuteNonQuery(String.Format("IF EXISTS (SELECT * FROM sys.views WHERE object_id = OBJECT_ID(N'[dbo].[{0}]')) DROP VIEW [dbo].[{0}]", viewName))
            Case EProvider.Oracle
                Try
                    If ExecuteScalar($"select 1 from user_views where view_name={SQLString(viewName.ToUpper)}") = 1 Then
                        ExecuteNonQuery($"DROP VIEW {viewName.ToUpper}")
                    End If
                Catch ex As Exception
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' The tempView flag only affects SQLite; SQL Server always creates a permanent view in dbo.
    ''' Providers not listed do nothing.
    ''' </summary>
    Public Sub CreateView(viewName As String, viewSQL As String, tempView As Boolean)
        Select Case _currentProvider
            Case EProvider.SQLite
                ExecuteNonQuery($"CREATE {If(tempView, "TEMP ", "")}VIEW [{viewName}] AS {viewSQL}")

            Case EProvider.SQLServer, EProvider.WebServices
                'kvoli optimistic update for view
                ExecuteNonQuery2($"CREATE VIEW [dbo].[{viewName}] AS {viewSQL}")

            Case EProvider.Oracle
                ExecuteNonQuery($"CREATE VIEW {viewName} AS {viewSQL}")
        End Select
    End Sub
    ''' <summary>
    ''' CREATE VIEW must be the first statement of a T-SQL batch, so it runs through EXEC inside the
    ''' IF; single quotes in the view SQL are doubled for the string literal, so "a='x'" becomes
    ''' "a=''x''".
    ''' </summary>
    Public Sub CreateViewIfNotExists(viewName As String, viewSQL As String, Optional transaction As DbTransaction = Nothing)
        Select Case _currentProvider
            Case EProvider.SQLite
                Throw New NotImplementedException("CreateViewIfNotExists for SQLite not implemented yet")

            Case EProvider.SQLServer, EProvider.WebServices
                ExecuteNonQuery($"IF NOT EXISTS (SELECT * FROM sys.views WHERE object_id = OBJECT_ID(N'[dbo].[{viewName}]')) EXEC('CREATE VIEW [dbo].[{viewName}] AS {viewSQL.Replace("'", "''")}')", transaction)
        End Select
    End Sub
    ''' <summary>
    ''' SQLite gets a TEMP table, SQL Server a "#" local temporary table; other providers do
    ''' nothing.
    ''' </summary>
    Public Sub CreateTable(tableName As String, def As String, temp As Boolean)
        Select Case _currentProvider
            Case EProvider.SQLite
                ExecuteNonQuery($"create {If(temp, "temp", "")} table {tableName} ({def})")

            Case EProvider.SQLServer, EProvider.WebServices
                ExecuteNonQuery($"create table {If(temp, "#", "")}{tableName} ({def})")
        End Select
    End Sub

    ''' <summary>
    ''' Always T-SQL syntax in dbo, whatever the provider.
    ''' </summary>
    Public Sub AlterView(viewName As String, viewSQL As String, Optional transaction As DbTransaction = Nothing)
        ExecuteNonQuery($"ALTER VIEW [dbo].[{viewName}] AS {viewSQL}", transaction)
    End Sub
    ''' <summary>
    ''' Names are checked with IsValidDbIdentifier because they are placed into SQL text unquoted or
    ''' bracketed. The command is supplied by the caller, so its connection and transaction apply;
    ''' SQLite needs no table name.
    ''' </summary>
    Public Sub DropIndexIfExists(indexName As String, tableName As String, cmd As DbCommand)
        If String.IsNullOrEmpty(indexName) OrElse Not IsValidDbIdentifier(indexName) Then
            Throw New ArgumentException("Incorrect index name. Index name can contain only letters, numbers, underscore.")
        End If
        Select Case _currentProvider
            Case EProvider.SQLite
                cmd.CommandText = "DROP INDEX IF EXISTS " & indexName

            Case EProvider.SQLServer, EProvider.WebServices
                If String.IsNullOrEmpty(tableName) OrElse Not IsValidDbIdentifier(tableName) Then
                    Throw New ArgumentException("Incorrect table name. Table name can contain only letters, numbers, underscore.")
                End If
                cmd.CommandText = String.Format("IF  EXISTS (SELECT * FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[{1}]') AND name = N'{0}') DROP INDEX [{0}] ON [dbo].[{1}]", indexName, tableName)
        End Select
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Both names must pass the identifier check, while cols is inserted verbatim, so a list like
    ''' "a, b DESC" works. Only SQLite adds IF NOT EXISTS; elsewhere an existing index makes the
    ''' statement fail.
    ''' </summary>
    Public Sub CreateIndex(indexName As String, tableName As String, cols As String, unique As Boolean, cmd As IDbCommand)
        If String.IsNullOrEmpty(indexName) OrElse Not IsValidDbIdentifier(indexName) Then
            Throw New ArgumentException("Incorrect index name. Index name can contain only letters, numbers, underscore.")
        End If
        If String.IsNullOrEmpty(tableName) OrElse Not IsValidDbIdentifier(tableName) Then
            Throw New ArgumentException("Incorrect table name. Table name can contain only letters, numbers, underscore.")
        End If
        Select Case _currentProvider
            Case EProvider.SQLite
                cmd.CommandText = String.Format("CREATE {0} INDEX IF NOT EXISTS {1} ON {2} ({3});", If(unique, "UNIQUE", ""), indexName, tableName, cols)

            Case Else
                cmd.CommandText = String.Format("CREATE {0} INDEX {1} ON {2} ({3});", If(unique, "UNIQUE", ""), indexName, tableName, cols)
        End Select
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' A command is created through CreateCommand only to get a provider-specific parameter, which
    ''' opens the connection as a side effect; on Oracle only "@" is rewritten here, not "RowID".
    ''' </summary>
    Public Function CreateParameter(parName As String, parValue As Object) As DbParameter
        Dim par As DbParameter = CreateCommand().CreateParameter()
        If _currentProvider = EProvider.Oracle Then
            parName = parName.Replace("@", ":")
        End If
        If Not parName.StartsWith(ParameterPrefix()) Then parName = ParameterPrefix() & parName
        par.ParameterName = parName
        par.Value = parValue
        Return par
    End Function

    ''' <summary>
    ''' Returns the same text CreateCommand would use, for callers that build commands themselves.
    ''' </summary>
    Public Function GetCommandText(cmdText As String) As String
        'no parameter parsing, convert legacy access syntax to oracle
        If _currentProvider = EProvider.Oracle Then
            Return cmdText.Replace("@", ":").Replace("RowID", IDColName)
        Else
            Return cmdText
        End If
    End Function

    ''' <summary>
    ''' SQLite puts the row cap in LIMIT at the end, SQL Server in TOP after SELECT:
    ''' ("T","a,b","x&gt;1","a","DESC",10) gives "SELECT TOP 10 a,b FROM T WHERE x&gt;1 ORDER BY a
    ''' DESC". Empty where or sort text leaves only blank gaps.
    ''' </summary>
    Public Function GetSelectCommandText(tableName As String, columns As String, where As String, sortedColumnName As String, sortDir As String, rowCountLimit As Integer)
        Select Case _currentProvider
            Case EProvider.SQLite
                Return String.Format("SELECT {1} FROM {0} {2} {3} LIMIT {4}", tableName, columns, If(Not String.IsNullOrEmpty(where), "WHERE " & where, ""), If(Not String.IsNullOrEmpty(sortedColumnName), "ORDER BY " & sortedColumnName & " " & sortDir, ""), rowCountLimit)

            Case EProvider.SQLServer, EProvider.WebServices
                Return String.Format("SELECT TOP {4} {1} FROM {0} {2} {3}", tableName, columns, If(Not String.IsNullOrEmpty(where), "WHERE " & where, ""), If(Not String.IsNullOrEmpty(sortedColumnName), "ORDER BY " & sortedColumnName & " " & sortDir, ""), rowCountLimit)

            Case Else
                Throw New NotImplementedException("GetSelectCommandText not implemented for " & _currentProvider)
        End Select
    End Function
    ''' <summary>
    ''' Needs at least one parameter: for a and b the builder holds "select a, b, ", Remove drops
    ''' the comma two characters from the end, giving "select a, b  from T".
    ''' </summary>
    Public Function GetSelectCommandText(tableName As String, ByVal ParamArray params As SqlParam()) As String
        Dim sb As New Text.StringBuilder("select ")
        For Each p In params
            sb.AppendFormat("{0}, ", p.Name)
        Next
        sb.Remove(sb.Length - 2, 1).AppendFormat(" from {0}", tableName)
        Return sb.ToString
    End Function
    ''' <summary>
    ''' The database name is checked as an identifier, but the collation is appended as given, e.g.
    ''' "CREATE DATABASE [Sales] COLLATE &lt;name&gt;".
    ''' </summary>
    Public Sub CreateDatabase(databaseName As String, collationName As String)
        If String.IsNullOrEmpty(databaseName) OrElse Not IsValidDbIdentifier(databaseName) Then
            Throw New ArgumentException("Incorrect database name. Database name can contain only letters, numbers, underscore.")
        End If
        Select Case _currentProvider
            Case EProvider.SQLite
                Throw New NotImplementedException

            Case EProvider.SQLServer, EProvider.WebServices
                ExecuteNonQuery(String.Format("CREATE DATABASE [{0}]{1}", databaseName, If(String.IsNullOrEmpty(collationName), "", " COLLATE " & collationName)))

            Case Else
                Throw New NotImplementedException
        End Select
    End Sub

    ''' <summary>
    ''' Same name check as CreateDatabase; the name is not bracketed.
    ''' </summary>
    Public Sub DropDatabase(databaseName As String)
        If String.IsNullOrEmpty(databaseName) OrElse Not IsValidDbIdentifier(databaseName) Then
            Throw New ArgumentException("Incorrect database name. Database name can contain only letters, numbers, underscore.")
        End If
        Select Case _currentProvider
            Case EProvider.SQLite
                Throw New NotImplementedException

            Case EProvider.SQLServer, EProvider.WebServices
                ExecuteNonQuery(String.Format("DROP DATABASE {0}", databaseName))

            Case Else
                Throw New NotImplementedException
        End Select
    End Sub

    ''' <summary>
    ''' SQLite treats the name as a file path, still after the identifier check. SQL Server looks it
    ''' up in sys.databases, and the Finally closes the reader on both the success and error paths.
    ''' </summary>
    Public Function DatabaseExists(databaseName As String) As Boolean
        If String.IsNullOrEmpty(databaseName) OrElse Not IsValidDbIdentifier(databaseName) Then
            Throw New ArgumentException("Incorrect database name. Database name can contain only letters, numbers, underscore.")
        End If
        Dim dr As DbDataReader = Nothing
        Select Case _currentProvider
            Case EProvider.SQLite
                Return IO.File.Exists(databaseName)

            Case EProvider.SQLServer, EProvider.WebServices
                Try
                    dr = GetDataReader("SELECT name FROM sys.databases WHERE name = " & DataUtility.SQLString(databaseName))
                    Return dr.HasRows
                Finally
                    DataUtility.CloseReader(dr)
                End Try
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' SQLite is read-only when the file has the ReadOnly attribute; otherwise a write is probed,
    ''' either a no-op update (where 1=2 touches no rows) or creating and dropping a test view. An
    ''' SQLiteException counts as read-only only for the ReadOnly error code; other exceptions
    ''' propagate and leave the cache unset. _serverName is the file path here.
    ''' </summary>
    Public Function IsReadOnly() As Boolean
        If _readOnly.HasValue Then Return _readOnly.Value
        Select Case _currentProvider
            Case EProvider.SQLite
                If (IO.File.GetAttributes(_serverName) And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                    _readOnly = True
                Else
                    Try
                        Dim tableName = DataUtility.GetSafeName(ReadOnlyCheckTableName)
                        Dim columnName = DataUtility.GetSafeName(ReadOnlyCheckColumnName)

                        If String.IsNullOrEmpty(CStr(tableName)) OrElse String.IsNullOrEmpty(CStr(columnName)) Then
                            ExecuteScalar("CREATE VIEW IF NOT EXISTS TestWriteAccessView AS SELECT 1 AS A", _tran)
                            ExecuteScalar("DROP VIEW IF EXISTS TestWriteAccessView", _tran)
                        Else
                            ExecuteScalar(String.Format("update {0} set {1}={1} where 1=2", tableName, columnName), _tran)
                        End If
                        _readOnly = False
                    Catch ex As SQLite.SQLiteException
                        _readOnly = (ex.ErrorCode = SQLite.SQLiteErrorCode.ReadOnly)
                    End Try
                End If
            Case EProvider.SQLServer, EProvider.WebServices
                ' Init computes the flag together with the collation and table lists.
                Init()
            Case EProvider.Oracle
                _readOnly = False

            Case Else
                Throw New NotImplementedException
        End Select
        Return _readOnly.Value
    End Function

    ''' <summary>
    ''' SQL Server sums the caller's db_ddladmin and db_owner memberships, with ISNULL turning an
    ''' unknown role into 0; membership in either gives True. SQLite can upgrade exactly when it can
    ''' write, and Oracle never.
    ''' </summary>
    Public Function IsUpgradeable() As Boolean
        Select Case _currentProvider
            Case EProvider.SQLite
                Return Not IsReadOnly()
            Case EProvider.SQLServer, EProvider.WebServices
                Return ExecuteScalar("SELECT ISNULL(IS_ROLEMEMBER ('db_ddladmin'),0) + ISNULL(IS_ROLEMEMBER ('db_owner'),0)") > 0
            Case EProvider.Oracle
                Return False
            Case Else
                Throw New NotImplementedException
        End Select
    End Function
    ''' <summary>
    ''' Appends a "--" timestamp line and the text to LogFileName; all errors are swallowed so
    ''' logging never breaks a query.
    ''' </summary>
    Private Sub Log(text As String)
        Try
            If LogQueries Then
                My.Computer.FileSystem.WriteAllText(LogFileName, "--" & CStr(DateTime.Now) & vbNewLine & text & vbNewLine, True)
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Only SQLite is vacuumed, with its duration recorded through the performance-measure helpers.
    ''' </summary>
    Public Sub VacuumDatabase()
        Select Case _currentProvider
            Case EProvider.SQLite
                Dim st = StartMeasurePerformance()
                ExecuteNonQuery("VACUUM")
                EndMeasurePerformance(st, "VACUUM", False)

            Case EProvider.SQLServer
        End Select
    End Sub

    ''' <summary>
    ''' The timing wraps the switch, so it is recorded even for providers that run nothing.
    ''' </summary>
    Public Sub AnalyzeDatabase()
        Dim st = StartMeasurePerformance()
        Select Case _currentProvider
            Case EProvider.SQLite
                ExecuteNonQuery("ANALYZE")

            Case EProvider.SQLServer, EProvider.WebServices
                ExecuteNonQuery("EXEC sp_updatestats")
        End Select
        EndMeasurePerformance(st, "ANALYZE/UPDATE STATISTICS", False)
    End Sub
    ''' <summary>
    ''' Using Me pairs the OpenConnection with a closing Dispose; the first column of the first row
    ''' is returned, or Nothing when there are no rows.
    ''' </summary>
    Public Function GetScalarValue(cmdText As String, Optional tran As IDbTransaction = Nothing) As Object
        Using cmgr = Me
            cmgr.OpenConnection()
            Using dr As DbDataReader = GetDataReader(cmdText, tran)
                If dr.Read() Then
                    Return dr.GetValue(0)
                Else
                    Return Nothing
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Exposes the transaction started by BeginTransaction, Nothing once committed or disposed by
    ''' CloseConnection.
    ''' </summary>
    Public ReadOnly Property Transaction As DbTransaction
        Get
            Return _tran
        End Get
    End Property

    ''' <summary>
    ''' Case-insensitive, and only "group" counts as reserved.
    ''' </summary>
    Public Shared Function IsReservedWord(identifer As String) As Boolean
        Select Case identifer.ToLower
            Case "group"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' With the dialog key set, SQL Server answers from the cached list, which only holds the two
    ''' tables Init queries, compared lowercase; otherwise it counts dbo base tables. Oracle
    ''' uppercases the name because user_tables stores unquoted names that way.
    ''' </summary>
    Public Function TableExists(tableName As String) As Boolean
        Select Case _currentProvider
            Case EProvider.SQLite
                Return ExecuteScalar(String.Format("SELECT COUNT(*) FROM sqlite_master WHERE type='table' AND name={0}", SQLString(tableName))) > 0

            Case EProvider.SQLServer, EProvider.WebServices
                If Properties.ContainsKey(QDV_SELECTDATABASEDIALOG) Then
                    Return TablesList.Contains(tableName.ToLowerInvariant)
                Else
                    Return ExecuteScalar(String.Format("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA = 'dbo' AND TABLE_NAME = {0} AND TABLE_TYPE = 'BASE TABLE'", DataUtility.SQLString(tableName)), _tran) > 0
                End If

            Case EProvider.Oracle
                Return ExecuteScalar(String.Format("SELECT COUNT(*) FROM user_tables WHERE TABLE_NAME = {0}", DataUtility.SQLString(tableName.ToUpperInvariant))) > 0

            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' SQLite probes by selecting the column, so any error, including a missing table, returns
    ''' False. Oracle compares names as given, so they must match the stored case; the cached SQL
    ''' Server path compares "table.column" lowercase.
    ''' </summary>
    Public Function ColumnExists(tableName As String, columnName As String) As Boolean
        Select Case _currentProvider
            Case EProvider.SQLite
                Try
                    ExecuteScalar($"select {columnName} from {tableName} limit 1")
                    Return True
                Catch ex As Exception
                    Return False
                End Try

            Case EProvider.SQLServer, EProvider.WebServices
                If Properties.ContainsKey(QDV_SELECTDATABASEDIALOG) Then
                    Return ColumnsList.Contains((tableName & "." & columnName).ToLowerInvariant)
                Else
                    Return ExecuteScalar(String.Format("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = {0} AND COLUMN_NAME = {1}", DataUtility.SQLString(tableName), DataUtility.SQLString(columnName)), _tran) > 0
                End If

            Case EProvider.Oracle
                Return ExecuteScalar(String.Format("SELECT COUNT(*) FROM user_tab_cols WHERE TABLE_NAME = {0} AND COLUMN_NAME = {1}", DataUtility.SQLString(tableName), DataUtility.SQLString(columnName))) > 0

            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' IDataRecord.GetOrdinal throws IndexOutOfRangeException for a missing column, which becomes
    ''' False; other exceptions propagate.
    ''' </summary>
    Public Function ColumnExists(dr As IDataRecord, ByVal columnName As String) As Boolean
        Try
            Return dr.GetOrdinal(columnName) > -1
        Catch ex As IndexOutOfRangeException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' INFORMATION_SCHEMA.ROUTINES also lists stored procedures, so a procedure of that name also
    ''' yields True.
    ''' </summary>
    Public Function FunctionExists(functionName As String) As Boolean
        Select Case _currentProvider
            Case EProvider.SQLServer, EProvider.WebServices
                Return ExecuteScalar(String.Format("select COUNT(*) from INFORMATION_SCHEMA.ROUTINES where ROUTINE_NAME = {0}", DataUtility.SQLString(functionName)), _tran) > 0
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    Public Function IsNullFncName() As String
        Select Case _currentProvider
            Case EProvider.SQLite
                Throw New NotImplementedException

            Case EProvider.SQLServer, EProvider.WebServices
                Return "IsNull"

            Case EProvider.MySQL
                Return "IfNull"

            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' Oracle returns a fragment meant to follow SELECT: "orders" gives "ORDERS_SEQ.CURRVAL FROM
    ''' DUAL"; the table name is required there, since a Nothing value throws on ToUpper.
    ''' </summary>
    Public Function LastInsertIDFncName(Optional tableName As String = Nothing) As String
        Select Case _currentProvider
            Case EProvider.SQLServer, EProvider.WebServices
                Return "SCOPE_IDENTITY()"
            Case EProvider.SQLite
                Return "LAST_INSERT_ROWID()"
            Case EProvider.MySQL
                Return "LAST_INSERT_ID()"
            Case EProvider.Oracle
                Return tableName.ToUpper & "_SEQ.CURRVAL FROM DUAL"
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' For Oracle a 35-character alias keeps its first 30 characters, and "RowID" maps to
    ''' IDColName.
    ''' </summary>
    Public Function GetAlias(colAlias As String) As String
        Select Case _currentProvider
            Case EProvider.Oracle
                'alias dlhsí ako 30 znakov sa nevytvorí, selectuje sa RowID ako row_id
                If colAlias = "RowID" Then
                    Return IDColName
                Else
                    Return colAlias.Substring(0, Math.Min(colAlias.Length, 30))
                End If
            Case Else
                Return colAlias
        End Select
    End Function

    ''' <summary>
    ''' Providers without a listed function get Nothing instead of an exception.
    ''' </summary>
    Public Function GetDateDiffFncName() As String
        Select Case _currentProvider
            Case EProvider.SQLServer, EProvider.WebServices
                Return "datediff"

            Case EProvider.MySQL
                Return "TIMESTAMPDIFF"

            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' UseUTCtimes picks the UTC function only for SQL Server and WebServices; MySQL always gets
    ''' NOW().
    ''' </summary>
    Public Function GetDateFncName() As String
        Select Case _currentProvider
            Case EProvider.SQLServer, EProvider.WebServices
                Return If(UseUTCtimes, "getutcdate()", "getdate()")

            Case EProvider.MySQL
                Return "NOW()"

            Case Else
                Return Nothing
        End Select
    End Function
    Public Function GetUTCDateFncName() As String
        Select Case _currentProvider
            Case EProvider.SQLite
                Throw New NotImplementedException

            Case EProvider.SQLServer, EProvider.WebServices
                Return "getutcdate()"

            Case EProvider.MySQL
                Throw New NotImplementedException

            Case Else
                Throw New NotImplementedException
        End Select
    End Function
    ''' <summary>
    ''' SQLite uses GLOB, whose wildcards come from GlobWildCardMoreCharacters and
    ''' GlobWildCardOneCharacter; the others use LIKE.
    ''' </summary>
    Public Function GetGlobOperator() As String
        Select Case _currentProvider
            Case EProvider.SQLite
                Return "glob"
            Case EProvider.Oracle, EProvider.SQLServer, EProvider.WebServices
                Return "like"
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    Public Function SubstringFncName() As String
        Select Case _currentProvider
            Case EProvider.SQLite
                Return "substr"

            Case EProvider.SQLServer, EProvider.WebServices
                Return "substring"

            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' Parallel to providers: the entry at each index names the invariant provider for the enum at
    ''' the same index, so new providers need entries at matching positions in both arrays. Entries
    ''' are lowercase because the settings value is lowercased before lookup.
    ''' </summary>
    Private Shared providerNames() As String = {
        "system.data.sqlclient",
        "system.data.sqlite",
        "system.data.oledb",
        "mysql.data.mysqlclient",
        "oracle.manageddataaccess.client",
        "lorsatro.server"
    }

    Private Shared providers() As EProvider = {
        EProvider.SQLServer,
        EProvider.SQLite,
        EProvider.Oledb,
        EProvider.MySQL,
        EProvider.Oracle,
        EProvider.WebServices
    }

    ''' <summary>
    ''' DbProviderFactories.GetFactory throws ArgumentException when the invariant name is not
    ''' registered, so an unregistered provider fails here, inside the constructor.
    ''' </summary>
    Private Sub setConnectionSettings(provider As EProvider, providerName As String, server As String, proxy As String, database As String, login As String, psw As String, winAuth As Boolean)
        _df = DbProviderFactories.GetFactory(providerName)
        _currentProvider = provider
        _serverName = server
        _databaseName = database
        UserName = login
        Password = psw
        Me.Proxy = proxy
        WindowsAuthentication = winAuth
        If _currentProvider = EProvider.Oracle Then
            IDColName = "ROW_ID"
        End If
    End Sub

    Public ReadOnly Property GlobWildCardMoreCharacters As String
        Get
            Select Case _currentProvider
                Case EProvider.SQLite
                    Return "*"
                Case EProvider.Oracle, EProvider.SQLServer, EProvider.WebServices
                    Return "%"
                Case Else
                    Throw New NotImplementedException
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Oracle is not listed here, so its single-character wildcard throws, although
    ''' GlobWildCardMoreCharacters supports it.
    ''' </summary>
    Public ReadOnly Property GlobWildCardOneCharacter As String
        Get
            Select Case _currentProvider
                Case EProvider.SQLite
                    Return "?"
                Case EProvider.SQLServer, EProvider.WebServices
                    Return "_"
                Case Else
                    Throw New NotImplementedException
            End Select
        End Get
    End Property

    ''' <summary>
    ''' SQLite stores Julian day numbers; SQL Server and WebServices store the OLE Automation date
    ''' minus 2, so OADate 45000.5 is stored as 44998.5 and ToDateTime adds the 2 back. Oracle
    ''' stores the OLE Automation date unchanged.
    ''' </summary>
    Public Function ToDbDateAsNumber(dt As DateTime) As Double
        Select Case _currentProvider
            Case EProvider.SQLite
                Return SQLite.SQLiteConvert.ToJulianDay(dt)
            Case EProvider.SQLServer, EProvider.WebServices
                Return dt.ToOADate() - 2
            Case EProvider.Oracle
                Return dt.ToOADate()
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    Public Function ToDbDateAsNumber(excelDate As Double) As Double
        Return ToDbDateAsNumber(FromExcelDate(excelDate))
    End Function

    ''' <summary>
    ''' Only a Double is taken as an Excel serial date; everything else goes through
    ''' Convert.ToDateTime.
    ''' </summary>
    Public Function ToDbDateAsNumber(value As Object) As Double
        If TypeOf value Is Double Then
            Return ToDbDateAsNumber(FromExcelDate(CDbl(value)))
        Else
            Return ToDbDateAsNumber(Convert.ToDateTime(value))
        End If
    End Function

    ''' <summary>
    ''' Oracle values are plain OLE Automation dates. For the other providers values at or above
    ''' 2086302.5 are read as SQLite Julian days and lower values as shifted OLE dates: 44998.5
    ''' becomes FromOADate(45000.5).
    ''' </summary>
    Public Function ToDateTime(dbDateAsNumber As Double) As DateTime
        If _currentProvider = EProvider.Oracle Then
            Return Date.FromOADate(dbDateAsNumber)
        Else
            If dbDateAsNumber >= 2086302.5 Then
                Return SQLite.SQLiteConvert.ToDateTime(dbDateAsNumber, DateTimeKind.Unspecified)
            Else
                Return Date.FromOADate(dbDateAsNumber + 2)
            End If
        End If
    End Function
    Public Function ToDateTime(dt As DateTime) As DateTime
        Return dt
    End Function
    ''' <summary>
    ''' Double and Decimal values are database date numbers unless isExcelDate says they are Excel
    ''' serials; other types go through Convert.ToDateTime.
    ''' </summary>
    Public Function ToDateTime(value As Object, Optional isExcelDate As Boolean = False) As DateTime
        If TypeOf value Is Double OrElse TypeOf value Is [Decimal] Then
            If Not isExcelDate Then
                Return ToDateTime(Convert.ToDouble(value))
            Else
                Return FromExcelDate(CDbl(value))
            End If
        Else
            Return Convert.ToDateTime(value)
        End If
    End Function

    ''' <summary>
    ''' The in-memory database exists only while its connection stays open, so a CloseConnection
    ''' that reaches level 0 discards its contents.
    ''' </summary>
    Public Shared Function GetInMemoryDatabase() As ConnectionManager
        Dim con = New SQLite.SQLiteConnection("Data Source=:memory:;Version=3;")
        Return New ConnectionManager(EProvider.SQLite, con)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
    ''' <summary>
    ''' Dispose only acts on an open connection and goes through CloseConnection without force, so
    ''' it releases one nesting level and closes only at level 0; the connection object is kept and
    ''' can be reopened.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If _con IsNot Nothing AndAlso _con.State = ConnectionState.Open Then
            CloseConnection()
        End If
    End Sub
    ''' <summary>
    ''' For SQLite any Constraint error code counts, covering every constraint kind; for SQL Server
    ''' error number 2601 or a message containing "duplicate key" counts. Any other exception type
    ''' returns False.
    ''' </summary>
    Public Shared Function IsUniqueConstraintViolation(ex As Exception) As Boolean
        If TypeOf (ex) Is SQLite.SQLiteException Then
            Dim sqliteEx = CType(ex, SQLite.SQLiteException)

            If sqliteEx.ErrorCode <> SQLite.SQLiteErrorCode.Constraint Then
                Return False
            Else
                Return True
            End If
        ElseIf TypeOf (ex) Is SqlClient.SqlException Then
            Dim sqlserverEx = CType(ex, SqlClient.SqlException)
            If sqlserverEx.Number = 2601 OrElse sqlserverEx.Message.Contains("duplicate key") Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Only SqlClient exceptions numbered 547 count; SQLite errors always return False.
    ''' </summary>
    Public Shared Function IsForeignKeyViolation(ex As Exception) As Boolean
        If TypeOf (ex) Is SqlClient.SqlException Then
            Dim sqlserverEx = CType(ex, SqlClient.SqlException)
            If sqlserverEx.Number = 547 Then
                Return True
            Else
                Return False
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' SQLite prepends the ID column: ("a, b","T","where x=1") gives "select RowID, a, b from T
    ''' where x=1"; other providers get "select a, b from T where x=1".
    ''' </summary>
    Public Function CreateSelectQuery(selectSQL As String, tableName As String, whereSQL As String) As String
        Return String.Format("select {0} from {1} {2}", If(_currentProvider = EProvider.SQLite, IDColName & ", ", "") & selectSQL, tableName, whereSQL)
    End Function

    ''' <summary>
    ''' Quotes are doubled inside single quotes: O'Neil becomes 'O''Neil', and on Oracle n'O''Neil'.
    ''' Nothing and "" both give '' (n'' on Oracle).
    ''' </summary>
    Public Function SQLString(str As String) As String
        If String.IsNullOrEmpty(str) Then
            str = "''"
        Else
            str = "'" & str.Replace("'", "''") & "'"
        End If
        If _currentProvider = EProvider.Oracle Then str = ("n" & str)
        Return str
    End Function

    ''' <summary>
    ''' Oracle gets a single space for empty input, matching SQLEmptyString, because Oracle stores
    ''' an empty string as NULL.
    ''' </summary>
    Public Function ParameterStringValue(str As String) As String
        If String.IsNullOrEmpty(str) Then
            Return If(Provider = EProvider.Oracle, " ", "")
        Else
            Return str
        End If
    End Function

    ''' <summary>
    ''' Matches the whole type text case-insensitively: "int primary key" becomes "INTEGER" on
    ''' SQLite and "int identity" on SQL Server; any other text, and any other provider, passes
    ''' through unchanged.
    ''' </summary>
    Public Function SQLDataType(dbDataType As String) As String
        Select Case _currentProvider
            Case EProvider.SQLite
                Select Case dbDataType.ToLowerInvariant
                    Case "int primary key"
                        Return "INTEGER"
                    Case "bigint primary key"
                        Return "INTEGER"
                    Case Else
                        Return dbDataType
                End Select
            Case EProvider.SQLServer, EProvider.WebServices
                Select Case dbDataType.ToLowerInvariant
                    Case "blob"
                        Return "varbinary(max)"
                    Case "int primary key"
                        Return "int identity"
                    Case "bigint primary key"
                        Return "bigint identity"
                    Case Else
                        Return dbDataType
                End Select
            Case Else
                Return dbDataType
        End Select
    End Function

    ''' <summary>
    ''' SQL Server only; the dictionary is keyed by collation name, so a repeated name would throw
    ''' on Add.
    ''' </summary>
    Public Function GetDatabaseCollations() As Dictionary(Of String, String)
        Dim lst = New Dictionary(Of String, String)

        Using dr As IDataReader = GetDataReader("SELECT name, description FROM sys.fn_helpcollations()")
            While dr.Read
                lst.Add(dr.GetString(0), dr.GetString(1))
            End While
        End Using
        Return lst
    End Function
    ''' <summary>
    ''' Resets the caches, then for SQL Server and WebServices runs one batch with three result
    ''' sets: table names, the one column name, then a single row giving the read-only flag and
    ''' server collation. Read-only means the database is READ_ONLY or the user is in neither
    ''' db_datawriter nor db_owner. CreateCommand2 requires an open connection.
    ''' </summary>
    Private Sub Init()
        _tablesList = New List(Of String)
        _columnsList = New List(Of String)
        If Provider = EProvider.SQLServer OrElse Provider = EProvider.WebServices Then
            Using cmd As IDbCommand = CreateCommand2("select table_name from INFORMATION_SCHEMA.TABLES where table_name in ('Rebates', 'Rebates_SettingsTable'); select table_name + '.' + column_name from INFORMATION_SCHEMA.COLUMNS where table_name = 'QDVPublishedDatabases' and column_name in ('description'); SELECT case when databasepropertyex(db_name(),'Updateability') = 'READ_ONLY' or ISNULL(IS_ROLEMEMBER ('db_datawriter'),0) + ISNULL(IS_ROLEMEMBER ('db_owner'),0) = 0 then 1 else 0 end as IsReadOnly, SERVERPROPERTY('Collation') as ServerCollation")
                Using dr As IDataReader = cmd.ExecuteReader()
                    While dr.Read
                        _tablesList.Add(dr.GetString(0).ToLowerInvariant)
                    End While
                    dr.NextResult()
                    While dr.Read
                        _columnsList.Add(dr.GetString(0).ToLowerInvariant)
                    End While
                    dr.NextResult()
                    dr.Read()
                    _readOnly = dr.GetInt32(0) = 1
                    _serverCollation = dr.GetString(1)
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' The Using block keeps the command alive until the awaited scalar completes; the same logging
    ''' and transaction rules as ExecuteScalar apply.
    ''' </summary>
    Public Async Function ExecuteScalarAsync(cmdText As String, Optional tran As DbTransaction = Nothing) As Task(Of Object)
        Using cmd = CreateCommand(cmdText, tran)
            Log(cmd.CommandText)
            Return Await cmd.ExecuteScalarAsync()
        End Using
    End Function
End Class
