' Persists spreadsheet-style metadata in SQLite: column definitions, sheet records, field-value
' parent links, estimate lookups, the schema version check, and macro or embedded-file blobs in
' the Environ table. Most members open the shared Connection themselves, do their work in one
' transaction, commit or roll back, and close the connection in Finally, so callers need not open
' it first. The in-memory collections LstColumns, LstWorkBooks, LstFilters and dictFreeTables are
' changed together with the rows they mirror. Errors in the upper members are mostly reported
' through MyError or a message box rather than thrown, while the Environ file extraction throws
' QDAPIException. Environ records are keyed by the prefix "#MACRO#_" or "#FILETO#_" plus an ID and
' use ProgressStatementItBelongs = 0.
Imports System.IO
Imports System.Data.SQLite
Imports System.Security.AccessControl
Imports System.Windows.Forms
Imports QDAPI
Imports System.Data.Common
Imports System.ComponentModel

Partial Public Class DB_API

#Region "Columns"
    ''' <summary>
    ''' Brings the stored columns of one sheet in line with colsManagement. Entries that match a
    ''' cached column update its row, and unmatched entries are inserted as new hidden columns.
    ''' Every stored column of the sheet whose Mnemonic is missing from the list is deleted along
    ''' with its field values. The sheet comes from the first entry, so all entries should share one
    ''' BelongsToID. An empty list throws at First inside the transaction, which is rolled back and
    ''' reported, and the method returns False. It returns True only when a column was deleted and
    ''' the commit succeeded.
    ''' </summary>
    Public Function UpdateColumns(ByVal colsManagement As List(Of ColumnVM)) As Boolean
        Dim deletedColumns As Boolean = False
        Try
            Dim deleteCols As New List(Of Column)
            Dim addedCols As New List(Of Column)
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using trans As SQLite.SQLiteTransaction = Connection.BeginTransaction
                Using Command As New SQLiteCommand(Connection)
                    Try
                        For Each colManagement In colsManagement
                            ' Matching needs both Mnemonic and BelongsToID, so the same mnemonic
                            ' on two sheets counts as two separate columns.
                            Dim col = LstColumns.FirstOrDefault(Function(x) x.Mnemonic = colManagement.Mnemonic AndAlso x.BelongsToID = colManagement.BelongsToID)
                            If Not col Is Nothing Then
                                ' update column
                                If col.FirstHeader = "ArrowIndent" Then
                                    ' An "ArrowIndent" column is left unchanged in memory and in
                                    ' the database. It still survives the deletion pass below only
                                    ' if its Mnemonic appears in colsManagement.
                                    Continue For
                                End If
                                ' The cached column is changed before the SQL is built, so the
                                ' command text and parameters carry the new values. The rollback
                                ' handler below restores only deleted and added columns.
                                col.UpdateFromColumnVM(colManagement)
                                Command.CommandText = Settings.GetColumnUpdateCommandText(col)
                                ' One Command object serves every iteration, so the parameters
                                ' from the previous row must be cleared before the new ones are
                                ' added.
                                Command.Parameters.Clear()
                                Command.Parameters.Add(New SQLiteParameter("@Formula", col.Formula))
                                Command.Parameters.Add(New SQLiteParameter("@ParentColumn", col.ParentColumn))
                                Command.Parameters.Add(New SQLiteParameter("@Mnemonic", col.Mnemonic))
                                Command.Parameters.Add(New SQLiteParameter("@FirstHeaderAll", col.FirstHeaderAll))
                                Command.Parameters.Add(New SQLiteParameter("@DefaultValueTextField", col.DefaultValueTextField))

                                Command.Parameters.Add(New SQLiteParameter("@ListBoxData", col.ListBoxData))
                                logger.Trace(Command.CommandText)
                                Command.ExecuteNonQuery()
                            Else
                                ' neue spalte einfügen
                                Dim col1 As New Column(filename, colManagement)
                                ' New columns start hidden regardless of what the view model
                                ' holds.
                                col1.IsVisible = False
                                Command.CommandText = Settings.GetColumnInsertCommandText(col1)
                                Command.Parameters.Clear()
                                Command.Parameters.Add(New SQLiteParameter("@Formula", col1.Formula))
                                Command.Parameters.Add(New SQLiteParameter("@ParentColumn", col1.ParentColumn))
                                Command.Parameters.Add(New SQLiteParameter("@Mnemonic", col1.Mnemonic))
                                Command.Parameters.Add(New SQLiteParameter("@FirstHeaderAll", col1.FirstHeaderAll))
                                Command.Parameters.Add(New SQLiteParameter("@DefaultValueTextField", col1.DefaultValueTextField))

                                Command.Parameters.Add(New SQLiteParameter("@ListBoxData", col1.ListBoxData))
                                logger.Trace(Command.CommandText)
                                Command.ExecuteNonQuery()
                                ' The highest RowID is read back to learn the key of the row just
                                ' inserted. The new value is written to both the column and
                                ' colManagement, so the caller sees the assigned ID.
                                Command.CommandText = "SELECT Max(RowID) FROM XTendedFieldNames"
                                Dim reader As SQLiteDataReader = Command.ExecuteReader
                                While (reader.Read())
                                    col1.RowID = CInt(reader("Max(RowID)"))
                                    colManagement.RowID = col1.RowID
                                End While
                                reader.Close()
                                ' The new column goes into LstColumns at once so the deletion pass
                                ' below sees it as existing. It is also tracked in addedCols so it
                                ' can be removed again on rollback.
                                LstColumns.Add(col1)
                                addedCols.Add(col1)
                            End If
                        Next
                        ' The loop runs over a ToList copy, because LstColumns is changed inside
                        ' it.
                        For Each col In Columns.LstColumns(colsManagement.First.BelongsToID, filename).ToList
                            ' Confirmation here checks only Mnemonic. For example, with stored
                            ' columns A, B and C and a list of A, C and D, column D is inserted
                            ' above and column B is removed here.
                            Dim cntConfirmedColumns As Integer = colsManagement.Where(Function(x) x.Mnemonic = col.Mnemonic).Count

                            If cntConfirmedColumns = 0 Then
                                deletedColumns = True
                                deleteCols.Add(col)
                                LstColumns.Remove(col)
                                ' Both deletes run on the same Command, so they belong to the open
                                ' transaction and roll back with it.
                                DeleteColumnFromDB(col, Command)
                                DeleteFFFromColumn(col, Command)
                            End If
                        Next
                        trans.Commit()
                    Catch ex As Exception
                        ' After the rollback, deleted columns are put back into LstColumns and
                        ' inserted ones are taken out. deleteCols is then cleared, so the filter
                        ' and numbering cleanup after the transaction does nothing, and the method
                        ' returns False.
                        trans.Rollback()
                        For Each dc In deleteCols
                            If Not LstColumns.Contains(dc) Then LstColumns.Add(dc)
                        Next
                        For Each ac In addedCols
                            LstColumns.Remove(ac)
                        Next
                        deleteCols.Clear()
                        deletedColumns = False
                        Common.MyMsgBoxForAPI(MainMessageError, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    End Try
                End Using
            End Using
            ' The connection is closed before the post-commit cleanup. The cleanup works on the
            ' in-memory filters and numbering fields.
            Connection.Close()
            Dim filters As IEnumerable(Of Filter)
            For Each deleteCol In deleteCols
                ' Finds every filter that has a condition on the deleted column, matched by RowID.
                filters = LstFilters.Where(Function(x) x.ColumnFilters.FirstOrDefault(Function(y) (y.Col.RowID = deleteCol.RowID)) IsNot Nothing)
                For Each itemFilter In filters.ToList
                    ' A filter whose only condition is on this column is removed entirely.
                    ' Otherwise only that column's condition is removed. Both happen through
                    ' messenger notifications, and iterating a ToList copy lets the handlers
                    ' change LstFilters.
                    If itemFilter.ColumnFilters.Count = 1 Then
                        Messenger.sharedMessage.NotifyMessage("DeleteFilter", itemFilter)
                    Else
                        Dim column = itemFilter.ColumnFilters.FirstOrDefault(Function(x) x.Col.RowID = deleteCol.RowID)
                        Dim message As New KeyValuePair(Of Filter, ColumnFilter)(itemFilter, column)
                        Messenger.sharedMessage.NotifyMessage("DeleteColumnFilter", message)
                    End If
                Next
                ' prefix, suffix, firstNext and secondNext hold column RowIDs for the numbering
                ' rule, with -1 meaning unused. Each slot that pointed at the deleted column is
                ' cleared, its Long companion is reset to 0, and the numbering is saved once for
                ' each such column.
                If ColumnHasNumberingRule(deleteCol) Then

                    If prefix = deleteCol.RowID Then
                        prefix = -1
                        prefixLong = 0
                    End If
                    If suffix = deleteCol.RowID Then
                        suffix = -1
                        suffixLong = 0
                    End If
                    If firstNext = deleteCol.RowID Then
                        firstNext = -1
                        firstNextLong = 0
                    End If
                    If secondNext = deleteCol.RowID Then
                        secondNext = -1
                        secondNextLong = 0
                    End If
                    SaveNumbering()
                End If
            Next

        Catch ex As Exception
            MelneRia.Utility.MyError(ex, False)

        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
        Return deletedColumns
    End Function
#End Region

#Region "LstWorkBooks"
    ''' <summary>
    ''' Makes the stored sheets match wbsToSave in one transaction. Sheets missing from the list
    ''' lose their columns, table values, extended-table record, free-table entry and permission.
    ''' New sheets are inserted with a default identifier column. Existing sheets are updated only
    ''' when something relevant changed. A failure rolls back the database and shows the generic
    ''' error message.
    ''' </summary>
    Public Sub SaveInfos(ByVal wbsToSave As List(Of WorkbookInfo))
        Try
            logger.Trace("")
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using trans As SQLite.SQLiteTransaction = Connection.BeginTransaction
                Using Command As New SQLiteCommand(Connection)
                    Try
                        Dim infosToDelete = New List(Of WorkbookInfo)
                        For Each info In LstWorkBooks.Values
                            ' A stored sheet with a nonzero BelongsToID is matched by ID. A stored
                            ' sheet whose ID is 0 is matched by its BelongsTo name instead.
                            If Not wbsToSave.FirstOrDefault(Function(x) If(info.BelongsToID <> 0, x.BelongsToID = info.BelongsToID, x.BelongsTo = info.BelongsTo)) Is Nothing Then
                                Continue For
                            End If

                            ' The column list is copied with ToList first, because removing from
                            ' LstColumns while enumerating the Where query would fail.
                            Dim colsToDelete = LstColumns.Where(Function(x) x.BelongsToID = info.BelongsToID).ToList
                            For Each col In colsToDelete
                                LstColumns.Remove(col)
                            Next
                            DeleteXtendedTableValue(info.BelongsToID, Command)
                            DeleteColumnsFromDB(info.BelongsToID, Command)
                            DeleteTableValuesFromDB(info.BelongsToID, Command)
                            dictFreeTables.Remove(info.BelongsToID)
                            DeletePermission(info.BelongsToID.ToString, Command)
                            infosToDelete.Add(info)
                        Next
                        ' Removal waits until after the loop, because removing entries from
                        ' LstWorkBooks while enumerating its Values would throw. The key is found
                        ' by reference equality on the stored info.
                        For Each info In infosToDelete
                            LstWorkBooks.Remove(LstWorkBooks.FirstOrDefault(Function(x) x.Value Is info).Key)
                        Next
                        For Each wb In wbsToSave
                            ' Sheets are matched by BelongsToID, or by BelongsTo name while the
                            ' ID is 0. A sheet added at the insert below is visible to later
                            ' iterations, so a repeated new name in wbsToSave is inserted once
                            ' and then handled as an existing sheet.
                            Dim infoFileDb = LstWorkBooks.Values.FirstOrDefault(Function(x) If(wb.BelongsToID <> 0, x.BelongsToID = wb.BelongsToID, x.BelongsTo = wb.BelongsTo))
                            If infoFileDb Is Nothing Then
                                ' neue Arbeitsmappe einfügen
                                Dim col As New Column(filename) With {
                                                .Mnemonic = "Mnemonic1",
                                                .FirstHeader = "Mnemonic1",
                                                .ReadWrite = 0,
                                                .BelongsToID = wb.BelongsToID,
                                                .UseWhatEnum = UseWhat.text,
                                                .Width = 20,
                                                .DoNotWordWrap = True,
                                                .Position = 2,
                                                .IsFreeField = True,
                                                .IsIdentifier = True
                                            }
                                ' Each new sheet gets one text identifier column named "Mnemonic1"
                                ' at Position 2, saved in the same transaction as the sheet's
                                ' extended-table record.
                                LstColumns.Add(col)
                                SaveColumnToDB(col, Command)
                                SaveXtendedTableValue(wb, Command)
                                ' The dictionary key is a view object named after the sheet, and
                                ' the WorkbookInfo from the caller is stored as its value.
                                Dim wbView As New MelneRia.MyWorkbookView With {
                                .Name = wb.BelongsTo
                                }
                                LstWorkBooks.Add(wbView, wb)
                            ElseIf infoFileDb.BelongsTo <> wb.BelongsTo OrElse
                                   infoFileDb.TabPosition <> wb.TabPosition OrElse
                                   infoFileDb.GetSubId <> SubId(wb, wbsToSave) OrElse
                                   infoFileDb.ParentBelongToId <> wb.ParentBelongToId Then
                                ' Bearbeiten, speichern
                                infoFileDb.ParentBelongToId = wb.ParentBelongToId
                                ' The update runs only when the name, tab position, parent ID or
                                ' the sub-ID from SubId differs from the stored one. The sub-ID is
                                ' compared but not written back here.
                                infoFileDb.TabPosition = wb.TabPosition
                                infoFileDb.BelongsTo = wb.BelongsTo
                                UpdateXtendedTableValue(wb, Command)
                            End If
                        Next
                        trans.Commit()
                    Catch ex As Exception
                        trans.Rollback()
                        Common.MyMsgBoxForAPI(MainMessageError, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    End Try
                End Using
            End Using
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, False)

        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the parent's BelongsToID when info has a nonzero ID and its ParentBelongToId names a
    ''' sheet in wbsToSave, and 0 otherwise. For example, a sheet with ID 5 and parent 3 gives 3
    ''' when sheet 3 is in the list, and 0 when its parent is 9 and sheet 9 is absent.
    ''' </summary>
    Private Function SubId(ByVal info As WorkbookInfo, ByVal wbsToSave As List(Of WorkbookInfo)) As Integer
        Try
            If info.BelongsToID <> 0 Then
                Dim parentInfo = wbsToSave.FirstOrDefault(Function(x) x.BelongsToID = info.ParentBelongToId)
                If parentInfo Is Nothing Then
                    Return 0
                Else
                    Return parentInfo.BelongsToID
                End If
            Else
                Return 0
            End If
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, False)
        End Try
        Return 0
    End Function

#End Region


#Region "FFs"
    ''' <summary>
    ''' Reassigns the field values with one GUID from layer oldLayer to layerNew. ParentGUID stores
    ''' the layer numbers as strings, so both are passed through CStr. A Nothing guid is matched as
    ''' an empty string. A failed update is rolled back without any message to the user.
    ''' </summary>
    Public Sub UpdateFFs(ByVal guid As String, ByVal oldLayer As Integer, ByVal layerNew As Integer)
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using trans As SQLite.SQLiteTransaction = Connection.BeginTransaction
                Using Command As New SQLiteCommand(Connection)
                    Try
                        Command.CommandText = "update XtendedFieldValues set ParentGUID = @ParentGUIDNew where GUID = @GUID and ParentGUID = @ParentGUIDOld"
                        Command.Parameters.Add(New SQLiteParameter("@ParentGUIDNew", CStr(layerNew)))
                        Command.Parameters.Add(New SQLiteParameter("@GUID", If(guid, "")))
                        Command.Parameters.Add(New SQLiteParameter("@ParentGUIDOld", CStr(oldLayer)))
                        logger.Trace(Command.CommandText)
                        Command.ExecuteNonQuery()
                        trans.Commit()

                    Catch ex As Exception
                        trans.Rollback()
                    End Try
                End Using
            End Using
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, False)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Checks, ignoring case, whether an estimate number exists with Projectver '0'. Both sides are
    ''' lowercased, and any returned row means True. A Nothing estNr throws at ToLower inside the
    ''' transaction block, which is rolled back, so the result is False.
    ''' </summary>
    Public Function CheckEstExist(ByVal estNr As String) As Boolean
        Dim exists As Boolean = False
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Using trans As SQLite.SQLiteTransaction = Connection.BeginTransaction()
                Using Command As New SQLiteCommand(Connection)
                    Try
                        Command.CommandText = "select LOWER(EstimateNumber) as estNr from Estimates where LOWER(EstimateNumber) = @EstimateNumber and Projectver = '0' "
                        logger.Trace(Command.CommandText & " " & estNr)
                        Command.Parameters.Add(New SQLiteParameter("@EstimateNumber", estNr.ToLower))
                        Using reader = Command.ExecuteReader
                            If reader.Read Then ' find something
                                exists = True
                            End If
                        End Using
                        trans.Commit()
                    Catch ex As Exception
                        trans.Rollback()
                    End Try
                End Using
            End Using
        Catch ex As Exception
            MelneRia.Utility.MyError(ex, False)
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try

        Return exists
    End Function

    ''' <summary>
    ''' Reads the DBVersion setting and passes the open connection and that version to the upgrade
    ''' routine, returning its result. Only the first row is read, and a missing row or empty value
    ''' counts as version 0. A non-numeric value is reported and gives False. An SQLiteException is
    ''' rethrown to the caller after Finally closes the connection.
    ''' </summary>
    Public Function CheckUpgrateDB() As Boolean
        Dim versionDB As Integer
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Dim command As SQLiteCommand = Me.Connection.CreateCommand()
            command.CommandText = "SELECT Value FROM Settings WHERE Title = 'DBVersion'"
            Dim reader As SQLiteDataReader = command.ExecuteReader
            Dim valueVersion As String
            versionDB = 0
            Do While reader.Read
                valueVersion = reader("Value").ToString
                If valueVersion <> "" Then
                    versionDB = Convert.ToInt32(valueVersion)
                End If
                Exit Do
            Loop
            reader.Close()
            Dim upgrated As Boolean = Common.UpgradeManagementToolsToLatestVersion(Connection, versionDB, Nothing)
            command.Dispose()
            Return upgrated
        Catch ex As Exception
            If TypeOf ex Is System.Data.SQLite.SQLiteException Then
                Throw ex
            End If
            MelneRia.Utility.MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString)
            Return False
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Function

    ''' <summary>
    ''' With newConnection, a separate connection is opened from the same connection string, so its
    ''' transaction is independent of the shared Connection. The returned transaction should be
    ''' finished with CloseTransaction.
    ''' </summary>
    Public Function GetTransaction(Optional ByVal newConnection As Boolean = False) As SQLiteTransaction
        Dim connection As SQLiteConnection
        If newConnection = True Then
            connection = New SQLiteConnection(Me.Connection.ConnectionString)
        Else
            connection = Me.Connection
        End If
        If connection.State <> ConnectionState.Open Then connection.Open()
        Return connection.BeginTransaction
    End Function

    Public Sub CloseTransaction(ByVal trans As SQLiteTransaction, ByVal success As Boolean)
        ' The connection is captured before Commit or Rollback, because an ADO.NET transaction no
        ' longer reports its connection once it has finished. The connection is then closed, and
        ' disposed only when it is not the shared one.
        Dim conn As SQLiteConnection = trans.Connection
        If success Then
            trans.Commit()
        Else
            trans.Rollback()
        End If
        If Not conn Is Nothing AndAlso
           conn.State = ConnectionState.Open Then
            conn.Close()
        End If
        If Not conn Is Nothing AndAlso conn IsNot Me.Connection Then conn.Dispose()
    End Sub



