' Moves four kinds of per-database configuration between SQLite tables and in-memory members of
' the partial DB_API class: permissions, filters, settings and report profiles. Permissions go
' into DictPermissions(filename), filters into LstFilters, settings into the Setting object
' through reflection, and profiles into LstProfileReports. Most methods open the shared Connection
' if it is closed, do their work (usually in a transaction), and close it again in Finally, so
' callers hold no open connection between calls. SavePermission can run on a command the caller
' passes in, and DeletePermission always does; neither then closes the connection. Failures go to
' Utility.MyError and, in several methods, to Messenger rather than to the caller.
Imports System.Data.SQLite
Imports System.ComponentModel
Imports System
Imports QDAPI.Common
Imports System.Globalization
Imports NLog
Imports MelneRia
Imports System.Reflection

Partial Public Class DB_API
    ''' <summary>
    ''' FillSettings writes into this instance and SaveSettings reads from it, one public field per
    ''' Settings row whose Title equals the field name, so it must be assigned before either is
    ''' called.
    ''' </summary>
    Public Setting As Settings

#Region "Permissions"

    ''' <summary>
    ''' Loads every Permissions row into DictPermissions(filename). A key already in the dictionary
    ''' is skipped, so an in-memory value wins over the stored one, and a key repeated in the table
    ''' keeps the first row read.
    ''' </summary>
    Public Sub FillPermissions()
        Try

            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using cmd As SQLiteCommand = Connection.CreateCommand
            cmd.CommandText = "SELECT * FROM Permissions"
            Using RdrSelect As SQLiteDataReader = cmd.ExecuteReader

            While RdrSelect.Read()
                Dim k = RdrSelect("Key")
                If Not DictPermissions(filename).ContainsKey(k) Then DictPermissions(filename).Add(k, RdrSelect("Value"))
            End While
            RdrSelect.Close()
            End Using
            cmd.Dispose()
            End Using
        Catch ex As Exception
            Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString)
        Finally
            ' The connection is closed on success and failure alike, so the next method reopens
            ' it.
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Writes each in-memory permission back with UPDATE only. A key with no row in the table
    ''' matches nothing and is not inserted, so new keys must go through SavePermission.
    ''' </summary>
    Public Sub UpdatePermissions()
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            ' All updates share one transaction and the commit comes only after the loop, so the
            ' table gets either every value or none.
            Using transaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    ' Any failed update rolls back the whole batch and is rethrown to the outer
                    ' handler.
                    Try
                        For Each kvp In DictPermissions(filename)
                            cmd.CommandText = "UPDATE Permissions set Value = @Value where Key = @Key"
                            ' The same command is reused for each key, so the previous pair of
                            ' parameters is cleared first; otherwise a second @Value and @Key
                            ' would be added on each pass.
                            cmd.Parameters.Clear()
                            cmd.Parameters.Add(New SQLiteParameter("@Value", kvp.Value))
                            cmd.Parameters.Add(New SQLiteParameter("@Key", kvp.Key))
                            logger.Trace(cmd.CommandText)
                            cmd.ExecuteNonQuery()
                        Next
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing cmd2 means this method owns the connection and command: it opens the connection,
    ''' creates the command, disposes it and closes the connection. When a command is passed in, the
    ''' caller owns the connection and any transaction around it, and this method neither disposes
    ''' the command nor closes the connection.
    ''' </summary>
    Public Sub SavePermission(ByVal key As String, ByVal value As String, ByVal cmd2 As SQLiteCommand)
        Dim boolConnectionIsProtected As Boolean = (cmd2 Is Nothing)
        Try
            If boolConnectionIsProtected Then
                If Connection.State <> ConnectionState.Open Then Connection.Open()
                cmd2 = Connection.CreateCommand
            End If
            With cmd2
                .CommandText = "INSERT INTO Permissions (Key, Value) VALUES (@Key, @Value)"
                .Parameters.Add(New SQLiteParameter("@Key", key))
                .Parameters.Add(New SQLiteParameter("@Value", value))
                logger.Trace(.CommandText)
                .ExecuteNonQuery()
                ' The dictionary is updated only after the INSERT succeeds, and an existing key
                ' keeps its previous in-memory value.
                If Not DictPermissions(filename).ContainsKey(key) Then DictPermissions(filename).Add(key, value)
                If boolConnectionIsProtected Then .Dispose()

            End With

        Catch ex As Exception
            Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString)
        Finally
            If boolConnectionIsProtected AndAlso Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Runs only on the caller's command and connection, with no open, close or transaction of its
    ''' own. DictPermissions is not changed, so the entry stays in memory until it is removed there
    ''' or reloaded. Errors are logged but not sent to Messenger.
    ''' </summary>
    Public Sub DeletePermission(ByVal key As String, ByVal cmd As SQLiteCommand)
        Try
            cmd.CommandText = "DELETE FROM Permissions where key = @Key"
            cmd.Parameters.Add(New SQLiteParameter("@Key", key))
            logger.Trace(cmd.CommandText)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
    End Sub

#End Region


#Region "Filters"
    ''' <summary>
    ''' Each Filters row's Value is turned into a Filter by Filter.GetFilterFromValue, and rows for
    ''' which that returns Nothing are skipped. Rows are appended to LstFilters, which, unlike
    ''' LstProfileReports in FillProfiles, is not cleared first.
    ''' </summary>
    Public Sub FillFilters()
        Try

            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    ' This inner handler rolls back and does not rethrow, so a read failure leaves
                    ' the rows added so far in LstFilters and raises no message.
                    Try
                        cmd.CommandText = "SELECT * FROM Filters"
                        logger.Trace(cmd.CommandText)
                        Dim RdrSelect As SQLiteDataReader = cmd.ExecuteReader

                        While RdrSelect.Read()
                            Dim rowID = RdrSelect("RowId")
                            Dim Title = RdrSelect("Title")
                            Dim filter As Filter = Filter.GetFilterFromValue(RdrSelect("Value"), filename)

                            If filter IsNot Nothing Then
                                ' The stored RowID marks the filter as existing, so SaveFilter and
                                ' SaveFilters send it to UpdateFilter rather than inserting a
                                ' duplicate row.
                                filter.RowID = rowID
                                filter.filename = filename
                                LstFilters.Add(filter)
                            End If

                        End While
                        RdrSelect.Close()

                        transaction.Commit()

                    Catch ex As Exception
                        transaction.Rollback()
                    End Try
                End Using
            End Using

        Catch ex As Exception
            Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites only the Value column of the row whose RowID matches. Title is left as it was.
    ''' </summary>
    Public Sub UpdateFilter(ByVal filter As Filter)
        Try

            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    Try
                        cmd.CommandText = "UPDATE Filters set Value = @FilterValue where RowID = '" & filter.RowID & "'"
                        logger.Trace(cmd.CommandText)
                        cmd.Parameters.Add(New SQLiteParameter("@FilterValue", filter.GetValue()))
                        cmd.ExecuteNonQuery()
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        Throw
                    End Try
                End Using
            End Using

        Catch ex As Exception
            ' Recognises SQLite corruption by the text of the exception message and shows a dialog
            ' in place of the usual MyError report. Messenger is notified in either case.
            If ex.Message.Contains("database disk image is malformed") Then
                QDAPI.Common.MyMsgBoxForAPI("Database disk image is malformed (corrupted). Please contact IXDAZA.", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Else
                Utility.MyError(ex, False)
            End If
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A RowID above zero means the row exists, so the work goes to UpdateFilter. Otherwise the
    ''' filter is inserted and its new RowID is read back inside the same transaction. For example,
    ''' if the highest row is 7, the insert usually gets 8, and Max(RowID) returns 8 into
    ''' filter.RowID.
    ''' </summary>
    Public Sub SaveFilter(ByVal filter As Filter)
        Try

            If filter.RowID > 0 Then
                UpdateFilter(filter)
                Exit Sub
            End If

            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    Try
                        cmd.CommandText = "INSERT INTO Filters (Title, Value) VALUES (@Title, @FilterValue)"
                        logger.Trace(cmd.CommandText)
                        cmd.Parameters.Add(New SQLiteParameter("@Title", filter.Name))
                        cmd.Parameters.Add(New SQLiteParameter("@FilterValue", filter.GetValue()))
                        cmd.ExecuteNonQuery()

                        cmd.CommandText = "SELECT Max(RowID) FROM Filters"
                        Dim RdrSelect As SQLiteDataReader = cmd.ExecuteReader
                        While RdrSelect.Read()
                            ' SQLite names an unaliased result column after its expression text,
                            ' which is why the column is read as "Max(RowID)".
                            filter.RowID = RdrSelect("Max(RowID)")
                        End While
                        RdrSelect.Close()

                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        Throw
                    End Try
                End Using
            End Using

        Catch ex As Exception
            Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A RowID of 0 inserts and any other value updates, so a negative RowID goes to UpdateFilter
    ''' here, while SaveFilter would insert it. Each filter opens, commits and closes on its own, so
    ''' a failure partway leaves the earlier filters saved.
    ''' </summary>
    Public Sub SaveFilters()

        For Each filter In LstFilters
            If filter.RowID = 0 Then
                SaveFilter(filter)
            Else
                UpdateFilter(filter)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Removes only the table row. The Filter object stays in LstFilters, and errors are logged
    ''' without a Messenger notice.
    ''' </summary>
    Public Sub DeleteFilter(ByVal filter As Filter)
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    Try
                        cmd.CommandText = "DELETE FROM Filters where RowID = '" & filter.RowID & "'"
                        logger.Trace(cmd.CommandText)
                        cmd.ExecuteNonQuery()
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        Throw
                    End Try
                End Using
            End Using

        Catch ex As Exception
            Utility.MyError(ex, False)
            Dim s = ex.ToString
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub
#End Region

