' Writes, inserts, deletes and copies the rows of an estimate's minutes in its SQLite database.
' Each row lives in the table Minutes, and its extra data lives in child tables keyed by
' IDInMinutes. WriteRowInfo resolves each field name to a MinuteFieldPlace and hands it to
' WriteMinuteField, which picks the table and chooses between an update and an insert. Every
' multi-statement change runs between BeginOwnTransaction and EndOwnTransaction, which is ended
' with False and the exception rethrown when a step fails. The shared flags mustrecord,
' MustRecalcDetailRows and MustRecalcDetailRowsSelling are set only after that transaction has
' ended. Buffers are rows kept under a task index of their own, either in an attached schema or in
' the main schema under version -1.
Imports System.Data
Imports System.Data.SQLite
Imports System.Globalization

Namespace QDAPI

    Partial Public Class Estimate

#Region "Writing rows of the minutes"

        ''' <summary>Raised when the quantity of a row of the minutes was written (the nomenclatures may follow it).</summary>
        Public Event QuantityChangedInSet(TaskIndex As String, LineNumber As Integer)
        ''' <summary>Raised when rows of the minutes were deleted.</summary>
        Public Event RowsDeletedInMinutes(TaskIndex As Object, LineNumber As Object, NrOfRows As Object)

        ''' <summary>Writes one field of a row (given by its RowID).</summary>
        Friend Sub WriteMinuteField(rowID As Long, place As MinuteFieldPlace, value As Object)
            ' A field name that ResolveMinuteField could not resolve arrives here as Nothing, so
            ' an unknown field is skipped silently and WriteRowInfo goes on with the next one.
            If place Is Nothing Then Return
            ' The table of the place decides how the value is stored: columns of Minutes are
            ' updated in place, child tables are updated or inserted, and "Virtual" columns are
            ' converted first.
            Select Case place.Table
                Case "Minutes"
                    If place.IsBlob Then
                        ' "x" stands for "filled" when blobs are read with the other fields: it is not written.
                        If TypeOf value Is String AndAlso CStr(value) = "x" Then Return
                        ' Any value that is not a byte array, and an empty array, stores NULL in
                        ' the blob column, so passing Nothing or a zero-length array clears it.
                        Dim bytes = TryCast(value, Byte())
                        ExecSql("UPDATE Minutes SET [" & place.Column & "] = @Value WHERE RowID = @ID",
                                P("@Value", If(bytes Is Nothing OrElse bytes.Length = 0, Nothing, bytes)), P("@ID", rowID))
                    ElseIf place.Column.Equals("TaskInGantt", StringComparison.OrdinalIgnoreCase) AndAlso TypeOf value Is GanttImage Then
                        ' A GanttImage goes to WriteGanttImage, which rewrites DataMinutesGantt
                        ' and builds the text of TaskInGantt from it. A plain text value for
                        ' TaskInGantt falls through to the ordinary update below.
                        WriteGanttImage(rowID, DirectCast(value, GanttImage))
                    Else
                        ' The column name is put into the SQL text because it cannot be a
                        ' parameter; only the value and the RowID are bound.
                        ExecSql("UPDATE Minutes SET [" & place.Column & "] = @Value WHERE RowID = @ID",
                                P("@Value", ToStoredMinuteValue(value, place.IsText, place.IsDate)), P("@ID", rowID))
                    End If
                ' Each row keeps both a TextValue and a NumericValues column. The branch that is
                ' not chosen is written as "" or 0, so an earlier value of the other kind is
                ' always overwritten.
                Case "DataMinutesExtended"
                    ' Defaults used when the value goes to the other column, or when it is
                    ' Nothing.
                    Dim text As String = ""
                    Dim number As Double = 0
                    If TypeOf value Is Byte() Then
                        ' A byte array is turned into text by BlobManager and stored as text,
                        ' never as a number.
                        text = BlobManager.ByteArrayToStr(DirectCast(value, Byte()))
                    ElseIf place.IsText OrElse (TypeOf value Is String AndAlso Not IsNumericText(CStr(value))) Then
                        text = If(value Is Nothing OrElse value Is DBNull.Value, "", CStr(ToStoredMinuteValue(value, True, False)))
                    Else
                        ' The value is stored as a number and passes through ToStoredMinuteValue
                        ' with the date flag of the place.
                        number = CDbl(ToStoredMinuteValue(value, False, place.IsDate))
                    End If
                    ' The update comes first; when it reports no rows changed, this row has no
                    ' entry for the column yet and one is inserted.
                    If ExecSql("UPDATE DataMinutesExtended SET TextValue = @Text, NumericValues = @Number WHERE IDInMinutes = @ID AND ColumnID = @Column",
                               P("@Text", text), P("@Number", number), P("@ID", rowID), P("@Column", place.ColumnID)) = 0 Then
                        ExecSql("INSERT INTO DataMinutesExtended (IDInMinutes, ColumnID, TextValue, NumericValues) VALUES (@ID, @Column, @Text, @Number)",
                                P("@ID", rowID), P("@Column", place.ColumnID), P("@Text", text), P("@Number", number))
                    End If
                ' The per-position values of this column are replaced as a whole: the old
                ' positions are deleted first, then the new ones are inserted.
                Case "DataMinutesPLDetail"
                    ExecSql("DELETE FROM DataMinutesPLDetail WHERE IDInMinutes = @ID AND SetOfFields = @Set AND ColumnID = @Column",
                            P("@ID", rowID), P("@Set", place.SetOfFields), P("@Column", place.ColumnID))
                    ' The positions are gathered into a dictionary keyed by position number, and
                    ' the input shape decides how it is filled.
                    Dim values As New Dictionary(Of Integer, Object)
                    If TypeOf value Is Dictionary(Of Integer, Object) Then
                        ' An Integer-to-Object dictionary is used as it is; its keys become the
                        ' positions.
                        values = DirectCast(value, Dictionary(Of Integer, Object))
                    ElseIf TypeOf value Is Dictionary(Of Integer, Double) Then
                        ' An Integer-to-Double dictionary is copied entry by entry into the Object
                        ' dictionary, keeping its keys.
                        For Each kvp In DirectCast(value, Dictionary(Of Integer, Double))
                            values(kvp.Key) = kvp.Value
                        Next
                    ElseIf value IsNot Nothing AndAlso value IsNot DBNull.Value Then
                        ' A single value is stored at position 0. Nothing or DBNull adds no
                        ' position, so after the delete above the column is left empty.
                        values(0) = value
                    End If
                    ' One row is inserted per position. Each value is stored as a non-text,
                    ' non-date value.
                    For Each kvp In values
                        ExecSql("INSERT INTO DataMinutesPLDetail (IDInMinutes, SetOfFields, ColumnID, Position, Value) VALUES (@ID, @Set, @Column, @Position, @Value)",
                                P("@ID", rowID), P("@Set", place.SetOfFields), P("@Column", place.ColumnID), P("@Position", kvp.Key),
                                P("@Value", ToStoredMinuteValue(kvp.Value, False, False)))
                    Next
                Case "Virtual"
                    ' Virtual columns have no storage of their own; WriteVirtualMinuteField
                    ' converts the few it supports into a real column.
                    WriteVirtualMinuteField(rowID, place, value)
                Case Else
                    ' Every other table is a set table with one row per RowID and SetOfFields. It
                    ' is converted once here and bound to both the update and the insert.
                    Dim stored = ToStoredMinuteValue(value, place.IsText, place.IsDate)
                    ' An update that changes no rows means this set has no row yet for the minute
                    ' row, so one is created holding only this column.
                    If ExecSql("UPDATE " & place.Table & " SET [" & place.Column & "] = @Value WHERE IDInMinutes = @ID AND SetOfFields = @Set",
                               P("@Value", stored), P("@ID", rowID), P("@Set", place.SetOfFields)) = 0 Then
                        ExecSql("INSERT INTO " & place.Table & " (IDInMinutes, SetOfFields, [" & place.Column & "]) VALUES (@ID, @Set, @Value)",
                                P("@ID", rowID), P("@Set", place.SetOfFields), P("@Value", stored))
                        ' Runs only after an insert, so a set row that already existed keeps its
                        ' currency.
                        InitializeSetRowCurrency(rowID, place.Table, place.SetOfFields)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Uses NumberStyles.Any with the current culture, so thousands separators, currency
        ''' symbols and surrounding spaces are accepted as numeric.
        ''' </summary>
        Private Shared Function IsNumericText(text As String) As Boolean
            Dim number As Double
            Return Double.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, number)
        End Function

        ''' <summary>A new row of a set of fields takes the currency of the estimate.</summary>
        Private Sub InitializeSetRowCurrency(rowID As Long, table As String, setOfFields As String)
            ' Only the MT and PL set tables carry a currency column. For any other table the
            ' column stays Nothing and nothing is done.
            Dim column As String = Nothing
            Select Case table
                Case "DataMinutesMT" : column = "CurrencyMT"
                Case "DataMinutesPL" : column = "CurrencyPL"
            End Select
            ' Sets tables other than DataMinutesMT and DataMinutesPL are left untouched.
            If column Is Nothing Then Return
            ' The master currency is written only where the column holds an empty string. If the
            ' insert that created the row was itself a write of CurrencyMT or CurrencyPL, the
            ' value given is kept.
            ExecSql("UPDATE " & table & " SET " & column & " = @Currency WHERE IDInMinutes = @ID AND SetOfFields = @Set AND " & column & " = ''",
                    P("@Currency", GetMasterCurrency()), P("@ID", rowID), P("@Set", setOfFields))
        End Sub

        ''' <summary>The percentages (CoefficientMTPct...) are written as their coefficient; the other computed values are not written.</summary>
        Private Sub WriteVirtualMinuteField(rowID As Long, place As MinuteFieldPlace, value As Object)
            ' The value is converted to a Double before the column is checked, so it must be
            ' convertible even for a virtual column that is not stored.
            Dim number As Double = CDbl(ToStoredMinuteValue(value, False, False))
            ' Matching is on the upper-case invariant form of the column name, so it does not
            ' depend on how the name is capitalised.
            Select Case place.Column.ToUpperInvariant()
                Case "COEFFICIENTMTPCT"
                    ' A percentage is stored as a fraction: writing 15 stores 0.15 in
                    ' DataMinutesMT.CoefficientMT of the same set. The ColumnID is the set name
                    ' followed by "_CoefficientMT", and the write goes back through
                    ' WriteMinuteField and so reaches the set-table branch.
                    WriteMinuteField(rowID, New MinuteFieldPlace With {.ColumnID = place.SetOfFields & "_CoefficientMT", .Table = "DataMinutesMT", .Column = "CoefficientMT", .SetOfFields = place.SetOfFields}, number / 100)
                ' Works the same way for the WF set: 150 becomes 1.5 in
                ' DataMinutesWF.CoefficientWF.
                Case "COEFFICIENTWFPCT"
                    WriteMinuteField(rowID, New MinuteFieldPlace With {.ColumnID = place.SetOfFields & "_CoefficientWF", .Table = "DataMinutesWF", .Column = "CoefficientWF", .SetOfFields = place.SetOfFields}, number / 100)
            End Select
        End Sub

        ''' <summary>Writes the Gantt tasks a row is assigned to (DataMinutesGantt and the text TaskInGantt).</summary>
        Friend Sub WriteGanttImage(rowID As Long, image As GanttImage)
            ' All previous assignments of the row are removed first, so the image given replaces
            ' them completely. A Nothing image leaves the row with no Gantt tasks.
            ExecSql("DELETE FROM DataMinutesGantt WHERE IDInMinutes = @ID", P("@ID", rowID))
            Dim keys As New List(Of String)
            If image IsNot Nothing Then
                For Each task In image.Tasks
                    ' A task is identified by its Key, or by its TaskID when the Key is empty. A
                    ' task with neither is skipped and appears in neither the table nor the text.
                    Dim key As String = If(task.Key <> "", task.Key, task.TaskID)
                    If key = "" Then Continue For
                    keys.Add(key)
                    ' The percentage of the task is stored with its key.
                    ExecSql("INSERT INTO DataMinutesGantt (IDInMinutes, KeyInGantt, Percent) VALUES (@ID, @Key, @Percent)",
                            P("@ID", rowID), P("@Key", key), P("@Percent", task.Percent))
                Next
            End If
            ' The text column mirrors the inserted keys joined by ";". Two tasks with the keys A
            ' and B give "A;B", and no tasks give an empty string.
            ExecSql("UPDATE Minutes SET TaskInGantt = @Text WHERE RowID = @ID", P("@Text", String.Join(";", keys)), P("@ID", rowID))
        End Sub

        ''' <summary>
        ''' Writes fields of a row of the minutes (ColumnID = value); the row and the task are flagged
        ''' for calculation. Returns "" when written, otherwise the reason it was not.
        ''' </summary>
        Public Function WriteRowInfo(ByRef Fields As Dictionary(Of String, Object), TaskIndex As String, LineNumber As Integer,
                                     Optional ImmediateUpdate As Boolean = False, Optional MarkAsChanged As Boolean = True,
                                     Optional FlagForRecalc As Boolean = True, Optional FromUserAPI As Boolean = False,
                                     Optional ForUpdate As Boolean = False, Optional ByRef MustRepaint As Boolean = False,
                                     Optional AdaptUniqueFields As Boolean = True, Optional WithoutFormulas As Boolean = False) As String
            ' Nothing to write counts as success, so "" is returned before the frozen check.
            If Fields Is Nothing OrElse Fields.Count = 0 Then Return ""
            ' A frozen version refuses every write with this message, and the caller receives it
            ' as the result.
            If VersionFrozen Then Return "The version of the estimate is frozen."
            ' The row is found by task and line. A non-positive ID means there is no such row in
            ' the current version.
            Dim rowID = GetMinuteRowID(TaskIndex, LineNumber)
            If rowID <= 0 Then Return String.Format("The row {0} of the task {1} does not exist.", LineNumber, TaskIndex)
            ' The field definitions are loaded once per call and reused to resolve every key of
            ' Fields.
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim quantityWritten As Boolean = False
            Dim owned = BeginOwnTransaction()
            Try
                For Each kvp In Fields
                    ' Key columns (the ones that identify the row) are never written through this
                    ' method, even when the caller includes them.
                    If MinuteKeyColumns.Contains(kvp.Key, StringComparer.OrdinalIgnoreCase) Then Continue For
                    ' The "{FORUNDO}" marker is not a value and is skipped.
                    If TypeOf kvp.Value Is String AndAlso CStr(kvp.Value) = "{FORUNDO}" Then Continue For
                    Dim place = ResolveMinuteField(kvp.Key, definitions)
                    WriteMinuteField(rowID, place, kvp.Value)
                    ' Records whether Quantity or QuantityPerUnit of Minutes was written, so that
                    ' QuantityChangedInSet is raised once after the loop and not once per field.
                    If place IsNot Nothing AndAlso place.Table = "Minutes" AndAlso
                       (place.Column.Equals("Quantity", StringComparison.OrdinalIgnoreCase) OrElse place.Column.Equals("QuantityPerUnit", StringComparison.OrdinalIgnoreCase)) Then quantityWritten = True
                    ' A write to a column named TaskInGantt, in any table, sets MustRepaint for
                    ' the caller. It is never reset here, so in WriteRowInfoMultiple it stays True
                    ' once any row sets it.
                    If place IsNot Nothing AndAlso place.Column.Equals("TaskInGantt", StringComparison.OrdinalIgnoreCase) Then MustRepaint = True
                Next
                ' With FlagForRecalc, both the row and its task are marked for calculation inside
                ' the same transaction as the writes.
                If FlagForRecalc Then
                    FlagMinuteRows("RowID = @ID", P("@ID", rowID))
                    FlagTaskForRecalc(TaskIndex)
                End If
                ' Committed only after every field has been written; any exception rolls the whole
                ' row back and is rethrown.
                EndOwnTransaction(owned, True)
            Catch ex As Exception
                EndOwnTransaction(owned, False)
                Throw
            End Try
            ' MarkAsChanged controls only mustrecord. The recalculation flags below are set on
            ' every successful write.
            If MarkAsChanged Then mustrecord = True
            MustRecalcDetailRows = True
            MustRecalcDetailRowsSelling = True
            ' Raised after the transaction has ended, so handlers see the written quantity.
            If quantityWritten Then RaiseEvent QuantityChangedInSet(TaskIndex, LineNumber)
            Return ""
        End Function

        ''' <summary>Writes the same fields into several rows (task and line of each reference). Returns "" when written.</summary>
        Public Function WriteRowInfoMultiple(ByRef Fields As Dictionary(Of String, Object), TaskList As TaskReference(), Optional ImmediateUpdate As Boolean = False,
                                             Optional ByRef MustRepaint As Boolean = False, Optional AdaptUniqueFields As Boolean = True) As String
            ' A Nothing list writes nothing and counts as success.
            If TaskList Is Nothing Then Return ""
            ' One transaction spans all rows, so the rows are written together or not at all.
            Dim owned = BeginOwnTransaction()
            Try
                For Each reference In TaskList
                    ' Each row is written with MarkAsChanged and FlagForRecalc set to True, and it
                    ' shares the same Fields dictionary and MustRepaint variable.
                    Dim result = WriteRowInfo(Fields, reference.Taskindex, reference.Linenumber, ImmediateUpdate, True, True, False, False, MustRepaint, AdaptUniqueFields)
                    ' The first row that reports a reason (frozen version, missing row) stops the
                    ' loop. The outer transaction is ended with False, and that reason is
                    ' returned.
                    If result <> "" Then
                        EndOwnTransaction(owned, False)
                        Return result
                    End If
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            Return ""
        End Function

        ''' <summary>Empties every field of a row of the minutes (the row stays, with its set depth).</summary>
        Public Sub ClearAllDataOnRow(TaskIndex As String, LineNumber As Integer)
            ' A row that does not exist is ignored, with no message.
            Dim rowID = GetMinuteRowID(TaskIndex, LineNumber)
            If rowID <= 0 Then Return
            Dim owned = BeginOwnTransaction()
            Try
                ' All child data of the row (set tables and details) is deleted; the Minutes row
                ' itself is kept and only emptied.
                For Each child In MinuteChildTables
                    ExecSql("DELETE FROM " & child & " WHERE IDInMinutes = @ID", P("@ID", rowID))
                Next
                Dim assignments As New List(Of String)
                ' The reset value of each Minutes column follows its declared type, so columns
                ' added to the table are cleared without changes here.
                For Each column In TableColumnTypes("Minutes")
                    ' The key columns and Guid, SetDepth, SetVisibility and IsGroupHeader are
                    ' kept, so the row stays at its place and in its set.
                    If MinuteKeyColumns.Contains(column.Key, StringComparer.OrdinalIgnoreCase) OrElse
                       {"Guid", "SetDepth", "SetVisibility", "IsGroupHeader"}.Contains(column.Key, StringComparer.OrdinalIgnoreCase) Then Continue For
                    ' The type is checked for BLOB first, so a blob column is set to NULL whatever
                    ' else its declared type contains.
                    If column.Value.Contains("BLOB") Then
                        assignments.Add("[" & column.Key & "] = NULL")
                    ElseIf column.Key.Equals("ArticleDate", StringComparison.OrdinalIgnoreCase) OrElse column.Key.Equals("AlterDate", StringComparison.OrdinalIgnoreCase) Then
                        ' These two date columns are reset to the fixed value 2415020.5 rather
                        ' than to 0.
                        assignments.Add("[" & column.Key & "] = 2415020.5")
                    ElseIf column.Value.Contains("TEXT") OrElse column.Value.Contains("CHAR") Then
                        assignments.Add("[" & column.Key & "] = ''")
                    Else
                        assignments.Add("[" & column.Key & "] = 0")
                    End If
                Next
                ' All columns are cleared in one UPDATE, and the row is marked for both cost and
                ' selling calculation.
                ExecSql("UPDATE Minutes SET " & String.Join(", ", assignments) & ", DataIsWrong = 1, SellingDataIsWrong = 1 WHERE RowID = @ID", P("@ID", rowID))
                ' The task of the row is flagged too, so its totals are computed again.
                FlagTaskForRecalc(TaskIndex)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
        End Sub

        ''' <summary>
        ''' Sets the font style and the colour mark of rows (kept in FreeField: characters 4 to 7 strikeout,
        ''' italic, bold, underline; 8 the colour). -1 leaves an attribute as it is.
        ''' </summary>
        Public Sub SetAttributesOnRow(TaskIndex As String, FirstRow As Integer, LastRow As Integer, Bold As Integer, Italic As Integer, Underline As Integer,
                                      Striked As Integer, Optional Color As ColorMarking = CType(-1, ColorMarking))
            ' Every row in the range is updated inside one transaction.
            Dim owned = BeginOwnTransaction()
            Try
                ' The range is inclusive at both ends and limited to the current version. A
                ' FirstRow greater than LastRow matches no row.
                For Each row As DataRow In GetDataTable("SELECT RowID, FreeField FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber <= @To",
                                                        P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@From", FirstRow), P("@To", LastRow)).Rows
                    ' Padding to 12 characters ensures that positions 4 to 8 exist even for a
                    ' short or empty FreeField. Characters beyond them are kept as they are.
                    Dim chars = CStr(row("FreeField")).PadRight(12, " "c).ToCharArray()
                    ' Each attribute is written only when it is not -1. Any other non-zero value
                    ' writes "X" and 0 writes a space. For example Bold = 1 with the others at -1
                    ' changes only character 6.
                    If Striked <> -1 Then chars(4) = If(Striked <> 0, "X"c, " "c)
                    If Italic <> -1 Then chars(5) = If(Italic <> 0, "X"c, " "c)
                    If Bold <> -1 Then chars(6) = If(Bold <> 0, "X"c, " "c)
                    If Underline <> -1 Then chars(7) = If(Underline <> 0, "X"c, " "c)
                    ' The colour mark is replaced only when Color is not -1, which is the default
                    ' of the optional parameter.
                    If CInt(Color) <> -1 Then chars(8) = ColorMarkLetter(Color)
                    ' The whole padded string is written back, so a FreeField shorter than 12
                    ' characters is stored 12 characters long from then on.
                    ExecSql("UPDATE Minutes SET FreeField = @Free WHERE RowID = @ID", P("@Free", New String(chars)), P("@ID", row("RowID")))
                Next
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
        End Sub

        ''' <summary>
        ''' Maps a colour to the single letter stored at position 8 of FreeField. Pink is stored as
        ''' "K", not "P", which is used for Purple.
        ''' </summary>
        Private Shared Function ColorMarkLetter(color As ColorMarking) As Char
            Select Case color
                Case ColorMarking.Yellow : Return "Y"c
                Case ColorMarking.Green : Return "G"c
                Case ColorMarking.Blue : Return "B"c
                Case ColorMarking.Orange : Return "O"c
                Case ColorMarking.Pink : Return "K"c
                Case ColorMarking.Purple : Return "P"c
                Case ColorMarking.Red : Return "R"c
                ' Any colour not listed here writes a space, which clears the mark.
                Case Else : Return " "c
            End Select
        End Function

        ''' <summary>
        ''' Sets or clears the flags "costs / selling prices to calculate" of the rows of the minutes
        ''' meeting a condition (on the table Minutes); with AlsoHeaders, a flag set marks the header
        ''' rows of their tasks too (the WBS shows those tasks as to be calculated).
        ''' </summary>
        Public Sub SetDataIsWrongFlags(Condition As String, Costs As Boolean, Value As Integer, Selling As Boolean, Optional AlsoHeaders As Boolean = True, Optional Params As List(Of SQLiteParameter) = Nothing)
            ' One SET assignment is built for each kind of flag asked for, and both share the
            ' parameter @Value.
            Dim assignments As New List(Of String)
            If Costs Then assignments.Add("DataIsWrong = @Value")
            If Selling Then assignments.Add("SellingDataIsWrong = @Value")
            ' When neither Costs nor Selling is asked for, nothing is updated and no flag of the
            ' object changes.
            If assignments.Count = 0 Then Return
            ' @Value and @Version are always bound. The caller's Params supply whatever names its
            ' Condition uses.
            Dim parameters As New List(Of SQLiteParameter) From {P("@Value", Value), P("@Version", ProgressStatement)}
            If Params IsNot Nothing Then parameters.AddRange(Params)
            ' Condition is inserted as SQL text in brackets and applies to the current version
            ' only.
            ExecSql("UPDATE Minutes SET " & String.Join(", ", assignments) & " WHERE ProgressStatementItBelongs = @Version AND (" & Condition & ")", parameters.ToArray())
            ' Only setting a flag (non-zero) spreads to the header rows and to the object's
            ' recalculation flags. Clearing a flag affects only the matching rows.
            If Value <> 0 Then
                If AlsoHeaders Then
                    ExecSql("UPDATE Minutes SET DataIsWrong = 1, SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0 AND TaskIndex IN " &
                            "(SELECT TaskIndex FROM Minutes WHERE ProgressStatementItBelongs = @Version AND (" & Condition & "))", parameters.Select(Function(p) New SQLiteParameter(p.ParameterName, p.Value)).ToArray())
                End If
                MustRecalcDetailRows = True
                MustRecalcDetailRowsSelling = True
            End If
        End Sub

        ''' <summary>Flags every row of the minutes of the tasks of a branch (given by its hex index or a prefix) for calculation.</summary>
        Public Sub FlagAllRowsAsDirty(HexID As String)
            ' A full index of 24 or more characters is reduced to its significant part; a shorter
            ' string is used as the prefix as given. Nothing gives the empty prefix, and the
            ' pattern "%" then matches every branch.
            Dim prefix As String = If(HexID Is Nothing, "", If(HexID.Length >= 24, SignificantPartOf(HexID), HexID))
            ' The rows are selected through the BoQ table: every task whose hex index starts with
            ' the prefix has all its minute rows flagged.
            FlagMinuteRows("ProgressStatementItBelongs = @Version AND TaskIndex IN (SELECT BoQLinkedToParent FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Prefix)",
                           P("@Version", ProgressStatement), P("@Prefix", prefix & "%"))
            ' The BoQ entries of the branch are flagged for cost and selling calculation too.
            ExecSql("UPDATE BoQ SET BOQDataIsWrong = 1, BOQSellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex LIKE @Prefix",
                    P("@Version", ProgressStatement), P("@Prefix", prefix & "%"))
            SetMightNeedRecalc()
        End Sub

        ''' <summary>Flags the header row (line 0) of the minute of a task for calculation.</summary>
        Public Sub flagTaskToBeCalclulatedOnRowZero(HexID As String)
            ' The minute belongs to the parent task when there is one. Otherwise the hex ID is
            ' resolved to a task key of its own.
            Dim owner As String = GetParentTask(HexID)
            FlagTaskForRecalc(If(owner = "", ResolveTaskKey(HexID), owner))
        End Sub

#End Region

#Region "Inserting and deleting rows of the minutes"

        ''' <summary>The quantity of a new row (the setting "default quantity is 1").</summary>
        Private Function DefaultQuantityOfNewRow() As Double
            ' Any NullReferenceException while reading the settings falls through to the default
            ' of 0.
            Try
                If MyAPI IsNot Nothing AndAlso MyAPI.CommonSettings IsNot Nothing AndAlso MyAPI.CommonSettings.DefaultQtyIs1 Then Return 1
            Catch ex As NullReferenceException
            End Try
            ' Returned when there is no API object or no settings, or when the setting is off.
            Return 0
        End Function

        ''' <summary>Moves the lines of a task from FromLine down by Shift (up when negative).</summary>
        Private Sub ShiftMinuteLines(taskIndex As String, fromLine As Integer, shift As Integer)
            ' A zero shift issues no statement.
            If shift = 0 Then Return
            ' Every line from fromLine on moves, including fromLine itself. This is how insertion
            ' opens a gap and deletion closes one.
            ExecSql("UPDATE Minutes SET LineNumber = LineNumber + @Shift WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From",
                    P("@Shift", shift), P("@Version", ProgressStatement), P("@Task", taskIndex), P("@From", fromLine))
        End Sub

        ''' <summary>
        ''' Inserts NumberOfRows empty rows into the minute of a task after the line RowToInsertAfter
        ''' (0 = at the top). A row inserted inside a set takes its depth (Inline, Copy).
        ''' </summary>
        Public Sub InsertRowsIntoDetail(TaskIndex As String, RowToInsertAfter As Integer, NumberOfRows As Integer,
                                        Optional Mode As InsertRowMode = InsertRowMode.Inline, Optional RowType As Common.RowType = Common.RowType.Line)
            ' A count below 1 does nothing; a negative position is treated as 0, which means at
            ' the top.
            If NumberOfRows < 1 Then Return
            If RowToInsertAfter < 0 Then RowToInsertAfter = 0
            Dim owned = BeginOwnTransaction()
            Try
                EnsureMinuteHeaderRow(TaskIndex)
                ' Rows get depth 0 unless the Inline or Copy mode finds them inside a set.
                Dim depth As Integer = 0
                If Mode = InsertRowMode.Inline OrElse Mode = InsertRowMode.Copy Then
                    ' The depths of the row above the gap and of the row below it are read. Either
                    ' lookup is Nothing when that line does not exist.
                    Dim above = Scalar("SELECT SetDepth FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber = @Line",
                                       P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@Line", RowToInsertAfter))
                    Dim below = Scalar("SELECT SetDepth FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber = @Line",
                                       P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@Line", RowToInsertAfter + 1))
                    ' Inside a set when the next row is in it too.
                    If above IsNot Nothing AndAlso below IsNot Nothing AndAlso RowToInsertAfter > 0 Then depth = Math.Min(CInt(above), CInt(below))
                End If
                ' CollapsedAtLast ignores the given position and appends after the last line
                ' (after 0 when the task has none). It keeps depth 0, because the depth lookup
                ' runs only for Inline and Copy.
                If Mode = InsertRowMode.CollapsedAtLast Then
                    RowToInsertAfter = Math.Max(GetTaskMaxLineNumber(TaskIndex), 0)
                End If
                ShiftMinuteLines(TaskIndex, RowToInsertAfter + 1, NumberOfRows)
                ' Rows of type Empty start with quantity 0. Other types take the default from the
                ' settings.
                Dim quantity As Double = If(RowType = Common.RowType.Empty, 0, DefaultQuantityOfNewRow())
                For i As Integer = 1 To NumberOfRows
                    ' Each new row gets a new Guid, the computed depth and both calculation flags
                    ' set. All other columns take their table defaults.
                    ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid, Quantity, SetDepth, DataIsWrong, SellingDataIsWrong) " &
                            "VALUES (@Version, @Task, @Line, @Guid, @Quantity, @Depth, 1, 1)",
                            P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@Line", RowToInsertAfter + i), P("@Guid", NewGuid()),
                            P("@Quantity", quantity), P("@Depth", depth))
                Next
                ' The task is flagged inside the transaction, so its totals include the new rows.
                FlagTaskForRecalc(TaskIndex)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            MustRecalcDetailRows = True
        End Sub

        ''' <summary>Makes sure a task has its header row (line 0) in the minutes.</summary>
        Friend Sub EnsureMinuteHeaderRow(taskIndex As String)
            If GetMinuteRowID(taskIndex, 0) > 0 Then Return
            ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid) VALUES (@Version, @Task, 0, @Guid)",
                    P("@Version", ProgressStatement), P("@Task", taskIndex), P("@Guid", NewGuid()))
        End Sub

        ''' <summary>Deletes NumberOfRows rows of the minute of a task from the line RowToDeleteFrom; the lines after them move up.</summary>
        Public Sub DeleteRowsFromDetail(TaskIndex As String, RowToDeleteFrom As Integer, Optional NumberOfRows As Integer = 1, Optional RecalcTask As Boolean = True)
            If NumberOfRows < 1 OrElse RowToDeleteFrom < 1 Then Return
            Dim owned = BeginOwnTransaction()
            Try
                ' The range is half-open: from RowToDeleteFrom up to, but not including,
                ' RowToDeleteFrom + NumberOfRows.
                Dim condition As String = "ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber < @To"
                ' The child rows go first because they are found through Minutes. After the
                ' Minutes rows are deleted, the subquery would find nothing and the child data
                ' would remain.
                For Each child In MinuteChildTables
                    ExecSql("DELETE FROM " & child & " WHERE IDInMinutes IN (SELECT RowID FROM Minutes WHERE " & condition & ")",
                            P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@From", RowToDeleteFrom), P("@To", RowToDeleteFrom + NumberOfRows))
                Next
                ExecSql("DELETE FROM Minutes WHERE " & condition, P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@From", RowToDeleteFrom), P("@To", RowToDeleteFrom + NumberOfRows))
                ShiftMinuteLines(TaskIndex, RowToDeleteFrom + NumberOfRows, -NumberOfRows)
                FlagTaskForRecalc(TaskIndex)
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            mustrecord = True
            MustRecalcDetailRows = True
            ' Raised after the transaction with the first line and the count the caller gave, even
            ' when fewer rows existed in that range.
            RaiseEvent RowsDeletedInMinutes(TaskIndex, RowToDeleteFrom, NumberOfRows)
        End Sub

        ''' <summary>
        ''' Deletes the detail rows of the minutes (every task when TaskIndex is ""); with KeepOneRow each
        ''' task keeps one empty row.
        ''' </summary>
        Public Sub DeleteAllRowsFromDetail(TaskIndex As String, Optional KeepOneRow As Boolean = True)
            Dim owned = BeginOwnTransaction()
            Try
                ' LineNumber > 0 keeps every header row. An empty TaskIndex leaves out the task
                ' filter, so every task of the version is emptied.
                Dim condition As String = "ProgressStatementItBelongs = @Version AND LineNumber > 0" & If(TaskIndex = "", "", " AND TaskIndex = @Task")
                For Each child In MinuteChildTables
                    ' @Task is bound even when the condition does not use it.
                    ExecSql("DELETE FROM " & child & " WHERE IDInMinutes IN (SELECT RowID FROM Minutes WHERE " & condition & ")", P("@Version", ProgressStatement), P("@Task", TaskIndex))
                Next
                ExecSql("DELETE FROM Minutes WHERE " & condition, P("@Version", ProgressStatement), P("@Task", TaskIndex))
                ' The header rows are marked for both calculations because their tasks have lost
                ' their detail.
                ExecSql("UPDATE Minutes SET DataIsWrong = 1, SellingDataIsWrong = 1 WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0" & If(TaskIndex = "", "", " AND TaskIndex = @Task"),
                        P("@Version", ProgressStatement), P("@Task", TaskIndex))
                If KeepOneRow Then
                    ' Only tasks that have a header row get a new empty row.
                    For Each row As DataRow In GetDataTable("SELECT TaskIndex FROM Minutes WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0" & If(TaskIndex = "", "", " AND TaskIndex = @Task"),
                                                            P("@Version", ProgressStatement), P("@Task", TaskIndex)).Rows
                        CheckAndCreateDefaultRows(CStr(row("TaskIndex")))
                    Next
                End If
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            ' Marks the estimate as possibly needing calculation in addition to the flagged header
            ' rows.
            SetMightNeedRecalc()
            mustrecord = True
        End Sub

        ''' <summary>Makes sure a task has its header row and at least one detail row.</summary>
        Public Sub CheckAndCreateDefaultRows(TaskIndex As String)
            ' The header row is ensured first, so it exists even when detail rows are already
            ' present.
            EnsureMinuteHeaderRow(TaskIndex)
            ' Only detail lines are counted; the header row alone counts as 0.
            Dim count = CLng(Scalar("SELECT COUNT(*) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber > 0",
                                    P("@Version", ProgressStatement), P("@Task", TaskIndex)))
            If count = 0 Then
                ExecSql("INSERT INTO Minutes (ProgressStatementItBelongs, TaskIndex, LineNumber, Guid, Quantity) VALUES (@Version, @Task, 1, @Guid, @Quantity)",
                        P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@Guid", NewGuid()), P("@Quantity", DefaultQuantityOfNewRow()))
            End If
        End Sub

#End Region

#Region "Buffers of rows of the minutes (copy, undo)"

        ' A buffer is a set of rows of the minutes kept under a task index of its own ("w" and the
        ' number of the buffer) in the attached buffer file (UndoRedoBuffer: the copy/undo buffer or
        ' the glossary). Without an attached buffer, the rows stay in the estimate under the version
        ' -1, which no view and no calculation reads.

        ''' <summary>The task index under which the rows of a buffer are kept.</summary>
        Friend Shared Function MinuteBufferTaskIndex(bufferID As Integer) As String
            ' For example buffer 5 gives "w00000005", padded with zeros to 24 characters:
            ' "w00000005000000000000000".
            Return ("w" & bufferID.ToString("D8", CultureInfo.InvariantCulture)).PadRight(24, "0"c)
        End Function

        ''' <summary>The schema ("UndoRedoBuffer" or "main") and the version of the buffer rows.</summary>
        Private Function MinuteBufferLocation(ByRef version As Integer) As String
            ' Checked on every call, so the location follows whether the UndoRedoBuffer database
            ' is attached at that moment.
            If IsDatabaseAttached("UndoRedoBuffer") Then
                version = 0
                Return "UndoRedoBuffer"
            End If
            version = -1
            Return "main"
        End Function

        ''' <summary>True when a database is attached under this alias.</summary>
        Friend Function IsDatabaseAttached(aliasName As String) As Boolean
            For Each row As DataRow In GetDataTable("PRAGMA database_list").Rows
                ' The alias is compared ignoring case.
                If String.Equals(CStr(row("name")), aliasName, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Copies rows (with their data in the child tables) from one place to another: the rows of
        ''' SourceTask from line FromLine to ToLine in the schema/version given, to TargetTask, their
        ''' line numbers moved by LineShift. Returns the number of rows copied.
        ''' </summary>
        Friend Function CopyMinuteRowsBetween(sourceSchema As String, sourceVersion As Integer, sourceTask As String, fromLine As Integer, toLine As Integer,
                                              targetSchema As String, targetVersion As Integer, targetTask As String, lineShift As Integer,
                                              newGuids As Boolean) As Integer
            ' The copy uses all known columns of Minutes except RowID, so each copied row receives
            ' a new RowID in the target.
            Dim columns = TableColumnTypes("Minutes").Keys.Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
            Dim targetColumns = ColumnsOfSchemaTable(targetSchema, "Minutes")
            ' Only columns that also exist in the target table are copied, so a target schema with
            ' fewer columns still accepts the rows.
            columns = columns.Where(Function(c) targetColumns.Contains(c)).ToList()
            Dim selectList As New List(Of String)
            For Each c In columns
                Select Case c.ToUpperInvariant()
                    ' The version, task and line are not copied but replaced, so the rows change
                    ' owner and are renumbered in the same statement.
                    Case "PROGRESSSTATEMENTITBELONGS" : selectList.Add("@TargetVersion")
                    Case "TASKINDEX" : selectList.Add("@TargetTask")
                    Case "LINENUMBER" : selectList.Add("LineNumber + @Shift")
                    Case Else : selectList.Add("[" & c & "]")
                End Select
            Next
            ' A negative toLine means no upper bound. The rows are read in line order and copied
            ' one at a time, so the new RowID of each can be captured.
            Dim rows = GetDataTable("SELECT RowID FROM " & sourceSchema & ".Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber <= @To ORDER BY LineNumber",
                                    P("@Version", sourceVersion), P("@Task", sourceTask), P("@From", fromLine), P("@To", If(toLine < 0, Integer.MaxValue, toLine)))
            For Each row As DataRow In rows.Rows
                ' INSERT ... SELECT copies the row inside the database, so its values, blobs
                ' included, are never loaded into memory.
                ExecSql("INSERT INTO " & targetSchema & ".Minutes (" & String.Join(", ", columns.Select(Function(c) "[" & c & "]")) & ") SELECT " & String.Join(", ", selectList) &
                        " FROM " & sourceSchema & ".Minutes WHERE RowID = @RowID",
                        P("@TargetVersion", targetVersion), P("@TargetTask", targetTask), P("@Shift", lineShift), P("@RowID", row("RowID")))
                ' Read right after the Minutes insert and before the child inserts, because each
                ' child insert changes last_insert_rowid.
                Dim newID = CLng(Scalar("SELECT last_insert_rowid()"))
                ' Without newGuids the copy keeps the source Guid; with it, the copy gets a new
                ' one.
                If newGuids Then ExecSql("UPDATE " & targetSchema & ".Minutes SET Guid = @Guid WHERE RowID = @ID", P("@Guid", NewGuid()), P("@ID", newID))
                ' The data of every child table is copied with the row, limited to the columns the
                ' target child table also has.
                For Each child In MinuteChildTables
                    Dim childColumns = TableColumnTypes(child).Keys.Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
                    Dim targetChildColumns = ColumnsOfSchemaTable(targetSchema, child)
                    childColumns = childColumns.Where(Function(c) targetChildColumns.Contains(c)).ToList()
                    ExecSql("INSERT INTO " & targetSchema & "." & child & " (" & String.Join(", ", childColumns.Select(Function(c) "[" & c & "]")) & ") SELECT " &
                            String.Join(", ", childColumns.Select(Function(c) If(c.Equals("IDInMinutes", StringComparison.OrdinalIgnoreCase), "@NewID", "[" & c & "]"))) &
                            " FROM " & sourceSchema & "." & child & " WHERE IDInMinutes = @OldID",
                            P("@NewID", newID), P("@OldID", row("RowID")))
                Next
            Next
            ' The result is the number of source rows found in the range.
            Return rows.Rows.Count
        End Function

        ''' <summary>The columns of a table in an attached schema.</summary>
        Private Function ColumnsOfSchemaTable(schema As String, table As String) As HashSet(Of String)
            Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each row As DataRow In GetDataTable("PRAGMA " & schema & ".table_info([" & table & "])").Rows
                ' The set ignores case, so column names that differ only in capitalisation still
                ' match.
                result.Add(CStr(row("name")))
            Next
            Return result
        End Function

        ''' <summary>Deletes the rows of a task (and their data) from a schema/version.</summary>
        Private Sub DeleteMinuteRowsIn(schema As String, version As Integer, taskIndex As String)
            ' The subquery finds the RowIDs of the task's rows in that schema and version.
            Dim condition As String = "SELECT RowID FROM " & schema & ".Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task"
            ' Child data is deleted before the Minutes rows, while the subquery can still find
            ' them.
            For Each child In MinuteChildTables
                ExecSql("DELETE FROM " & schema & "." & child & " WHERE IDInMinutes IN (" & condition & ")", P("@Version", version), P("@Task", taskIndex))
            Next
            ExecSql("DELETE FROM " & schema & ".Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task", P("@Version", version), P("@Task", taskIndex))
        End Sub

        ''' <summary>
        ''' Copies NumberOfRows rows of a task from the line StartingRow into a buffer (the buffer is
        ''' emptied first). Returns the number of rows copied.
        ''' </summary>
        Public Function CopyToBufferFromDetail(TaskIndex As String, StartingRow As Integer, NumberOfRows As Integer, BufferID As Integer,
                                               Optional UseUndoRedoBuffer As Boolean = True, Optional OnlyVisibleRows As Boolean = False) As Integer
            Dim version As Integer
            ' The buffer schema and version are chosen automatically; the UseUndoRedoBuffer
            ' argument is not read.
            Dim schema = MinuteBufferLocation(version)
            Dim bufferTask = MinuteBufferTaskIndex(BufferID)
            ' The buffer is emptied before the count is checked, so a call with NumberOfRows below
            ' 1 leaves an empty buffer and returns 0.
            DeleteMinuteRowsIn(schema, version, bufferTask)
            If NumberOfRows < 1 Then Return 0
            ' The rows of the buffer are numbered from 1.
            Return CopyMinuteRowsBetween("main", ProgressStatement, TaskIndex, StartingRow, StartingRow + NumberOfRows - 1,
                                         schema, version, bufferTask, 1 - StartingRow, False)
        End Function

        ''' <summary>Copies one row (given by its RowID) into a buffer.</summary>
        Public Function CopyToBufferFromDetail(RowID As Long, BufferID As Integer) As Integer
            Dim task As String = ""
            Dim line As Integer = -1
            ' GetTaskAndLineNr fills in the task and line of the row. The line stays -1 when they
            ' are not found.
            GetTaskAndLineNr(RowID, task, line)
            ' An unknown RowID copies nothing; the buffer is not touched in that case.
            If line < 0 Then Return 0
            Return CopyToBufferFromDetail(task, line, 1, BufferID, True)
        End Function

        ''' <summary>
        ''' Inserts the rows of a buffer into the minute of a task at the line StartingRow (the lines
        ''' from there move down). NrRowsPasted receives their number. Returns "" when pasted.
        ''' </summary>
        Public Function PasteFromBufferToDetail(TaskIndex As String, StartingRow As Integer, BufferID As Integer, Optional UseUndoRedoBuffer As Boolean = True,
                                                Optional Full As Boolean = True, Optional UniqueHandling As UniqueFieldHandling = UniqueFieldHandling.CurrentUniqueFields,
                                                Optional ByRef NrRowsPasted As Integer = 0, Optional MarkAsChanged As Boolean = True,
                                                Optional FlagForRecalc As Boolean = True, Optional AlsoPasteMissingReferencesToDatabase As Boolean = False,
                                                Optional ByRef StartingRowInDatabase As Integer = 0, Optional ByRef NrRowsInDatabase As Integer = 0) As String
            ' The ByRef results are reset first, so the caller sees 0 when the paste stops early.
            NrRowsPasted = 0
            StartingRowInDatabase = 0
            NrRowsInDatabase = 0
            If StartingRow < 1 Then StartingRow = 1
            Dim version As Integer
            Dim schema = MinuteBufferLocation(version)
            Dim bufferTask = MinuteBufferTaskIndex(BufferID)
            ' The number of buffer rows decides the size of the gap opened below.
            Dim count = CInt(CLng(Scalar("SELECT COUNT(*) FROM " & schema & ".Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task",
                                         P("@Version", version), P("@Task", bufferTask))))
            ' An empty buffer returns its reason before any transaction is opened.
            If count = 0 Then Return "The buffer is empty."
            Dim owned = BeginOwnTransaction()
            Try
                EnsureMinuteHeaderRow(TaskIndex)
                ' Every line from StartingRow on moves down by the number of buffer rows.
                ShiftMinuteLines(TaskIndex, StartingRow, count)
                ' The buffer's lowest line is found so that the shift places that line exactly at
                ' StartingRow.
                Dim firstLine = CInt(CLng(Scalar("SELECT MIN(LineNumber) FROM " & schema & ".Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task",
                                                 P("@Version", version), P("@Task", bufferTask))))
                ' All buffer lines are copied (from 0, no upper bound). With Full set to False the
                ' pasted rows get new Guids; with Full they keep the buffer's Guids.
                NrRowsPasted = CopyMinuteRowsBetween(schema, version, bufferTask, 0, -1, "main", ProgressStatement, TaskIndex, StartingRow - firstLine, Not Full)
                ' Lines of a buffer may not be consecutive: the pasted rows are numbered again.
                Dim line As Integer = StartingRow
                ' The rows in the gap are renumbered one after the other from StartingRow, in
                ' order of line and then RowID.
                For Each row As DataRow In GetDataTable("SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber < @To ORDER BY LineNumber, RowID",
                                                        P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@From", StartingRow), P("@To", StartingRow + count)).Rows
                    ExecSql("UPDATE Minutes SET LineNumber = @Line WHERE RowID = @ID", P("@Line", line), P("@ID", row("RowID")))
                    line += 1
                Next
                ' Missing article references are copied only when asked and when the estimate has
                ' a database. That call also fills the two ByRef results about those rows.
                If AlsoPasteMissingReferencesToDatabase AndAlso DatabaseOfEstimate Then
                    PasteMissingInternalArticles(TaskIndex, StartingRow, NrRowsPasted, StartingRowInDatabase, NrRowsInDatabase)
                End If
                If FlagForRecalc Then
                    ' Only the pasted lines are flagged, by the count actually copied, and then
                    ' the task.
                    FlagMinuteRows("ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber < @To",
                                   P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@From", StartingRow), P("@To", StartingRow + NrRowsPasted))
                    FlagTaskForRecalc(TaskIndex)
                End If
                EndOwnTransaction(owned, True)
            Catch
                EndOwnTransaction(owned, False)
                Throw
            End Try
            ' MarkAsChanged controls only mustrecord; MustRecalcDetailRows is always set after a
            ' paste.
            If MarkAsChanged Then mustrecord = True
            MustRecalcDetailRows = True
            Return ""
        End Function

        ''' <summary>Empties a buffer of rows of the minutes.</summary>
        Public Sub DeleteFromDetailBuffer(BufferID As Integer, Optional UseUndoRedoBuffer As Boolean = True)
            Dim version As Integer
            ' The same location rule as for copying applies, so this empties the buffer that
            ' CopyToBufferFromDetail filled.
            Dim schema = MinuteBufferLocation(version)
            DeleteMinuteRowsIn(schema, version, MinuteBufferTaskIndex(BufferID))
        End Sub

        ''' <summary>The number of rows kept in a buffer, and the description of its first row.</summary>
        Friend Function GetMinuteBufferInfo(bufferID As Integer, ByRef description As String) As Integer
            Dim version As Integer
            Dim schema = MinuteBufferLocation(version)
            Dim bufferTask = MinuteBufferTaskIndex(bufferID)
            ' Takes the Description of the lowest line. With no rows, Scalar gives Nothing and the
            ' description is "".
            description = CStr(If(Scalar("SELECT Description FROM " & schema & ".Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task ORDER BY LineNumber LIMIT 1",
                                         P("@Version", version), P("@Task", bufferTask)), ""))
            ' The count covers every row of the buffer task in that schema and version.
            Return CInt(CLng(Scalar("SELECT COUNT(*) FROM " & schema & ".Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task", P("@Version", version), P("@Task", bufferTask))))
        End Function

#End Region

    End Class

End Namespace
