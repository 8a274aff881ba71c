Imports System.IO
Imports LorsaTro.Data

Namespace QDAPI

    Partial Public Class Common

        Public Const ArticleDatabaseExtension As String = ".qdb"
        Public Const GroupDatabaseExtension As String = ".grp"
        ''' <summary>The provider names of the remote databases (SQL Server, and the web service of the server).</summary>
        Public Const RemoteDatabaseServerProviderName As String = "System.Data.SqlClient"
        Public Const RemoteDatabaseServiceProviderName As String = "lorsatro.server"
        Public Const OracleServer As String = "Oracle.ManagedDataAccess.Client"

        Private ReadOnly _ArticleDatabases As New List(Of ArticleDatabase)
        Private ReadOnly _GroupDatabases As New List(Of GroupDatabase)

        ''' <summary>The article databases open in this session.</summary>
        Public ReadOnly Property ArticleDatabases As List(Of ArticleDatabase)
            Get
                Return _ArticleDatabases
            End Get
        End Property

        Public ReadOnly Property GroupDatabases As List(Of GroupDatabase)
            Get
                Return _GroupDatabases
            End Get
        End Property

#Region "Database folders"

        ''' <summary>The number of database folders of the settings (they are numbered from 1).</summary>
        Public ReadOnly Property LastUsedDatabasePathNo As Integer
            Get
                Return CommonSettings.DatabasePaths.Count
            End Get
        End Property

        ''' <summary>
        ''' The folder of a path number, ending with a separator ("" when the number has none). With
        ''' Expand, %USERNAME%-like variables are replaced; with ForDisplay, the text as the user wrote it.
        ''' </summary>
        Public Function GetDatabasePath(ByVal PathNo As Integer, Optional ByVal Expand As Boolean = True, Optional ByVal ForDisplay As Boolean = False) As String
            If PathNo < 1 OrElse PathNo > CommonSettings.DatabasePaths.Count Then Return ""
            Dim p As String = CommonSettings.DatabasePaths(PathNo - 1)
            If ForDisplay OrElse p = "" Then Return p
            If Expand Then p = Environment.ExpandEnvironmentVariables(p)
            Return If(QdvDatabasePath.IsRemotePath(p), p, WithBackslash(p))
        End Function

        ''' <summary>Sets the folder of a path number (the list grows as needed); the settings are saved.</summary>
        Public Sub WriteDatabasePath(ByVal PathNo As Integer, ByVal FolderPath As String)
            If PathNo < 1 Then Return
            While CommonSettings.DatabasePaths.Count < PathNo
                CommonSettings.DatabasePaths.Add("")
            End While
            CommonSettings.DatabasePaths(PathNo - 1) = If(FolderPath, "")
            CommonSettings.Save()
        End Sub

        ''' <summary>A folder and a file name as one path.</summary>
        Public Shared Function CombineDatabasePath(ByVal Folder As String, Optional ByVal FileName As String = "") As String
            If QdvDatabasePath.IsRemotePath(Folder) Then Return Folder
            If FileName = "" Then Return Folder
            Return Path.Combine(Folder, FileName)
        End Function

        ''' <summary>The information of a database of a path number (0: FileName is a full path).</summary>
        Public Function GetDatabaseInfo(ByVal PathNo As Integer, Optional ByVal FileName As String = "") As QDVDatabaseInfo
            Dim full As String = If(PathNo > 0, CombineDatabasePath(GetDatabasePath(PathNo), FileName), FileName)
            Dim info As New QDVDatabaseInfo(PathNo, full)
            If File.Exists(full) Then info.Load()
            Return info
        End Function

        ''' <summary>The information of a database given by its full file name.</summary>
        Public Shared Function GetDatabaseInfo(ByVal FileName As String) As QDVDatabaseInfo
            Dim info As New QDVDatabaseInfo(0, FileName)
            If File.Exists(FileName) Then info.Load()
            Return info
        End Function

        ''' <summary>The kind of a database file, by its extension (and, for other names, by its tables).</summary>
        Public Shared Function GetDatabaseType(ByVal FileName As String) As DatabaseType
            Select Case Path.GetExtension(If(FileName, "")).ToLowerInvariant()
                Case ArticleDatabaseExtension : Return DatabaseType.ArticleDb
                Case GroupDatabaseExtension : Return DatabaseType.GroupDb
                Case ".qdv", ".qdx", ".glo" : Return DatabaseType.QDV
            End Select
            If Not File.Exists(FileName) Then Return DatabaseType.Unknown
            Try
                Using cm As New ConnectionManager(EProvider.SQLite, FileName)
                    cm.OpenConnection()
                    If cm.TableExists("Articles") Then Return DatabaseType.ArticleDb
                    If cm.TableExists("Groups") Then Return DatabaseType.GroupDb
                    If cm.TableExists("BoQ") Then Return DatabaseType.QDV
                End Using
            Catch ex As Exception
            End Try
            Return DatabaseType.Unknown
        End Function

        ''' <summary>The latest dated version of a database in its folder (the name itself when it has no dated versions).</summary>
        Public Shared Function GetLatestDatabaseInDirectory(ByVal FullPathToDatabase As String) As String
            If QdvDatabasePath.IsRemotePath(FullPathToDatabase) Then Return FullPathToDatabase
            Dim p As New QdvDatabasePath(0, FullPathToDatabase)
            Dim versions = QdvDatabasePath.DatedVersions(Path.GetDirectoryName(FullPathToDatabase), p.ShortName, Path.GetExtension(FullPathToDatabase))
            Return If(versions.Count = 0, FullPathToDatabase, versions.Last())
        End Function

#End Region

#Region "Opening and creating databases"

        ''' <summary>
        ''' Opens an article database (by its full path or its information). SharedAccess opens it beside
        ''' the others; without it the database is taken exclusively: while it is so held, the others
        ''' that open it only read it.
        ''' </summary>
        Public Function OpenArticleDatabase(ByVal FullPath As String, ByVal SharedAccess As Boolean, Optional ByVal PermanentlyOpen As Boolean = False) As ArticleDatabase
            Return OpenArticleDatabase(New QDVDatabaseInfo(FindPathNo(FullPath), FullPath), SharedAccess, PermanentlyOpen)
        End Function

        Public Function OpenArticleDatabase(ByVal Info As QDVDatabaseInfo, ByVal SharedAccess As Boolean, Optional ByVal PermanentlyOpen As Boolean = False) As ArticleDatabase
            If Info Is Nothing Then Throw New ArgumentNullException(NameOf(Info))
            If Not Info.QdvDbPath.RemotePath AndAlso File.Exists(Info.FullName) Then Info.Load()
            Dim heldByAnother = _ArticleDatabases.Any(Function(o) o.HoldsExclusiveAccess AndAlso String.Equals(o.FullPathToDb, Info.FullName, StringComparison.OrdinalIgnoreCase))
            Dim db As New ArticleDatabase(Me, Info, heldByAnother) With {.PermanentlyOpen = PermanentlyOpen, .HoldsExclusiveAccess = Not SharedAccess AndAlso Not heldByAnother}
            If Not db.ConMgr.TableExists("Articles") Then
                db.Close()
                Throw New QDAPIException(30011, "The file is no article database: " & Info.FullName)
            End If
            _ArticleDatabases.Add(db)
            Return db
        End Function

        ''' <summary>Opens a set database (by its full path or its information).</summary>
        Public Function OpenGroupDatabase(ByVal FullPath As String, Optional ByVal ReadOnlyDatabase As Boolean = False) As GroupDatabase
            Return OpenGroupDatabase(New QDVDatabaseInfo(FindPathNo(FullPath), FullPath), ReadOnlyDatabase)
        End Function

        Public Function OpenGroupDatabase(ByVal Info As QDVDatabaseInfo, Optional ByVal ReadOnlyDatabase As Boolean = False) As GroupDatabase
            If Info Is Nothing Then Throw New ArgumentNullException(NameOf(Info))
            If Not Info.QdvDbPath.RemotePath AndAlso File.Exists(Info.FullName) Then Info.Load()
            Dim db As New GroupDatabase(Me, Info, ReadOnlyDatabase)
            If Not db.ConMgr.TableExists("Groups") Then
                db.Close()
                Throw New QDAPIException(30012, "The file is no set database: " & Info.FullName)
            End If
            _GroupDatabases.Add(db)
            Return db
        End Function

        Friend Sub UnregisterDatabase(db As QDVDatabase)
            If TypeOf db Is ArticleDatabase Then _ArticleDatabases.Remove(DirectCast(db, ArticleDatabase))
            If TypeOf db Is GroupDatabase Then _GroupDatabases.Remove(DirectCast(db, GroupDatabase))
        End Sub

        ''' <summary>The path number of the folder of a file (0 when it is in none of the database folders).</summary>
        Private Function FindPathNo(fullPath As String) As Integer
            If QdvDatabasePath.IsRemotePath(fullPath) Then Return 0
            Dim dir As String = WithBackslash(If(Path.GetDirectoryName(fullPath), ""))
            For i As Integer = 1 To LastUsedDatabasePathNo
                If String.Equals(GetDatabasePath(i), dir, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return 0
        End Function

        ''' <summary>Creates an empty article database file (the collation applies to remote databases only).</summary>
        Public Shared Sub CreateArticleDatabase(ByVal FullPath As String, ByVal OverWrite As Boolean, Optional ByVal WaitingBar As Object = Nothing, Optional ByVal CollationName As String = Nothing)
            QDVDatabase.CreateDatabaseFile(FullPath, OverWrite, ArticleDatabase.MainTableSql, ArticleDatabase.NativeColumns(), "ARTICLE")
        End Sub

        ''' <summary>Creates an empty set database file.</summary>
        Public Shared Sub CreateGroupDataBase(ByVal FullPath As String, ByVal OverWrite As Boolean, Optional ByVal CollationName As String = Nothing)
            QDVDatabase.CreateDatabaseFile(FullPath, OverWrite, GroupDatabase.MainTableSql, GroupDatabase.NativeColumns(), "GROUP")
        End Sub

#End Region

#Region "Connections, rebates"

        ''' <summary>A connection manager on a database file (SQLite) or a remote database path; the password opens a protected file.</summary>
        Public Shared Function GetConnectionManager(ByVal FullPath As String, ByVal Password As String) As ConnectionManager
            If QdvDatabasePath.IsRemotePath(FullPath) Then Return New QDVDatabaseInfo(0, FullPath).ConnectionManager
            Dim cm As New ConnectionManager(EProvider.SQLite, FullPath)
            If Not String.IsNullOrEmpty(Password) Then cm.Password = Password
            Return cm
        End Function

        ''' <summary>Adds a parameter to a command (without a value, the caller sets it before each execution).</summary>
        Public Shared Sub AddParameter2Cmd(ByVal Command As IDbCommand, ByVal Name As String, ByVal Type As DbType, ByVal Size As Integer, Optional ByVal Value As Object = Nothing)
            Dim p = Command.CreateParameter()
            p.ParameterName = Name
            p.DbType = Type
            If Size > 0 AndAlso (Type = DbType.String OrElse Type = DbType.AnsiString) Then p.Size = Math.Max(Size, If(Value Is Nothing, 0, CStr(Value).Length))
            p.Value = If(Value, DBNull.Value)
            Command.Parameters.Add(p)
        End Sub

        ''' <summary>Creates a table of a rebates file.</summary>
        Public Shared Sub CreateRebatesTable(ByVal TableName As String, ByVal Connection As ConnectionManager)
            Dim sql As String
            Select Case TableName.ToLowerInvariant()
                Case "rebates_header"
                    sql = "CREATE TABLE Rebates_Header (RowID INTEGER PRIMARY KEY AUTOINCREMENT, ManufacturerCode TEXT, ManufacturerName TEXT DEFAULT '', Date REAL, Version INTEGER DEFAULT 0, Comment TEXT DEFAULT '')"
                Case "rebates"
                    sql = "CREATE TABLE Rebates (RowID INTEGER PRIMARY KEY AUTOINCREMENT, ManufacturerCode TEXT, Date REAL, Version INTEGER DEFAULT 0, RebateCode TEXT, " &
                          "Rebate REAL DEFAULT 0, DerogationRebate REAL DEFAULT 0, UseDerogation INTEGER DEFAULT 0, RebateLabel TEXT DEFAULT '', RebateComment TEXT DEFAULT '')"
                Case "rebates_settingstable"
                    sql = "CREATE TABLE Rebates_SettingsTable (VariableName TEXT PRIMARY KEY, VariableValue TEXT)"
                Case Else
                    Throw New ArgumentException("No rebates table is named " & TableName)
            End Select
            Connection.ExecuteNonQuery(sql)
        End Sub

        ''' <summary>Creates a rebates file with its tables.</summary>
        Public Shared Sub CreateRebatesFile(ByVal FullPath As String, ByVal WaitingBar As INotifyProgress)
            Dim dir = Path.GetDirectoryName(FullPath)
            If dir <> "" AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            Data.SQLite.SQLiteConnection.CreateFile(FullPath)
            Using cm = GetConnectionManager(FullPath, "")
                cm.OpenConnection()
                For Each t In {"Rebates_Header", "Rebates", "Rebates_SettingsTable"}
                    CreateRebatesTable(t, cm)
                Next
                cm.ExecuteNonQuery("INSERT INTO Rebates_SettingsTable (VariableName, VariableValue) VALUES ('#FILEVERSION#', '" & Rebates.CurrentFileVersion & "')")
            End Using
        End Sub

#End Region

    End Class

End Namespace
