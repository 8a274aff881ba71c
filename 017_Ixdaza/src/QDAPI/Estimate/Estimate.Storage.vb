Imports System.Data
Imports System.Data.SQLite
Imports System.IO

Namespace QDAPI

    Partial Public Class Estimate

#Region "File and connection"

        ''' <summary>The estimates opened with RecordEstimate (a second opening of the same file is refused).</summary>
        Friend Shared ReadOnly RecordedEstimates As New List(Of Estimate)

        ''' <summary>The API of the program (one per process), which opens the estimates.</summary>
        Public Shared Property MyAPI As Common
        ''' <summary>The estimate file (.qdv) as the user knows it.</summary>
        Public Property FullPathOnDisk As String = ""
        ''' <summary>The working copy (.qdx) in the cache: every change goes there until the estimate is saved.</summary>
        Public Property FullPathInCache As String = ""
        ''' <summary>The password of the estimate (empty when the file has none).</summary>
        Public Property PassWord As String = ""
        ''' <summary>The connection to the working copy.</summary>
        Public Property EstimateConnection As SQLiteConnection
        ''' <summary>The same connection, through the provider-neutral connection manager.</summary>
        Public Property ConMgr As LorsaTro.Data.ConnectionManager
        ''' <summary>True when this estimate is in the list of the opened estimates.</summary>
        Public ReadOnly Property IsRecorded As Boolean
            Get
                SyncLock RecordedEstimates
                    Return RecordedEstimates.Contains(Me)
                End SyncLock
            End Get
        End Property

        ''' <summary>The real path of the estimate (the file on disk).</summary>
        Public ReadOnly Property RealName As String
            Get
                Return FullPathOnDisk
            End Get
        End Property

        ''' <summary>The version (progress statement) now loaded: 0 = the estimate itself.</summary>
        Public Property ProgressStatement As Integer

        ''' <summary>True when something was changed since the last save.</summary>
        Public Property MustBeSaved As Boolean
        ''' <summary>The other name of MustBeSaved.</summary>
        Public Property mustrecord As Boolean
            Get
                Return MustBeSaved
            End Get
            Set(value As Boolean)
                MustBeSaved = value
            End Set
        End Property

        Public Sub New()
        End Sub

        Public Sub New(api As Common)
            MyAPI = api
        End Sub

        ''' <summary>The connection string of an estimate file (as the connection manager builds it for SQLite).</summary>
        Friend Shared Function ConnectionStringFor(fileName As String) As String
            Return String.Format("Data Source=""{0}"";PRAGMA encoding=""UTF-8"";New=True;Compress=True;Synchronous=Off;DateTimeFormat=JulianDay;PrepareRetries=20", fileName)
        End Function

        ''' <summary>
        ''' Creates an empty estimate file: every table of an estimate, the root task with its minute
        ''' header, the first version row and the system global variables.
        ''' </summary>
        Friend Shared Sub CreateEstimateFile(fileName As String, overwrite As Boolean)
            If File.Exists(fileName) Then
                If Not overwrite Then Throw New IOException(String.Format("The file {0} already exists.", fileName))
                File.Delete(fileName)
            End If
            Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(fileName))
            If folder <> "" AndAlso Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            Using con As New SQLiteConnection(ConnectionStringFor(fileName))
                con.Open()
                Using tran = con.BeginTransaction()
                    Using cmd = con.CreateCommand()
                        cmd.Transaction = tran
                        For Each statement In EstimateSchema
                            cmd.CommandText = statement
                            cmd.ExecuteNonQuery()
                        Next
                        FillNewEstimate(cmd)
                        cmd.CommandText = "PRAGMA user_version = " & CInt(EstimateFileVersion * 100).ToString(Globalization.CultureInfo.InvariantCulture)
                        cmd.ExecuteNonQuery()
                    End Using
                    tran.Commit()
                End Using
                con.Close()
            End Using
        End Sub

        ''' <summary>The rows every new estimate has.</summary>
        Private Shared Sub FillNewEstimate(cmd As SQLiteCommand)
            Dim today As Double = Common.JulianDayFromDateTime(Date.Now)
            ' The root task: a task (it owns minutes) whose minute is its own; it is the first row of the WBS on screen (position 1).
            RunSql(cmd, "INSERT INTO BoQ (ProgressStatementItBelongs, BoQGuid, BoQHexIndex, BoQLinkedToParent, BoQLabel, BoQIsAMinute, BoQPosOnScreen, BoQQuantity, BoQInternalQuantity, BoQInternalQuantityWithOptions) " &
                        "VALUES (0, @Guid, @Index, @Index, '1', 1, 1, 1, 1, 1)",
                   New SQLiteParameter("@Guid", NewGuid()), New SQLiteParameter("@Index", RootTaskIndex))
            ' Its minute: the header row (line 0) and one empty detail row.
            RunSql(cmd, "INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid, Description) VALUES (0, @Index, 0, @Guid, '')",
                   New SQLiteParameter("@Index", RootTaskIndex), New SQLiteParameter("@Guid", NewGuid()))
            RunSql(cmd, "INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid, Quantity) VALUES (0, @Index, 1, @Guid, 0)",
                   New SQLiteParameter("@Index", RootTaskIndex), New SQLiteParameter("@Guid", NewGuid()))
            ' The estimate itself is version 0 (letter A); the table Versions holds only the versions kept.
            ' The system variables of a new file.
            Dim textVars As String(,) = {{"SYS_ProfileID", "Admin"}, {"SYS_ProfileType", "ADMIN"}, {"SYS_UserName", Environment.UserName},
                                         {"SYS_Version_Letter", "A"}, {"SYS_Status_Bar_Custom_Label", ""}, {"SYS_Currency_Of_Estimate", ""}}
            For i As Integer = 0 To textVars.GetLength(0) - 1
                Dim sysVar = New String() {textVars(i, 0), textVars(i, 1)}
                RunSql(cmd, "INSERT OR IGNORE INTO GlobalVars (ProgressStatementItBelongs, VarName, Type, Access, StringValue, DoubleValue) VALUES (0, @Name, @Type, @Access, @Value, 0)",
                       New SQLiteParameter("@Name", sysVar(0)), New SQLiteParameter("@Type", CInt(EGlobalVarType.String)),
                       New SQLiteParameter("@Access", CInt(EGlobalVarAccess.ReadOnly)), New SQLiteParameter("@Value", sysVar(1)))
            Next
            Dim numberVars As Object(,) = {{"SYS_Version_Frozen", 0.0}, {"SYS_Version_Num", 0.0}, {"SYS_Prevent_From_Merging", 0.0},
                                           {"SYS_File_Creation_Date", today}, {"SYS_Date_Of_Current_Version", today}}
            For i As Integer = 0 To numberVars.GetLength(0) - 1
                Dim sysVar = New Object() {numberVars(i, 0), numberVars(i, 1)}
                RunSql(cmd, "INSERT OR IGNORE INTO GlobalVars (ProgressStatementItBelongs, VarName, Type, Access, StringValue, DoubleValue) VALUES (0, @Name, @Type, @Access, '', @Value)",
                       New SQLiteParameter("@Name", sysVar(0)), New SQLiteParameter("@Type", CInt(If(CStr(sysVar(0)).Contains("Date"), EGlobalVarType.Date, EGlobalVarType.Double))),
                       New SQLiteParameter("@Access", CInt(EGlobalVarAccess.ReadOnly)), New SQLiteParameter("@Value", sysVar(1)))
            Next
            ' When it was made.
            RunSql(cmd, "INSERT OR REPLACE INTO GlobalOptions (Profile, OptionLabel, OptionText, OptionValue) VALUES ('', 'CREATIONDATE', @Text, @Value)",
                   New SQLiteParameter("@Text", Date.Now.ToString("s")), New SQLiteParameter("@Value", today))
        End Sub

        ''' <summary>A new 32-digit hex guid, as the code writes them (HEX(RANDOMBLOB(16))).</summary>
        Friend Shared Function NewGuid() As String
            Return Guid.NewGuid().ToString("N").ToUpperInvariant()
        End Function

        Private Shared Sub RunSql(cmd As SQLiteCommand, sql As String, ParamArray params As SQLiteParameter())
            cmd.CommandText = sql
            cmd.Parameters.Clear()
            cmd.Parameters.AddRange(params)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
        End Sub

        ''' <summary>The working copy of a file in the cache of the API.</summary>
        Friend Shared Function CacheFileFor(api As Common, fileOnDisk As String) As String
            Dim key As String = Path.GetFullPath(fileOnDisk).ToUpperInvariant()
            Dim hash As Long = 0
            For Each c In key
                hash = (hash * 31 + AscW(c)) And &H7FFFFFFL
            Next
            Return Path.Combine(api.GetCacheDir, Path.GetFileNameWithoutExtension(fileOnDisk) & "_" & hash.ToString("X7") & ".qdx")
        End Function

        ''' <summary>
        ''' Opens an estimate file: the file is copied into the cache and the copy is opened.
        ''' Mode 0 takes the copy already in the cache (recovery), mode 1 always takes the file on disk,
        ''' mode 2 takes the file on disk but refuses (error 30031) when the cache holds a more recent copy.
        ''' A recorded estimate cannot be opened twice (error 30095).
        ''' </summary>
        Friend Shared Function OpenEstimateFile(api As Common, fileName As String, mode As Integer, recordEstimate As Boolean, progressStatement As Integer, password As String) As Estimate
            If Not File.Exists(fileName) Then Throw New FileNotFoundException(String.Format("The estimate {0} cannot be found.", fileName), fileName)
            Dim fullName As String = Path.GetFullPath(fileName)
            If recordEstimate Then
                SyncLock RecordedEstimates
                    For Each e In RecordedEstimates
                        If String.Equals(e.FullPathOnDisk, fullName, StringComparison.OrdinalIgnoreCase) Then Throw New QDAPIException(30095)
                    Next
                End SyncLock
            End If
            Dim cacheFile As String = CacheFileFor(api, fullName)
            If Not recordEstimate Then
                ' An estimate opened for reading only gets its own copy, so the recorded one is untouched.
                cacheFile = Path.Combine(api.GetCacheDir, Path.GetFileNameWithoutExtension(fileName) & "_" & NewGuid().Substring(0, 8) & ".qdx")
            End If
            ' A compressed estimate (a zip holding the database) is expanded into the cache instead of copied.
            Dim copyToCache = Sub()
                                  If Common.IsCompressedEstimate(fullName) Then
                                      If Not api.ExpandEstimateTo(fullName, cacheFile, If(password, "")) Then Throw New IOException(String.Format("The estimate {0} cannot be expanded.", fullName))
                                  Else
                                      File.Copy(fullName, cacheFile, True)
                                  End If
                              End Sub
            Select Case mode
                Case 0
                    If Not File.Exists(cacheFile) Then copyToCache()
                Case 2
                    If File.Exists(cacheFile) AndAlso File.GetLastWriteTimeUtc(cacheFile) > File.GetLastWriteTimeUtc(fullName) Then
                        Throw New QDAPIException(30031)
                    End If
                    copyToCache()
                Case Else
                    copyToCache()
            End Select
            Dim attributes = File.GetAttributes(cacheFile)
            If (attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then File.SetAttributes(cacheFile, attributes And Not FileAttributes.ReadOnly)

            Dim es As New Estimate(api)
            es.FullPathOnDisk = fullName
            es.FullPathInCache = cacheFile
            es.PassWord = If(password, "")
            es.OpenConnection()
            If es.GetEstimateFileVersion() < EstimateFileVersion Then
                Dim cancel As Boolean = False
                RaiseEvent UpgradeEstimate(es, cancel)
                If cancel Then
                    es.CloseEstimate()
                    Throw New QDAPIException(30111)
                End If
            End If
            es.UpgradeTables()
            es.ProgressStatement = progressStatement
            es.Initialize(False)
            If recordEstimate Then
                SyncLock RecordedEstimates
                    RecordedEstimates.Add(es)
                End SyncLock
            End If
            Return es
        End Function

        ''' <summary>Opens the connection (and the connection manager) on the working copy.</summary>
        Friend Sub OpenConnection()
            EstimateConnection = New SQLiteConnection(ConnectionStringFor(FullPathInCache))
            EstimateConnection.Open()
            Try
                ConMgr = New LorsaTro.Data.ConnectionManager(LorsaTro.Data.EProvider.SQLite, EstimateConnection)
            Catch ex As Exception
                ' The SQLite factory is not registered in this process: only the SQLite connection is used.
                ConMgr = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Raised while an estimate of an older file version is opening, before its tables are upgraded;
        ''' setting cancel refuses the upgrade and the opening fails with error 30111.
        ''' </summary>
        Public Shared Event UpgradeEstimate(estimate As Estimate, ByRef cancel As Boolean)

        ''' <summary>
        ''' Brings a file of an older version to the current tables: missing tables, indexes and columns
        ''' are added (columns with their default).
        ''' </summary>
        Public Function UpgradeTables() As Boolean
            Dim changed As Boolean = False
            Using cmd As New SQLiteCommand("", EstimateConnection)
                For Each statement In EstimateSchema
                    If statement.StartsWith("CREATE TABLE") Then
                        Dim tableName As String = statement.Split(" "c)(5)
                        If Not TableExists(tableName) Then
                            cmd.CommandText = statement
                            cmd.ExecuteNonQuery()
                            changed = True
                        Else
                            Dim existing As New HashSet(Of String)(GetColumnNames(tableName), StringComparer.OrdinalIgnoreCase)
                            Dim body As String = statement.Substring(statement.IndexOf("("c) + 1)
                            body = body.Substring(0, body.Length - 1)
                            For Each columnDef In SplitColumnDefinitions(body)
                                Dim columnName As String = columnDef.Trim().Split(" "c)(0)
                                If Not existing.Contains(columnName) AndAlso Not columnDef.Contains("PRIMARY KEY") Then
                                    cmd.CommandText = "ALTER TABLE " & tableName & " ADD COLUMN " & columnDef.Trim()
                                    cmd.ExecuteNonQuery()
                                    changed = True
                                End If
                            Next
                        End If
                    Else
                        cmd.CommandText = statement
                        Try
                            cmd.ExecuteNonQuery()
                        Catch ex As SQLiteException
                            ' An older file holds duplicates that the new unique key refuses: the index stays out.
                        End Try
                    End If
                Next
                cmd.CommandText = "UPDATE UserNames SET UpperUserName = UPPER(UserName) WHERE UpperUserName = ''"
                cmd.ExecuteNonQuery()
                Dim current As Integer = CInt(EstimateFileVersion * 100)
                cmd.CommandText = "PRAGMA user_version"
                If CInt(cmd.ExecuteScalar()) < current Then
                    cmd.CommandText = "PRAGMA user_version = " & current.ToString(Globalization.CultureInfo.InvariantCulture)
                    cmd.ExecuteNonQuery()
                    changed = True
                End If
            End Using
            Return changed
        End Function

        ''' <summary>The file version stored in an estimate (for example 288.06).</summary>
        Public Function GetEstimateFileVersion() As Decimal
            Using cmd As New SQLiteCommand("PRAGMA user_version", EstimateConnection)
                Return CDec(CInt(cmd.ExecuteScalar())) / 100D
            End Using
        End Function

        Private Shared Function SplitColumnDefinitions(body As String) As List(Of String)
            Dim result As New List(Of String)
            Dim depth As Integer = 0, start As Integer = 0
            For i As Integer = 0 To body.Length - 1
                Select Case body(i)
                    Case "("c : depth += 1
                    Case ")"c : depth -= 1
                    Case ","c
                        If depth = 0 Then
                            result.Add(body.Substring(start, i - start))
                            start = i + 1
                        End If
                End Select
            Next
            result.Add(body.Substring(start))
            Return result
        End Function

        ''' <summary>
        ''' Writes the working copy to the estimate file. An empty file name saves to FullPathOnDisk;
        ''' another name becomes the estimate's file (CopyEstimate writes a copy and keeps it).
        ''' With ReturnRealPath the path written is returned (Nothing when the save failed), otherwise
        ''' True or False.
        ''' </summary>
        Public Function SaveEstimate(Optional FileName As String = "", Optional OverwriteExistingFile As Boolean = True, Optional ReturnRealPath As Boolean = False) As Object
            Dim target As String = If(String.IsNullOrEmpty(FileName), FullPathOnDisk, Path.GetFullPath(FileName))
            Try
                If target = "" Then Throw New InvalidOperationException("The estimate has no file name.")
                If Not String.Equals(target, FullPathOnDisk, StringComparison.OrdinalIgnoreCase) AndAlso File.Exists(target) AndAlso Not OverwriteExistingFile Then
                    Throw New IOException(String.Format("The file {0} already exists.", target))
                End If
                If IsTransactionPending() Then Throw New InvalidOperationException("The estimate cannot be saved while a transaction is pending.")
                WriteFileTo(target)
                FullPathOnDisk = target
                MustBeSaved = False
                mustrecord = False
                If ReturnRealPath Then Return target
                Return True
            Catch ex As Exception
                If MyAPI IsNot Nothing Then Common.ReportError(ex, "SaveEstimate")
                If ReturnRealPath Then Return Nothing
                Return False
            End Try
        End Function

        ''' <summary>Writes a consistent copy of the working copy to a file (through a temporary file, then moved).</summary>
        Private Sub WriteFileTo(target As String)
            Dim folder As String = Path.GetDirectoryName(target)
            If folder <> "" AndAlso Not Directory.Exists(folder) Then Directory.CreateDirectory(folder)
            Dim temporary As String = target & ".saving"
            If File.Exists(temporary) Then File.Delete(temporary)
            Using destination As New SQLiteConnection(ConnectionStringFor(temporary))
                destination.Open()
                EstimateConnection.BackupDatabase(destination, "main", "main", -1, Nothing, 0)
                destination.Close()
            End Using
            SQLiteConnection.ClearAllPools()
            If File.Exists(target) Then
                Dim attributes = File.GetAttributes(target)
                If (attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then Throw New IOException(String.Format("The file {0} is read-only.", target))
                File.Delete(target)
            End If
            File.Move(temporary, target)
        End Sub

        ''' <summary>Writes a copy of the estimate (as it is now in the cache) to another file; the estimate stays on its own file.</summary>
        Public Sub CopyEstimate(FileName As String)
            WriteFileTo(Path.GetFullPath(FileName))
        End Sub

        ''' <summary>Closes the estimate: the pending transaction is rolled back, the connection closed and the working copy removed.</summary>
        Public Sub CloseEstimate()
            Try
                If IsTransactionPending() Then RollbackTransaction()
            Catch
            End Try
            SyncLock RecordedEstimates
                RecordedEstimates.Remove(Me)
            End SyncLock
            If ConMgr IsNot Nothing Then
                Try
                    ConMgr.Dispose()
                Catch
                End Try
                ConMgr = Nothing
            End If
            If EstimateConnection IsNot Nothing Then
                EstimateConnection.Close()
                EstimateConnection.Dispose()
                EstimateConnection = Nothing
            End If
            SQLiteConnection.ClearAllPools()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Try
                If FullPathInCache <> "" AndAlso File.Exists(FullPathInCache) Then File.Delete(FullPathInCache)
            Catch
                ' The copy stays in the cache; the recovery lists it.
            End Try
        End Sub

        ''' <summary>Removes what temporary work left in the file (temporary views and tables, unused rows); with Vacuum the file is compacted.</summary>
        Public Sub CleanUp(Optional Vacuum As Boolean = False)
            Using cmd As New SQLiteCommand("", EstimateConnection)
                ' Rows of children whose parent row no longer exists.
                cmd.CommandText = "DELETE FROM DataBoQFreeCols WHERE IDInBoQ NOT IN (SELECT RowID FROM BoQ)"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "DELETE FROM LocalVars WHERE IDInWBS NOT IN (SELECT RowID FROM BoQ)"
                cmd.ExecuteNonQuery()
                For Each child In New String() {"DataMinutesMT", "DataMinutesWF", "DataMinutesPL", "DataMinutesPLDetail", "DataMinutesExtended", "DataMinutesGantt", "VarsUsage"}
                    cmd.CommandText = "DELETE FROM " & child & " WHERE IDInMinutes NOT IN (SELECT RowID FROM Minutes)"
                    cmd.ExecuteNonQuery()
                Next
                If Vacuum AndAlso Not IsTransactionPending() Then
                    cmd.CommandText = "VACUUM"
                    cmd.ExecuteNonQuery()
                End If
            End Using
        End Sub

        ''' <summary>Updates the statistics of the file (ANALYZE), so that the queries use the indexes.</summary>
        Public Sub AnalyzeEstimate()
            ExecSql("ANALYZE")
        End Sub

        ''' <summary>Attaches (Attach = True) or detaches another estimate file under an alias. Not inside a transaction.</summary>
        Public Sub AttachEstimate(FileName As String, AliasName As String, Attach As Boolean)
            If Attach Then
                ExecSql("ATTACH DATABASE @File AS " & AliasName, New SQLiteParameter("@File", FileName))
            Else
                Try
                    ExecSql("DETACH DATABASE " & AliasName)
                Catch ex As SQLiteException
                    ' Not attached.
                End Try
            End If
        End Sub

#End Region

#Region "Initialize"

        ''' <summary>
        ''' Reads again what the estimate keeps in memory (settings, global variables, buffers), after
        ''' its tables were changed by SQL. With ReinitializePlanner the planner data is read again too.
        ''' </summary>
        Public Sub Initialize(Optional ReinitializePlanner As Boolean = False)
            LoadInformation()
            LoadOptions()
            LoadGlobalVars()
            LoadFieldFlags()
            GlobalVarsAlreadyReported.Clear()
            resetBufferForWBSVariables()
        End Sub

#End Region

#Region "Transactions"

        Private _Transaction As SQLiteTransaction
        Private _TransactionDepth As Integer
        Private _TransactionName As String = ""

        ''' <summary>When True, the caller opens and commits the transactions around the calls to this estimate.</summary>
        Public Property TransactionsAreManagedOutside As Boolean

        ''' <summary>
        ''' Begins a transaction on the estimate. A transaction begun while another is pending joins it;
        ''' the outermost commit writes.
        ''' </summary>
        Public Sub BeginTransaction(Optional Name As String = "", Optional AlsoForUndo As Boolean = True)
            If _Transaction Is Nothing Then
                _Transaction = EstimateConnection.BeginTransaction()
                _TransactionDepth = 1
                _TransactionName = Name
            Else
                _TransactionDepth += 1
            End If
        End Sub

        ''' <summary>Commits the pending transaction (the outermost commit writes to the file).</summary>
        Public Sub CommitTransaction(Optional MarkAsChanged As Boolean = True, Optional ForceCommit As Boolean = False)
            If _Transaction Is Nothing Then Return
            _TransactionDepth -= 1
            If _TransactionDepth <= 0 OrElse ForceCommit Then
                _Transaction.Commit()
                _Transaction.Dispose()
                _Transaction = Nothing
                _TransactionDepth = 0
                _TransactionName = ""
            End If
            If MarkAsChanged Then MustBeSaved = True
        End Sub

        ''' <summary>Rolls back the pending transaction, with every transaction it joined.</summary>
        Public Sub RollbackTransaction(Optional Silent As Boolean = False)
            If _Transaction Is Nothing Then Return
            Try
                _Transaction.Rollback()
            Finally
                _Transaction.Dispose()
                _Transaction = Nothing
                _TransactionDepth = 0
                _TransactionName = ""
            End Try
        End Sub

        ''' <summary>True while a transaction is pending.</summary>
        Public Function IsTransactionPending() As Boolean
            Return _Transaction IsNot Nothing
        End Function

        ''' <summary>
        ''' Opens a transaction for a change made by the estimate itself, unless the caller manages the
        ''' transactions or one is pending. Returns True when the caller of this function must commit.
        ''' </summary>
        Friend Function BeginOwnTransaction() As Boolean
            If TransactionsAreManagedOutside OrElse _Transaction IsNot Nothing Then Return False
            BeginTransaction("")
            Return True
        End Function

        Friend Sub EndOwnTransaction(owned As Boolean, success As Boolean)
            If Not owned Then
                If success Then MustBeSaved = True
                Return
            End If
            If success Then CommitTransaction(True) Else RollbackTransaction()
        End Sub

#End Region

#Region "SQL helpers"

        ''' <summary>A command on the estimate, in the pending transaction, with its parameters.</summary>
        Friend Function NewCommand(sql As String, ParamArray params As SQLiteParameter()) As SQLiteCommand
            Dim cmd As New SQLiteCommand(sql, EstimateConnection)
            If _Transaction IsNot Nothing Then cmd.Transaction = _Transaction
            If params IsNot Nothing Then cmd.Parameters.AddRange(params)
            Return cmd
        End Function

        Friend Function ExecSql(sql As String, ParamArray params As SQLiteParameter()) As Integer
            Using cmd = NewCommand(sql, params)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Friend Function Scalar(sql As String, ParamArray params As SQLiteParameter()) As Object
            Using cmd = NewCommand(sql, params)
                Dim result = cmd.ExecuteScalar()
                If result Is DBNull.Value Then Return Nothing
                Return result
            End Using
        End Function

        Friend Function GetDataTable(sql As String, ParamArray params As SQLiteParameter()) As DataTable
            Using cmd = NewCommand(sql, params)
                Using da As New SQLiteDataAdapter(cmd)
                    Dim dt As New DataTable()
                    da.Fill(dt)
                    Return dt
                End Using
            End Using
        End Function

        Friend Shared Function P(name As String, value As Object) As SQLiteParameter
            Return New SQLiteParameter(name, If(value, DBNull.Value))
        End Function

        ''' <summary>A reader on a query of the caller (the caller closes it).</summary>
        Public Function GetReader(sql As String) As SQLiteDataReader
            Dim cmd = NewCommand(sql)
            Return cmd.ExecuteReader()
        End Function

        ''' <summary>True when the table (or view) exists in the estimate.</summary>
        Public Function TableExists(tableName As String) As Boolean
            Return CInt(Scalar("SELECT COUNT(*) FROM sqlite_master WHERE type IN ('table', 'view') AND UPPER(name) = UPPER(@Name)", P("@Name", tableName))) > 0 OrElse
                   CInt(Scalar("SELECT COUNT(*) FROM sqlite_temp_master WHERE type IN ('table', 'view') AND UPPER(name) = UPPER(@Name)", P("@Name", tableName))) > 0
        End Function

        Friend Function GetColumnNames(tableName As String) As List(Of String)
            Dim result As New List(Of String)
            Using cmd = NewCommand("PRAGMA table_info([" & tableName.Replace("]", "") & "])")
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        result.Add(CStr(reader("name")))
                    End While
                End Using
            End Using
            Return result
        End Function

        ''' <summary>
        ''' The columns of a table or view as "a, b, c", for INSERT ... SELECT copies. With WithoutRowID
        ''' the key column RowID is left out, so copies get new keys.
        ''' </summary>
        Public Function GetAllColumnsFromTable(TableName As String, Optional WithoutRowID As Boolean = True) As String
            Dim names = GetColumnNames(TableName)
            If WithoutRowID Then names.RemoveAll(Function(n) String.Equals(n, "RowID", StringComparison.OrdinalIgnoreCase))
            Return String.Join(", ", names)
        End Function

#End Region

#Region "Blobs of the Environ table"

        ''' <summary>The version a blob belongs to: -1 = the current one.</summary>
        Private Function VersionOf(progress As Integer) As Integer
            Return If(progress < 0, ProgressStatement, progress)
        End Function

        ''' <summary>The ID of a blob; per profile, the ID ends with _#ProfileID#.</summary>
        Private Function BlobID(id As String, perProfile As Boolean) As String
            If perProfile Then Return id & "_#" & CurrentProfileID() & "#"
            Return id
        End Function

        ''' <summary>A blob kept in the estimate (Nothing when there is none).</summary>
        Public Function GetBlobFromEnviron(ID As String, Optional ProgressStatementNr As Integer = -1, Optional PerProfile As Boolean = False) As Byte()
            Dim result = Scalar("SELECT BinaryData FROM Environ WHERE ProgressStatementItBelongs = @Version AND ID = @ID",
                                P("@Version", VersionOf(ProgressStatementNr)), P("@ID", BlobID(ID, PerProfile)))
            Return TryCast(result, Byte())
        End Function

        ''' <summary>Keeps a blob in the estimate (Nothing removes it).</summary>
        Public Sub SaveBlobToEnviron(ID As String, Data As Byte(), Optional ProgressStatementNr As Integer = -1, Optional PerProfile As Boolean = False, Optional FileName As String = "")
            Dim owned = BeginOwnTransaction()
            Try
                If Data Is Nothing Then
                    ExecSql("DELETE FROM Environ WHERE ProgressStatementItBelongs = @Version AND ID = @ID",
                            P("@Version", VersionOf(ProgressStatementNr)), P("@ID", BlobID(ID, PerProfile)))
                Else
                    ExecSql("INSERT OR REPLACE INTO Environ (ID, ProgressStatementItBelongs, FileName, BinaryData) VALUES (@ID, @Version, @FileName, @Data)",
                            P("@ID", BlobID(ID, PerProfile)), P("@Version", VersionOf(ProgressStatementNr)), P("@FileName", If(FileName, "")), P("@Data", Data))
                End If
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
        End Sub

        ''' <summary>The file name kept with a blob.</summary>
        Friend Function GetFileNameOfBlob(ID As String, Optional ProgressStatementNr As Integer = -1) As String
            Dim result = Scalar("SELECT FileName FROM Environ WHERE ProgressStatementItBelongs = @Version AND ID = @ID",
                                P("@Version", VersionOf(ProgressStatementNr)), P("@ID", ID))
            Return If(result Is Nothing, "", CStr(result))
        End Function

#End Region

    End Class

End Namespace
