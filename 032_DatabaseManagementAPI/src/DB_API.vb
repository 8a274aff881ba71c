' Loads and saves the column definitions, sheet settings and free-field values of a workbook held
' in a SQLite file, going through the shared Connection and the LstColumns list. FillColumns must
' run before GetFFs and GetDBRows, because both match stored values against the RowIDs in
' LstColumns. The save, update and delete methods take an optional command. Without one, they open
' the connection, run their own transaction and close the connection afterwards. With one, they
' run on the caller's command and leave the connection open, so several writes can share one
' caller-managed connection.
Imports MelneRia
Imports LorsaTroLib
Imports LorsaTroAPI
Imports System.Data.SQLite
Imports QDAPI.Common

Partial Public Class DB_API
    ''' <summary>
    ''' Shared by every method. Methods that run without a caller's command open it on demand and
    ''' close it again in their Finally blocks.
    ''' </summary>
    Public Connection As SQLiteConnection
    ''' <summary>
    ''' Cache of column definitions rebuilt by FillColumns. GetFFs and GetDBRows read it to find out
    ''' how each stored value should be typed and which values belong to free-field columns.
    ''' </summary>
    Public LstColumns As Columns
    ''' <summary>
    ''' Passed to every Column, FreeField, DatabaseRow and WorkbookInfo built here, so each object
    ''' carries the file it was read from.
    ''' </summary>
    Private filename As String

    ''' <summary>
    ''' Rebuilds LstColumns from every row of XTendedFieldNames. A row that fails to convert is
    ''' logged and skipped, because the Add call comes last in the per-row Try, while the rest of
    ''' the rows still load.
    ''' </summary>
    Public Sub FillColumns()
        Try
            If Connection.State <> ConnectionState.Open Then
                Connection.Open()
            End If

            ' Cleared before reading, so on a failed query LstColumns ends up empty rather than
            ' holding stale columns.
            LstColumns.Clear()

            Using transaction As SQLiteTransaction = Connection.BeginTransaction()
                Using command As New SQLiteCommand(Connection)
                    Try
                        command.CommandText = "SELECT * FROM XTendedFieldNames"
                        logger.Trace(command.CommandText)
                        Dim reader As SQLiteDataReader = command.ExecuteReader()
                        While reader.Read()
                            Try
                                Dim newColumn = New Column(filename)
                                newColumn.Mnemonic = reader("InternalFieldName").ToString()
                                newColumn.FirstHeader = reader("DisplayedFieldName").ToString()
                                newColumn.Formula = reader("Formula").ToString()
                                newColumn.WhichTotalEnum = CType(CInt(reader("WhichTotal")), WhichTotal)
                                newColumn.DefaultValueNumericField = reader("DefaultValueNumericField")
                                newColumn.DefaultValueTextField = CType(reader("DefaultValueTextField"), String)
                                newColumn.ListBoxData = CType(reader("ListBoxData"), String)
                                newColumn.ParentColumn = CType(reader("ParentColumn"), String)
                                ' A stored colour of 0 means no colour was set, so the Column
                                ' keeps its own default. FontName, FontSize and the foreground
                                ' colour follow the same pattern with an empty string or a
                                ' non-positive size.
                                Dim BackColor As Integer = Convert.ToInt32(reader("BackColor"))
                                If (BackColor <> 0) Then
                                    newColumn.Color = BackColor
                                End If
                                Dim ForeColor As Integer = Convert.ToInt32(reader("ForeColor"))
                                If (ForeColor <> 0) Then
                                    newColumn.FontColor = ForeColor
                                End If
                                Dim fonname = reader("FontName")
                                If fonname <> "" Then
                                    newColumn.FontFamily = CStr(fonname)
                                End If
                                ' Parsed with the invariant culture so that a stored "10.5" reads
                                ' as ten and a half whatever the user's decimal separator is.
                                Dim fontsize As Double = Convert.ToDouble(reader("FontSize"), Globalization.CultureInfo.InvariantCulture.NumberFormat)
                                If fontsize > 0 Then
                                    newColumn.FontSize = fontsize
                                End If
                                ' Each flag is true only when the stored value equals "1". Any
                                ' other value, such as "0" or "true", gives False.
                                Dim bold As Boolean = reader("Bold") = "1"
                                newColumn.Bold = bold
                                Dim itelic As Boolean = reader("itelic") = "1"
                                newColumn.Italic = itelic
                                Dim underline As Boolean = reader("underline") = "1"
                                newColumn.Underline = underline
                                Dim strike As Boolean = reader("strike") = "1"
                                newColumn.Strike = strike
                                Dim RowID As Integer = reader("RowID")
                                newColumn.RowID = RowID
                                Dim UseWhat As Integer = reader("UseWhat")
                                newColumn.UseWhatEnum = CType(UseWhat, UseWhat)
                                newColumn.IsFreeField = reader("IsFreeField").ToString() = "1"
                                newColumn.IsIdentifier = reader("IsIdentifier").ToString() = "1"
                                newColumn.IsVisible = reader("Visible").ToString() = "1"
                                newColumn.ReadWrite = Convert.ToInt32(reader("EntryAllowed"))
                                newColumn.Width = CInt(reader("Width"))
                                newColumn.FieldSize = CInt(reader("FieldSize"))
                                newColumn.Position = CInt(reader("PositionOfField"))
                                newColumn.DoNotWordWrap = CBool(reader("DoNotWordWrap"))
                                newColumn.BelongsToID = Convert.ToInt32(reader("BelongsToID"))
                                newColumn.IDToShow = Convert.ToInt32(reader("IDToShow"))
                                Dim align As Integer = Convert.ToInt32(reader("HAlign"))
                                newColumn.NumberFormat = reader("NumberFormat").ToString()
                                newColumn.Alignment = CType(align, Alignment)
                                ' Columns are added in the order the table returns its rows, not
                                ' sorted by Position.
                                LstColumns.Add(newColumn)
                            Catch ex As Exception
                                MyError(ex, False)
                            End Try
                        End While
                        reader.Close()
                        ' The transaction only reads, so committing here simply ends it. The
                        ' reader is closed first so the commit is not blocked by an open reader.
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        MyError(ex, False)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            MyError(ex, False)
            ' Only failures outside the query reach this handler, for example a connection that
            ' cannot be opened. They are also broadcast as an "error" message.
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString())
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Reads every row of XtendedTableValues into one WorkbookInfo per sheet. Each is added
    ''' together with a new MyWorkbookView. Unlike FillColumns, there is no per-row Try here, so the
    ''' first row that fails to convert ends the loop. The infos gathered up to that point are still
    ''' returned.
    ''' </summary>
    Public Function FillTables() As WorkbookInfos
        Dim lstInfos As New WorkbookInfos()
        Try

            If Connection.State <> ConnectionState.Open Then
                Connection.Open()
            End If
            Using transaction As SQLiteTransaction = Connection.BeginTransaction()
                Using command As New SQLiteCommand(Connection)
                    Try
                        command.CommandText = "SELECT * FROM XtendedTableValues"
                        logger.Trace(command.CommandText)
                        Dim reader As SQLiteDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim BelongsToID As Integer = Convert.ToInt32(reader("BelongsToID"))
                            Dim Color As Integer = Convert.ToInt32(reader("Color"))
                            Dim Belongsto As String = Convert.ToString(reader("Belongsto"))
                            Dim Tabposition As Integer = Convert.ToInt32(reader("Tabposition"))
                            Dim ParentTabId As Integer = Convert.ToInt32(reader("ParentTabId"))
                            Dim Zoom As Integer = Convert.ToInt32(reader("Zoom"))
                            Dim FreezeColumn As Integer = Convert.ToInt32(reader("FreezeColumn"))
                            Dim FreezeRow As Integer = Convert.ToInt32(reader("FreezeRow"))
                            Dim SortColumn As Integer = Convert.ToInt32(reader("SortColumn"))
                            Dim SortOrder As Integer = Convert.ToInt32(reader("SortOrder"))
                            ' The argument order must match the WorkbookInfo constructor. Colour
                            ' comes after the tab position here, not in the order the columns were
                            ' read.
                            Dim stdwsh As New WorkbookInfo(filename, BelongsToID, Belongsto, Tabposition, Color, ParentTabId, Zoom, FreezeColumn, FreezeRow, SortColumn, SortOrder)
                            lstInfos.Add(New MyWorkbookView, stdwsh)
                        End While
                        reader.Close()
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        MyError(ex, False)
                    End Try
                End Using
            End Using


        Catch ex As Exception
            MyError(ex, False)
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try

        Return lstInfos
    End Function

    ''' <summary>
    ''' Writes the text properties of an existing column through the UPDATE statement that Settings
    ''' builds for col. When cmd2 is given, the caller owns that command and the connection, so
    ''' neither is disposed or closed here.
    ''' </summary>
    Public Sub UpdateColumnToDB(col As Column, Optional cmd2 As SQLiteCommand = Nothing)
        Dim cmd As SQLiteCommand
        Try
            ' Only a Closed state triggers Open here, while the other methods check for any state
            ' other than Open.
            If Connection.State = ConnectionState.Closed Then
                Connection.Open()
            End If

            Using tr As SQLiteTransaction = Connection.BeginTransaction()
                Try
                    If cmd2 Is Nothing Then
                        cmd = Connection.CreateCommand()
                    Else
                        cmd = cmd2
                    End If

                    cmd.CommandText = Settings.GetColumnUpdateCommandText(col)
                    ' Clearing is needed because a borrowed command may still hold parameters from
                    ' an earlier call. Duplicate names would otherwise reach the statement.
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add(New SQLiteParameter("@Formula", col.Formula))
                    cmd.Parameters.Add(New SQLiteParameter("@ParentColumn", col.ParentColumn))
                    cmd.Parameters.Add(New SQLiteParameter("@Mnemonic", col.Mnemonic))
                    cmd.Parameters.Add(New SQLiteParameter("@FirstHeaderAll", col.FirstHeaderAll))
                    cmd.Parameters.Add(New SQLiteParameter("@ListBoxData", col.ListBoxData))
                    cmd.Parameters.Add(New SQLiteParameter("@DefaultValueTextField", col.DefaultValueTextField))
                    logger.Trace(cmd.CommandText)
                    cmd.ExecuteNonQuery()
                    tr.Commit()
                Catch ex As Exception
                    tr.Rollback()
                    ' A failed update is rolled back and shown to the user as a message box. It is
                    ' not logged through MyError.
                    MyMsgBoxForAPI(MainMessageError, MsgBoxStyle.Exclamation, "", Nothing)
                End Try
            End Using
        Catch ex As Exception
            MyError(ex, False)
        Finally
            If cmd2 Is Nothing Then
                If cmd IsNot Nothing Then cmd.Dispose()
                If Connection.State = ConnectionState.Open Then
                    Connection.Close()
                End If
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Inserts col through the INSERT statement from Settings, then reads the highest RowID back
    ''' into col.RowID, and finally records a permission for the column's table. When cmd2 is given,
    ''' no connection is opened and no transaction is started, so the insert runs inside whatever
    ''' state the caller set up.
    ''' </summary>
    Public Sub SaveColumnToDB(col As Column, Optional cmd2 As SQLiteCommand = Nothing)

        Try
            Dim cmd As SQLiteCommand
            Dim tr As SQLiteTransaction
            If cmd2 Is Nothing AndAlso Connection.State <> ConnectionState.Open Then
                Connection.Open()
            End If

            Try
                If cmd2 Is Nothing Then
                    cmd = Connection.CreateCommand()
                    tr = Connection.BeginTransaction()
                Else
                    cmd = cmd2
                End If

                ' The parameter set matches the one in UpdateColumnToDB, so the statements built
                ' by Settings must use the same six names.
                cmd.CommandText = Settings.GetColumnInsertCommandText(col)
                cmd.Parameters.Clear()
                cmd.Parameters.Add(New SQLiteParameter("@Formula", col.Formula))
                cmd.Parameters.Add(New SQLiteParameter("@ParentColumn", col.ParentColumn))
                cmd.Parameters.Add(New SQLiteParameter("@Mnemonic", col.Mnemonic))
                cmd.Parameters.Add(New SQLiteParameter("@ListBoxData", col.ListBoxData))
                cmd.Parameters.Add(New SQLiteParameter("@FirstHeaderAll", col.FirstHeaderAll))
                cmd.Parameters.Add(New SQLiteParameter("@DefaultValueTextField", col.DefaultValueTextField))

                logger.Trace(cmd.CommandText)
                cmd.ExecuteNonQuery()
                If tr IsNot Nothing Then tr.Commit()

            Catch ex As Exception
                If tr IsNot Nothing Then tr.Rollback()
                MyMsgBoxForAPI(MainMessageError, MsgBoxStyle.Exclamation, "", Nothing)
                If cmd2 Is Nothing AndAlso cmd IsNot Nothing Then cmd.Dispose()
                ' Setting cmd to Nothing after a failed insert makes the RowID lookup below skip,
                ' so col keeps its previous RowID.
                cmd = Nothing
            End Try

            If cmd IsNot Nothing Then
                ' Takes the largest RowID as the new row's ID. This holds only while the table's
                ' newest insert has the highest RowID. For example, after rows 1 to 7 exist, an
                ' insert that gets RowID 8 sets col.RowID to 8.
                cmd.CommandText = "SELECT Max(RowID) FROM XTendedFieldNames"
                Dim reader As SQLiteDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ' The reader column is named after the expression text, hence "Max(RowID)" as
                    ' the key.
                    col.RowID = CInt(reader("Max(RowID)"))
                End While
                reader.Close()
                If cmd2 Is Nothing Then cmd.Dispose()
            End If


        Catch ex As Exception
            MyError(ex, False)
        Finally
            If cmd2 Is Nothing AndAlso Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
        Try
            ' Runs after the Finally block, so without cmd2 the connection has already been closed
            ' at this point. Its failures are logged separately and do not undo the insert.
            SavePermission(col.BelongsToID.ToString, "TRUE", cmd2)
        Catch ex As Exception
            MyError(ex, False)
        End Try

    End Sub


    ''' <summary>
    ''' Removes every column definition of one table. It runs on the caller's command, with no
    ''' transaction or connection handling of its own, so atomicity depends on the caller.
    ''' </summary>
    Public Sub DeleteColumnsFromDB(BelongsToID As Integer, Optional cmd As SQLiteCommand = Nothing)
        Dim qry As String
        Try


            ' The ID is written into the SQL as a quoted literal, so the condition reads, for
            ' example, BelongsToID = '12'.
            qry = "delete from XTendedFieldNames where " & _
                        "BelongsToID = '" & BelongsToID & "'"

            cmd.CommandText = qry
            logger.Trace(cmd.CommandText)
            cmd.ExecuteNonQuery()


        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' Same pattern as DeleteColumnsFromDB, but it clears the stored cell values of the table from
    ''' XtendedFieldValues.
    ''' </summary>
    Public Sub DeleteTableValuesFromDB(BelongsToID As Integer, Optional cmd As SQLiteCommand = Nothing)
        Dim qry As String
        Try


            qry = "delete from XtendedFieldValues where " & _
                        "BelongsToID = '" & BelongsToID & "'"

            cmd.CommandText = qry
            logger.Trace(cmd.CommandText)
            cmd.ExecuteNonQuery()


        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' Deletes one column definition by its RowID, either inside its own transaction or on the
    ''' caller's command.
    ''' </summary>
    Public Sub DeleteColumnFromDB(col As Column, Optional cmd2 As SQLiteCommand = Nothing)

        Dim qry As String
        Try
            ' The connection is opened even when cmd2 is given, but it is closed in Finally only
            ' when cmd2 is absent.
            If Connection.State <> ConnectionState.Open Then
                Connection.Open()
            End If
            If cmd2 Is Nothing Then

                Using transaction As SQLiteTransaction = Connection.BeginTransaction()
                    Using command As New SQLiteCommand(Connection)
                        Try

                            qry = "DELETE FROM XtendedFieldNames WHERE " & _
                                "ROWID = '" & col.RowID & "'"

                            command.CommandText = qry
                            logger.Trace(command.CommandText)
                            command.ExecuteNonQuery()
                            transaction.Commit()
                        Catch ex As Exception
                            transaction.Rollback()
                            MyError(ex, False)
                        End Try
                    End Using
                End Using
            Else
                qry = "DELETE FROM XtendedFieldNames WHERE " & _
               "ROWID = '" & col.RowID & "'"

                cmd2.CommandText = qry
                logger.Trace(cmd2.CommandText)
                cmd2.ExecuteNonQuery()
                ' The borrowed command is disposed here, so the caller cannot run anything else on
                ' it after this call.
                cmd2.Dispose()
            End If


        Catch ex As Exception
            MyError(ex, False)
        Finally

            If cmd2 Is Nothing AndAlso Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Joins the items with the current culture's list separator. Each item gets a separator in
    ''' front, and the leading ones are trimmed afterwards. With ";" and {"a","b"}, this builds
    ''' ";a;b" and returns "a;b". Leading empty items disappear in the trim too, so {"","a"} gives
    ''' "a". An empty list returns "".
    ''' </summary>
    Public Shared Function GetValidationList(lst As List(Of String)) As String
        Dim str As String = ""
        Try
            For Each itm In lst
                str &= My.Application.Culture.TextInfo.ListSeparator & itm
            Next
            str = str.TrimStart(My.Application.Culture.TextInfo.ListSeparator)
        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Same join, but for a comma-separated string. Empty pieces are dropped by the split, so with
    ''' ";" as separator, "a,,b" gives "a;b".
    ''' </summary>
    Public Shared Function GetValidationList(lst As String) As String
        Dim str As String = ""
        Try

            Dim liste() As String = lst.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)
            For Each itm In liste
                str &= My.Application.Culture.TextInfo.ListSeparator & itm
            Next
            str = str.TrimStart(My.Application.Culture.TextInfo.ListSeparator)

        Catch ex As Exception
            MyError(ex, False)
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Returns the rows of a free table, built from its stored field values grouped by GUID. Lists
    ''' for positive IDs are cached in dictFreeTables. When refresh is set for an ID already cached,
    ''' the new list is returned, but the stored entry is left as it was.
    ''' </summary>
    Public Function GetDBRows(BelongsTOID As Integer, Optional refresh As Boolean = False) As List(Of IDatabaseRow)
        If Not refresh AndAlso BelongsTOID > 0 AndAlso dictFreeTables.ContainsKey(BelongsTOID) Then

            Return dictFreeTables(BelongsTOID)
        End If
        Dim lstrows As New List(Of IDatabaseRow)
        Try
            Dim ffRows As List(Of FreeField)
            ffRows = GetFFs(BelongsTOID, False)
            ' Depends on LstColumns having been filled. Values whose rowIDInNames matches no
            ' free-field column of this table are left out of the rows.
            Dim columnsIDInDB = (From c In LstColumns Where c.IsFreeField AndAlso c.BelongsToID = BelongsTOID Select c.RowID).ToList
            Dim freerows = From ff In ffRows Group ff By Key = ff.Guid Into Group
            For Each grp In freerows
                ' A row's BelongsToID and ParentGUID come from its first value. Every value in a
                ' GUID group is expected to share them.
                Dim freerow = grp.Group.ElementAt(0)
                Dim dbRow As New DatabaseRow(filename)
                dbRow.BelongsToID = freerow.belongsToID
                dbRow.Guid = grp.Key
                dbRow.GUIDParent = freerow.ParentGUID
                For Each ff In grp.Group
                    If columnsIDInDB.Contains(ff.rowIDInNames) Then
                        dbRow.LstFreeFields.Add(ff)
                    End If
                Next
                ' The row is added even when none of its values passed the column filter, so it
                ' can have an empty LstFreeFields.
                lstrows.Add(dbRow)

            Next
        Catch ex As Exception
            logger.Trace(BelongsTOID)
            MyError(ex, False)
        End Try
        ' Lists gathered before an exception are cached as well, so a partial result stays cached
        ' until a refresh call.
        If BelongsTOID > 0 AndAlso Not dictFreeTables.ContainsKey(BelongsTOID) Then dictFreeTables.Add(BelongsTOID, lstrows)
        Return lstrows
    End Function
    ''' <summary>
    ''' Reads the stored values of one table from XtendedFieldValues, one FreeField per row. When
    ''' layers is set, only rows with a ParentGUID above 0 are returned.
    ''' </summary>
    Public Function GetFFs(BelongsTOID As Integer, Optional layers As Boolean = False) As List(Of FreeField)
        Dim freefields As New List(Of FreeField)
        Try


            If Connection.State <> ConnectionState.Open Then
                Connection.Open()
            End If
            Dim cplmt As String = ""
            If layers Then
                cplmt = " and ParentGUID > 0"
            End If
            Using transaction As SQLiteTransaction = Connection.BeginTransaction()
                Using command As New SQLiteCommand(Connection)
                    Try
                        command.CommandText = "SELECT * FROM XtendedFieldValues where " & _
                    "BelongsTOID = '" & BelongsTOID & "'" & cplmt
                        logger.Trace(command.CommandText)
                        Dim reader As SQLiteDataReader = command.ExecuteReader()
                        While reader.Read()
                            Try
                                Dim ff As New FreeField(filename)
                                ff.rowIDInNames = CInt(reader("rowIDInNames"))
                                Dim pguid As String = reader("ParentGUID")
                                ff.ParentGUID = pguid
                                ff.Guid = reader("GUID")
                                Dim bel As Integer = CInt(reader("BelongsToID"))
                                ff.belongsToID = bel
                                ff.id = reader("RowID")
                                Dim numVal = reader("NumericValue")
                                Dim textVal = reader("TextValue")
                                ' The column definition decides how the value is typed, so
                                ' LstColumns must already be filled. Otherwise every value falls
                                ' back to the check on the numeric value further down.
                                Dim col = (From c In LstColumns Where c.RowID = ff.rowIDInNames).FirstOrDefault

                                Try
                                    If col IsNot Nothing Then

                                        If col.UseWhatEnum = UseWhat.NoUseWhat OrElse col.UseWhatEnum = UseWhat.datum Then
                                            ' Columns with no kind or with the datum kind hold
                                            ' their value in NumericValue, parsed with the
                                            ' invariant culture. Every other kind uses TextValue.
                                            ff.data = Convert.ToDouble(numVal, Globalization.CultureInfo.InvariantCulture.NumberFormat)
                                        Else
                                            ff.data = textVal
                                        End If
                                    Else
                                        ' Without a matching column, a positive NumericValue is
                                        ' taken as the data. For example, 3.5 gives 3.5, while 0
                                        ' falls back to TextValue.
                                        If numVal > 0 Then
                                            ff.data = numVal
                                        Else
                                            ff.data = textVal
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' A value that cannot be converted is logged, and the
                                    ' FreeField is still added with its data left unset.
                                    MyError(ex, False)
                                End Try
                                freefields.Add(ff)
                            Catch ex As Exception
                                ' A failure reading the ID or GUID fields skips only that row.
                                ' Later rows are still read.
                                MyError(ex, False)
                            End Try
                        End While
                        reader.Close()
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        MyError(ex, False)
                    End Try
                End Using
            End Using

        Catch ex As Exception
            MyError(ex, False)
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
        Return freefields
    End Function


End Class
