' Keeps the state of one SQLite database file: its numbering-rule fields, its lists of estimates,
' filters, workbooks and profile reports, and a shared registry of open instances keyed by file
' name, with a permission dictionary for each. The constructor registers the instance in
' DB_APIShared and gives it an empty entry in DictPermissions, and RemoveAll takes both out again.
' CreateDatabase builds the whole schema inside one transaction. The two Fill functions read the
' Estimates table into Estimate2 objects, limited by a version depth. Each database method opens
' Connection if it is closed and closes it again in Finally, so no open connection is kept between
' calls.
Imports System.Data.SQLite
Imports LorsaTro.Data
Imports LorsaTro.XtendedData
Imports QDAPI
Imports MelneRia

Partial Public Class DB_API

    ''' <summary>
    ''' Used here only to trace the SQL text of the two Fill queries before they run.
    ''' </summary>
    Private Shared logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()
    ''' <summary>
    ''' In CreateDatabase this decides whether the field-name, permission, filter, settings,
    ''' profile-report, column and field-value tables are built; when it is False, only
    ''' XtendedTableValues, Estimates with its index, Numbering and Environ are created.
    ''' </summary>
    Public Shared isFullVersion As Boolean = True
    ''' <summary>
    ''' Registry of open instances keyed by file name; the constructor refuses a second instance for
    ''' a key that is already here, and RemoveAll removes the key.
    ''' </summary>
    Public Shared DB_APIShared As New Dictionary(Of String, DB_API)
    ''' <summary>
    ''' Per file name, a map of permission keys to string values; CanOpenPartOfDatabase reads the
    ''' "password" key and the key of the part asked for, and a part is denied only when its stored
    ''' value is not exactly "TRUE".
    ''' </summary>
    Public Shared DictPermissions As New Dictionary(Of String, Dictionary(Of String, String))
    ''' <summary>
    ''' Shown in a message box when the CreateDatabase transaction fails and is rolled back.
    ''' </summary>
    Public Shared MainMessageError As String = "Something went wrong. Please restart Mangement Tools"

    ''' <summary>
    ''' False only when all four position fields are -1, numberLong is 0 and all four fixed texts
    ''' are empty; any one set value makes it True. With the field defaults (prefix 4, numberLong 4)
    ''' a fresh instance reports True until those fields are changed.
    ''' </summary>
    Public ReadOnly Property HasNumberingRules() As Boolean
        Get
            Try
                If prefix = -1 AndAlso firstNext = -1 AndAlso suffix = -1 AndAlso secondNext = -1 AndAlso numberLong = 0 AndAlso fixedPrefix = "" AndAlso fixedNext = "" AndAlso fixedSuffix = "" AndAlso fixedSecondNext = "" Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                Utility.MyError(ex, False)
            End Try
            Return False	'this line gets normally never reached
        End Get
    End Property

    ''' <summary>
    ''' Ignores the four position fields and looks only at the fixed texts and numberLong; for
    ''' example fixedPrefix "" with numberLong 4 still gives True, because numberLong is not 0.
    ''' </summary>
    Public ReadOnly Property HasFixedNumberingRule() As Boolean
        Get
            Try
                If fixedPrefix = "" AndAlso fixedNext = "" AndAlso fixedSuffix = "" AndAlso fixedSecondNext = "" AndAlso numberLong = 0 Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                Utility.MyError(ex, False)
            End Try
            Return False	'this line gets normally never reached
        End Get
    End Property

    ''' <summary>
    ''' Checks HasNumberingRules first, so that when every rule is unset no column matches, and then
    ''' compares the column's RowID with the four position fields. Example: prefix 4 with the others
    ''' -1 gives True for a column with RowID 4 and False for RowID 5.
    ''' </summary>
    Public Function ColumnHasNumberingRule(col As Column) As Boolean
        Try
            If HasNumberingRules() = False Then Return False
            Return col.RowID = firstNext OrElse
                col.RowID = prefix OrElse
                col.RowID = secondNext OrElse
                col.RowID = suffix
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
        Return False	'this line gets normally never reached
    End Function

    ''' <summary>
    ''' The file name given to the constructor, which is also the key in DB_APIShared and
    ''' DictPermissions.
    ''' </summary>
    ReadOnly Property DbPath As String
        Get
            Return filename
        End Get
    End Property

    ''' <summary>
    ''' In-memory collections for this database; the Fill functions build and return their own
    ''' Estimates and do not fill this one.
    ''' </summary>
    Public LstEstimates As New Estimates
    Public LstEstimatesDBRows As New List(Of DatabaseRow)
    Public LstFilters As New ComponentModel.BindingList(Of Filter)
    Public LstWorkBooks As New WorkbookInfos
    Public LstProfileReports As New List(Of ProfileReport)
    Public DictPasswordsAsked As Boolean
    ''' <summary>
    ''' These fields mirror the columns of the Numbering table built in CreateDatabase. The four
    ''' position fields (prefix, firstNext, suffix, secondNext) are compared with Column.RowID, and
    ''' -1 means that no column is used, the same as the table default.
    ''' </summary>
    Public prefix As Integer = 4
    Public prefixLong As Integer = 4
    Public fixedPrefix As String = ""
    Public firstNext As Integer = -1
    Public firstNextLong As Integer = 0
    Public fixedNext As String = ""
    Public suffix As Integer = -1
    Public suffixLong As Integer = 0
    Public fixedSuffix As String = ""
    Public secondNext As Integer = -1
    Public secondNextLong As Integer = 0
    Public fixedSecondNext As String = ""
    ''' <summary>
    ''' seperator, numberPosition, number and numberLong have matching Seperator, NumberPosition,
    ''' Number and NumberLong columns in the Numbering table; numberLong also counts in both
    ''' HasNumberingRules and HasFixedNumberingRule.
    ''' </summary>
    Public seperator As String = "-"
    Public numberPosition As Integer = 4
    Public number As String = "Absolute"
    Public numberLong As Integer = 4
    Private _IsDirty As Boolean = False
    ''' <summary>
    ''' Backing field for the ConnectionManager property, created on first access.
    ''' </summary>
    Private _ConnectionManager As ConnectionManager = Nothing

    ''' <summary>
    ''' filename is set first because Settings, Columns and the ConnectionManager property all build
    ''' from it, and reading ConnectionManager here creates the manager that supplies Connection.
    ''' The duplicate check runs only after those objects exist. Its exception is caught by MyError,
    ''' so for a file that is already open the constructor still returns, but the new instance is
    ''' not put in either registry.
    ''' </summary>
    Sub New(filename As String)
        Try
            Me.filename = filename
            Setting = New Settings(filename)
            LstColumns = New Database_Management_API.Columns(filename)
            Connection = ConnectionManager.Connection
            If DB_APIShared.ContainsKey(filename) Then Throw New Exception("This database is already open.")
            DB_APIShared.Add(filename, Me)
            ' Each open file gets an empty permission map, so CanOpenPartOfDatabase allows
            ' everything for it until permissions are loaded into the map.
            DictPermissions.Add(filename, New Dictionary(Of String, String))
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
    End Sub
    ''' <summary>
    ''' Undoes the constructor's registration. Dictionary.Remove returns False for a missing key and
    ''' does not throw, so calling it twice is harmless. It does not close or release the
    ''' connection.
    ''' </summary>
    Public Sub RemoveAll()
        Try
            DB_APIShared.Remove(filename)
            DictPermissions.Remove(filename)
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Plain flag with no side effects; the shown code only stores and returns it.
    ''' </summary>
    Public Property IsDirty As Boolean
        Get
            Return _IsDirty
        End Get
        Set(value As Boolean)
            _IsDirty = value
        End Set
    End Property
    ''' <summary>
    ''' Returns True unless a non-empty password is stored for the file and partOfDB has an entry,
    ''' in which case the entry must equal "TRUE". Example: password "x" with openDB "FALSE" gives
    ''' False for "openDB", while an unknown part gives True. If the file name is missing while
    ''' other files are registered, the lookup throws, MyError logs it and the method falls through
    ''' to True.
    ''' </summary>
    Public Shared ReadOnly Property CanOpenPartOfDatabase(filename As String, partOfDB As String) As Boolean
        Get
            Try
                ' Counts the files registered across all instances, not the keys of this file, so
                ' it returns early only when no database is registered at all.
                If DictPermissions.Keys.Count = 0 Then Return True
                If DictPermissions(filename).Keys.Contains("password") = True Then
                    If DictPermissions(filename)("password") <> "" Then
                        If DictPermissions(filename).Keys.Contains(partOfDB) = True Then
                            Return DictPermissions(filename)(partOfDB) = "TRUE"
                        Else
                            Return True
                        End If
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Catch ex As Exception
                Utility.MyError(ex, False)
            End Try
            Return True
        End Get
    End Property

    Public ReadOnly Property ConnectionManager As ConnectionManager
        Get   ' This opens the connection if not already done
            If _ConnectionManager Is Nothing Then
                ' The empty string is passed as the second argument on every call, and the manager
                ' is created once and then reused for this instance.
                _ConnectionManager = Common.GetConnectionManager(filename, "")
            End If
            Return _ConnectionManager
        End Get
    End Property
    ''' <summary>
    ''' Any existing file at the given path is deleted first; File.Delete does not throw when the
    ''' file does not exist. The tables are then created through the instance's Connection, which
    ''' was built from the constructor's file name, and the filename parameter is used only for the
    ''' delete. All cmd statements run inside one transaction, so a failure leaves none of them
    ''' applied.
    ''' </summary>
    Public Sub CreateDatabase(filename As String)
        Try
            Dim FileName2Create As String = filename
            System.IO.File.Delete(FileName2Create)
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using SQLTransaction As SQLiteTransaction = Connection.BeginTransaction
                Try
                    Using cmd As New SQLiteCommand(Connection)
                        ' Created whatever the value of isFullVersion.
                        cmd.CommandText = "CREATE TABLE [XtendedTableValues] ([RowID] integer PRIMARY KEY NOT NULL, BelongsToID integer DEFAULT 0 NOT NULL, " &
                        "TabPosition integer DEFAULT 0 NOT NULL, Belongsto text default '' NOT NULL, " &
                        "Color integer DEFAULT 0 NOT NULL, ParentTabId integer DEFAULT 0 NOT NULL, " &
                        "Zoom integer DEFAULT 100 NOT NULL, " &
                        "FreezeColumn integer NOT NULL DEFAULT 0, FreezeRow integer NOT NULL DEFAULT 0, " &
                        "SortColumn integer NOT NULL DEFAULT 0, SortOrder integer NOT NULL DEFAULT 0)"
                        cmd.ExecuteNonQuery()
                        cmd.CommandText = "CREATE TABLE [Estimates] ([RowID] integer PRIMARY KEY NOT NULL, [GUID] text NOT NULL default '',[Projectver] integer DEFAULT 0, " &
                        "[EstimateNumber] text default '', [EstimatedPrice] double NOT NULL default 0, [Price] double NOT NULL default 0, [Currency] text default '', " &
                        "[BoundDateTime] REAL NOT NULL default '', " &
                        "[PostponedDateTime] REAL NOT NULL default '', [State] integer NOT NULL default 0, [Title] text default '', [Comment] text default '', " &
                        "[Lastqdvpath] text default '', " &
                        "[DatabaseRow1] text NOT NULL default '', [DatabaseRow2] text NOT NULL default '', [DatabaseRow3] text NOT NULL default '', [DatabaseRow4] text NOT NULL default '', [DatabaseRow5] text NOT NULL default '', " &
                        "[DatabaseRow6] text NOT NULL default '', [DatabaseRow7] text NOT NULL default '', [DatabaseRow8] text NOT NULL default '', [DatabaseRow9] text NOT NULL default '', [DatabaseRow10] text NOT NULL default '', " &
                        "[DatabaseRow11] text NOT NULL default '', [DatabaseRow12] text NOT NULL default '', [DatabaseRow13] text NOT NULL default '', [DatabaseRow14] text NOT NULL default '', [DatabaseRow15] text NOT NULL default '', " &
                        "[DatabaseRow16] text NOT NULL default '', [DatabaseRow17] text NOT NULL default '', [DatabaseRow18] text NOT NULL default '',[DatabaseRow19] text NOT NULL default '', [DatabaseRow20] text NOT NULL default '' )"
                        cmd.ExecuteNonQuery()
                        ' Covers the per-GUID subqueries in the Fill functions, which count the
                        ' rows for a GUID and take its highest Projectver.
                        cmd.CommandText = "CREATE INDEX IX_Estimates_Guid_Projectver ON [Estimates](GUID, Projectver)"
                        cmd.ExecuteNonQuery()
                        If isFullVersion Then
                            cmd.CommandText = "CREATE TABLE [XTendedFieldNames] ([RowID] integer PRIMARY KEY NOT NULL, " &
                            "[InternalFieldName] text default '', " &
                            "[DisplayedFieldName] text default '', " &
                            "BelongsToID integer DEFAULT 0 NOT NULL , " &
                            "[FieldBehavior] text default '' , " &
                            "[UseWhat] integer NOT NULL default 0 , " &
                            "Formula nvarchar(2000) DEFAULT '' NOT NULL , " &
                            "WhichTotal integer DEFAULT 0 NOT NULL , " &
                            "DefaultValueTextField nvarchar(50) DEFAULT '' NOT NULL , " &
                            "DefaultValueNumericField float DEFAULT 0 NOT NULL , " &
                            "ListBox integer DEFAULT 0 NOT NULL , " &
                            "ListBoxData nvarchar(5000) DEFAULT '' NOT NULL , " &
                            "FieldFormat integer DEFAULT 0 NOT NULL , " &
                            "FieldSize integer DEFAULT 0 NOT NULL , " &
                            "IsFreeField integer DEFAULT 0 NOT NULL , " &
                            "IsIdentifier integer DEFAULT 0 NOT NULL , " &
                            "IDToShow integer DEFAULT 0 NOT NULL , " &
                            "PositionOfField integer DEFAULT 0 NOT NULL, " &
                            "NumberFormat nvarchar(50) DEFAULT '' NOT NULL , " &
                            "HAlign integer DEFAULT 0 NOT NULL , " &
                            "VAlign integer DEFAULT 0 NOT NULL , " &
                            "Width integer DEFAULT 0 NOT NULL , " &
                            "BackColor integer DEFAULT 0 NOT NULL , " &
                            "ForeColor integer DEFAULT 0 NOT NULL , " &
                            "DoNotWordWrap integer DEFAULT 0 NOT NULL , " &
                            "FontShape integer DEFAULT 0 NOT NULL , " &
                            "FontSize integer DEFAULT 0 NOT NULL , " &
                            "FontName nvarchar(30) DEFAULT '' NOT NULL , " &
                            "Bold integer DEFAULT 0 NOT NULL , " &
                            "Itelic integer DEFAULT 0 NOT NULL , " &
                            "Underline integer DEFAULT 0 NOT NULL , " &
                            "Strike integer DEFAULT 0 NOT NULL , " &
                            "Visible integer DEFAULT 1 NOT NULL , " &
                            "EntryAllowed integer DEFAULT 1 NOT NULL , " &
                            "FormattingAllowed integer DEFAULT 1 NOT NULL , " &
                            "ParentColumn text DEFAULT '')"
                            cmd.ExecuteNonQuery()
                            cmd.CommandText = "CREATE TABLE [Permissions] ([RowID] integer PRIMARY KEY NOT NULL, [Key] text NOT NULL default '',[Value] text NOT NULL default '')"
                            cmd.ExecuteNonQuery()
                            ' cmd is passed in so that these seed rows are written inside the same
                            ' transaction. The empty password makes CanOpenPartOfDatabase allow
                            ' every part of a new database.
                            SavePermission("password", "", cmd)
                            SavePermission("openDB", "FALSE", cmd)
                            SavePermission("changeEST", "FALSE", cmd)
                            SavePermission("changeROW", "FALSE", cmd)
                            cmd.CommandText = "CREATE TABLE [Filters] ([RowID] integer PRIMARY KEY NOT NULL, [Title] text NOT NULL default '',[Value] text NOT NULL default '')"
                            cmd.ExecuteNonQuery()
                            cmd.CommandText = "CREATE TABLE [Settings] ([RowID] integer PRIMARY KEY NOT NULL, [Title] text NOT NULL default '',[Value] text NOT NULL default '')"
                            cmd.ExecuteNonQuery()
                            ' The schema version is stored as the text '7' in the row titled
                            ' DBVersion.
                            cmd.CommandText = "INSERT INTO Settings (Value, Title) VALUES ('" & 7 & "' , 'DBVersion')"
                            cmd.ExecuteNonQuery()
                            cmd.CommandText = "CREATE TABLE [ProfileReport] ([RowID] integer PRIMARY KEY NOT NULL, [Name] text NOT NULL default '',[FilePath] text NOT NULL default '')"
                            cmd.ExecuteNonQuery()
                            ' Runs on the same command and transaction, after the Settings and
                            ' ProfileReport tables and before XtendedFieldValues.
                            CreateColumns(True, cmd, -1)

                            ' One command text carries two statements: the table and a composite
                            ' index on GUID, RowIDInNames and ParentGUID, which are the columns
                            ' that FillEstimatesWithFFs joins and filters on.
                            cmd.CommandText = "CREATE TABLE [XtendedFieldValues] ([RowID] integer PRIMARY KEY NOT NULL, [GUID] text NOT NULL default '', [ParentGUID] text NOT NULL default '', [RowIDInNames] integer default 0 NOT NULL, " &
                            "[BelongsToID] integer default 0 NOT NULL, [NumericValue] double NOT NULL default 0, [TextValue] text default '', [Anydocument] blob); CREATE Index XtendedFV_combined On XtendedFieldValues (GUID, RowIDInNames, ParentGUID);"
                            cmd.ExecuteNonQuery()
                        End If
                        ' The position columns default to -1 and NumberLong to 0, the same "no
                        ' rule" values that HasNumberingRules checks.
                        cmd.CommandText = "CREATE TABLE [Numbering] ([RowID] integer PRIMARY KEY NOT NULL, " &
                        "[Prefix] integer NOT NULL default '-1'," &
                        "[PrefixLong] integer NOT NULL default '0', " &
                        " [FixedPrefix] text NOT NULL default ''," &
                        "[FirstNext] integer NOT NULL default '-1', " &
                        "[FirstNextLong] integer NOT NULL default '0', " &
                        " [FixedNext] text NOT NULL default ''," &
                        "[Suffix] integer NOT NULL default '-1', " &
                        "[SuffixLong] integer NOT NULL default '0', " &
                        " [FixedSuffix] text NOT NULL default '', " &
                        "[SecondNext] integer NOT NULL default '-1', " &
                        "[SecondNextLong] integer NOT NULL default '0', " &
                        " [FixedSecondNext] text NOT NULL default '', " &
                        "[Number] text NOT NULL default '', " &
                        "[NumberLong] integer NOT NULL default '0', " &
                        "[Seperator] text NOT NULL default '', " &
                        "[NumberPosition] integer NOT NULL default '4' )"
                        cmd.ExecuteNonQuery()
                        ' Built through ConnectionManager rather than cmd, with the key and blob
                        ' column types taken from SQLDataType.
                        ConnectionManager.ExecuteNonQuery(String.Format("CREATE TABLE Environ (
                            RowID {0} PRIMARY KEY,
                            ID nchar(60) DEFAULT '' NOT NULL ,
                            ProgressStatementItBelongs tinyint DEFAULT 0 NOT NULL ,
                            FileName nvarchar(260) DEFAULT '' NOT NULL ,
                            BinaryData {1}
                            );
                        CREATE UNIQUE INDEX IX_Environ_ID ON Environ (ProgressStatementItBelongs, ID);", ConnectionManager.SQLDataType("int primary key"), ConnectionManager.SQLDataType("blob")))

                    End Using
                    SQLTransaction.Commit()
                Catch ex As Exception
                    SQLTransaction.Rollback()
                    Common.MyMsgBoxForAPI(MainMessageError, MsgBoxStyle.Exclamation, "", 0)
                End Try
            End Using
        Catch ex As Exception
            Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString())
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

    Private dictFreeTables As New Dictionary(Of Integer, List(Of IDatabaseRow))

    ''' <summary>
    ''' Reads every estimate together with its joined XtendedFieldValues rows, keeping only those
    ''' rows whose ParentGUID equals the version number. Depth sets how many of the newest versions
    ''' per GUID are kept: with versions 1, 2 and 3 and depth 2, the highest is 3 and rows with
    ''' Projectver greater than 1 (2 and 3) pass. Version 0 rows always pass, so with the default
    ''' depth 0 only version 0 rows are returned.
    ''' </summary>
    Public Function FillEstimatesWithFFs(Optional depth As Integer = 0) As Estimates
        Dim ReturnValue As New Estimates
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using SQLTransaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    Try
                        cmd.CommandText = "select *, (Select Count(*) from ESTIMATES where GUID = A.GUID) as LayerCount from ESTIMATES A INNER JOIN XtendedFieldValues X ON X.GUID = A.GUID where (projectver > ((select max(projectver) from ESTIMATES where GUID = A.GUID) - " & depth & ") Or projectver = 0) and Projectver = ParentGUID"
                        logger.Trace(cmd.CommandText)
                        Dim itbRangeEstimates As SQLiteDataReader = cmd.ExecuteReader()
                        While itbRangeEstimates.Read
                            ' Column 0 of "select *" is the Estimates RowID, because ESTIMATES
                            ' comes first in the FROM clause; reading "RowID" by name would clash
                            ' with the RowID of XtendedFieldValues.
                            Dim RowIDOfestimatesTable As Object = itbRangeEstimates.Item(0)
                            ' The join gives one row per matching field value, so an estimate can
                            ' arrive several times; only its first row is turned into an
                            ' Estimate2. The check is a linear scan of the list built so far.
                            If ReturnValue.FirstOrDefault(Function(est) est.RowID = RowIDOfestimatesTable) Is Nothing Then
                                'get all values in db-row
                                Dim OrdBoundDateTime As Integer = itbRangeEstimates.GetOrdinal("BoundDateTime")
                                Dim OrdPostponedDateTime As Integer = itbRangeEstimates.GetOrdinal("PostponedDateTime")
                                Dim BoundDateTime As Double = 0.0 'has to be double
                                Try
                                    ' If the stored value can't be read as a double, the error is
                                    ' logged and 0.0 is kept, so one bad date does not drop the
                                    ' estimate.
                                    BoundDateTime = itbRangeEstimates.GetDouble(OrdBoundDateTime)
                                Catch ex As Exception
                                    Utility.MyError(ex, False)
                                End Try
                                Dim PostponedDateTime As Double = 0.0
                                Try
                                    PostponedDateTime = itbRangeEstimates.GetDouble(OrdPostponedDateTime)
                                Catch ex As Exception
                                    Utility.MyError(ex, False)
                                End Try
                                Dim EstimateNumber As Object = itbRangeEstimates.Item("EstimateNumber")
                                Dim EstimatedPrice As Object = itbRangeEstimates.Item("EstimatedPrice")
                                Dim Price As Object = itbRangeEstimates.Item("Price")
                                ' The number of rows in Estimates that share this GUID, version 0
                                ' included, from the subquery in the SELECT.
                                Dim LayerCount As Integer = Convert.ToInt32(CStr(itbRangeEstimates.Item("LayerCount")))
                                Dim projectver As Object = itbRangeEstimates.Item("projectver")
                                'create DB-row
                                Dim newEst As Estimate2 = New Estimate2(RowIDOfestimatesTable, itbRangeEstimates.Item("GUID"), EstimateNumber _
                                                              , itbRangeEstimates.Item("Currency"), itbRangeEstimates.Item("Title"), itbRangeEstimates.Item("Comment") _
                                                              , itbRangeEstimates.Item("lastqdvpath"), projectver, EstimatedPrice, Price, itbRangeEstimates.Item("State"), BoundDateTime, PostponedDateTime, filename)
                                newEst.LayerCount = LayerCount

                                ' Goes through the twenty slot columns DatabaseRow1 to
                                ' DatabaseRow20. For version 0 the non-empty GUIDs go into a list
                                ' and the slot number is dropped; for other versions they are
                                ' keyed by slot. Example: DatabaseRow3 = "abc" on version 2 gives
                                ' dictDatabaseRowValues(3) = "abc".
                                For i As Integer = 1 To 20
                                    Dim DBRowGUID As String = itbRangeEstimates.Item("DatabaseRow" & i).ToString()
                                    'if id is not empty add a value to the element
                                    If DBRowGUID <> "" Then
                                        'row or ff 0 or intern-number
                                        If projectver = 0 Then
                                            newEst.lstDatabaseRowGUIDs.Add(DBRowGUID)
                                        Else
                                            newEst.dictDatabaseRowValues.Add(i, DBRowGUID)
                                        End If
                                    End If
                                Next i
                                ReturnValue.Add(newEst)
                            End If
                        End While
                        itbRangeEstimates.Close()
                        ' The reader is closed before Commit. If anything in the loop throws,
                        ' the transaction is rolled back, the error goes through MyError and
                        ' the estimates read so far are still returned.
                        SQLTransaction.Commit()
                    Catch ex As Exception
                        ' Rolled back and logged here, so the outer Catch and its NotifyMessage do
                        ' not run for errors inside the read loop.
                        SQLTransaction.Rollback()
                        Utility.MyError(ex, False)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString())
        Finally
            ' Runs on success and on failure alike, so each call leaves the connection closed.
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Same depth filter and row mapping as FillEstimatesWithFFs but without the join, so each
    ''' Estimates row is read once, no duplicate check is needed, and RowID can be read by name.
    ''' </summary>
    Public Function FillEstimatesOld(Optional depth As Integer = 0) As Estimates
        Dim ReturnValue As New Estimates

        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using SQLTransaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    Try
                        ' The depth rule works the same way: Projectver must exceed the GUID's
                        ' highest version minus depth, or be 0.
                        cmd.CommandText = "select *, (Select Count(*) from ESTIMATES where GUID = A.GUID) as LayerCount from ESTIMATES A where projectver > ((select max(projectver) from ESTIMATES where GUID = A.GUID) - " & depth & ") Or projectver = 0"
                        logger.Trace(cmd.CommandText)
                        Dim itbRangeEstimates As SQLiteDataReader = cmd.ExecuteReader()
                        While itbRangeEstimates.Read
                            'get all values in db-row
                            Dim BoundDateTime As Double = 0.0 'has to be double
                            Try
                                BoundDateTime = itbRangeEstimates.GetDouble(itbRangeEstimates.GetOrdinal("BoundDateTime"))
                            Catch ex As Exception
                                Utility.MyError(ex, False)
                            End Try
                            Dim PostponedDateTime As Double = 0.0
                            Try
                                PostponedDateTime = itbRangeEstimates.GetDouble(itbRangeEstimates.GetOrdinal("PostponedDateTime"))
                            Catch ex As Exception
                                Utility.MyError(ex, False)
                            End Try
                            Dim EstimateNumber As Object = itbRangeEstimates.Item("EstimateNumber")
                            Dim EstimatedPrice As Object = itbRangeEstimates.Item("EstimatedPrice")
                            Dim Price As Object = itbRangeEstimates.Item("Price")
                            Dim LayerCount As Integer = Convert.ToInt32(CStr(itbRangeEstimates.Item("LayerCount")))
                            Dim projectver As Object = itbRangeEstimates.Item("projectver")
                            'create DB-row
                            Dim newEst As Estimate2 = New Estimate2(itbRangeEstimates.Item("RowID"), itbRangeEstimates.Item("GUID"), EstimateNumber _
                                                          , itbRangeEstimates.Item("Currency"), itbRangeEstimates.Item("Title"), itbRangeEstimates.Item("Comment") _
                                                          , itbRangeEstimates.Item("lastqdvpath"), projectver, EstimatedPrice, Price, itbRangeEstimates.Item("State"), BoundDateTime, PostponedDateTime, filename)
                            newEst.LayerCount = LayerCount
                            For i As Integer = 1 To 20
                                Dim DBRowGUID As String = itbRangeEstimates.Item("DatabaseRow" & i).ToString()
                                'if id is not empty add a value to the element
                                If DBRowGUID <> "" Then
                                    'row or ff 0 or intern-number
                                    If projectver = 0 Then
                                        newEst.lstDatabaseRowGUIDs.Add(DBRowGUID)
                                    Else
                                        newEst.dictDatabaseRowValues.Add(i, DBRowGUID)
                                    End If
                                End If
                            Next
                            ReturnValue.Add(newEst)
                        End While
                        itbRangeEstimates.Close()
                        SQLTransaction.Commit()
                    Catch ex As Exception
                        SQLTransaction.Rollback()
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString())
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns the same LstColumns object built in the constructor, so changes made through it act
    ''' on this instance's columns.
    ''' </summary>
    Public ReadOnly Property Save2File As Columns
        Get
            Return LstColumns
        End Get

    End Property
End Class