#Region "Settings"

    ''' <summary>
    ''' Existing titles are read first so each Settings field can be sent as an UPDATE when its row
    ''' exists and as an INSERT when it does not. Fields whose value is Nothing are skipped, and
    ''' their stored rows keep their old value.
    ''' </summary>
    Public Sub SaveSettings()
        Try

            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    Try
                        Dim lstSettingsTitles As New List(Of String)
                        cmd.CommandText = "Select * from Settings"
                        Dim RdrSelect As SQLiteDataReader = cmd.ExecuteReader
                        While RdrSelect.Read()
                            lstSettingsTitles.Add(RdrSelect("Title"))
                        End While
                        RdrSelect.Close()

                        ' The field list comes from the Settings type itself, so only public
                        ' fields of Settings are saved.
                        For Each field As FieldInfo In (New Settings()).GetType().GetFields().ToList
                            Dim value = field.GetValue(Setting)

                            If value IsNot Nothing Then
                                If field.FieldType.Name.Contains("DateTime") Then
                                    ' A year of 1 means an unset date, such as DateTime.MinValue,
                                    ' and is stored as an empty string. FillSettings turns that
                                    ' back into MinValue. Other dates are stored as a Julian day
                                    ' written in invariant culture, so the decimal point does not
                                    ' depend on the machine's locale.
                                    If CDate(value).Year > 1 Then
                                        value = QDAPI.Common.JulianDayFromDateTime(CDate(value), 0).ToString(CultureInfo.InvariantCulture.NumberFormat)
                                    Else
                                        value = ""
                                    End If
                                End If

                                If lstSettingsTitles.Contains(field.Name) Then
                                    cmd.CommandText = "UPDATE Settings set Value = @Value where Title = @Title"
                                Else
                                    cmd.CommandText = "INSERT INTO Settings (Title, Value) VALUES (@Title, @Value)"
                                End If

                                cmd.Parameters.Add(New SQLiteParameter("@Value", value.ToString))
                                cmd.Parameters.Add(New SQLiteParameter("@Title", field.Name))
                                logger.Trace(cmd.CommandText)
                                cmd.ExecuteNonQuery()
                            End If
                        Next

                        transaction.Commit()

                    Catch ex As Exception
                        transaction.Rollback()
                        If ex.Message.Contains("database disk image is malformed") Then
                            QDAPI.Common.MyMsgBoxForAPI("Database disk image is malformed (corrupted). Please contact IXDAZA.", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                        ElseIf ex.Message.Contains("database is locked") Then
                            QDAPI.Common.MyMsgBoxForAPI("Database is locked. Please contact IXDAZA.", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                        Else
                            Utility.MyError(ex, False)
                        End If
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Utility.MyError(ex, False)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try

    End Sub

    ''' <summary>
    ''' For each row whose Title matches a Settings field, converts the stored text to the field's
    ''' type and assigns it to Setting. Rows with no matching field are ignored, and fields of other
    ''' types get the value as read.
    ''' </summary>
    Public Sub FillSettings()
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    Try
                        Dim lstFields As List(Of FieldInfo) = (New Settings()).GetType().GetFields().ToList
                        cmd.CommandText = "select * from settings"
                        Dim RdrSelect As SQLiteDataReader = cmd.ExecuteReader
                        While RdrSelect.Read()
                            Dim sTitle = RdrSelect("Title")
                            Dim value = RdrSelect("Value")
                            Dim field As FieldInfo = lstFields.FirstOrDefault(Function(x) x.Name = sTitle)
                            If field IsNot Nothing Then

                                Dim sTypeName As String = field.FieldType.Name
                                ' An empty date, or one that fails to parse as a Julian day,
                                ' becomes DateTime.MinValue, which mirrors how SaveSettings writes
                                ' unset dates.
                                If sTypeName.Contains("DateTime") Then
                                    Try
                                        If value = "" Then
                                            value = DateTime.MinValue
                                        Else
                                            value = QDAPI.Common.DateTimeFromJulianDay(Convert.ToDouble(value, CultureInfo.InvariantCulture.NumberFormat), 0)
                                        End If
                                    Catch ex As Exception
                                        Utility.MyError(value, ex, True)
                                        value = DateTime.MinValue
                                    End Try
                                ElseIf sTypeName = "Boolean" Then
                                    ' Only the exact text "True" gives True. This matches
                                    ' Boolean.ToString as written by SaveSettings, but "true" in
                                    ' lower case would load as False.
                                    value = (value = "True")
                                ElseIf sTypeName = "Int32" Then
                                    If value <> "" Then
                                        value = Convert.ToInt32(value)
                                    End If
                                End If

                                ' Assigns to Setting; fields with no row in the table keep
                                ' whatever Setting already held.
                                field.SetValue(Setting, value)
                            End If

                        End While
                        RdrSelect.Close()

                        transaction.Commit()

                    Catch ex As Exception
                        transaction.Rollback()
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Utility.MyError(ex, False)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try

    End Sub
