' Builds and runs parameterized INSERT, UPDATE, update-by-row-ID and existence-check statements
' for one table through a ConnectionManager, which supplies commands, parameter names and
' provider-specific SQL pieces. Callers first register columns with AddParameter or AddParameters;
' the registered fields drive both the parameters on every command and the SQL text. buildCommands
' writes that text lazily on first use and again only after a field is added or removed, so the
' public option fields must be set beforehand. InsertOrUpdate runs the existence query on the key
' values, then updates the found row by its ID or inserts.
Imports System.Linq
Imports System.Data
Imports System.Data.Common
Imports System.Text

Public Class TableAdapter

    Private _tableName As String
    Private _supportUpdate As Boolean
    ''' <summary>
    ''' Registered column names in AddParameter order, which is the column order of every generated
    ''' statement; Contains here is case-sensitive.
    ''' </summary>
    Private _fields As New List(Of String)
    ''' <summary>
    ''' Stays Nothing if the constructor got none; AddParameter with update support and
    ''' getInsertCommand with IncludePrimaryKeyInInsert False call Contains on it, so those paths
    ''' need a list.
    ''' </summary>
    Private _primaryKeys As List(Of String)
    ''' <summary>
    ''' Cleared only by adding a new field or removing one, so options changed after the first build
    ''' do not reach the SQL text.
    ''' </summary>
    Private _cmdReady As Boolean
    Private _IDColumnName As String
    ''' <summary>
    ''' Column name to raw SQL expression, appended verbatim after the parameter columns, e.g.
    ''' Created mapped to GETDATE() adds column Created with value GETDATE().
    ''' </summary>
    Public InsertFieldsWithSQLFunctions As _
        New Dictionary(Of String, String)
    ''' <summary>
    ''' Each entry becomes Key=Value in the SET list of both update statements.
    ''' </summary>
    Public UpdateFieldsWithSQLFunctions As _
        New Dictionary(Of String, String)
    Public IncludePrimaryKeyInInsert As Boolean = True
    ' if true, the primary key is included in the update command-by-ID
    Public IncludePrimaryKeyInUpdateByID As Boolean
    ' Because of ROWID being the PK for Oracle, primary key must always be included in updatecomand-by-id
    ' if false, duplicated primary key on insert throws an sql exception
    Public IgnoreDuplicatedPrimaryKeyOnInsert As Boolean
    ' list of fields which will be set as the number of seconds since 1/1/1970
    Public DateAsNumberFields As New List(Of String)
    ' fields in this list will be excluded from Update command
    Public ExcludedFieldsFromUpdate As New List(Of String)

    Private _conMgr As ConnectionManager
    ''' <summary>
    ''' Created once in the constructor and reused; the three update-side commands exist only with
    ''' supportUpdate, which Update, UpdateByID and the exists check therefore need.
    ''' </summary>
    Private _insCmd, _updCmd, _updCmdByID,
        _existsCmd As DbCommand

    ' field name -> lower(field name) for comparisons in a case-insensitive manner
    Private _loweredFields As Dictionary(Of String, String)

    ''' <summary>
    ''' Creates every command up front and gives the by-ID command its Int64 row ID parameter under
    ''' IDColumnName; no SQL text is written here.
    ''' </summary>
    Public Sub New(conMgr As ConnectionManager,
                   tableName As String,
                   supportUpdate As Boolean,
                   primaryKeys As List(Of String),
                   Optional IDColumnName As String = "RowID")
        Me._conMgr = conMgr
        Me._tableName = tableName
        Me._supportUpdate = supportUpdate
        Me._IDColumnName = IDColumnName
        If primaryKeys IsNot Nothing Then
            Me._primaryKeys = New List(Of String)(primaryKeys)
        End If
        Me._insCmd = Me._conMgr.CreateCommand()
        If supportUpdate Then
            Me._updCmd = Me._conMgr.CreateCommand()
            Me._updCmdByID = Me._conMgr.CreateCommand()
            Me._existsCmd = Me._conMgr.CreateCommand()
            conMgr.AddParameter(_updCmdByID, _conMgr.GetParameterName(_IDColumnName), DbType.Int64, -1)
        End If
    End Sub

    ''' <summary>
    ''' One transaction goes to every command so inserts, updates and the exists query all run
    ''' inside it.
    ''' </summary>
    Public WriteOnly Property Transaction As IDbTransaction
        Set(value As IDbTransaction)
            Me._insCmd.Transaction = value
            If _supportUpdate Then
                Me._updCmd.Transaction = value
                Me._updCmdByID.Transaction = value
                Me._existsCmd.Transaction = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Field name to the column holding its lowercase copy; read only when the SQL text is built.
    ''' </summary>
    Public WriteOnly Property LoweredFields As Dictionary(Of String, String)
        Set(value As Dictionary(Of String, String))
            _loweredFields = value
        End Set
    End Property

    Public ReadOnly Property TableName() As String
        Get
            Return Me._tableName
        End Get
    End Property

    ''' <summary>
    ''' The first call for a field registers it, adds a parameter to the insert and update commands
    ''' and, for key fields only, to the exists command, and marks the SQL stale. A repeat call only
    ''' overwrites the values; its dbType and fieldSize are ignored.
    ''' </summary>
    Public Sub AddParameter(fieldName As String,
                            dbType As DbType,
                            fieldSize As Integer,
                            Optional value As Object = Nothing)
        Dim paramName As String = Me._conMgr.GetParameterName(fieldName)

        If Me._fields.Contains(fieldName) = False Then
            Me._fields.Add(fieldName)
            Me._cmdReady = False

            Me._conMgr.AddParameter(Me._insCmd, paramName, dbType, fieldSize, value)
            If Me._supportUpdate Then
                Me._conMgr.AddParameter(Me._updCmd, paramName, dbType, fieldSize, value)
                Me._conMgr.AddParameter(Me._updCmdByID, paramName, dbType, fieldSize, value)
                If Me._primaryKeys.Contains(fieldName) Then
                    Me._conMgr.AddParameter(Me._existsCmd, paramName, dbType, fieldSize, value)
                End If
            End If
        Else
            Me._insCmd.Parameters(paramName).Value = value
            If Me._supportUpdate Then
                Me._updCmd.Parameters(paramName).Value = value
                Me._updCmdByID.Parameters(paramName).Value = value
                If Me._primaryKeys.Contains(fieldName) Then
                    Me._existsCmd.Parameters(paramName).Value = value
                End If
            End If
        End If
    End Sub

    Public Sub AddParameters(ParamArray params() As SqlParam)
        For Each fld In params
            Me.AddParameter(fld.Name, fld.Type, fld.Size, Nothing)
        Next
    End Sub

    ''' <summary>
    ''' values is matched by position, so it needs at least as many elements as params.
    ''' </summary>
    Public Sub AddParameters(params() As SqlParam, values() As Object)
        Dim n As Integer = params.Count - 1
        For i = 0 To n
            Dim fld = params(i)
            Me.AddParameter(fld.Name, fld.Type, fld.Size, values(i))
        Next
    End Sub

    Public Function InsertOrUpdate(values As Dictionary(Of String, Object)) As Long
        If Me._cmdReady = False Then
            Me.buildCommands()
        End If

        Dim existsEntity As Long
        If Me._supportUpdate Then
            ' Key parameters missing from values keep the value from the previous call or from
            ' AddParameter.
            For Each key In Me._primaryKeys
                If values.ContainsKey(key) Then
                    Me._existsCmd.Parameters(Me._conMgr.GetParameterName(key)).Value = values(key)
                End If
            Next
            ' With no matching row ExecuteScalar returns Nothing, which CType turns into 0;
            ' without update support existsEntity stays 0 and a plain Insert follows.
            existsEntity = CType(Me._existsCmd.ExecuteScalar(), Long)
        End If

        ' Only a positive ID counts as found; that ID is returned after the update, otherwise the
        ' insert result is.
        If existsEntity > 0 Then
            Me.UpdateByID(values, existsEntity)
            Return existsEntity
        Else
            Return Me.Insert(values)
        End If
    End Function

    Public Function Insert(values As Dictionary(Of String, Object)) As Long
        If Me._cmdReady = False Then Me.buildCommands()

        Dim cmd As DbCommand = Me._insCmd
        ' Only fields present in values are assigned, the rest keep their earlier value; a Date in
        ' a DateAsNumberFields field is converted by the ConnectionManager first.
        For Each fld In Me._fields
            If values.ContainsKey(fld) Then
                Dim paramName As String = Me._conMgr.GetParameterName(fld)
                If DateAsNumberFields.Contains(fld) AndAlso TypeOf values(fld) Is Date Then
                    cmd.Parameters(paramName).Value = Me._conMgr.ToDbDateAsNumber(values(fld))
                Else
                    cmd.Parameters(paramName).Value = values(fld)
                End If
            End If
        Next
        ' A SqlException with this ErrorCode or a SQLite constraint error is swallowed and
        ' Long.MinValue returned instead of an ID; any other error is rethrown.
        If IgnoreDuplicatedPrimaryKeyOnInsert Then
            Try
                ' The Oracle INSERT text has no trailing SELECT, so the new ID comes from a second
                ' query built from LastInsertIDFncName(_tableName); other providers read it from
                ' the SELECT appended to the INSERT.
                If _conMgr.Provider = EProvider.Oracle Then
                    cmd.ExecuteScalar()
                    Return _conMgr.ExecuteScalar("SELECT " + _conMgr.LastInsertIDFncName(_tableName), Nothing)
                Else
                    Return cmd.ExecuteScalar()
                End If
            Catch ex As SqlClient.SqlException
                If ex.ErrorCode <> -2146232060 Then Throw
            Catch ex As SQLite.SQLiteException
                If ex.ErrorCode <> 19 Then Throw 'SQLITE_Constraint=19
            End Try
        Else
            Return cmd.ExecuteScalar()
        End If
        Return Long.MinValue
    End Function

    Public Sub Update(values As Dictionary(Of String, Object))
        If Me._cmdReady = False Then
            Me.buildCommands()
        End If

        Dim cmd As DbCommand = Me._updCmd
        For Each fld In Me._fields
            Dim paramName As String = Me._conMgr.GetParameterName(fld)
            ' A plain key wins over a table-qualified one: for table Orders, Qty is read from
            ' "Qty" and only if that is absent from "Orders.Qty", and the qualified form skips the
            ' date conversion.
            If values.ContainsKey(fld) Then
                If DateAsNumberFields.Contains(fld) AndAlso TypeOf values(fld) Is Date Then
                    cmd.Parameters(paramName).Value = Me._conMgr.ToDbDateAsNumber(values(fld))
                Else
                    cmd.Parameters(paramName).Value = values(fld)
                End If
            ElseIf values.ContainsKey(_tableName & "." & fld) Then
                cmd.Parameters(paramName).Value = values(_tableName & "." & fld)
            End If
        Next

        ' The WHERE clause filters on the key parameters, so their values must be in values or
        ' left from an earlier call.
        cmd.ExecuteNonQuery()
    End Sub

    Public Sub UpdateByID(values As Dictionary(Of String, Object), rowID As Long)
        If Me._cmdReady = False Then
            Me.buildCommands()
        End If

        Dim cmd As DbCommand = Me._updCmdByID
        For Each fld In Me._fields
            Dim paramName As String = Me._conMgr.GetParameterName(fld)
            If cmd.Parameters.Contains(paramName) Then
                If values.ContainsKey(fld) Then
                    If DateAsNumberFields.Contains(fld) AndAlso TypeOf values(fld) Is Date Then
                        cmd.Parameters(paramName).Value = Me._conMgr.ToDbDateAsNumber(values(fld))
                    Else
                        cmd.Parameters(paramName).Value = values(fld)
                    End If
                ElseIf values.ContainsKey(_tableName & "." & fld) Then
                    cmd.Parameters(paramName).Value = values(_tableName & "." & fld)
                End If
            End If
        Next
        ' Set after the loop so the WHERE clause always matches rowID.
        cmd.Parameters(_conMgr.GetParameterName(_IDColumnName)).Value = rowID
        cmd.ExecuteNonQuery()
    End Sub

    Private Sub buildCommands()
        Me._insCmd.CommandText = Me.getInsertCommand(Me._fields, Me._tableName)
        If Me._supportUpdate Then
            ' The plain update sets every field except the keys and ExcludedFieldsFromUpdate and
            ' filters on the keys.
            Me._updCmd.CommandText = Me.getUpdateCommand(Me._fields, Me._tableName,
                                                         Me._primaryKeys, _primaryKeys.Concat(ExcludedFieldsFromUpdate))
            REM When NOT including the pk in update, the "multiple threads" problems start occuring again
            ' bypass it by making sure the pk is always included when updating by ID (NOT a member in ExcludedFieldsFromUpdate)
            Dim pkAsList As New List(Of String)
            pkAsList.Add(_IDColumnName)
            ' The by-ID update filters on the ID column only; with IncludePrimaryKeyInUpdateByID
            ' or Oracle nothing is excluded, so keys and excluded fields are written too.
            Me._updCmdByID.CommandText = Me.getUpdateCommand(Me._fields, Me._tableName,
                pkAsList, If(IncludePrimaryKeyInUpdateByID OrElse _conMgr.Provider = EProvider.Oracle,
                             New List(Of String),
                             _primaryKeys.Concat(ExcludedFieldsFromUpdate)))
            Me._existsCmd.CommandText = Me.getExistsCommand(Me._tableName, Me._primaryKeys)
        End If
        Me._cmdReady = True
    End Sub

    Private Function getInsertCommand(fields As IEnumerable(Of String),
                                      tableName As String) As String
        ' For fields A and B on a non-Oracle provider this gives INSERT INTO T (A, B), a line
        ' break, then VALUES (pA, pB); SELECT plus LastInsertIDFncName(Nothing), where pA and pB
        ' are GetParameterName of each field.
        Dim cmdBuilder As New StringBuilder(String.Format("INSERT INTO {0} (", tableName), 200)
        Dim valueBuilder As New StringBuilder(200)

        For Each fld In fields
            If IncludePrimaryKeyInInsert OrElse Not _primaryKeys.Contains(fld) Then
                cmdBuilder.Append(fld).Append(", ")
                valueBuilder.Append(Me._conMgr.GetParameterName(fld)).Append(", ")
            End If
        Next
        For Each p In InsertFieldsWithSQLFunctions
            cmdBuilder.Append(p.Key).Append(", ")
            valueBuilder.Append(p.Value).Append(", ")
        Next
        ' Cuts the trailing ", " from both lists; at least one column must have been written or
        ' the values Remove gets a negative index.
        cmdBuilder.Remove(cmdBuilder.Length - 2, 2)
        valueBuilder.Remove(valueBuilder.Length - 2, 2)

        Return cmdBuilder.ToString + ")" + Environment.NewLine +
            "VALUES (" + valueBuilder.ToString + If(Not _conMgr.Provider = EProvider.Oracle, "); SELECT " + _conMgr.LastInsertIDFncName(Nothing), ")")
    End Function

    Private Function getUpdateCommand(fields As IEnumerable(Of String),
                                      tableName As String,
                                      primaryKeys As List(Of String),
                                      excludeFields As IEnumerable(Of String)) As String
        Dim cmdBuilder As New StringBuilder(String.Format("UPDATE {0} SET ", tableName), 200)

        For Each fld In fields
            If Not excludeFields.Contains(fld) Then
                Dim paramName = Me._conMgr.GetParameterName(fld)
                cmdBuilder.Append(fld).Append("=").Append(paramName).Append(", ")
                ' A field with a lowered column also writes that column from the same parameter,
                ' e.g. Name=p, NameLow=lower(p).
                If _loweredFields IsNot Nothing AndAlso _loweredFields.ContainsKey(fld) Then
                    cmdBuilder.Append(_loweredFields(fld)).Append("=").Append("lower(" & paramName).Append("), ")
                End If
            End If
        Next

        For Each p In UpdateFieldsWithSQLFunctions
            cmdBuilder.Append(p.Key).Append("=").Append(p.Value).Append(", ")
        Next

        cmdBuilder.Remove(cmdBuilder.Length - 2, 2).Append(" WHERE ")
        For Each pk In primaryKeys
            Dim paramName = Me._conMgr.GetParameterName(pk)
            ' Keys with a lowered column are compared through it against lower of the parameter,
            ' so the match ignores case; the final Remove drops the trailing " AND ".
            If _loweredFields IsNot Nothing AndAlso _loweredFields.ContainsKey(pk) Then
                cmdBuilder.Append(_loweredFields(pk)).Append("=").Append("lower(" & paramName).Append(") AND ")
            Else
                cmdBuilder.Append(pk).Append("=").Append(paramName).Append(" AND ")
            End If
        Next
        Return cmdBuilder.Remove(cmdBuilder.Length - 5, 5).ToString()
    End Function

    Private Function getExistsCommand(tableName As String,
                                      primaryKeys As List(Of String)) As String
        ' With the default ID column on SQL Server this reads SELECT TOP 1 RowID FROM T WHERE
        ' k1=p1 AND k2=p2.
        Dim cmdBuilder As New StringBuilder(String.Format("SELECT{1} {2} FROM {0} WHERE ", tableName,
                                                          If(Me._conMgr.Provider = EProvider.SQLServer, " TOP 1", ""), _IDColumnName), 200)
        For Each pk In primaryKeys
            Dim paramName = Me._conMgr.GetParameterName(pk)
            If _loweredFields IsNot Nothing AndAlso _loweredFields.ContainsKey(pk) Then
                cmdBuilder.Append(_loweredFields(pk)).Append("=").Append("lower(" & paramName).Append(") AND ")
            Else
                cmdBuilder.Append(pk).Append("=").Append(paramName).Append(" AND ")
            End If
        Next
        ' The trailing " AND " is cut for SQLite, which then gets LIMIT 1, and for SQL Server, but
        ' kept for Oracle to join the ROWNUM filter; other providers throw when commands are
        ' built.
        Select Case Me._conMgr.Provider
            Case EProvider.SQLite
                cmdBuilder.Remove(cmdBuilder.Length - 5, 5).Append(" LIMIT 1")
            Case EProvider.SQLServer
                cmdBuilder.Remove(cmdBuilder.Length - 5, 5)
            Case EProvider.Oracle
                cmdBuilder.Append("(ROWNUM=1)")
            Case Else
                Throw New NotImplementedException
        End Select

        Return cmdBuilder.ToString()
    End Function

    ''' <summary>
    ''' The CommandText properties build the SQL on demand, while the command properties return the
    ''' object as is, possibly with empty or stale text.
    ''' </summary>
    Public ReadOnly Property InsertCommandText As String
        Get
            If Me._cmdReady = False Then Me.buildCommands()
            Return Me._insCmd.CommandText
        End Get
    End Property

    Public ReadOnly Property InsertCommand As DbCommand
        Get
            Return Me._insCmd
        End Get
    End Property

    Public ReadOnly Property UpdateCommandText As String
        Get
            If Me._cmdReady = False Then Me.buildCommands()
            Return Me._updCmd.CommandText
        End Get
    End Property

    Public ReadOnly Property UpdateCommand As DbCommand
        Get
            Return Me._updCmd
        End Get
    End Property

    Public ReadOnly Property ExistsCommandText As String
        Get
            If Me._cmdReady = False Then Me.buildCommands()
            Return Me._existsCmd.CommandText
        End Get
    End Property

    Public ReadOnly Property ExistsCommand As DbCommand
        Get
            Return Me._existsCmd
        End Get
    End Property

    Public ReadOnly Property ConMgr As ConnectionManager
        Get
            Return Me._conMgr
        End Get
    End Property

    ''' <summary>
    ''' Removes the field and its parameter from every command; the exists command is checked with
    ''' Contains first because only key fields have a parameter there.
    ''' </summary>
    Public Sub RemoveParameter(fieldName As String)

        Me._fields.Remove(fieldName)
        Me._cmdReady = False
        Dim paramName As String = Me._conMgr.GetParameterName(fieldName)
        Me._insCmd.Parameters.Remove(Me._insCmd.Parameters(paramName))
        If _updCmd IsNot Nothing Then Me._updCmd.Parameters.Remove(Me._updCmd.Parameters(paramName))
        If _updCmdByID IsNot Nothing Then Me._updCmdByID.Parameters.Remove(Me._updCmdByID.Parameters(paramName))
        If _existsCmd IsNot Nothing AndAlso Me._existsCmd.Parameters.Contains(paramName) Then Me._existsCmd.Parameters.Remove(Me._existsCmd.Parameters(paramName))

    End Sub

    ''' <summary>
    ''' Disposes the commands and drops all references, leaving the ConnectionManager itself
    ''' undisposed; the adapter cannot be used afterwards.
    ''' </summary>
    Public Sub Dispose()
        Me._conMgr = Nothing
        If Me._insCmd IsNot Nothing Then Me._insCmd.Dispose() : Me._insCmd = Nothing
        If Me._updCmd IsNot Nothing Then Me._updCmd.Dispose() : Me._updCmd = Nothing
        If Me._updCmdByID IsNot Nothing Then Me._updCmdByID.Dispose() : Me._updCmdByID = Nothing
        If Me._existsCmd IsNot Nothing Then Me._existsCmd.Dispose() : Me._existsCmd = Nothing
    End Sub
End Class

''' <summary>
''' TableAdapter branches on SQLServer, SQLite and Oracle, and builds its exists query only for
''' those three.
''' </summary>
Public Enum EProvider
    ''' <summary>
    ''' We don't know what type of database it is
    ''' </summary>
    Other = -1
    ''' <summary>
    ''' MS SQL Server
    ''' </summary>
    SQLServer = 0
    ''' <summary>
    ''' MySQL
    ''' </summary>
    MySQL = 1
    ''' <summary>
    ''' SQLite
    ''' </summary>
    SQLite = 2
    ''' <summary>
    ''' provider=other
    ''' </summary>
    Oledb = 3
    ''' <summary>
    ''' Oracle gets no trailing SELECT in the INSERT and nothing excluded from the by-ID update.
    ''' </summary>
    Oracle = 4
    ''' <summary>
    ''' SQL Server Compact Edition
    ''' </summary>
    MSSCE = 5
    WebServices = 6
End Enum
