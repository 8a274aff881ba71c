Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports LorsaTro.Data
Imports SpreadsheetGear

Namespace QDAPI

    ''' <summary>
    ''' Where a database is: a file in one of the database folders of the settings (path number
    ''' 1..n, 0 when the folder is none of them), or a remote database written
    ''' "provider://server/database". A file name may end with its date and version:
    ''' "Name_yyyyMMdd_v3.qdb".
    ''' </summary>
    Public Class QdvDatabasePath

        ''' <summary>
        ''' Stays "" when the constructor is given Nothing, so the string methods called on it
        ''' (Contains, TrimEnd, regex matching) never see a null.
        ''' </summary>
        Public ReadOnly Property FullPath As String = ""
        Public ReadOnly Property PathNo As Integer
        ''' <summary>
        ''' Keeps this default for local files, and for remote strings that fail the remote pattern
        ''' in the first constructor.
        ''' </summary>
        Public ReadOnly Property ProviderName As String = "System.Data.SQLite"
        Public ReadOnly Property Server As String = ""
        Public ReadOnly Property DatabaseName As String = ""
        Public ReadOnly Property UserName As String = ""
        ''' <summary>The password, encrypted (LorsaTro.Common.Crypto).</summary>
        Public ReadOnly Property Psw As String = ""
        Public ReadOnly Property WindowsAuthentication As Boolean
        Public ReadOnly Property Proxy As String = ""
        ''' <summary>For a remote database: the name of the database of articles or sets it holds ("All Articles.qdb"), "" for the whole.</summary>
        Public ReadOnly Property FileName As String = ""

        ''' <summary>
        ''' The lazy name group stops at the last "_" followed by eight digits and an optional "_v"
        ''' version that ends the string. "A_B_" plus eight digits gives the name "A_B". A name with
        ''' "_v3" but no date does not match, and IgnoreCase also accepts "_V3".
        ''' </summary>
        Private Shared ReadOnly DatedName As New Regex("^(?<name>.*?)_(?<date>\d{8})(_v(?<version>\d+))?$", RegexOptions.IgnoreCase)

        ''' <summary>
        ''' A remote string is split into provider, server, database and optional file. User name,
        ''' password and proxy always stay "" on this path, so only the other constructor yields a
        ''' remote path that can log in.
        ''' </summary>
        Public Sub New(ByVal PathNo As Integer, ByVal FullPath As String)
            Me.PathNo = PathNo
            Me.FullPath = If(FullPath, "")
            If IsRemotePath(Me.FullPath) Then
                Dim m = Regex.Match(Me.FullPath, "^(?<provider>[^:]+)://(?<server>[^/]*)/(?<db>[^/]*)(/(?<file>.*))?$")
                If m.Success Then
                    ProviderName = m.Groups("provider").Value
                    Server = m.Groups("server").Value
                    DatabaseName = m.Groups("db").Value
                    FileName = m.Groups("file").Value
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds a remote path from its parts and keeps the password still encrypted; it is only
        ''' decrypted when a connection manager is made.
        ''' </summary>
        Public Sub New(ByVal ProviderName As String, ByVal Server As String, ByVal DatabaseName As String, ByVal UserName As String, ByVal EncryptedPassword As String,
                       ByVal WindowsAuthentication As Boolean, Optional ByVal FileName As String = "", Optional ByVal Proxy As String = "")
            Me.ProviderName = ProviderName
            Me.Server = Server
            Me.DatabaseName = DatabaseName
            Me.UserName = UserName
            Me.Psw = EncryptedPassword
            Me.WindowsAuthentication = WindowsAuthentication
            Me.Proxy = If(Proxy, "")
            Me.FileName = If(FileName, "")
            ' The composed string contains "://", so RemotePath is True, and parsing it with the
            ' first constructor gives back the same four parts.
            Me.FullPath = ProviderName & "://" & Server & "/" & DatabaseName & If(Me.FileName = "", "", "/" & Me.FileName)
        End Sub

        ''' <summary>
        ''' Any string containing "://" counts as remote. Nothing counts as local.
        ''' </summary>
        Public Shared Function IsRemotePath(ByVal FullPath As String) As Boolean
            Return FullPath IsNot Nothing AndAlso FullPath.Contains("://")
        End Function

        Public ReadOnly Property RemotePath As Boolean
            Get
                Return IsRemotePath(FullPath)
            End Get
        End Property

        ''' <summary>The name shown to the user: the file name without extension, or "database on server".</summary>
        Public ReadOnly Property FriendlyName As String
            Get
                ' A remote database is shown as the file name without extension, or as the
                ' database name when there is no file, followed by the server in parentheses, e.g.
                ' "All Articles (srv)".
                If RemotePath Then Return If(FileName = "", DatabaseName, Path.GetFileNameWithoutExtension(FileName)) & " (" & Server & ")"
                ' Trailing slashes are trimmed first, so a folder path ending in "\" still yields
                ' the folder's name instead of "".
                Return Path.GetFileNameWithoutExtension(FullPath.TrimEnd("\"c, "/"c))
            End Get
        End Property

        ''' <summary>The name without its date and version.</summary>
        Public ReadOnly Property ShortName As String
            Get
                ' ShortName, DateFromFileName and VersionFromFileName all match FriendlyName, so
                ' for a remote database they also see the " (server)" suffix.
                Dim m = DatedName.Match(FriendlyName)
                Return If(m.Success, m.Groups("name").Value, FriendlyName)
            End Get
        End Property

        Public ReadOnly Property DateFromFileName As Date
            Get
                Dim m = DatedName.Match(FriendlyName)
                Dim d As Date
                ' Eight digits that are not a valid date still let the name match, but the date
                ' falls back to Date.MinValue, as it does for undated names.
                If m.Success AndAlso Date.TryParseExact(m.Groups("date").Value, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                Return Date.MinValue
            End Get
        End Property

        Public ReadOnly Property VersionFromFileName As Integer
            Get
                Dim m = DatedName.Match(FriendlyName)
                ' No "_v" part gives version 0, so an unversioned file sorts before "_v1" of the
                ' same date.
                Return If(m.Success AndAlso m.Groups("version").Success, Integer.Parse(m.Groups("version").Value), 0)
            End Get
        End Property

        Public ReadOnly Property ProviderDisplayName As String
            Get
                ' Compared in lower invariant case, so any casing of a known provider name maps to
                ' its display text; unknown providers are returned unchanged.
                Select Case ProviderName.ToLowerInvariant()
                    Case "system.data.sqlite" : Return "SQLite"
                    Case "system.data.sqlclient" : Return "SQL Server"
                    Case "oracle.manageddataaccess.client" : Return "Oracle"
                    Case "lorsatro.server" : Return "Web service"
                    Case Else : Return ProviderName
                End Select
            End Get
        End Property

        ''' <summary>The older dated versions of a database in a folder (all but the latest one).</summary>
        Public Shared Function ObsoleteDatabases(ByVal Directory As String, ByVal ShortName As String, Optional ByVal Extension As String = ".qdb") As List(Of String)
            ' The list comes back sorted oldest first, so the last entry is the one kept.
            Dim versions = DatedVersions(Directory, ShortName, Extension)
            ' With no matching file, or only one, nothing is obsolete.
            If versions.Count <= 1 Then Return New List(Of String)
            ' Example: the same date with _v1, _v2 and _v3 returns the _v1 and _v2 files.
            Return versions.Take(versions.Count - 1).ToList()
        End Function

        ''' <summary>The files of a database in a folder, oldest first (by date, then version).</summary>
        Friend Shared Function DatedVersions(directory As String, shortName As String, extension As String) As List(Of String)
            ' A missing folder yields an empty list rather than an exception from GetFiles.
            If Not IO.Directory.Exists(directory) Then Return New List(Of String)
            ' "qdb" and ".qdb" are both accepted.
            If Not extension.StartsWith(".") Then extension = "." & extension
            ' The wildcard also returns files such as "Tools2_…" for "Tools", so the exact
            ' ShortName filter removes them. An undated "Tools.qdb" passes with date Date.MinValue
            ' and sorts first, so it counts as the oldest.
            Return IO.Directory.GetFiles(directory, shortName & "*" & extension).
                Select(Function(f) New QdvDatabasePath(0, f)).
                Where(Function(p) p.ShortName.Equals(shortName, StringComparison.OrdinalIgnoreCase)).
                OrderBy(Function(p) p.DateFromFileName).ThenBy(Function(p) p.VersionFromFileName).
                Select(Function(p) p.FullPath).ToList()
        End Function

    End Class

    ''' <summary>What the program knows of one database: where it is, its kind and its description.</summary>
    Public Class QDVDatabaseInfo

        Public ReadOnly Property QdvDbPath As QdvDatabasePath
        Public Property Description As String = ""
        Public Property TreeID As Integer
        ''' <summary>
        ''' Stays 1, and the other option properties keep their defaults, until Load finds the
        ''' matching row in GlobalOptions.
        ''' </summary>
        Public Property DatabaseVersion As Integer = 1
        Public Property DatabaseDate As Date
        Public Property RebatesManufacturerCode As String = ""
        Public Property DefaultReference As String = ""
        Public Property DefaultDescription As String = ""
        Public Property DefaultFamily As String = ""
        Public Property DefaultManufacturer As String = ""
        Public Property DefaultUserDefinedField As String = ""
        ''' <summary>A condition the rows of the database read for the estimates must meet (SQL, empty: all rows).</summary>
        Public Property Condition As String = ""

        ''' <summary>
        ''' The info holds one path for its whole life; FullName, PathNo and the database type are
        ''' all read through it.
        ''' </summary>
        Public Sub New(ByVal Path As QdvDatabasePath)
            QdvDbPath = Path
        End Sub

        Public Sub New(ByVal PathNo As Integer, ByVal FullName As String)
            Me.New(New QdvDatabasePath(PathNo, FullName))
        End Sub

        Public ReadOnly Property FullName As String
            Get
                Return QdvDbPath.FullPath
            End Get
        End Property

        ''' <summary>The file name (for a database of a configured folder) or the full name.</summary>
        Public ReadOnly Property Name As String
            Get
                ' A folder database is shown by its file name alone because its path number
                ' already tells the folder. Remote databases and those outside the configured
                ' folders (PathNo 0) show the full string.
                If QdvDbPath.RemotePath OrElse PathNo <= 0 Then Return FullName
                Return Path.GetFileName(FullName)
            End Get
        End Property

        Public ReadOnly Property PathNo As Integer
            Get
                Return QdvDbPath.PathNo
            End Get
        End Property

        Public ReadOnly Property QDVDatabaseType As Common.DatabaseType
            Get
                Return Common.GetDatabaseType(FullName)
            End Get
        End Property

        ''' <summary>The table (or view) the rows of the database are read from.</summary>
        Public ReadOnly Property ViewName As String
            Get
                ' Only the GroupDb type reads from "Groups"; every other type, remote ones
                ' included, reads from "Articles".
                Return If(QDVDatabaseType = Common.DatabaseType.GroupDb, "Groups", "Articles")
            End Get
        End Property

        Public ReadOnly Property ReadViewName As String
            Get
                Return ViewName
            End Get
        End Property

        ''' <summary>True when the database exists (a remote database is taken as existing).</summary>
        Public Function Exists() As Boolean
            ' No server is contacted, so a remote database is reported as existing even when it
            ' cannot be reached.
            If QdvDbPath.RemotePath Then Return True
            Return File.Exists(FullName)
        End Function

        ''' <summary>
        ''' Checks a file by folder and name without building a path object.
        ''' </summary>
        Public Shared Function Exists(ByVal Directory As String, ByVal FileName As String) As Boolean
            Return File.Exists(Path.Combine(Directory, FileName))
        End Function

        ''' <summary>A new connection manager on the database (not opened).</summary>
        Friend Function OpenConnectionManager() As ConnectionManager
            ' A remote path gets a manager built from its parts, with the stored password
            ' decrypted at this point.
            If QdvDbPath.RemotePath Then
                Return New ConnectionManager(QdvDbPath.ProviderName, QdvDbPath.Server, QdvDbPath.Proxy, QdvDbPath.DatabaseName, QdvDbPath.UserName,
                                             LorsaTro.Common.Crypto.DecryptData(QdvDbPath.Psw), QdvDbPath.WindowsAuthentication)
            End If
            ' A missing local file throws error 30010 here, so Load on a missing file fails;
            ' CreateDatabaseInfo checks existence first to avoid this.
            If Not File.Exists(FullName) Then Throw New QDAPIException(30010, "The database does not exist: " & FullName)
            Return New ConnectionManager(EProvider.SQLite, FullName)
        End Function

        Public ReadOnly Property ConnectionManager As ConnectionManager
            Get
                ' Each read builds a new, unopened manager, and the caller has to dispose of it,
                ' as Load does with Using.
                Return OpenConnectionManager()
            End Get
        End Property

        ''' <summary>Reads the description, tree and defaults kept in the database.</summary>
        Public Sub Load()
            ' The manager is disposed when the Using ends, including on the early Return when the
            ' table is missing.
            Using cm = OpenConnectionManager()
                cm.OpenConnection()
                ' Without a GlobalOptions table every property keeps its default or earlier value.
                If Not cm.TableExists("GlobalOptions") Then Return
                ' Only rows with an empty Profile hold the database-wide options.
                Using dt = cm.GetDataTable("SELECT OptionLabel, OptionValue, OptionText FROM GlobalOptions WHERE Profile = ''")
                    For Each row As DataRow In dt.Rows
                        ' NULL text becomes "" and NULL numbers become 0, so the Select below
                        ' never has to test for DBNull.
                        Dim text As String = If(TypeOf row("OptionText") Is DBNull, "", CStr(row("OptionText")))
                        Dim value As Double = If(TypeOf row("OptionValue") Is DBNull, 0, CDbl(row("OptionValue")))
                        ' Unknown labels are ignored, and if a label appears more than once, the
                        ' row read last wins.
                        Select Case CStr(row("OptionLabel"))
                            Case "Description" : Description = text
                            Case "TreeID" : TreeID = CInt(value)
                            Case "DatabaseVersion" : DatabaseVersion = CInt(value)
                            ' The date is kept as a Julian day number and converted back to a Date
                            ' here.
                            Case "DatabaseDate" : DatabaseDate = Common.DateTimeFromJulianDay(value)
                            Case "RebatesManufacturerCode" : RebatesManufacturerCode = text
                            Case "DefaultReference" : DefaultReference = text
                            Case "DefaultDescription" : DefaultDescription = text
                            Case "DefaultFamily" : DefaultFamily = text
                            Case "DefaultManufacturer" : DefaultManufacturer = text
                            Case "DefaultUserDefinedField" : DefaultUserDefinedField = text
                            Case "Condition" : Condition = text
                        End Select
                    Next
                End Using
            End Using
        End Sub

    End Class

    ''' <summary>The databases of one folder (articles, sets and descriptors), as the database dialog lists them.</summary>
    Public Class QDVDatabaseList

        Public ReadOnly Property ArticleDatabaseList As New List(Of QDVDatabaseInfo)
        Public ReadOnly Property SetDatabaseList As New List(Of QDVDatabaseInfo)
        ''' <summary>Description builder files (".qdvdes", workbooks of description texts), listed by their name.</summary>
        Public ReadOnly Property DescriptorList As New List(Of QDVDatabaseInfo)

        ''' <summary>Lists the databases of a folder (with the manufacturer of their rebates when a rebates file is given).</summary>
        Public Sub Load(ByVal ConMgrRebates As ConnectionManager, ByVal Directory As String, ByVal PathNo As Integer)
            ' All three lists are cleared first, so a missing folder leaves them empty instead of
            ' keeping the previous folder's contents.
            ArticleDatabaseList.Clear()
            SetDatabaseList.Clear()
            DescriptorList.Clear()
            If Not IO.Directory.Exists(Directory) Then Return
            For Each f In IO.Directory.GetFiles(Directory)
                Dim info As New QDVDatabaseInfo(PathNo, f)
                ' The extension is compared in lower case, so ".QDB" is listed too.
                Select Case Path.GetExtension(f).ToLowerInvariant()
                    Case ".qdb" : ArticleDatabaseList.Add(info)
                    Case ".grp" : SetDatabaseList.Add(info)
                    Case ".qdvdes"
                        ' Descriptor files are never opened as databases; their name without
                        ' extension serves as their description.
                        info.Description = info.QdvDbPath.FriendlyName
                        DescriptorList.Add(info)
                        Continue For
                    Case Else : Continue For
                End Select
                ' A file that cannot be read, or has no GlobalOptions rows, still shows in the
                ' list. A read error replaces the description with its message and does not stop
                ' the loop.
                Try
                    info.Load()
                Catch ex As Exception
                    info.Description = ex.Message
                End Try
            Next
        End Sub

        Public Shared Function CreateDatabaseInfo(ByVal FullName As String) As QDVDatabaseInfo
            ' PathNo 0 makes Name return the full path. A missing file gives an info with default
            ' values instead of the 30010 exception.
            Dim info As New QDVDatabaseInfo(0, FullName)
            If File.Exists(FullName) Then info.Load()
            Return info
        End Function

        ''' <summary>
        ''' Copies the articles of the databases of the configured folders into a remote database
        ''' (table Articles, one column per field plus the source database), and the rebates when asked.
        ''' With DeletePublished the rows published before are removed first.
        ''' </summary>
        Public Shared Sub PublishArticleDatabases(ByVal Target As ConnectionManager, ByVal WaitingBar As INotifyProgress, ByVal BreakdownColumnName As String,
                                                  ByVal PublishDatabases As Boolean, ByVal PublishRebateManufacturers As Boolean, ByVal PublishRebateCodes As Boolean,
                                                  ByVal DeletePublished As Boolean, ByVal Databases As List(Of String), ByVal Silent As Boolean)
            Dim api = Common.SingleAPI()
            ' With no list given, every *.qdb file of folders 1 to LastUsedDatabasePathNo is
            ' published, and folders that do not exist are skipped.
            If Databases Is Nothing Then
                Databases = New List(Of String)
                For pathNo As Integer = 1 To api.LastUsedDatabasePathNo
                    Dim dir = api.GetDatabasePath(pathNo)
                    If IO.Directory.Exists(dir) Then Databases.AddRange(IO.Directory.GetFiles(dir, "*.qdb"))
                Next
            End If
            Target.OpenConnection()
            ' The target table is created on first use with fixed text columns.
            If Not Target.TableExists("PublishedArticles") Then
                Target.ExecuteNonQuery("CREATE TABLE PublishedArticles (SourceDatabase VARCHAR(255), Reference VARCHAR(255), Description VARCHAR(1000), Family VARCHAR(255), " &
                                       "Manufacturer VARCHAR(255), UserDefinedField VARCHAR(255), Unit VARCHAR(50), Breakdown VARCHAR(255))")
            End If
            ' Rows already published are cleared before anything is added, even when
            ' PublishDatabases is False.
            If DeletePublished Then Target.ExecuteNonQuery("DELETE FROM PublishedArticles")
            ' With PublishDatabases False the method only makes sure the table exists, and may
            ' clear it.
            If Not PublishDatabases Then Return
            For Each file In Databases
                ' Every source is opened as a SQLite file and disposed before the next one,
                ' whatever the target's provider.
                Using source As New ConnectionManager(EProvider.SQLite, file)
                    source.OpenConnection()
                    Using dt = source.GetDataTable("SELECT * FROM Articles")
                        Using cmd = Target.CreateCommand("INSERT INTO PublishedArticles (SourceDatabase, Reference, Description, Family, Manufacturer, UserDefinedField, Unit, Breakdown) " &
                                                         "VALUES (@src, @ref, @desc, @fam, @man, @udf, @unit, @brk)")
                            For Each row As DataRow In dt.Rows
                                ' Parameters are rebuilt for each row on the same command, so
                                ' values never carry over from the previous row.
                                cmd.Parameters.Clear()
                                ' Each pair holds a parameter name and the source column it takes
                                ' its value from. The "@src" pair instead carries the source file
                                ' name itself, and "@brk" takes the column named by
                                ' BreakdownColumnName.
                                For Each pair In {({"@src", Path.GetFileName(file)}), ({"@ref", "Reference"}), ({"@desc", "Description"}), ({"@fam", "Family"}),
                                                  ({"@man", "Manufacturer"}), ({"@udf", "UserDefinedField"}), ({"@unit", "Unit"}), ({"@brk", BreakdownColumnName})}
                                    Dim p = cmd.CreateParameter()
                                    p.ParameterName = pair(0)
                                    If pair(0) = "@src" Then
                                        p.Value = pair(1)
                                    Else
                                        ' A column missing from the source, or an empty
                                        ' BreakdownColumnName, inserts NULL, so databases with
                                        ' fewer columns still publish.
                                        p.Value = If(pair(1) <> "" AndAlso dt.Columns.Contains(pair(1)), row(pair(1)), DBNull.Value)
                                    End If
                                    cmd.Parameters.Add(p)
                                Next
                                ' One INSERT is executed per source row.
                                cmd.ExecuteNonQuery()
                            Next
                        End Using
                    End Using
                End Using
            Next
        End Sub

    End Class

    ''' <summary>The rebates of one manufacturer at one date and version (a row of Rebates_Header).</summary>
    Public Class RebatesHeader
        Public ID As Long
        Public ManufacturerCode As String = ""
        Public ManufacturerName As String = ""
        Public RebatesDate As Date
        Public Version As Integer
        Public Comment As String = ""
        ''' <summary>True when rebates of this manufacturer exist for that date and version.</summary>
        Public HasExternalRebates As Boolean
    End Class

    ''' <summary>
    ''' Rebates of manufacturers, kept in a file "Rebates.qdr" beside the article databases of a
    ''' folder: tables Rebates_Header, Rebates and Rebates_SettingsTable.
    ''' </summary>
    Public Class Rebates

        Public Const CurrentFileVersion As Integer = 2

        ''' <summary>The rebates file of a database folder (or of the folder of a database file).</summary>
        Public Shared Function GetRebatesFileName(ByVal FullPath As String) As String
            ' A remote path is returned unchanged and serves as its own rebates location.
            If QdvDatabasePath.IsRemotePath(FullPath) Then Return FullPath
            ' An existing folder is used as it is; anything else is taken as a file, and its
            ' folder is used, so "…\Tools.qdb" gives "…\Rebates.qdr" beside it.
            Dim dir As String = If(Directory.Exists(FullPath), FullPath, Path.GetDirectoryName(FullPath))
            Return Path.Combine(dir, "Rebates.qdr")
        End Function

        ''' <summary>A rebate code is 1 to 20 letters, digits, dashes or underscores.</summary>
        Public Shared Function IsRebateValid(ByVal RebateCode As Object) As Boolean
            If RebateCode Is Nothing OrElse TypeOf RebateCode Is DBNull Then Return False
            ' Example: "AB-12" and "X_1" pass, while "", a code with a space and a 21-character
            ' code fail. Numbers are tested through their string form.
            Return Regex.IsMatch(CStr(RebateCode), "^[A-Za-z0-9_\-]{1,20}$")
        End Function

        Private Shared Function Open(fileName As String) As ConnectionManager
            ' A missing rebates file is created before opening, so every public writer below works
            ' on a fresh folder. The returned manager is already open, and the caller disposes of
            ' it.
            If Not File.Exists(fileName) Then Common.CreateRebatesFile(fileName, Nothing)
            Dim cm = Common.GetConnectionManager(fileName, "")
            cm.OpenConnection()
            Return cm
        End Function

        Private Shared Function Parameter(cmd As IDbCommand, name As String, value As Object) As IDbDataParameter
            Dim p = cmd.CreateParameter()
            p.ParameterName = name
            ' Nothing becomes DBNull, so a missing value is stored as SQL NULL.
            p.Value = If(value, DBNull.Value)
            cmd.Parameters.Add(p)
            Return p
        End Function

        ''' <summary>The header of a manufacturer's rebates; with LatestIfNotFound, its latest header when that date and version have none.</summary>
        Public Shared Function GetRebatesHeader(ByVal Connection As ConnectionManager, ByVal ManufacturerCode As String, ByVal RebatesDate As Date, ByVal Version As Integer, ByVal LatestIfNotFound As Boolean) As RebatesHeader
            ' Returns Nothing, and does not throw, when there is no connection or no header table.
            If Connection Is Nothing OrElse Not Connection.TableExists("Rebates_Header") Then Return Nothing
            Dim sql As String = "SELECT RowID, ManufacturerCode, ManufacturerName, Date, Version, Comment FROM Rebates_Header WHERE ManufacturerCode = @code"
            ' Dates are compared as the Julian day of the date part only, so the time of
            ' RebatesDate never affects the match.
            Using cmd = Connection.CreateCommand(sql & " AND Date = @date AND Version = @version")
                Parameter(cmd, "@code", ManufacturerCode)
                Parameter(cmd, "@date", Common.JulianDayFromDateTime(RebatesDate.Date))
                Parameter(cmd, "@version", Version)
                Dim header = ReadHeader(cmd)
                ' Falls back to the manufacturer's header with the latest date, and the highest
                ' version on that date, when the exact date and version have none.
                If header Is Nothing AndAlso LatestIfNotFound Then
                    Using latest = Connection.CreateCommand(sql & " ORDER BY Date DESC, Version DESC")
                        Parameter(latest, "@code", ManufacturerCode)
                        header = ReadHeader(latest)
                    End Using
                End If
                ' The count uses the date and version of the header actually found, which after
                ' the fallback may differ from the requested ones.
                If header IsNot Nothing Then
                    Using count = Connection.CreateCommand("SELECT count(*) FROM Rebates WHERE ManufacturerCode = @code AND Date = @date AND Version = @version")
                        Parameter(count, "@code", header.ManufacturerCode)
                        Parameter(count, "@date", Common.JulianDayFromDateTime(header.RebatesDate.Date))
                        Parameter(count, "@version", header.Version)
                        header.HasExternalRebates = CLng(count.ExecuteScalar()) > 0
                    End Using
                End If
                Return header
            End Using
        End Function

        Private Shared Function ReadHeader(cmd As IDbCommand) As RebatesHeader
            Using r = cmd.ExecuteReader()
                ' Only the first row is read, which for the fallback query is the latest header;
                ' NULL name or comment become "".
                If Not r.Read() Then Return Nothing
                Return New RebatesHeader With {.ID = CLng(r("RowID")), .ManufacturerCode = CStr(r("ManufacturerCode")), .ManufacturerName = If(TypeOf r("ManufacturerName") Is DBNull, "", CStr(r("ManufacturerName"))),
                                               .RebatesDate = Common.DateTimeFromJulianDay(CDbl(r("Date"))), .Version = CInt(r("Version")), .Comment = If(TypeOf r("Comment") Is DBNull, "", CStr(r("Comment")))}
            End Using
        End Function

        ''' <summary>Adds (RowID below 0) or updates a manufacturer header; its row id is returned.</summary>
        Public Shared Function SaveManufacturer(ByVal RebatesFileName As String, ByVal RowID As Integer, ByVal ManufacturerCode As String, ByVal ManufacturerName As String,
                                                ByVal RebatesDate As Date, ByVal Version As Integer, ByVal Comment As String) As Long
            Using cm = Open(RebatesFileName)
                ' A negative RowID inserts and any other value updates. "@id" is added in both
                ' cases even though the INSERT does not use it.
                Using cmd = cm.CreateCommand(If(RowID < 0,
                    "INSERT INTO Rebates_Header (ManufacturerCode, ManufacturerName, Date, Version, Comment) VALUES (@code, @name, @date, @version, @comment)",
                    "UPDATE Rebates_Header SET ManufacturerCode = @code, ManufacturerName = @name, Date = @date, Version = @version, Comment = @comment WHERE RowID = @id"))
                    Parameter(cmd, "@code", ManufacturerCode) : Parameter(cmd, "@name", ManufacturerName) : Parameter(cmd, "@date", Common.JulianDayFromDateTime(RebatesDate.Date))
                    ' A Nothing comment is stored as "" instead of NULL.
                    Parameter(cmd, "@version", Version) : Parameter(cmd, "@comment", If(Comment, "")) : Parameter(cmd, "@id", RowID)
                    cmd.ExecuteNonQuery()
                End Using
                ' An update returns the RowID it was given, even if no row had that id.
                If RowID >= 0 Then Return RowID
                ' last_insert_rowid is read on the same connection right after the INSERT, so it
                ' is the id of the row just added.
                Return CLng(cm.ExecuteScalar("SELECT last_insert_rowid()"))
            End Using
        End Function

        ''' <summary>Deletes a manufacturer's header and rebates of a date and version.</summary>
        Public Shared Sub Delete(ByVal RebatesFileName As String, ByVal ManufacturerCode As String, ByVal RebatesDate As Date, ByVal Version As Integer)
            Using cm = Open(RebatesFileName)
                ' Rebate lines are deleted before their header, both matched by code, date part
                ' and version; no transaction joins the two deletes.
                For Each table In {"Rebates", "Rebates_Header"}
                    Using cmd = cm.CreateCommand("DELETE FROM " & table & " WHERE ManufacturerCode = @code AND Date = @date AND Version = @version")
                        Parameter(cmd, "@code", ManufacturerCode) : Parameter(cmd, "@date", Common.JulianDayFromDateTime(RebatesDate.Date)) : Parameter(cmd, "@version", Version)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
        End Sub

        ''' <summary>Adds a rebate code (rebate 0) to a manufacturer's rebates when it has none.</summary>
        Public Shared Sub AddRebateCode(ByVal RebatesFileName As String, ByVal ManufacturerCode As String, ByVal RebateCode As String, ByVal Version As Integer, ByVal RebatesDate As Date)
            ' An invalid code throws error 30120 before the file is opened or created.
            If Not IsRebateValid(RebateCode) Then Throw New QDAPIException(30120, "Invalid rebate code: " & RebateCode)
            Using cm = Open(RebatesFileName)
                ' The INSERT…SELECT with NOT EXISTS makes a repeated call harmless: an existing
                ' code for the same manufacturer, date and version is left unchanged, including
                ' its rebate.
                Using cmd = cm.CreateCommand("INSERT INTO Rebates (ManufacturerCode, Date, Version, RebateCode, Rebate, DerogationRebate, UseDerogation, RebateLabel, RebateComment) " &
                                             "SELECT @code, @date, @version, @rebate, 0, 0, 0, '', '' WHERE NOT EXISTS (SELECT 1 FROM Rebates WHERE ManufacturerCode = @code AND Date = @date AND Version = @version AND RebateCode = @rebate)")
                    Parameter(cmd, "@code", ManufacturerCode) : Parameter(cmd, "@date", Common.JulianDayFromDateTime(RebatesDate.Date))
                    Parameter(cmd, "@version", Version) : Parameter(cmd, "@rebate", RebateCode)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        ''' <summary>Imports rebates from a sheet: column 0 the code, 1 the rebate, 2 the label (the first row holds titles).</summary>
        Public Shared Sub ImportRebates(ByVal RebatesFileName As String, ByVal ManufacturerCode As String, ByVal RebatesDate As Date, ByVal Version As Integer, ByVal Sheet As IWorksheet)
            Using cm = Open(RebatesFileName)
                ' Every row is written in one transaction, and Commit is only reached after the
                ' last row, so an exception leaves the file without any of this import.
                Using tran = cm.BeginTransaction()
                    ' The zero-based index of the last used row: a used range starting at row 0
                    ' with 5 rows gives 4, so rows 1 to 4 are read and title row 0 is skipped.
                    Dim lastRow As Integer = Sheet.UsedRange.Row + Sheet.UsedRange.RowCount - 1
                    For r As Integer = 1 To lastRow
                        Dim code = Sheet.Cells(r, 0).Value
                        ' Blank rows and rows with an invalid code in column 0 are skipped
                        ' silently.
                        If Not IsRebateValid(code) Then Continue For
                        ' Deleting the code first turns the insert into a replace, and a code
                        ' repeated in the sheet keeps the values of its last row.
                        Using del = cm.CreateCommand("DELETE FROM Rebates WHERE ManufacturerCode = @code AND Date = @date AND Version = @version AND RebateCode = @rebate", tran)
                            Parameter(del, "@code", ManufacturerCode) : Parameter(del, "@date", Common.JulianDayFromDateTime(RebatesDate.Date))
                            Parameter(del, "@version", Version) : Parameter(del, "@rebate", CStr(code))
                            del.ExecuteNonQuery()
                        End Using
                        Using ins = cm.CreateCommand("INSERT INTO Rebates (ManufacturerCode, Date, Version, RebateCode, Rebate, DerogationRebate, UseDerogation, RebateLabel, RebateComment) " &
                                                     "VALUES (@code, @date, @version, @rebate, @value, 0, 0, @label, '')", tran)
                            Parameter(ins, "@code", ManufacturerCode) : Parameter(ins, "@date", Common.JulianDayFromDateTime(RebatesDate.Date))
                            Parameter(ins, "@version", Version) : Parameter(ins, "@rebate", CStr(code))
                            Dim value As Double
                            ' The cell is read as invariant-culture text; "12.5" gives 12.5, and
                            ' text that does not parse leaves value at 0, so the rebate is stored
                            ' as 0.
                            Double.TryParse(Convert.ToString(Sheet.Cells(r, 1).Value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value)
                            ' The label takes the cell's displayed text, so a formatted number is
                            ' stored as it appears.
                            Parameter(ins, "@value", value) : Parameter(ins, "@label", Sheet.Cells(r, 2).Text)
                            ins.ExecuteNonQuery()
                        End Using
                    Next
                    ' Nothing is committed if no row was valid, but the commit still runs and the
                    ' file is left unchanged.
                    tran.Commit()
                End Using
            End Using
        End Sub

        ''' <summary>Brings a rebates file of an older version to the current one (missing columns and tables).</summary>
        Public Shared Sub UpgradeRebatesFile(ByVal Connection As ConnectionManager, ByVal FromVersion As Integer, ByVal WaitingBar As INotifyProgress)
            ' Each step runs only below its version and only if the column is missing, so running
            ' the upgrade again is harmless. From 0 both columns are added, from 1 only
            ' RebateComment, and from 2 only the version row is rewritten.
            If FromVersion < 1 AndAlso Not Connection.ColumnExists("Rebates_Header", "Comment") Then
                Connection.ExecuteNonQuery("ALTER TABLE Rebates_Header ADD COLUMN Comment TEXT DEFAULT ''")
            End If
            If FromVersion < 2 AndAlso Not Connection.ColumnExists("Rebates", "RebateComment") Then
                Connection.ExecuteNonQuery("ALTER TABLE Rebates ADD COLUMN RebateComment TEXT DEFAULT ''")
            End If
            ' The settings table is created whatever FromVersion is, since the version row below
            ' needs it.
            If Not Connection.TableExists("Rebates_SettingsTable") Then Common.CreateRebatesTable("Rebates_SettingsTable", Connection)
            ' The delete before the insert leaves exactly one "#FILEVERSION#" row, set to
            ' CurrentFileVersion.
            Connection.ExecuteNonQuery("DELETE FROM Rebates_SettingsTable WHERE VariableName = '#FILEVERSION#'")
            Connection.ExecuteNonQuery("INSERT INTO Rebates_SettingsTable (VariableName, VariableValue) VALUES ('#FILEVERSION#', " & CurrentFileVersion & ")")
        End Sub

    End Class

End Namespace
