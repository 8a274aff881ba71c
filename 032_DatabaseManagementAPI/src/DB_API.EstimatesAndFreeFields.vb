' Saves estimates and their free-field values to a SQLite database, reloads the stored layers of
' an estimate, and keeps the in-memory LstEstimates list in step with the Estimates table. Most
' methods follow one pattern. When no command is passed in, they open the shared Connection, begin
' a transaction and create a command, then commit on success, roll back on failure and close the
' connection in Finally. When a command is passed in, they reuse it and leave the transaction and
' the connection to the caller. Saving or deleting an estimate passes its own command to the
' free-field Save or Delete, so estimate and free-field writes commit or roll back together. Tab
' display settings (position, color, zoom, freeze panes, sort) are written to XTendedTableValues
' by insert, update and delete helpers.
Option Infer On
Imports System.Data.SQLite
Imports QDAPI.Common
Imports MelneRia.PrjShare
Imports SpreadsheetGear
Imports QDAPI
Imports System.Xml.Serialization
Imports MelneRia.Utility
Imports NLog

Partial Public Class DB_API

#Region "Save / Delete"

    ''' <summary>
    ''' Inserts a new estimate or updates an existing one by RowID, then saves each of its free
    ''' fields on the same command. With cmd Nothing, this call owns the transaction and closes the
    ''' connection at the end. With a cmd supplied, committing and closing are left to the caller.
    ''' </summary>
    Public Sub Save(estimate As Estimate2, Optional cmd As SQLiteCommand = Nothing, Optional throwOnError As Boolean = False)
        ' trans stays Nothing when a command is passed in. The later checks on trans decide
        ' whether this call commits, rolls back and closes the connection.
        Dim trans As SQLiteTransaction
        Dim c As SQLiteCommand
        If cmd Is Nothing Then
            If Connection.State <> ConnectionState.Open Then Connection.Open()
            trans = Connection.BeginTransaction
            c = Connection.CreateCommand
        Else
            c = cmd
        End If
        Try
            logger.Info(estimate)
            ' BoundDateTime is stamped only on insert, as a Julian value converted from the OLE
            ' Automation date of the current time. Updates resend the value already held by the
            ' estimate.
            If estimate.IsNew Then estimate.BoundDateTime = Settings.OAToJulian(DateTime.Now.ToOADate())
            If estimate.IsNew Then  'it means that object is not in database table, you must add it
                ' A missing Guid gets a fresh one before the insert, because the free fields below
                ' copy it as their link to this estimate.
                If estimate.Guid Is Nothing Then estimate.Guid = Guid.NewGuid.ToString

                Dim columnNames As String = ""
                Dim parameterNames As String = ""
                Dim queryStart As String = "INSERT INTO Estimates (GUID, projectver, EstimateNumber, EstimatedPrice, Price, Currency, BoundDateTime, PostponedDateTime, Title, Comment, lastqdvpath "
                ' Slots 1 to 19 map to columns DatabaseRow1 to DatabaseRow19. Each slot takes the
                ' Guid of the first DatabaseRow whose BelongsToID equals the slot number, or an
                ' empty string if none matches. For example, rows with BelongsToID 2 and 5 fill
                ' only DatabaseRow2 and DatabaseRow5.
                For i As Integer = 1 To 19
                    Dim element As DatabaseRow = estimate.DatabaseRows.FirstOrDefault(Function(eo) eo.BelongsToID = i)
                    Dim g As String = ""
                    If element IsNot Nothing Then g = element.Guid
                    columnNames &= ", DatabaseRow" & i
                    parameterNames &= ", @DatabaseRow" & i
                    c.Parameters.Add(New SQLiteParameter("@DatabaseRow" & i, If(g, "")))
                Next
                ' The column list and the VALUES list are built in the same order, so each
                ' @DatabaseRowN lands in DatabaseRowN.
                Dim queryString As String = queryStart & columnNames & " ) VALUES (@EstimateGuid, @Projectver, @EstimateNumber, @EstimatedPrice, @Price, @Currency, @BoundDateTime, @PostponedDateTime, @Title, @Comment, @lastqdvpath " & parameterNames & " )"
                ' Only the insert writes the GUID. The shared fields are added as parameters after
                ' the branch, so insert and update bind them the same way.
                c.Parameters.Add(New SQLiteParameter("@EstimateGuid", estimate.Guid))
                c.CommandText = queryString
                logger.Trace(c.CommandText)
            Else 'it means that object is already in table, you must UPDATE it
                Dim startAdd As String = ""
                ' These are the same 19 slots as in the insert path, appended here as SET
                ' assignments.
                For i As Integer = 1 To 19
                    Dim element As DatabaseRow = estimate.DatabaseRows.FirstOrDefault(Function(eo) eo.BelongsToID = i)
                    Dim g As String = ""
                    If element IsNot Nothing Then g = element.Guid
                    startAdd &= ", DatabaseRow" & i & " = @DatabaseRow" & i
                    c.Parameters.Add(New SQLiteParameter("@DatabaseRow" & i, If(g, "")))
                Next
                ' The update matches the row by RowID and leaves GUID unchanged.
                c.CommandText = "UPDATE Estimates SET projectver = @Projectver,  EstimateNumber = @EstimateNumber,  EstimatedPrice = @EstimatedPrice, Price = @Price, Currency = @Currency, Title = @Title, Comment = @Comment,  lastqdvpath = @lastqdvpath, BoundDateTime = @BoundDateTime, PostponedDateTime = @PostponedDateTime " & startAdd & " WHERE ROWID = '" & estimate.RowID & "'"
            End If


            'decimal separator will be point (.)
            Dim neststimatedprice As String = estimate.EstimatedPrice.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat)
            Dim newprice As String = estimate.Price.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat)

            c.Parameters.Add(New SQLiteParameter("@Projectver", estimate.Layer))
            c.Parameters.Add(New SQLiteParameter("@EstimateNumber", estimate.EstimateNumber))
            c.Parameters.Add(New SQLiteParameter("@EstimatedPrice", neststimatedprice))
            c.Parameters.Add(New SQLiteParameter("@Price", newprice))
            c.Parameters.Add(New SQLiteParameter("@Currency", estimate.Currency))
            ' Both date values are Doubles turned into text with the current culture. A comma
            ' decimal separator is replaced by a point, so "2459000,5" is stored as "2459000.5".
            c.Parameters.Add(New SQLiteParameter("@BoundDateTime", estimate.BoundDateTime.ToString().Replace(",", ".")))
            c.Parameters.Add(New SQLiteParameter("@PostponedDateTime", estimate.PostponedDateTime.ToString().Replace(",", ".")))
            c.Parameters.Add(New SQLiteParameter("@Title", estimate.Title))
            c.Parameters.Add(New SQLiteParameter("@Comment", estimate.Comment))
            c.Parameters.Add(New SQLiteParameter("@lastqdvpath", estimate.FullPath))

            logger.Trace(c.CommandText, " layer: " & estimate.Layer & " nr: " & estimate.EstimateNumber & " price: " & neststimatedprice & " estPrice: " & newprice & " curr: " & estimate.Currency & " bDT: " & estimate.BoundDateTime & " pDT: " & estimate.PostponedDateTime & " title: " & estimate.Title & " comment: " & estimate.Comment & " lastQDV: " & estimate.FullPath)

            ' Runs the INSERT or UPDATE with every parameter collected above.
            c.ExecuteNonQuery()

            If estimate.IsNew Then
                ' The new RowID is read back as the highest RowID in the table. The query runs on
                ' the same command and inside the same transaction as the insert.
                c.CommandText = "SELECT Max(RowID) FROM Estimates"

                Dim r As SQLiteDataReader = c.ExecuteReader
                While r.Read
                    estimate.RowID = r("Max(RowID)")
                End While
                r.Close()
                ' Only a newly inserted estimate is added to LstEstimates; an updated one is not
                ' added again.
                LstEstimates.Add(estimate)
            End If

            'change in memory of free fields (link to estimate guid)
            For Each xftmp As FreeField In estimate.LstFreeFields
                ' Each free field takes the estimate's GUID before it is saved. Passing c keeps
                ' the free-field writes inside this estimate's transaction.
                xftmp.GUID = estimate.GUID
                Save(xftmp, c, throwOnError)
            Next

            ' The commit runs only when this call began the transaction. With a caller's command,
            ' committing is the caller's job.
            If trans IsNot Nothing Then
                c.Dispose()
                trans.Commit()
            End If

        Catch ex As Exception
            If trans IsNot Nothing Then
                trans.Rollback()
            End If

            ' A corrupted-database error gets its own message box; every other error is passed to
            ' MyError.
            If ex.Message.Contains("database disk image is malformed") Then
                MyMsgBoxForAPI("Database disk image is malformed (corrupted). Please contact QDV.", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Else
                MyError(ex, False)
            End If

            ' Rethrowing after rollback and reporting lets a caller that passed its own command
            ' abandon its transaction.
            If throwOnError Then Throw
        Finally
            ' The connection is closed only when this call opened the transaction, so a caller's
            ' open connection stays open.
            If trans IsNot Nothing AndAlso Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Deletes the estimate row by RowID and its free-field rows in one transaction. The estimate
    ''' is removed from LstEstimates only after the commit succeeds.
    ''' </summary>
    Public Sub Delete(estimate As Estimate2, Optional throwOnError As Boolean = False)
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()

            Using trans As SQLiteTransaction = Connection.BeginTransaction
                Using c As New SQLiteCommand(Connection)
                    Try
                        c.CommandText = "DELETE FROM Estimates WHERE ROWID = '" & estimate.RowID & "'"
                        logger.Trace(c.CommandText)
                        c.ExecuteNonQuery()

                        For Each eo As FreeField In estimate.LstFreeFields
                            ' Free-field Delete rethrows whenever it is given a command. A failure
                            ' on any field therefore reaches the inner Catch, and the estimate
                            ' delete is rolled back as well.
                            Delete(eo, c, throwOnError)
                        Next
                        estimate.LstFreeFields.Clear()

                        trans.Commit()

                        ' This line runs only after a successful commit, so an estimate whose
                        ' delete was rolled back stays in memory.
                        LstEstimates.Remove(estimate)
                    Catch ex As Exception
                        ' The inner Catch rolls back without reporting or rethrowing. throwOnError
                        ' therefore applies only to errors outside it, such as failing to open the
                        ' connection.
                        trans.Rollback()
                    End Try
                End Using
            End Using
        Catch ex As Exception
            MyError(ex, False)

            If throwOnError Then Throw
        Finally
            If Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Returns the highest projectver (layer number) stored for the given estimate GUID, or 0 when
    ''' none can be read. A null guid is matched as an empty string.
    ''' </summary>
    Public Function GetMaxLayerValue(ByVal guid As String) As Integer
        Dim lastLayerVal As Integer = 0
        Try
            If Connection.State <> ConnectionState.Open Then
                Connection.Open()
            End If
            Using trans As SQLiteTransaction = Connection.BeginTransaction
                Using c As New SQLiteCommand(Connection)
                    Try
                        c.CommandText = "SELECT max(projectver) as ml FROM Estimates where guid = @guid"
                        c.Parameters.Add(New SQLiteParameter("@guid", If(guid, "")))
                        logger.Trace(c.CommandText)
                        Dim r As SQLiteDataReader = c.ExecuteReader

                        ' When no rows match, MAX returns NULL and Convert.ToInt32 fails on
                        ' DBNull. The Catch then rolls back and the method returns the initial 0.
                        If r.Read Then
                            lastLayerVal = Convert.ToInt32(r("ml"))
                        End If
                        r.Close()
                        trans.Commit()
                    Catch ex As Exception
                        trans.Rollback()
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
        Return lastLayerVal
    End Function

#Region "Layer saving logic"


    ''' <summary>
    ''' Loads every stored layer of the estimate's GUID as a separate Estimate2 into LstEstimates,
    ''' skipping layer numbers that are already present. Free fields are then refreshed for
    ''' filename.
    ''' </summary>
    Public Sub FetchAllLayers(estimate As Estimate2)
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()

            Using trans As SQLiteTransaction = Connection.BeginTransaction
                Using c As New SQLiteCommand(Connection)
                    Try
                        c.CommandText = "select * from ESTIMATES where GUID = @Guid"
                        c.Parameters.Add(New SQLiteParameter("@Guid", If(estimate.Guid, "")))


                        logger.Trace(c.CommandText)

                        Dim r As SQLiteDataReader = c.ExecuteReader
                        While r.Read
                            Dim ProjectverOrdinal As Integer = 0
                            Dim BoundDateTimeOrdinal As Integer = 0

                            Dim ProjectverValue = r("projectver")
                            ' The duplicate check compares Layer against every entry in
                            ' LstEstimates, not only entries with this GUID.
                            If LstEstimates.FirstOrDefault(Function(ff) ff.Layer = ProjectverValue) Is Nothing Then

                                Dim bdTxt As Object
                                Dim pdTxt As Object

                                ProjectverOrdinal = r.GetOrdinal("BoundDateTime")
                                BoundDateTimeOrdinal = r.GetOrdinal("PostponedDateTime")

                                bdTxt = r.GetValue(r.GetOrdinal("BoundDateTime"))
                                pdTxt = r.GetValue(r.GetOrdinal("PostponedDateTime"))
                                Dim bd As Double = 0
                                If bdTxt IsNot Nothing Then
                                    ' The stored value is converted to invariant text and parsed
                                    ' as a float. A NULL or unparsable value becomes an empty or
                                    ' bad string, TryParse fails, and bd stays 0. A stored
                                    ' 2459000.5 parses to 2459000.5.
                                    Double.TryParse(Convert.ToString(bdTxt, System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, bd)
                                End If
                                Dim pd As Double = 0
                                If pdTxt IsNot Nothing Then
                                    Double.TryParse(Convert.ToString(pdTxt, System.Globalization.CultureInfo.InvariantCulture), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, pd)
                                End If

                                Dim estimatedprice As Double = CType(r("EstimatedPrice"), Double)
                                Dim price As Double = CType(r("Price"), Double)
                                ' CInt turns the projectver value read above into the layer
                                ' number. The column values are passed to the Estimate2
                                ' constructor in positional order.
                                Dim o As New Estimate2(CType(r("RowID"), Integer), CType(r("GUID"), String), CType(r("EstimateNumber"), String), CType(r("Currency"), String), CType(r("Title"), String), CType(r("Comment"), String), CType(r("lastqdvpath"), String), CInt(ProjectverValue), estimatedprice, price, CType(r("State"), Integer), bd, pd, filename)
                                For i As Integer = 1 To 20 'max database row=19, so 20 is to be sure
                                    Dim q As String = r("DatabaseRow" & i).ToString
                                    ' Each non-empty DatabaseRowN column becomes a DatabaseRow
                                    ' whose Value is that column's text; empty columns add
                                    ' nothing.
                                    If q <> "" Then
                                        Dim dbRow As New DatabaseRow(filename)
                                        dbRow.Value = q
                                        o.DatabaseRows.Add(dbRow)
                                    End If
                                Next
                                LstEstimates.Add(o)
                            End If

                        End While
                        r.Close()
                        trans.Commit()

                        ' Free fields are refreshed only after the reader is closed and the
                        ' transaction committed.
                        LstEstimates.RefreshFFs(filename, True)

                    Catch ex As Exception
                        ' Read errors are rolled back and reported here. The outer Catch, which
                        ' also sends a notify message, therefore sees only errors from opening the
                        ' connection or starting the transaction.
                        trans.Rollback()
                        MyError(ex, False)
                    End Try
                End Using
            End Using
        Catch ex As Exception
            MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString)
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
    End Sub