#Region "ENVIRON STORAGE"
#Region "PUBLIC"
    ''' <summary>
    ''' Maps each stored macro ID, with its prefix removed, to its FileName, in RowID order.
    ''' Dictionary.Add throws if two records give the same key after the prefix is stripped.
    ''' </summary>
    Public Function GetAllMacros() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Using cmd As System.Data.Common.DbCommand = ConnectionManager.CreateCommand("Select ID, FileName from Environ Where ProgressStatementItBelongs = 0 AND ID Like '#MACRO#_%' ORDER BY RowID")
            Using sqladp As System.Data.Common.DbDataAdapter = ConnectionManager.CreateDataAdapter(cmd)
                Using datat As DataTable = New DataTable
                    sqladp.Fill(datat)
                    For Each row As DataRow In datat.Rows
                        result.Add(row("ID").replace("#MACRO#_", ""), row("FileName"))
                    Next
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Works the same way as GetAllMacros but for embedded-file records with the "#FILETO#_"
    ''' prefix.
    ''' </summary>
    Public Function GetAllEmbeddedFiles() As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        Using cmd As System.Data.Common.DbCommand = ConnectionManager.CreateCommand("Select ID, FileName from Environ Where ProgressStatementItBelongs = 0 AND ID Like '#FILETO#_%' ORDER BY RowID")
            Using sqladp As System.Data.Common.DbDataAdapter = ConnectionManager.CreateDataAdapter(cmd)
                Using datat As DataTable = New DataTable
                    sqladp.Fill(datat)
                    For Each row As DataRow In datat.Rows
                        result.Add(row("ID").replace("#FILETO#_", ""), row("FileName"))
                    Next
                End Using
            End Using
        End Using
        Return result
    End Function
    ''' <summary>
    ''' An empty savingLocation writes the file to its stored FileName. replace decides whether an
    ''' existing file there may be overwritten.
    ''' </summary>
    Public Sub GetMacro(ByVal macroID As String, ByVal savingLocation As String, ByVal replace As Boolean)
        GetFileFromEnvironTable("#MACRO#_" & macroID, savingLocation, replace)
    End Sub
    Public Sub GetEmbeddedFile(ByVal fileID As String, ByVal savingLocation As String, ByVal replace As Boolean)
        GetFileFromEnvironTable("#FILETO#_" & fileID, savingLocation, replace)
    End Sub
    ''' <summary>
    ''' Stores the file under the macro prefix and marks the API as dirty so the change is known to
    ''' need saving.
    ''' </summary>
    Public Sub SaveMacro(ByVal macroID As String, ByVal sourceLocation As String, ByVal displayName As String)
        SaveFileToEnvironTable("#MACRO#_" & macroID, sourceLocation, displayName, 0)
        Me.IsDirty = True
    End Sub
    Public Sub RemoveMacro(ByVal macroID As String)
        RemoveRecordFromEnvironTableIfExist("#MACRO#_" & macroID)
        Me.IsDirty = True
    End Sub