#End Region


#Region "Profiles Reports and Labels"

    ''' <summary>
    ''' Clears and reloads LstProfileReports, so repeated calls do not duplicate entries. As in
    ''' FillFilters, a read failure is rolled back and not rethrown.
    ''' </summary>
    Public Sub FillProfiles()
        Try
            LstProfileReports.Clear()
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    Try
                        cmd.CommandText = "select * from ProfileReport"
                        Dim RdrSelect As SQLiteDataReader = cmd.ExecuteReader
                        While RdrSelect.Read()
                            Dim name = RdrSelect("Name")
                            ' This local filename holds the row's FilePath and hides the
                            ' class-level filename used by the other fill methods for the rest of
                            ' this method.
                            Dim filename = RdrSelect("FilePath")

                            Dim p As New ProfileReport
                            p.Name = name
                            p.Filename = filename
                            p.RowID = Convert.ToInt32(RdrSelect("RowID"))
                            LstProfileReports.Add(p)

                        End While

                        RdrSelect.Close()

                        transaction.Commit()

                    Catch ex As Exception
                        transaction.Rollback()
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Utility.MyError(ex, False)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' After the insert, the row with the highest rowID is read back in the same transaction and
    ''' appended to LstProfileReports with its RowID, so the list matches the table without a full
    ''' reload.
    ''' </summary>
    Public Sub SaveProfile(ByVal name As String, ByVal filepath As String)
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using transaction As SQLiteTransaction = Connection.BeginTransaction
                Using cmd As New SQLiteCommand(Connection)
                    Try
                        cmd.CommandText = "insert into ProfileReport (Name, FilePath) VALUES (@Name, @FilePath)"
                        cmd.Parameters.Add(New SQLiteParameter("@Name", name))
                        cmd.Parameters.Add(New SQLiteParameter("@FilePath", filepath))
                        logger.Trace(cmd.CommandText)
                        cmd.ExecuteNonQuery()
                        cmd.CommandText = "select * from ProfileReport where rowID = (SELECT MAX(rowID)  FROM ProfileReport)"
                        Dim RdrSelect As SQLiteDataReader = cmd.ExecuteReader
                        If RdrSelect.Read() Then

                            Dim newname = RdrSelect("Name")
                            Dim newfilename = RdrSelect("FilePath")

                            Dim p As New ProfileReport
                            p.Name = newname
                            p.Filename = newfilename
                            p.RowID = Convert.ToInt32(RdrSelect("RowID"))
                            LstProfileReports.Add(p)
                        End If
                        RdrSelect.Close()

                        transaction.Commit()

                    Catch ex As Exception
                        transaction.Rollback()
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Utility.MyError(ex, False)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the row without a transaction and leaves LstProfileReports unchanged, so
    ''' FillProfiles must be called to bring the list back in line with the table.
    ''' </summary>
    Public Sub DeleteProfile(ByVal rowid As Integer)
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()

            Using cmd As New SQLiteCommand(Connection)
                cmd.CommandText = "delete from ProfileReport where rowid = '" & rowid & "'"
                logger.Trace(cmd.CommandText)
                cmd.ExecuteNonQuery()
            End Using

        Catch ex As Exception
            Utility.MyError(ex, False)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub


#End Region


End Class