#End Region

#End Region
#Region "free fields (xtendedFieldValues)"

    Public Sub Save(ff As FreeField, Optional cmdInput As SQLiteCommand = Nothing, Optional throwOnError As Boolean = False)
        Dim trans As SQLiteTransaction
        Try
            ' The connection is opened only when no command was given and the connection is
            ' closed.
            If cmdInput Is Nothing AndAlso Connection.State = ConnectionState.Closed Then Connection.Open()
            Dim c As SQLiteCommand
            If cmdInput Is Nothing Then
                trans = Connection.BeginTransaction
                c = Connection.CreateCommand
            Else
                c = cmdInput
            End If


            ' A free field without a GUID gets a new GUID and an insert, whatever IsNew says.
            If ff.GUID Is Nothing Then
                ff.GUID = Guid.NewGuid.ToString
                c.CommandText = Settings.GetFreeFieldInsertCommandText(ff)

            ElseIf ff.IsNew Then
                c.CommandText = Settings.GetFreeFieldInsertCommandText(ff)
            Else
                c.CommandText = Settings.GetFreeFieldUpdateCommandText(ff)
            End If

            logger.Trace("command: " & c.CommandText & " num: " & ff.NumericValue.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat) & " text: " & ff.TextValue)

            c.CommandType = CommandType.Text

            'decimal separator will be point (.)
            c.Parameters.Add(New SQLiteParameter("@NumericValue", ff.NumericValue.ToString(System.Globalization.CultureInfo.InvariantCulture.NumberFormat)))
            c.Parameters.Add(New SQLiteParameter("@TextValue", ff.TextValue))
            c.Parameters.Add(New SQLiteParameter("@Anydocument", ff.Anydocument))
            c.ExecuteNonQuery()
            ' After an insert, id is set to the highest RowID in XtendedFieldValues, read inside
            ' the same transaction.
            If ff.IsNew Then
                c.CommandText = "SELECT Max(RowID) FROM XtendedFieldValues"
                Dim r As SQLiteDataReader = c.ExecuteReader
                While r.Read
                    ff.id = r("Max(RowID)")
                End While
                r.Close()
            End If

            If cmdInput Is Nothing Then
                c.Dispose()
                trans.Commit()
            End If

        Catch ex As Exception
            If trans IsNot Nothing Then trans.Rollback()
            MyError(ex, False)
            Messenger.sharedMessage.NotifyMessage("error", ex.ToString)

            ' Rethrows only on request, because the list Save passes False and relies on the loop
            ' carrying on to the next field.
            If throwOnError Then Throw
        Finally
            If cmdInput Is Nothing AndAlso Connection.State = ConnectionState.Open Then Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the free-field rows that match GUID, RowIDInNames and ParentGUID. cmd2 has no
    ''' default but may be Nothing, in which case this call runs its own transaction.
    ''' </summary>
    Public Sub Delete(ff As FreeField, cmd2 As SQLiteCommand, Optional throwOnError As Boolean = False)
        Dim trans As SQLiteTransaction
        Try

            If cmd2 Is Nothing AndAlso Connection.State = ConnectionState.Closed Then Connection.Open()
            Dim c As SQLiteCommand
            If cmd2 Is Nothing Then
                trans = Connection.BeginTransaction
                c = Connection.CreateCommand
            Else
                c = cmd2
            End If

            c.CommandText = "DELETE FROM XtendedFieldValues WHERE GUID  = @FFGuid and RowIDInNames = '" & ff.rowIDInNames & "' and ParentGUID = @FFParentGuid"
            ' Parameters are cleared first because a shared command may still hold parameters from
            ' earlier statements run on it.
            c.Parameters.Clear()
            c.Parameters.Add(New SQLiteParameter("@FFGuid", If(ff.GUID, "")))
            c.Parameters.Add(New SQLiteParameter("@FFParentGuid", If(ff.ParentGUID, "")))

            logger.Trace(c.CommandText)
            c.ExecuteNonQuery()
            If cmd2 Is Nothing Then
                c.Dispose()
                trans.Commit()
            End If
        Catch ex As Exception
            If trans IsNot Nothing Then trans.Rollback()
            MyError(ex, False)

            ' With a caller's command, the error is always rethrown so the caller's transaction
            ' can roll back. Without one, it is rethrown only when throwOnError is set.
            If throwOnError OrElse cmd2 IsNot Nothing Then Throw

        Finally
            If cmd2 Is Nothing AndAlso Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Deletes every free-field value whose RowIdInNames equals the column's RowID. The connection
    ''' is opened even when a command is passed in, but it is closed only when this call created its
    ''' own command. Errors are reported and never rethrown.
    ''' </summary>
    Public Sub DeleteFFFromColumn(col As Column, Optional cmd2 As SQLiteCommand = Nothing)
        Dim trans As SQLiteTransaction
        Try

            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Dim c As SQLiteCommand
            If cmd2 Is Nothing Then
                trans = Connection.BeginTransaction
                c = Connection.CreateCommand
            Else
                c = cmd2
            End If

            c.CommandText = "delete from XtendedFieldValues where RowIdInNames = '" & col.RowID & "'"

            logger.Trace(c.CommandText)
            c.ExecuteNonQuery()
            If cmd2 Is Nothing Then
                c.Dispose()
                trans.Commit()
            End If
        Catch ex As Exception
            If trans IsNot Nothing Then trans.Rollback()
            MyError(ex, False)

        Finally
            If cmd2 Is Nothing AndAlso Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Saves a list of free fields in one transaction on one shared command. Each item is saved
    ''' with throwOnError False, so a failing item is reported inside its own Save and the loop
    ''' moves on to the next one.
    ''' </summary>
    Public Sub Save(list As List(Of FreeField))
        Try
            If Connection.State <> ConnectionState.Open Then Connection.Open()

            Using trans As SQLiteTransaction = Connection.BeginTransaction
                Using c As New SQLiteCommand(Connection)
                    Try


                        For Each eo As FreeField In list

                            Save(eo, c, False)
                        Next
                        trans.Commit()


                    Catch ex As Exception
                        trans.Rollback()

                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' Lock and corruption errors get their own message boxes. They arrive here only when
            ' raised outside the inner Try, for example while opening the connection or beginning
            ' the transaction.
            If ex.Message.Contains("database is locked") Then
                MyMsgBoxForAPI("Database is locked. Please contact QDV.", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            ElseIf ex.Message.Contains("database disk image is malformed") Then
                MyMsgBoxForAPI("Database disk image is malformed (corrupted). Please contact QDV.", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Else
                MyError(ex, False)
            End If
        Finally
            If Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If
        End Try
    End Sub
#End Region


#Region "CellFormat / Color / Zoom / FreezeColumn / FreezeRows / SortColumns"

    ''' <summary>
    ''' Removes the stored tab settings for one BelongsToID on the caller's command. There is no
    ''' transaction or connection handling here, so the caller must already have the connection
    ''' open.
    ''' </summary>
    Public Sub DeleteXtendedTableValue(BelongsToID As Integer, cmd As SQLiteCommand)
        Try
            cmd.CommandText = "delete from XTendedTableValues where BelongsToID = '" & BelongsToID & "'"
            logger.Trace(cmd.CommandText)
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a tab-settings row on the caller's command. The Color column receives the ARGB
    ''' integer of the fixed RGB color (176, 224, 230).
    ''' </summary>
    Public Sub SaveXtendedTableValue(info As WorkbookInfo, cmd As SQLiteCommand)
        Try

            Dim myColor As SpreadsheetGear.Color = SpreadsheetGear.Color.FromArgb(176, 224, 230)
            Dim argb As Integer = myColor.ToArgb()


            Dim sortColumnRowID As Integer = 0
            ' The sort column is stored as the RowID of that column, or 0 when no sort column is
            ' set.
            If info.ColumnSort IsNot Nothing Then sortColumnRowID = info.ColumnSort.RowID

            ' Only BelongsTo is bound as a parameter; the other values are concatenated into the
            ' SQL as quoted text. SortOrder is stored as its GetHashCode.
            cmd.CommandText = "INSERT INTO XTendedTableValues (BelongsToID, BelongsTo, ParentTabId, TabPosition, Color, Zoom, FreezeColumn, FreezeRow, SortColumn, SortOrder) VALUES ('" & info.BelongsToID & "', @BelongsToAll , '" & info.ParentBelongToId & "', '" & info.TabPosition & "', '" & argb & "', '" & info.Zoom & "', '" & info.FreezeColumn & "', '" & info.FreezeRow & "', '" & sortColumnRowID & "', '" & info.SortOrder.GetHashCode & "')"
            ' Clearing the parameters drops any left on the shared command before @BelongsToAll is
            ' bound.
            cmd.Parameters.Clear()
            cmd.Parameters.Add(New SQLiteParameter("@BelongsToAll", info.BelongsToAll))

            logger.Trace(cmd.CommandText)
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites all tab settings of the row matching BelongsToID, taking Color from info.Color. It
    ''' uses the same command-ownership rule as the other helpers. Errors are reported and not
    ''' rethrown.
    ''' </summary>
    Public Sub UpdateXtendedTableValue(info As WorkbookInfo, Optional cmd2 As SQLiteCommand = Nothing)
        Dim trans As SQLiteTransaction
        Try

            If Connection.State <> ConnectionState.Open Then Connection.Open()
            Dim c As SQLiteCommand
            If cmd2 Is Nothing Then
                trans = Connection.BeginTransaction
                c = Connection.CreateCommand
            Else
                c = cmd2
            End If

            Dim sortColumnRowID As Integer = 0
            ' As in the insert, a missing sort column is stored as RowID 0.
            If info.ColumnSort IsNot Nothing Then sortColumnRowID = info.ColumnSort.RowID

            c.CommandText = "UPDATE XTendedTableValues set TabPosition = '" & info.TabPosition & "', Color = '" & info.Color & "', BelongsTo = @BelongsToAll, ParentTabId = '" & info.ParentBelongToId & "', Zoom = '" & info.Zoom & "', FreezeColumn = '" & info.FreezeColumn & "', FreezeRow = '" & info.FreezeRow & "', SortColumn = '" & sortColumnRowID & "', SortOrder = '" & info.SortOrder.GetHashCode & "' where BelongsToID = '" & info.BelongsToID & "'"
            c.Parameters.Clear()
            c.Parameters.Add(New SQLiteParameter("@BelongsToAll", info.BelongsToAll))

            logger.Trace(c.CommandText)
            c.ExecuteNonQuery()

            If cmd2 Is Nothing Then
                c.Dispose()
                trans.Commit()
            End If
        Catch ex As Exception
            If trans IsNot Nothing Then trans.Rollback()
            MyError(ex, False)

        Finally
            If cmd2 Is Nothing AndAlso Connection.State = ConnectionState.Open Then
                Connection.Close()
            End If

        End Try


    End Sub

#End Region

End Class