#End Region
#Region "PRIVATE"
    ''' <summary>
    ''' Compares IDs case-insensitively by uppercasing both the stored ID and the requested ID. Any
    ''' count above 0 means the macro exists.
    ''' </summary>
    Public Function MacroExists(macroID As String) As Boolean
        Dim fileID As String = "#MACRO#_" & UCase(CommonFunctions.String2SQL(macroID, True))
        Dim progressStatement As Integer = 0
        Dim ct As Integer = Me.GetCount("FROM Environ WHERE ProgressStatementItBelongs = " & progressStatement & " AND UPPER(ID) = '" & UCase(fileID) & "'")
        If ct <= 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only the FileName column is changed, so the macro keeps the same ID. A macro that does not
    ''' exist is ignored without error.
    ''' </summary>
    Public Sub RenameMacro(macroID As String, newMacroName As String)
        If Not MacroExists(macroID) Then Exit Sub
        Dim fileID As String = "#MACRO#_" & UCase(CommonFunctions.String2SQL(macroID, True))
        Dim progressStatement As Integer = 0
        Using cmd As System.Data.Common.DbCommand = ConnectionManager.CreateCommand("Update Environ Set FileName = @MyFileName WHERE ProgressStatementItBelongs = " & progressStatement & " AND ID = '" & fileID & "'")
            Common.AddParameter2Cmd(cmd, "@MyFileName", DbType.String, 8, newMacroName)
            cmd.ExecuteNonQuery()
        End Using
        Me.IsDirty = True
    End Sub

    ''' <summary>
    ''' Writes the BinaryData blob of the matching Environ record to disk. It returns "" when no
    ''' record matches and the stored FileName otherwise, even when the file was written to a
    ''' different location. An empty savingLocation falls back to the stored FileName and raises
    ''' 30036 if that is also empty.
    ''' </summary>
    Private Function GetFileFromEnvironTable(recordName As String, ByVal savingLocation As String, ByVal replace As Boolean, Optional ByVal progressStatement As Integer = 0) As String
        Dim saved As String = ""
        recordName = UCase(CommonFunctions.String2SQL(recordName, True))
        Using cmd As System.Data.Common.DbCommand = ConnectionManager.CreateCommand("SELECT RowID, ID, FileName, BinaryData FROM Environ WHERE ProgressStatementItBelongs = " & progressStatement & " AND UPPER(ID) = '" & UCase(recordName) & "'")
            Using sqlAdp As System.Data.Common.DbDataAdapter = ConnectionManager.CreateDataAdapter(cmd)
                Using dt = New DataTable
                    sqlAdp.Fill(dt)
                    If dt.Rows.Count = 0 Then Return ""
                    If savingLocation = "" Then
                        If dt.Rows(0)("FileName") <> "" Then
                            savingLocation = dt.Rows(0)("FileName")
                        Else
                            Throw New QDAPIException(30036)
                        End If
                    End If
                    Try
                        ' An existing target file is deleted when replace is True, and raises
                        ' 30004 otherwise. A failed delete raises 30038.
                        If System.IO.File.Exists(savingLocation) Then
                            If replace = True Then
                                Try
                                    My.Computer.FileSystem.DeleteFile(savingLocation)
                                Catch ex As Exception
                                    Throw New QDAPIException(30038, ex)
                                End Try
                            Else
                                Throw New QDAPIException(30004)
                            End If
                        End If
                    Catch ex As QDAPIException
                        ' A QDAPIException is rethrown unchanged, so the generic handler below
                        ' wraps only other errors as 30036.
                        Throw
                    Catch ex As Exception
                        Throw New QDAPIException(30036, ex)
                    End Try
                    Dim fileByteArray() As Byte = dt.Rows(0)("BinaryData")
                    ' The target folder is created if missing before the blob is written. A write
                    ' failure is raised as 30159.
                    If Not System.IO.Directory.Exists(GetPath(savingLocation)) Then
                        System.IO.Directory.CreateDirectory(GetPath(savingLocation))
                    End If
                    Try
                        QDAPI.Common.SingleAPI.MyBlobManager.ByteArrayToFile(fileByteArray, savingLocation)
                    Catch ex As Exception
                        Throw New QDAPIException(30159, ex)
                    End Try
                    saved = dt.Rows(0)("FileName")
                End Using
            End Using
        End Using
        Return saved
    End Function
    ''' <summary>
    ''' Counts the matching rows first, so IsDirty is set only when a row was actually deleted.
    ''' Matching ignores case in the same way as MacroExists.
    ''' </summary>
    Private Sub RemoveRecordFromEnvironTableIfExist(recordname As String, Optional ByVal ProgressStatement As Integer = 0)
        recordname = UCase(CommonFunctions.String2SQL(recordname, True))
        Dim ct As Integer = GetCount("FROM Environ WHERE ProgressStatementItBelongs = " & ProgressStatement & " AND UPPER(ID) = '" & UCase(recordname) & "'")
        If ct > 0 Then
            Using cmd As System.Data.Common.DbCommand = ConnectionManager.CreateCommand
                cmd.CommandText = "DELETE FROM Environ WHERE ProgressStatementItBelongs = " & ProgressStatement & " AND UPPER(ID)= '" & UCase(recordname) & "'"
                cmd.ExecuteNonQuery()
            End Using
            Me.IsDirty = True
        End If
    End Sub
#End Region
#End Region

End Class
