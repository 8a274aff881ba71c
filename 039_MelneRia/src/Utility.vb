Imports SpreadsheetGear
Imports System.Windows.Forms
Imports System.Runtime.CompilerServices
Imports Elegant.Ui
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports LorsaTro.Common
Imports System.Globalization
Imports QDAPI
Imports System.Data.Common
Imports LorsaTro.Data
Imports System.Text
Imports FieldFormat = Ixdaza.CommonApi.FieldFormat

Public Class Utility
    ''' <summary>
    ''' KEY_LIST and KEY_SENDKEY_LIST are parallel arrays, matched by index: Keys.PageUp at index 2
    ''' pairs with "{PGUP}" at index 2. Any entry added to one must go to the same position in the
    ''' other.
    ''' </summary>
    Public Shared KEY_LIST() As Keys = {Keys.Up, Keys.Down, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End}
    Public Shared KEY_SENDKEY_LIST() As String = {"{UP}", "{DOWN}", "{PGUP}", "{PGDN}", "{HOME}", "{END}"}
    Private Shared stopWatches As New ArrayList
    Private Shared MeasurePerformanceIgnoreLimit As Boolean = True

    <DebuggerStepThrough()>
    Public Shared Function StartMeasurePerformance() As Integer
        Return 0
    End Function
    <DebuggerStepThrough()>
    Public Shared Sub EndMeasurePerformance(ByVal idx As Integer, ByVal desc As String, Optional ByVal ignoreLimit As Boolean = False)
    End Sub
    ''' <summary>
    ''' Clamps newValue to the range from min to max. For example, (15, 0, 10) gives 10 and (-3, 0,
    ''' 10) gives 0. The lower bound is tested first, so if min is greater than max, every value
    ''' below min returns min.
    ''' </summary>
    Public Shared Function AllowedValue(newValue As Long, min As Long, max As Long) As Long
        If newValue < min Then
            Return min
        ElseIf newValue > max Then
            Return max
        End If
        Return newValue
    End Function
    ''' <summary>
    ''' Only Nothing is replaced by the default. An empty string is returned unchanged.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Function GetDftValueIfNull(ByVal pCellValue As String, Optional ByVal pDefaultValue As String = "") As String
        Return If(pCellValue Is Nothing, pDefaultValue, pCellValue)
    End Function
    ''' <summary>
    ''' Both DBNull and Nothing produce the default, so a DataRow or reader cell can be passed in
    ''' directly. Any other object is converted implicitly to String on return.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Shared Function GetDftValueIfNull(ByVal pCellValue As Object, Optional ByVal pDefaultValue As String = "") As String
        Return If(IsDBNull(pCellValue) OrElse (pCellValue Is Nothing), pDefaultValue, pCellValue)
    End Function
    ''' <summary>
    ''' Maps a key code to the character it types. The numeric keypad keys are shifted onto Keys.D0
    ''' to Keys.D9, whose codes are the ASCII digits: NumPad7 (103) becomes D0 + 7 = 55, which is
    ''' '7'. Other keys return ChrW of their own code, so Keys.A (65) gives 'A'.
    ''' </summary>
    Public Shared Function CNumPadNumberToASCIINumber(ByVal keyCode As Keys) As Char
        If keyCode >= Keys.NumPad0 AndAlso keyCode <= Keys.NumPad9 Then
            keyCode = Keys.D0 + (keyCode - Keys.NumPad0)
            Return ChrW(keyCode)
        Else
            Select Case keyCode
                Case Keys.Decimal, Keys.Oemcomma, Keys.OemPeriod
                    ' The keypad decimal key, the comma key and the period key all produce the
                    ' API's decimal separator. Either separator key is therefore accepted for the
                    ' current number format.
                    Return QDAPI.Common.DecimalSeparator
                Case Else
                    Return ChrW(keyCode)
            End Select
        End If
    End Function

    ''' <summary>
    ''' Reads a row count and then the data rows into values. Without SQLite, cmdText is one batch
    ''' with two result sets: the first row's column 0 holds the count, and the next result set
    ''' holds the data. With SQLite, cmdText holds two statements separated by ';', and they are run
    ''' one after the other. On return, values is rowCount by column count, primaryKeyIdx and
    ''' sortedColumnIdx hold the column ordinals, and the reader has been closed.
    ''' </summary>
    Public Shared Sub GetValues(ByVal conMgr As ConnectionManager,
                                ByVal dataSource As DatasourceStructure, ByVal cmdText As String, ByVal sortDir As String,
                                ByRef values(,) As Object, ByRef primaryKeyIdx As Integer, ByRef sortedColumnIdx As Integer, ByRef rowCount As Integer)
        Dim perfID As Integer = StartMeasurePerformance()
        Dim dr As DbDataReader = Nothing
        Dim newcmds(2) As String
        Try
            If conMgr.Provider <> LorsaTro.Data.EProvider.SQLite Then
                newcmds(0) = cmdText
            Else
                ' Split replaces the three-element array with one element per statement. The first
                ' element is the count query and the second is the data query; any text after a
                ' further ';' is ignored.
                newcmds = cmdText.Split(CChar(";"))
            End If
            Dim cmd As DbCommand = conMgr.CreateCommand(newcmds(0))

            Dim perfID2 As Integer = StartMeasurePerformance()
            dr = cmd.ExecuteReader()
            ' This moves the reader onto the single row of the count query before column 0 is
            ' read.
            dr.Read()

            ' A RowCountLimit of -1 means no limit, so the row count is used on both sides of Min.
            ' For example, a count of 500 with a limit of 100 gives 100, and a count of 40 with a
            ' limit of 100 gives 40.
            rowCount = Math.Min(dr.GetInt32(0), If(dataSource.RowCountLimit = -1, dr.GetInt32(0), dataSource.RowCountLimit))

            EndMeasurePerformance(perfID2, $"Reader row count({rowCount})", False)

            If conMgr.Provider <> LorsaTro.Data.EProvider.SQLite Then
                Dim perfId3 As Integer = StartMeasurePerformance()
                ' The same reader moves on to the second result set, which holds the data rows, so
                ' no second command is needed.
                dr.NextResult()
                EndMeasurePerformance(perfId3, "Reader get data", True)
            Else
                DataUtility.CloseReader(dr)
                dr = conMgr.CreateCommand(newcmds(1)).ExecuteReader
                ' The second reader is left before its first row, so the copy loop below
                ' starts from the first data row.
            End If


            Dim colCount As Integer = dr.FieldCount
            Dim perfID4 As Integer = StartMeasurePerformance()
            ' With rowCount 0 this creates an array whose first dimension is empty. InsertNewRange
            ' then treats that array as nothing to write.
            ReDim values(rowCount - 1, colCount - 1)

            EndMeasurePerformance(perfID4, $"values({rowCount - 1} , colCount - 1)", False)


            ' GetOrdinal throws if the data query does not return the configured sort column or
            ' primary key. Both columns must therefore be part of the selection.
            sortedColumnIdx = dr.GetOrdinal(dataSource.SortedColumnName)
            primaryKeyIdx = dr.GetOrdinal(dataSource.PrimaryKey)
            'the first row from SQL is stored in values depending on sortDir
            Dim rowIdx As Integer = If(sortDir = "DESC", rowCount - 1, 0)
            Dim incVal As Integer = If(sortDir = "DESC", -1, 1)
            ' The copy loop needs the data query to return no more than rowCount rows. With DESC
            ' and rowCount 3, the rows go to indexes 2, 1 and 0, so the array ends up in the
            ' reverse of the reader's order.
            While dr.Read
                For i As Integer = 0 To colCount - 1
                    values(rowIdx, i) = dr.GetValue(i)
                Next
                rowIdx = rowIdx + incVal
            End While
        Finally
            ' The Finally block closes whichever reader is current, either the batch reader or the
            ' second SQLite reader, even when a query throws.
            DataUtility.CloseReader(dr)
            EndMeasurePerformance(perfID, $"GetValues({cmdText})")
        End Try
    End Sub

    Public Shared Function GetDataTable(ByVal conMgr As ConnectionManager,
                                        ByVal dataSource As DatasourceStructure, ByVal cmdText As String,
                                        ByRef primaryKeyIdx As Integer, ByRef sortedColumnIdx As Integer, ByRef rowCount As Integer) As DataTable
        ' Unlike GetValues, this loads everything in one call. The row count is the full table
        ' size, and RowCountLimit is not applied.
        Dim dt As DataTable = conMgr.GetDataTable(cmdText)
        rowCount = dt.Rows.Count

        ' ordering by in cmdText is not working with System.Data/SQLite
        If conMgr.Provider = EProvider.SQLite AndAlso rowCount > 1 Then
            ' LastIndexOf here is case-sensitive, so only a lower-case "order by" triggers the
            ' in-memory sort. Adding 9 skips "order by" and the space after it.
            Dim idx = cmdText.LastIndexOf("order by")
            If idx > -1 Then
                Dim orderBy As String = cmdText.Substring(idx + 9)
                ' A "limit" clause after the sort columns is no part of the sort expression.
                Dim limitIdx = orderBy.IndexOf(" limit ", StringComparison.OrdinalIgnoreCase)
                ' For example, "select a, b from t order by b desc limit 10" leaves "b desc" as
                ' the sort expression passed to DataTable.Select.
                If limitIdx > -1 Then orderBy = orderBy.Substring(0, limitIdx)
                ' Sorting by a column that is not selected (as the lowered search columns) is left to the database.
                If orderBy.Split(","c).All(Function(part) dt.Columns.Contains(part.Trim().Split(" "c)(0))) Then
                    ' Clone copies only the schema. The rows returned by Select in sorted order
                    ' are then added one by one, so the returned table holds them in that order.
                    Dim dtUnsorted As DataTable = dt.Clone()
                    For Each dr As DataRow In dt.Select("", orderBy)
                        dtUnsorted.Rows.Add(dr.ItemArray)
                    Next
                    dt = dtUnsorted
                End If
            End If
        End If

        ' If the table is empty and the connection's type name contains "DbConnectionService",
        ' both ordinals keep whatever values the caller passed in. Otherwise, a missing sort or
        ' key column makes Columns(name) return Nothing and the Ordinal access throws.
        If rowCount > 0 OrElse conMgr.Connection.GetType.Name.Contains("DbConnectionService") = False Then
            'for Cloud we need a record in DB before proceeding.
            sortedColumnIdx = dt.Columns(dataSource.SortedColumnName).Ordinal
            primaryKeyIdx = dt.Columns(dataSource.PrimaryKey).Ordinal
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Writes the 2D array into a block whose top-left cell is at startRowIdx, column 0, sized from
    ''' the array bounds. For example, values(2, 4) fills rows startRowIdx to startRowIdx + 2 and
    ''' columns 0 to 4. An array with an empty first dimension writes nothing and returns Nothing.
    ''' </summary>
    Public Shared Function InsertNewRange(ByVal workSheet As IWorksheet, ByVal startRowIdx As Integer, ByRef values(,) As Object) As IRange
        If values.GetUpperBound(0) >= 0 Then
            Dim range As IRange = workSheet.Cells(startRowIdx, 0, startRowIdx + values.GetUpperBound(0), values.GetUpperBound(1))
            range.Value = values
            Return range
        End If
        Return Nothing
    End Function

    Public Shared Function IsEmptySheet(ByVal ws As IWorksheet, ByVal headerRow As Integer) As Boolean
        ' The sheet counts as empty when the used range reaches no further than the header row.
        ' For example, a header at row 0 with a used range one row tall gives 0 <= 0, which is
        ' True.
        Return (ws.UsedRange.RowCount - 1 <= headerRow)
    End Function

    Public Shared Function GetResourceString(ByVal value As String) As String
        ' ResourceManager.GetString returns Nothing when no resource has that name.
        Return My.Resources.ResourceManager.GetString(value)
    End Function

    Public Shared Function GetFORMATCELLS_ResString(ByVal value As String) As String
        Return My.Resources.FormatCellsDialogRes.ResourceManager.GetString(value)
    End Function

    ''' <summary>
    ''' The Keys values for D0 to D9, A to Z and NumPad0 to NumPad9 each form a contiguous range, so
    ''' the ranges in the Case clauses cover exactly those keys.
    ''' </summary>
    Public Shared Function KeyIsLetterOrDigit(ByVal key As Keys) As Boolean
        Select Case key
            Case Keys.D0 To Keys.D9
                Return True
            Case Keys.A To Keys.Z
                Return True
            Case Keys.NumPad0 To Keys.NumPad9
                Return True
        End Select
        'CR QDV3 - 782 & 1039
        Return False
    End Function

    Public Shared Function KeyIsDigit(ByVal key As Keys) As Boolean
        Select Case key
            Case Keys.D0 To Keys.D9
                Return True
            Case Keys.NumPad0 To Keys.NumPad9
                Return True
            ' The separator keys count as digits, so numeric entry accepts the keys that
            ' CNumPadNumberToASCIINumber turns into the decimal separator.
            Case Keys.Decimal, Keys.Oemcomma, Keys.OemPeriod
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Close failures are logged through MyError without a message box, so callers can use this in
    ''' cleanup paths without a second exception escaping.
    ''' </summary>
    Public Shared Sub CloseDatabase(ByVal qdvDb As QDVDatabase)
        Try
            If qdvDb IsNot Nothing Then qdvDb.Close()
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    Public Shared Sub CloseEstimate(ByVal est As Estimate)
        Try
            If est IsNot Nothing Then est.CloseEstimate()
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' The Elegant.Ui combo box is filled without BeginUpdate/EndUpdate. The two WinForms overloads
    ''' wrap the same fill in those calls, so the control redraws only once.
    ''' </summary>
    Public Shared Sub LoadListControl(ByVal combo As Elegant.Ui.ComboBox, ByVal items As Object(), Optional ByVal selectedIndex As Integer = 0)
        AddListControlItems(combo, items, selectedIndex)
    End Sub

    Public Shared Sub LoadListControl(ByVal list As System.Windows.Forms.ListBox, ByVal items As Object(), Optional ByVal selectedIndex As Integer = 0)
        Try
            list.BeginUpdate()
            AddListControlItems(list, items, selectedIndex)
        Finally
            list.EndUpdate()
        End Try
    End Sub

    Public Shared Sub LoadListControl(ByVal combo As System.Windows.Forms.ComboBox, ByVal items As Object(), Optional ByVal selectedIndex As Integer = 0)
        Try
            combo.BeginUpdate()
            AddListControlItems(combo, items, selectedIndex)
        Finally
            combo.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' list is typed as Object, so Items, AddRange and SelectedIndex are resolved late. This lets
    ''' one body serve all three control types. The existing items are replaced, not appended to.
    ''' </summary>
    Private Shared Sub AddListControlItems(ByVal list As Object, ByVal items As Object(), ByVal selectedIndex As Integer)
        Dim listItems As Object = list.Items
        listItems.Clear()
        listItems.AddRange(items)
        With list
            ' A selectedIndex of -1 clears the selection. An index outside the range, such as 5
            ' with three items or -2, falls back to the first item. An empty list gets no
            ' selection.
            If selectedIndex >= -1 And selectedIndex < .Items.Count Then
                .SelectedIndex = selectedIndex
            ElseIf .Items.Count > 0 Then
                .SelectedIndex = 0
            End If
        End With
    End Sub

    ''' <summary>
    ''' Shifts each channel by half the range instead of mirroring it, and keeps the alpha value.
    ''' For example, R 200 becomes 72 and R 50 becomes 178, so mid-range colors still move far away.
    ''' </summary>
    Public Shared Function InvertColor(clr As SpreadsheetGear.Drawing.Color) As SpreadsheetGear.Drawing.Color
        'Invert the color.
        Return System.Drawing.Color.FromArgb(clr.A, (clr.R + 128) Mod 256, (clr.G + 128) Mod 256, (clr.B + 128) Mod 256)
    End Function

    Public Shared Function IsFlagSet(value As Integer, flag As Integer) As Boolean
        ' Every bit of flag must be set in value. With value 6, flag 4 gives True and flag 5 gives
        ' False (6 And 5 = 4). A flag of 0 always gives True.
        Return (value And flag) = flag
    End Function

    Public Shared Sub MyError(ByVal ex As Exception, Optional ByVal informUser As Boolean = True)
        Try
            'SendToAzure
            Dispatcher.Logger.LogExceptionToAzure(ex)

            'CreateStackFile
            Dim exc As Exception = ex
            ' The report holds the exception type, the UTC time, the message and the stack trace.
            ' The loop that follows appends the message and stack of each inner exception, from
            ' the outermost to the innermost.
            Dim errorstr As String = ex.GetType.ToString & " at " & DateTime.UtcNow & ": " & ex.Message & vbCrLf & ex.StackTrace
            While Not exc.InnerException Is Nothing
                exc = exc.InnerException
                errorstr = errorstr & vbCrLf & vbCrLf & "Inner Exception: " & exc.Message & vbCrLf & exc.StackTrace
            End While

            Try
                ' The report is appended to the error file. A failure to write the file is
                ' ignored, so the message box below is still shown.
                My.Computer.FileSystem.WriteAllText(Common.ErrorFileName, errorstr, True)
            Catch
            End Try

            'Inform User
            If informUser Then
                ' Database access errors get a text that depends on whether the database is a
                ' file, which shows the server name, or a server database, which shows the server
                ' and database names.
                If ex.GetType Is GetType(LorsaTro.Data.DatabaseNotAccessibleException) Then
                    Dim dbEx = CType(ex, LorsaTro.Data.DatabaseNotAccessibleException)
                    MsgBox(If(dbEx.IsFileDatabase, String.Format(My.Resources.FileDatabaseNotAccessible, dbEx.ServerName),
                              String.Format(My.Resources.ServerDatabaseNotAccessible, dbEx.ServerName, dbEx.DatabaseName)),
                           MsgBoxStyle.Critical, My.Resources.General_Error)
                ElseIf TypeOf (ex) Is QDAPIException AndAlso CType(ex, QDAPIException).ErrorNumber = 30111 Then
                    ' this one is prevented and displayed as a specific message
                Else
                    ' A failed conversion of text to Double is shown as a request for a valid
                    ' number instead of the raw conversion message.
                    If ex.Message Like "Conversion from string ""*"" to type 'Double' is not valid." Then
                        MsgBox(My.Resources.PleaseTypeAValidNumber, MsgBoxStyle.Exclamation, My.Resources.WrongData)
                    ElseIf Debugger.IsAttached Then
                        MsgBox(ex.Message & vbCrLf & vbCrLf & vbCrLf & "INTERNAL ERROR MESSAGE:" & vbCrLf & errorstr, MsgBoxStyle.Exclamation, My.Resources.General_Error)
                    Else
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Resources.General_Error)
                    End If
                End If
            ElseIf Debugger.IsAttached Then
                MsgBox(errorstr, MsgBoxStyle.Exclamation, "INTERNAL ERROR MESSAGE")
            End If
        Catch exx As Exception
        End Try

    End Sub
    Public Shared Sub MyError(ByVal errorstr2 As String, ByVal ex As Exception, Optional ByVal informUser As Boolean = True)
        ' Builds the same report as the other overload, prefixed with errorstr2 in the error file
        ' and in the debugger message box. This overload does not pass the exception to
        ' Dispatcher.Logger. The outer Catch swallows everything, so reporting never throws to the
        ' caller.
        Try
            Dim exc As Exception = ex
            Dim errorstr As String = ex.GetType.ToString & " at " & DateTime.UtcNow & ": " & ex.Message & vbCrLf & ex.StackTrace
            While Not exc.InnerException Is Nothing
                exc = exc.InnerException
                errorstr = errorstr & vbCrLf & vbCrLf & "Inner Exception: " & exc.Message & vbCrLf & exc.StackTrace
            End While

            Try
                My.Computer.FileSystem.WriteAllText(Common.ErrorFileName, errorstr2 & " ex: " & errorstr, True)
            Catch
            End Try

            If informUser Then
                If ex.GetType Is GetType(LorsaTro.Data.DatabaseNotAccessibleException) Then
                    Dim dbEx = CType(ex, LorsaTro.Data.DatabaseNotAccessibleException)
                    MsgBox(If(dbEx.IsFileDatabase, String.Format(My.Resources.FileDatabaseNotAccessible, dbEx.ServerName),
                              String.Format(My.Resources.ServerDatabaseNotAccessible, dbEx.ServerName, dbEx.DatabaseName)),
                           MsgBoxStyle.Critical, My.Resources.General_Error)
                ElseIf TypeOf (ex) Is QDAPIException AndAlso CType(ex, QDAPIException).ErrorNumber = 30111 Then
                    ' this one is prevented and displayed as a specific message
                Else
                    If ex.Message Like "Conversion from string ""*"" to type 'Double' is not valid." Then
                        MsgBox(My.Resources.PleaseTypeAValidNumber, MsgBoxStyle.Exclamation, My.Resources.WrongData)
                    ElseIf Debugger.IsAttached Then
                        MsgBox(ex.Message & vbCrLf & vbCrLf & vbCrLf & "INTERNAL ERROR MESSAGE:" & vbCrLf & errorstr, MsgBoxStyle.Exclamation, My.Resources.General_Error)
                    Else
                        MsgBox(ex.Message, MsgBoxStyle.Exclamation, My.Resources.General_Error)
                    End If
                End If
            ElseIf Debugger.IsAttached Then
                MsgBox(errorstr2 & " ex: " & errorstr, MsgBoxStyle.Exclamation, "INTERNAL ERROR MESSAGE")
            End If
        Catch exx As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Turns a zero-based column index into spreadsheet letters. For iCol 27: column number 28,
    ''' letter index 27 Mod 26 = 1 ('B'), next number Fix(27 / 26) = 1, letter index 0 ('A'), result
    ''' "AB". For iCol 25 the result is "Z". A negative index returns an empty string.
    ''' </summary>
    Public Shared Function GetSpreadsheetLetters(ByVal iCol As Integer) As String
        Dim columnNumber As Integer = iCol + 1
        Dim sb As String = String.Empty
        While columnNumber > 0
            Dim letterIndex As Integer = (columnNumber - 1) Mod 26
            sb = Convert.ToChar(65 + letterIndex).ToString() + sb
            columnNumber = CInt(Fix((columnNumber - letterIndex) / 26))
        End While
        Return sb
    End Function

    ''' <summary>
    ''' Inverse of GetSpreadsheetLetters, reading letters from the right with powers of 26. For
    ''' "AB": B gives 2 × 1 and A gives 1 × 26, a total of 28, minus 1 gives index 27. The input
    ''' must be upper-case, since Asc minus 64 maps 'A' to 1. The number is returned as a String,
    ''' and an empty input gives "-1".
    ''' </summary>
    Public Shared Function GetColumnAsNumber(ByVal ColumnLetter As String) As String
        Dim shift As Integer = 0
        Dim curIdx As String
        Dim retval As Integer = 0
        While (Len(ColumnLetter) > 0)
            curIdx = Right(ColumnLetter, 1)
            retval = retval + (26 ^ shift) * (Asc(curIdx) - 64)
            shift = shift + 1
            ColumnLetter = Left(ColumnLetter, Len(ColumnLetter) - 1)
        End While
        Return retval - 1
    End Function

    Public Shared Function ColDefOnPosition(VarCols As Dictionary(Of String, ColumnDefiner), pos As Integer) As ColumnDefiner
        ' Returns the first definition whose PositionOfField equals pos, or Nothing when no
        ' definition is at that position.
        Return VarCols.Values.Where(Function(f) f.PositionOfField = pos).FirstOrDefault
    End Function

    Public Shared Sub AddColDefToTableAdapter(ta As LorsaTro.Data.TableAdapter, colDef As ColumnDefiner, Optional ByVal value As Object = Nothing)
        ' Date fields are always added as Double parameters, because dateAsNumber is passed as
        ' True. The column is also listed in DateAsNumberFields once, so the adapter treats its
        ' values as numbers.
        ta.AddParameter(colDef.HardColumnName, DbTypeFromFieldFormat(colDef.FieldFormat, True), colDef.FieldSize, value)
        If colDef.FieldFormat = FieldFormat.Date AndAlso Not ta.DateAsNumberFields.Contains(colDef.HardColumnName) Then ta.DateAsNumberFields.Add(colDef.HardColumnName)
    End Sub

    ''' <summary>
    ''' The same value, possibly Nothing, is given to the parameter of every definition in the
    ''' sequence.
    ''' </summary>
    Public Shared Sub AddColDefToTableAdapter(ta As LorsaTro.Data.TableAdapter, colDefs As IEnumerable(Of ColumnDefiner), Optional ByVal value As Object = Nothing)
        For Each colDef In colDefs
            AddColDefToTableAdapter(ta, colDef, value)
        Next
    End Sub

    ''' <summary>
    ''' Text, CrossedText and List all map to String. Date maps to Double when dates are stored as
    ''' numbers, and to Date otherwise. Any format without a Case throws, so a new FieldFormat
    ''' member needs a branch here.
    ''' </summary>
    Public Shared Function DbTypeFromFieldFormat(fldFmt As Ixdaza.CommonApi.FieldFormat, Optional dateAsNumber As Boolean = False) As DbType

        Select Case fldFmt
            Case FieldFormat.Text, FieldFormat.CrossedText
                Return DbType.String

            Case FieldFormat.Numerical
                Return DbType.Double

            Case FieldFormat.[Integer]
                Return DbType.Int32

            Case FieldFormat.Date
                If dateAsNumber Then Return DbType.Double Else Return DbType.Date

            Case FieldFormat.Attachments
                Return DbType.Binary

            Case FieldFormat.LogicalValue
                Return DbType.Boolean

            Case FieldFormat.Guid
                Return DbType.Guid

            Case FieldFormat.List
                Return DbType.String

            Case Else
                Throw New ApplicationException("input type not supported in FieldFormat2DbType conversion, update needed")

        End Select

    End Function

    ''' <summary>
    ''' Returns a quoted SQL literal in the invariant form 'yyyy-MM-dd HH:mm:ss', or the unquoted
    ''' keyword null when the value cannot be read as a date. The initial Now value is only a
    ''' placeholder; it is overwritten on success and never returned on failure.
    ''' </summary>
    Public Shared Function GetSQLiteDateFromOADate(ByVal value As Object) As String
        Dim d As Date = Now()
        If TryParseDateTime(value, d) Then
            Return String.Format("'{0}'", d.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture))
        End If
        Return "null"
    End Function

    ''' <summary>
    ''' A Double is read as an OLE Automation date, and a FromOADate failure for an out-of-range
    ''' value gives False. Any other type is converted to text and parsed with the current culture,
    ''' so an Integer is parsed as text and not as an OA date. On failure, result is left unchanged
    ''' and Nothing gives False.
    ''' </summary>
    Public Shared Function TryParseDateTime(ByVal value As Object, ByRef result As DateTime) As Boolean
        Dim parsedDate As DateTime
        Dim success As Boolean

        If value IsNot Nothing Then
            If TypeOf value Is Double Then
                Try
                    parsedDate = DateTime.FromOADate(CDbl(value))
                    success = True
                Catch ex As Exception
                End Try
            Else
                success = DateTime.TryParse(CStr(value), parsedDate)
            End If
        End If
        If success Then result = parsedDate
        Return success

    End Function

    Public Shared Function SQLString(ByVal str As String) As String
        ' Single quotes are doubled and the whole text is wrapped in quotes. For example, it's
        ' becomes 'it''s', while Nothing and an empty string both become ''.
        If String.IsNullOrEmpty(str) Then Return "''"
        Return String.Format("'{0}'", str.Replace("'", "''"))
    End Function

    ''' <summary>
    ''' A rollback failure is logged without a message box, so this can run in a Catch block without
    ''' hiding the first exception.
    ''' </summary>
    Public Shared Sub SafeTranRollback(ByVal tran As IDbTransaction)
        Try
            If tran IsNot Nothing Then tran.Rollback()
        Catch ex As Exception
            MyError(ex, False)
        End Try
    End Sub
#Region "replace cells with values"
    ''' <summary>
    ''' Rebuilds the formula with each cell reference, one or two letters followed by digits,
    ''' replaced by that cell's value (trimmed) or its displayed text. For example, "=A1+B2" with A1
    ''' = 3 and B2 = 4 becomes "=3+4". With keepVariables, text between '[' and ']' is copied
    ''' unchanged.
    ''' </summary>
    Public Shared Function ReferencesToValues(formula As String,
                                              wsheet As IWorksheet,
                                              takeValuesInsteadOfTexts As Boolean,
                                              keepVariables As Boolean) As String
        ' The appended space lets the look-ahead at c(iLoop + 1) stay inside the array. The loop
        ' stops before that space, so it never reaches the result.
        formula = formula.ToUpper & " "
        Dim res As String = ""
        Dim c() As Char = formula.ToCharArray()
        Dim iLoop As Integer = 0
        Dim isvariable As Boolean = False
        Dim closeBracket As Boolean = False
        While iLoop < c.Length - 1
            Dim tempchar As Char = c(iLoop)
            If keepVariables Then
                If tempchar = "[" Then
                    isvariable = True
                    closeBracket = False
                ElseIf tempchar = "]" Then
                    closeBracket = True
                End If
            End If

            Dim colrowidx As Integer = 0
            If Not isvariable OrElse Not keepVariables Then
                ' The second test reads c(iLoop + 2) only after c(iLoop + 1) is a letter, and the
                ' last character is the added space, so that index is always in range.
                If Char.IsLetter(c(iLoop)) AndAlso Char.IsNumber(c(iLoop + 1)) Then
                    colrowidx = iLoop + 1
                ElseIf Char.IsLetter(c(iLoop)) AndAlso Char.IsLetter(c(iLoop + 1)) AndAlso Char.IsNumber(c(iLoop + 2)) Then
                    colrowidx = iLoop + 2
                End If
            End If

            If colrowidx > 0 Then
                ' All following digits belong to the row number. "B12" is therefore taken whole,
                ' and the scan then continues after the 2.
                While colrowidx < c.Length AndAlso Char.IsNumber(c(colrowidx))
                    colrowidx = colrowidx + 1
                End While
                Dim texrang As String = formula.Substring(iLoop, colrowidx - iLoop)
                Dim rng As String = ""
                If takeValuesInsteadOfTexts Then
                    rng = If(wsheet.Cells(texrang).Value, "").ToString
                    res = res & rng.Trim()
                Else
                    rng = wsheet.Cells(texrang).Text
                    res = res & rng
                End If
                iLoop = colrowidx
            Else
                res = res & c(iLoop)
                iLoop = iLoop + 1
            End If
            ' isvariable is reset only after the ']' character has been copied, so the closing
            ' bracket itself is never read as part of a reference.
            If closeBracket Then
                isvariable = False
            End If
        End While
        Return res
    End Function
#End Region

#Region "Functions to check if formula only references cells on given worksheet row"
    ''' <summary>
    ''' Returns True when every cell reference in the formula points to the given zero-based row. A
    ''' formula without references also returns True. For row 4, "=A5*BC5" gives True, and "=A5+A6"
    ''' gives False because 6 - 1 is not 4.
    ''' </summary>
    Public Shared Function ReferencesOnRow(formula As String, row As Integer) As Boolean
        formula = formula.ToUpper
        ' NUM2WORDS is removed first because, after an '=' or an operator, its "NUM2" would match
        ' the three-letters-and-digit reference pattern.
        formula = formula.Replace("NUM2WORDS", "")
        Dim res As String = ""
        Dim IsInTextRegion As Boolean = False
        ' Text between double quotes is dropped and the quotes themselves are kept, so words or
        ' digits inside string literals are never taken for references.
        For iChar As Integer = 0 To formula.Length - 1
            Dim currentChar As String = formula.Substring(iChar, 1)
            If currentChar = """" Then
                If Not IsInTextRegion Then
                    IsInTextRegion = True
                Else
                    IsInTextRegion = False
                End If
                res = res & currentChar
            Else
                If Not IsInTextRegion Then
                    res = res & currentChar
                End If
            End If
        Next
        formula = res

        Dim c() As Char = formula.ToCharArray()
        Dim iLoop As Integer = 0
        While iLoop < c.Length - 2
            Dim tempchar As Char = c(iLoop)

            Dim colrowidx As Integer = 0
            ' A reference needs a preceding character that is not a letter, digit or underscore,
            ' such as '=', '+' or '('. One to three letters and then a digit must follow. Names
            ' like SUM1_X are passed over because the character before each candidate is part of
            ' the name.
            If Not Char.IsLetterOrDigit(c(iLoop)) AndAlso (c(iLoop) <> "_") AndAlso Char.IsLetter(c(iLoop + 1)) AndAlso Char.IsNumber(c(iLoop + 2)) Then
                colrowidx = iLoop + 2
            ElseIf iLoop + 3 < c.Length AndAlso Not Char.IsLetterOrDigit(c(iLoop)) AndAlso (c(iLoop) <> "_") AndAlso Char.IsLetter(c(iLoop + 1)) AndAlso Char.IsLetter(c(iLoop + 2)) AndAlso Char.IsNumber(c(iLoop + 3)) Then
                colrowidx = iLoop + 3
            ElseIf iLoop + 4 < c.Length AndAlso Not Char.IsLetterOrDigit(c(iLoop)) AndAlso (c(iLoop) <> "_") AndAlso Char.IsLetter(c(iLoop + 1)) AndAlso Char.IsLetter(c(iLoop + 2)) AndAlso Char.IsLetter(c(iLoop + 3)) AndAlso Char.IsNumber(c(iLoop + 4)) Then
                colrowidx = iLoop + 4
            End If

            If colrowidx > 0 Then
                Dim idxnr As Integer = colrowidx
                While colrowidx < c.Length AndAlso Char.IsNumber(c(colrowidx))
                    colrowidx = colrowidx + 1
                End While
                ' The digits are the one-based spreadsheet row, so 1 is subtracted before
                ' comparing with the zero-based row argument.
                Dim rowinformula As Integer = CType(formula.Substring(idxnr, colrowidx - idxnr), Integer) - 1
                If rowinformula <> row Then Return False
                iLoop = colrowidx
            Else
                iLoop = iLoop + 1
            End If
        End While

        Return True

    End Function
#End Region

#Region "Functions to get the last row/column of a range"
    Public Shared Function RangeLastRow(ByVal rng As IRange) As Integer
        ' Zero-based index of the range's last row. For example, Row 3 with RowCount 2 gives 4.
        Return rng.Row + rng.RowCount - 1
    End Function
    Public Shared Function RangeLastColumn(ByVal rng As IRange) As Integer
        Return rng.Column + rng.ColumnCount - 1
    End Function
#End Region

#Region "Check the status of the QDV and User API settings"
    Public Shared Sub CheckQDVSettingsStatus(myAPI As QDAPI.Common)
        CheckQDVSettingsStatus(myAPI, myAPI.CommonSettings, "common")
        CheckQDVSettingsStatus(myAPI, myAPI.QDVModuleSettings, "application")
    End Sub
    Friend Shared Sub CheckQDVSettingsStatus(myAPI As QDAPI.Common, qdvSettings As QDAPI.QDVSettingsBase, desc As String)
        ' IsBackup is tested before IsError, so a settings file that was restored from backup
        ' shows only the restore message.
        If qdvSettings.IsBackup Then
            MsgBox(String.Format(My.Resources.YourQDVSettingsFileWasRestored, desc), MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, My.Resources.QDVSettings)
        ElseIf qdvSettings.IsError Then
            MsgBox(String.Format(My.Resources.YourQDVSettingsFileWasCorrupted, desc), MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, My.Resources.QDVSettings)
        End If
    End Sub
#End Region

    Public Shared Function OpenWorkbook(fileName As String) As IWorkbook
        Return CommonUtility.OpenWorkbook(fileName)
    End Function
    Public Shared Function OpenArticleDatabase(ByVal fileName As String, myAPI As Common, useTempFile As Boolean) As ArticleDatabase
        ' With useTempFile set, a local file is replaced by a temporary copy from GetTempFileCopy
        ' before the API opens it. Remote paths are always opened in place.
        If useTempFile AndAlso
           Not QdvDatabasePath.IsRemotePath(fileName) Then fileName = GetTempFileCopy(fileName, myAPI)
        Return myAPI.OpenArticleDatabase(fileName, True, False)
    End Function
    Public Shared Function OpenSetDatabase(ByVal fileName As String, myAPI As Common, useTempFile As Boolean) As GroupDatabase
        If useTempFile AndAlso
            Not QdvDatabasePath.IsRemotePath(fileName) Then fileName = GetTempFileCopy(fileName, myAPI)
        Return myAPI.OpenGroupDatabase(fileName, False)
    End Function

    Public Shared Function CompactDatabase(ByVal fileName As String, myAPI As Common) As Boolean
        Dim fn As String = fileName
        Dim backupEstFn As String = ""
        Dim pwd As String = ""
        ' Only files detected as the QDV type are expanded first. The connection manager then
        ' works on the expanded file, and that file is compressed back when the work is done.
        If Common.GetDatabaseType(fileName) = Common.DatabaseType.QDV Then
            ' ExpandEstimate fills backupEstFn and pwd through its ByRef arguments. Both are
            ' needed later to compress the estimate again.
            Select Case myAPI.ExpandEstimate(fileName, backupEstFn, pwd)
                Case 0 'successful
                    fn = backupEstFn
                Case 1 'not possible
                    MsgBox(String.Format(My.Resources.MDI_Msg_ExpandNotPossible, fileName), MsgBoxStyle.Critical, My.Resources.General_Error)
                    Return False
                Case Else 'action canceled by user
                    Return False
            End Select
        End If

        Try
            ' For an estimate, fn is the expanded file. Otherwise it is fileName itself.
            Using conMan = Common.GetConnectionManager(fn, "")
                ' A read-only connection stops here, before the waiting bar is started. The
                ' Finally block below still compresses an expanded estimate.
                If conMan.IsReadOnly Then
                    MsgBox(My.Resources.FileIsReadonly, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Resources.General_Warning)
                    Return False
                End If
                myAPI.MainWaitingBar.StartProcess(String.Format(My.Resources.CompactDatabase, fileName), 100, True, False, 5000)
                conMan.VacuumDatabase()
                conMan.CloseConnection()
                ' The compression here runs right after the vacuum, while the connection is
                ' closed. A failure is reported but does not change the True result.
                If Not String.IsNullOrEmpty(backupEstFn) AndAlso Not myAPI.CompressEstimate(backupEstFn, pwd) Then
                    MsgBox(String.Format(My.Resources.MDI_Msg_CompressNotPossible, backupEstFn), MsgBoxStyle.Critical, My.Resources.General_Error)
                End If
                myAPI.MainWaitingBar.StopProcess()
            End Using
            Return True

        Finally
            ' Finally runs on every exit, including the read-only return and exceptions. It is
            ' what puts the estimate back when the normal path did not reach its compression step.
            If Not String.IsNullOrEmpty(backupEstFn) AndAlso File.Exists(backupEstFn) Then
                'estimate was expanded and not compressed correctly
                If Not myAPI.CompressEstimate(backupEstFn, pwd) Then
                    MsgBox(String.Format(My.Resources.MDI_Msg_CompressNotPossible, backupEstFn), MsgBoxStyle.Critical, My.Resources.General_Error)
                End If
            End If
        End Try
    End Function

    Public Shared Function GetTempFileCopy(fileName As String, myAPI As Common) As String
        ' The copy keeps the source extension. Without an API object, the CommonUtility variant
        ' names the temp folder "QDVTempFiles" itself.
        Dim outFileName As String = If(myAPI IsNot Nothing, myAPI.GetQdvTempFileName(Path.GetExtension(fileName), "QDVtemp_"),
                                                            CommonUtility.GetQdvTempFileName(Path.GetExtension(fileName), "QDVTempFiles", "QDVtemp_"))
        File.Copy(fileName, outFileName, True)
        ' The read-only attribute is cleared on the copy, so a read-only source still gives a copy
        ' that can be written.
        File.SetAttributes(outFileName, File.GetAttributes(outFileName) And (Not IO.FileAttributes.ReadOnly))
        Return outFileName
    End Function

    Public Shared Sub CreateArticleDatabase(ByVal qdvDbPath As QdvDatabasePath, ByVal OverWrite As Boolean, ByVal qdvAPI As Common, Optional ByVal collationName As String = Nothing)
        ' The file is always created with the second argument set to True, whatever OverWrite
        ' holds. The database is then opened to write its technical information and localize it.
        Common.CreateArticleDatabase(qdvDbPath.FullPath, True, qdvAPI.MainWaitingBar, collationName)

        Dim artDatabase As ArticleDatabase = qdvAPI.OpenArticleDatabase(qdvDbPath.FullPath, True)

        'update the information on the database
        artDatabase.WriteTechnicalInformation(artDatabase.GetTechnicalInformation, Nothing)

        'Localize the new database
        artDatabase.LocalizeArticleDB()

        'Add SubContracting set only if License Contains this set
        Select Case LicenseVersion.WhichVersion
            ' The SUBCONTRACTING set is added only when WhichVersion equals value 20 of
            ' QDV7Versions. Every other version gets the database without it.
            Case CType(20, LicenseVersion.QDV7Versions)

                ' new articledatabase only contains set SubContracting only if QDV runs in this version
                artDatabase.SetOfFieldAdd("SUBCONTRACTING", "SUBCONTRACTING", "MATERIAL")
        End Select

        ' The database is closed here, so the caller gets back only the created file, not an open
        ' handle.
        artDatabase.Close()
    End Sub

    Public Shared Sub CreateGroupDataBase(ByVal qdvDbPath As QdvDatabasePath, ByVal OverWrite As Boolean, ByVal qdvAPI As Common, Optional ByVal collationName As String = Nothing)
        ' Same sequence as CreateArticleDatabase without the technical information and license
        ' steps: create, open, localize, close.
        Common.CreateGroupDataBase(qdvDbPath.FullPath, True, collationName)
        Dim groupDatabase As GroupDatabase = qdvAPI.OpenGroupDatabase(qdvDbPath.FullPath)
        groupDatabase.LocalizeGroupDB()
        groupDatabase.Close()
    End Sub

    Public Shared Function TestConnection(_providerName As String, serverName As String, ByVal proxy As String, databaseName As String, login As String, psw As String, withAuth As Boolean, supressOkMessage As Boolean, testQuery As String, _waitingBar As QDAPI.INotifyProgress) As Boolean
        Try
            If _waitingBar IsNot Nothing Then
                _waitingBar.StartProcess(My.Resources.TestingConnection, 100, True, False, 5000)
            End If

            ' ConnectionManager.TestConnection returns the failure as an exception object instead
            ' of throwing it, so the failure is reported here with its inner message.
            Dim dnae As DatabaseNotAccessibleException = LorsaTro.Data.ConnectionManager.TestConnection(_providerName, serverName, proxy, login, psw, databaseName, withAuth, testQuery)

            If dnae IsNot Nothing Then
                If _waitingBar IsNot Nothing Then
                    _waitingBar.StopProcess()
                End If
                ' The text joins the server and database names with the inner exception's message.
                ' The waiting bar is stopped first so it does not stay on top of the message box.
                MsgBox(String.Format(My.Resources.ServerDatabaseNotAccessible, dnae.ServerName, dnae.DatabaseName) + My.Resources.DueToFollowingError + vbCrLf + vbCrLf +
                       dnae.InnerException.Message, MsgBoxStyle.Exclamation, My.Resources.TestConnection)
                Return False
            End If

            If _waitingBar IsNot Nothing Then
                _waitingBar.StopProcess()
            End If

            If Not supressOkMessage Then
                MsgBox(My.Resources.ConnectionTestWasSuccessFul, MsgBoxStyle.Exclamation, My.Resources.TestConnection)
            End If
            Return True

        Catch ex As Exception
            If _waitingBar IsNot Nothing Then
                _waitingBar.StopProcess()
            End If
            MyError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Opens the file for binary read/write with a full lock. If the open fails, the file counts as
    ''' in use. A file that does not exist returns False. Unlike the rest of the class, this member
    ''' needs an instance.
    ''' </summary>
    Public Function FileInUse(ByVal sFile As String) As Boolean
        Dim iFile As Short

        If File.Exists(sFile) Then
            Try
                iFile = FreeFile()
                FileOpen(iFile, sFile, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                FileClose(iFile)
            Catch
                Return True
            End Try
        End If
        Return False
    End Function

    Public Shared Function InsertControl(Cell As IRange, ControlType As SpreadsheetGear.Shapes.FormControlType) As SpreadsheetGear.Shapes.IShape
        ' The control's position comes from the cell's top-left corner in points and is moved in
        ' by 1 point so it sits inside the cell borders.
        Dim leftep As Double = Cell.Worksheet.WindowInfo.ColumnToPoints(Cell.Column)
        Dim topep As Double = Cell.Worksheet.WindowInfo.RowToPoints(Cell.Row)
        Dim width As Double = 150 ' points
        Dim height As Double = 20 '  points
        ' The default is 150 × 20 points. List boxes are 100 points tall, scroll bars 12 × 100 and
        ' spinners 50 × 30.
        Select Case ControlType
            Case SpreadsheetGear.Shapes.FormControlType.ListBox
                height = 100
            Case SpreadsheetGear.Shapes.FormControlType.Scroll
                width = 12
                height = 100
            Case SpreadsheetGear.Shapes.FormControlType.Spinner
                width = 50
                height = 30
        End Select
        Return Cell.Worksheet.Shapes.AddFormControl(ControlType, leftep + 1, topep + 1, width, height)
    End Function


    Public Shared Sub InsertChart(range As IRange, cell As IRange)
        ' Only the worksheet is taken from range. The chart is placed 1 point inside cell's
        ' top-left corner at a fixed size of 300 × 200 points.
        Dim leftep As Double = range.Worksheet.WindowInfo.ColumnToPoints(cell.Column)
        Dim topep As Double = range.Worksheet.WindowInfo.RowToPoints(cell.Row)
        Dim width As Double = 300
        Dim height As Double = 200
        range.Worksheet.Shapes.AddChart(leftep + 1, topep + 1, width, height)
    End Sub

    ''' <summary>
    ''' Renames the ProposedName to a sheetname corresponding with the SheetName requirements that we use in QDV
    ''' </summary>
    ''' <param name="ProposedName"></param>
    ''' <returns></returns>
    Public Shared Function SheetName(ByVal ProposedName As String) As String

        'Replace not allowed character by a _
        ProposedName = ProposedName.Replace("[", "_")
        ProposedName = ProposedName.Replace("]", "_")
        ProposedName = ProposedName.Replace("*", "_")
        ProposedName = ProposedName.Replace("/", "_")
        ProposedName = ProposedName.Replace(":", "_")
        ProposedName = ProposedName.Replace("?", "_")
        ProposedName = ProposedName.Replace("\", "_")

        'CR: Update the name if it starts with a '
        If ProposedName.StartsWith("'") Then ProposedName = "_" & ProposedName

        'CR: Update the name if it is longer then 31 characters
        If ProposedName.Length > 31 Then ProposedName = ProposedName.Substring(0, 31)

        'CR: Update the name if it is empty after the previous actions
        If ProposedName.Length = 0 Then ProposedName = "_"

        ' For example, "A/B:[2]" becomes "A_B__2_". A name starting with a quote gets a leading
        ' "_" before being cut to 31 characters, so the last characters can be lost.
        Return ProposedName
    End Function

    ''' <summary>
    ''' Each worksheet is searched from A1 for formulas that begin with "=MULTILANG(" or
    ''' "=NUM2WORDS(". Each match is overwritten with the text it currently displays, leaving a
    ''' constant in place of the formula.
    ''' </summary>
    Public Shared Sub ReplaceNonExcelFormulas(Workbook As IWorkbook)
        Dim Address2Replace As IRange = Nothing
        Dim FoundCell As IRange
        For Each Worksheet As IWorksheet In Workbook.Worksheets
            FoundCell = Worksheet.Cells
            Dim values As SpreadsheetGear.Advanced.Cells.IValues = Worksheet

            ' =MULTILANG
            Address2Replace = FoundCell.Find("=MULTILANG(", Worksheet.Cells("A1"), FindLookIn.Formulas, LookAt.Part, SearchOrder.ByRows, SearchDirection.Next, False)
            ' SearchDirection.Next is mandatory: if SearchDirection.Previous is used, Text will also be found string but never used

            While Not IsNothing(Address2Replace)
                ' SetText writes through the IValues view of the sheet, and the text comes from
                ' the cell's displayed value. A replaced cell no longer holds the formula, so
                ' later searches do not find it again and the loop ends when Find returns Nothing.
                Dim str As String = values(Address2Replace.Row, Address2Replace.Column).Text
                values.SetText(Address2Replace.Row, Address2Replace.Column, Address2Replace.Cells(0, 0).Text)
                Address2Replace = FoundCell.Find("=MULTILANG(", Address2Replace, FindLookIn.Formulas, LookAt.Part, SearchOrder.ByRows, SearchDirection.Next, False)
            End While

            ' =NUM2WORDS
            Address2Replace = FoundCell.Find("=NUM2WORDS(", Worksheet.Cells("A1"), FindLookIn.Formulas, LookAt.Part, SearchOrder.ByRows, SearchDirection.Next, False)
            ' SearchDirection.Next is mandatory: if SearchDirection.Previous is used, Text will also be found string but never used

            While Not IsNothing(Address2Replace)
                Dim str As String = values(Address2Replace.Row, Address2Replace.Column).Text
                values.SetText(Address2Replace.Row, Address2Replace.Column, Address2Replace.Cells(0, 0).Text)
                Address2Replace = FoundCell.Find("=NUM2WORDS(", Address2Replace, FindLookIn.Formulas, LookAt.Part, SearchOrder.ByRows, SearchDirection.Next, False)
            End While

        Next
    End Sub

    ''' <summary>
    ''' The search text here has no leading '=', so it also finds the calls inside larger formulas
    ''' and plain text that mentions them. Only a match that holds a formula returns True.
    ''' </summary>
    Public Shared Function ContainsNonExcelFormulas(Workbook As IWorkbook) As Boolean
        For Each Worksheet As IWorksheet In Workbook.Worksheets
            Dim FoundRng As IRange = Worksheet.Cells
            For Each searchstring In {"MULTILANG(", "NUM2WORDS("}
                Dim CurrentAddress As IRange = Nothing
                Dim FirstAddress As IRange = Nothing
                Do
                    ' Find starts after CurrentAddress; the first search starts with Nothing. A
                    ' match that is only text is remembered as FirstAddress, and the loop ends
                    ' when Find comes back to that address, so text-only matches cannot make it
                    ' search forever.
                    CurrentAddress = FoundRng.Find(searchstring, CurrentAddress, FindLookIn.Formulas, LookAt.Part, SearchOrder.ByRows, SearchDirection.Next, False)
                    If Not IsNothing(CurrentAddress) Then
                        If CurrentAddress.HasFormula Then
                            Return True
                        ElseIf IsNothing(FirstAddress) Then
                            FirstAddress = CurrentAddress
                        ElseIf CurrentAddress.Address = FirstAddress.Address Then
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop
            Next
        Next
        Return False
    End Function

    Public Shared Sub StoreWorkbookWithoutLocalFormulas(FileName As String, Workbook As IWorkbook, Optional DoTheCheck As Boolean = True)
        ' As in extranet link files we cannot use non-excel formulas as they are not converted by Dispatcher QDP, these cells shall be changed into values when the extranet link is created
        ' DoTheCheck = False is used only when DoTheCheck has been executed before calling this Function (in Controller.CheckAlsoExternalFilesForErrors in QDV GUI
        If DoTheCheck AndAlso ContainsNonExcelFormulas(Workbook) Then
            ' When the user answers No, or the message box is dismissed with its default No, the
            ' workbook is saved below with its formulas unchanged.
            If MsgBox(String.Format(My.Resources.WorkbookContainsNotSupportedFormulas, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.ReplaceNonExcelFormulas, MsgBoxResult.No) = MsgBoxResult.Yes Then

                'Copy the Local Formulas Source File to a new SpreadsheetGear WorkBook to avoid modification on the Source WorkBook
                Dim ArrSaved() As Byte
                ' A name ending in "xlsx" is saved as Open XML, and every other name in the binary
                ' Excel8 format. The same choice is used for the in-memory copy and for the file
                ' written.
                If FileName.EndsWith("xlsx") Then
                    ArrSaved = Workbook.SaveToMemory(FileFormat.OpenXMLWorkbook)
                Else
                    ArrSaved = Workbook.SaveToMemory(FileFormat.Excel8)
                End If
                ' The copy is reopened in the same workbook set, so ReplaceNonExcelFormulas
                ' changes only the copy and the source workbook keeps its formulas.
                Dim FileWithoutNonExcelFormulas As IWorkbook = Workbook.WorkbookSet.Workbooks.OpenFromMemory(ArrSaved)

                ReplaceNonExcelFormulas(FileWithoutNonExcelFormulas)
                If FileName.EndsWith("xlsx") Then
                    FileWithoutNonExcelFormulas.SaveAs(FileName, FileFormat.OpenXMLWorkbook)
                Else
                    FileWithoutNonExcelFormulas.SaveAs(FileName, FileFormat.Excel8)
                End If
                ' The copy is closed once it is saved. Exit Sub then skips the save of the source
                ' workbook below.
                FileWithoutNonExcelFormulas.Close()
                Exit Sub
            End If
        End If
        If FileName.EndsWith("xlsx") Then
            Workbook.SaveAs(FileName, FileFormat.OpenXMLWorkbook)
        Else
            Workbook.SaveAs(FileName, FileFormat.Excel8)
        End If
    End Sub

    ''' <summary>
    ''' Returns either the unchanged workbook or a new copy, open in the same workbook set, with the
    ''' non-Excel formulas replaced by text. The copy is not closed here, so the caller must tell
    ''' the two cases apart before closing.
    ''' </summary>
    Public Shared Function ReturnWorkbookWithoutLocalFormulas(Workbook As IWorkbook, IsXLSX As Boolean) As IWorkbook
        If ContainsNonExcelFormulas(Workbook) Then
            ' CR: create the workbook without the non excel formulas and return this one
            Dim ArrSaved() As Byte
            If IsXLSX Then
                ArrSaved = Workbook.SaveToMemory(FileFormat.OpenXMLWorkbook)
            Else
                ArrSaved = Workbook.SaveToMemory(FileFormat.Excel8)
            End If
            Dim FileWithoutNonExcelFormulas As IWorkbook = Workbook.WorkbookSet.Workbooks.OpenFromMemory(ArrSaved)
            ReplaceNonExcelFormulas(FileWithoutNonExcelFormulas)
            Return FileWithoutNonExcelFormulas
        Else
            Return Workbook
        End If
    End Function

    ''' <summary>
    ''' Mirrors each channel and drops the alpha value: FromArgb with three arguments gives an
    ''' opaque color. For example, (10, 200, 255) becomes (245, 55, 0).
    ''' </summary>
    Private Shared Function InvertColor(clr As System.Drawing.Color) As System.Drawing.Color
        'Invert the color.
        Return System.Drawing.Color.FromArgb(255 - clr.R, 255 - clr.G, 255 - clr.B)
    End Function

    Public Shared Function GetMatchingForeColor(ForeColor As System.Drawing.Color, BackColor As System.Drawing.Color) As System.Drawing.Color
        ' The level is the perceived brightness: the square root of 0.241 R² + 0.691 G² + 0.068
        ' B². It runs from 0 to 255; white gives exactly 255 because the weights sum to 1. Here
        ' ForeColorGrayLevel is computed from BackColor and BackColorGrayLevel from ForeColor.
        Dim ForeColorGrayLevel As Integer = CUInt(Math.Sqrt(CUInt(BackColor.R) * BackColor.R * 0.241 + CUInt(BackColor.B) * BackColor.B * 0.068 + CUInt(BackColor.G) * BackColor.G * 0.691))
        Dim BackColorGrayLevel As Integer = CUInt(Math.Sqrt(CUInt(ForeColor.R) * ForeColor.R * 0.241 + CUInt(ForeColor.B) * ForeColor.B * 0.068 + CUInt(ForeColor.G) * ForeColor.G * 0.691))
        ' If both colors are on the same side of 130, the foreground is inverted; otherwise it is
        ' kept. For example, white text on white (255 and 255) turns black, and black text on
        ' white (0 and 255) stays black.
        If (ForeColorGrayLevel > 130 AndAlso BackColorGrayLevel > 130) OrElse (ForeColorGrayLevel <= 130 AndAlso BackColorGrayLevel <= 130) Then
            Return InvertColor(ForeColor)
        Else
            Return ForeColor
        End If
    End Function

    Public Shared Function GetMatchingForeColor(BackColor As System.Drawing.Color) As System.Drawing.Color
        ' Same brightness formula, with 130 as the threshold. Pure blue gives about 66 and gets
        ' white text, while pure green gives about 212 and gets black text.
        Dim ForeColorGrayLevel As Integer = CUInt(Math.Sqrt(CUInt(BackColor.R) * BackColor.R * 0.241 + CUInt(BackColor.B) * BackColor.B * 0.068 + CUInt(BackColor.G) * BackColor.G * 0.691))
        If ForeColorGrayLevel > 130 Then
            Return System.Drawing.Color.Black
        Else
            Return System.Drawing.Color.White
        End If
    End Function

    ''' <summary>
    ''' Reads the comma-separated list of names allowed for Word merging from the estimate. If
    ''' reading fails, the entry is created empty. An empty list means every variable is allowed.
    ''' Entries are not trimmed, so "A, B" yields " B". A missing estimate returns Nothing.
    ''' </summary>
    Private Shared Function GetAllowedVariables(estimate As Estimate) As List(Of String)
        'Extract the List of Allowed Variables from the estimate information
        If IsNothing(estimate) Then Return Nothing
        Dim AllowedVariables As String = ""
        Try
            AllowedVariables = estimate.GetInformationText("AllowedVariablesForWord", False)
        Catch ex As Exception
            estimate.SetInformation("AllowedVariablesForWord", 0, "", False, False)
        End Try
        Dim AllowVariablesForWords As New List(Of String)
        If AllowedVariables <> "" Then
            AllowVariablesForWords = AllowedVariables.Split(","c).ToList
        End If
        Return AllowVariablesForWords
    End Function

    Public Shared Sub LimitAmountOfVariablesTo256(estimate As Estimate, FieldsFromRow As Boolean, Taskindex As String, LineNumber As Integer, MinutesGrouped As Boolean, forced As Boolean)
        ' Collects every global variable and, when requested, the current row's fields under the
        ' names the merge file uses. The dialog opens when more than 256 of them are allowed or
        ' when forced is set.
        Dim AllowVariablesForWords As List(Of String) = GetAllowedVariables(estimate)
        Dim dictglobalvariables As Dictionary(Of String, Estimate.GlobalVarInfo) = estimate.GetGlobalVariables()
        Dim DictOfNonEmptyVariables As New Dictionary(Of String, String)
        Dim ListOfAvailableVariables As New List(Of String)
        For idx As Integer = 0 To dictglobalvariables.Count - 1
            Dim strKey = dictglobalvariables.Keys(idx)
            Dim valtemp As String = Trim(strKey.ToString)
            ' Dots are replaced by underscores because the merge file uses that form of the name.
            ' Add throws if two names become equal after the replacement, such as A.B and A_B.
            DictOfNonEmptyVariables.Add(valtemp.Replace(".", "_"), dictglobalvariables(strKey).Value.ToString)
            If AllowVariablesForWords.Contains(valtemp.Replace(".", "_")) OrElse AllowVariablesForWords.Count = 0 Then ListOfAvailableVariables.Add(valtemp.Replace(".", "_"))
        Next

        If FieldsFromRow Then
            Dim columnList As New List(Of String)
            Dim dct As New Dictionary(Of String, Object)

            Dim VarCols As Dictionary(Of String, Global.QDAPI.ColumnDefiner) = estimate.GetColumnDefinitionMap(Estimate.View.Main, False)
            For Each varCol In VarCols.Values
                ' Only allowed columns that are not reserved for the system are kept, and the two
                ' quantity columns are skipped. The Case range then keeps formats whose enum
                ' values lie from Integer to Date.
                If varCol.Allowed = 1 AndAlso Not varCol.ReservedForSystem AndAlso varCol.ColumnId <> "QuantityInOptions" AndAlso varCol.ColumnId <> "QuantityInMinutes" Then
                    Select Case varCol.FieldFormat
                        Case FieldFormat.[Integer] To FieldFormat.Date
                            columnList.Add(varCol.ColumnId)
                            dct.Add(varCol.ColumnId, Nothing)
                    End Select
                End If
            Next
            columnList.Sort()

            ' The row values are read only when a task index is given. Otherwise every ROW_ entry
            ' gets an empty value.
            If Taskindex <> "" Then estimate.GetRowInfo(Taskindex, LineNumber, Estimate.GetRowInfoMode.ValuesByColumnId, dct, MinutesGrouped, 0, True)

            For Each column In columnList
                DictOfNonEmptyVariables.Add("ROW_" & column, If(dct(column) Is Nothing, "", dct(column).ToString))
                If AllowVariablesForWords.Contains("ROW_" & column) OrElse AllowVariablesForWords.Count = 0 Then ListOfAvailableVariables.Add("ROW_" & column)
            Next
        End If

        ' The dialog receives every variable with its value and the allowed names. What it changes
        ' in the estimate is decided inside frmBlockVariables.
        If ListOfAvailableVariables.Count > 256 OrElse forced Then
            Dim frmMoreThan256Variables As New frmBlockVariables(estimate, DictOfNonEmptyVariables, ListOfAvailableVariables)
            frmMoreThan256Variables.ShowDialog()
            frmMoreThan256Variables.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Builds a workbook whose first row holds variable names and whose second row holds their
    ''' values, at most 256 columns. The columns come first from global variables, then from the
    ''' current row's fields as ROW_ names, then from the single-cell names in wbook. The filled
    ''' block is named MergingData, which ExportWordDocument's merge query reads.
    ''' </summary>
    Public Shared Function PrepareMergingSourceFile(MyAPI As QDAPI.Common, Optional ByVal estimate As QDAPI.Estimate = Nothing, Optional ByVal wbook As IWorkbook = Nothing, Optional FieldsFromRow As Boolean = False, Optional Taskindex As String = "", Optional ByVal LineNumber As Integer = 0, Optional ByVal MinutesGrouped As Boolean = False, Optional ReturnWorkbookInstead As Boolean = False, Optional ByRef WorkbookToReturn As IWorkbook = Nothing) As String
        Dim AllowVariablesForWords As List(Of String) = GetAllowedVariables(estimate)
        Dim cnt As Integer = 0
        Dim MergeWBook As IWorkbook = SpreadsheetGear.Factory.GetWorkbook()
        Dim Columnsheet As IWorksheet = MergeWBook.Worksheets(0)
        ' Both rows across the 256 columns are formatted as text, so values such as codes with
        ' leading zeros keep their written form.
        Columnsheet.Range(0, 0, 1, 255).NumberFormat = "@"
        'Get Global Estimate Variables 
        If estimate IsNot Nothing Then
            Dim dictglobalvariables As Dictionary(Of String, Estimate.GlobalVarInfo) = estimate.GetGlobalVariables()
            For i As Integer = 0 To dictglobalvariables.Count - 1
                Dim strKey = dictglobalvariables.Keys(i)
                Dim valtemp As String = Trim(strKey.ToString)
                If AllowVariablesForWords.Contains(valtemp.Replace(".", "_")) OrElse AllowVariablesForWords.Count = 0 Then
                    Columnsheet.Cells(0, cnt).Value = valtemp.Replace(".", "_")
                    Columnsheet.Cells(1, cnt).Value = dictglobalvariables(strKey).Value.ToString
                    cnt = cnt + 1
                    ' Exit For stops the global loop at the 256-column limit. The later blocks
                    ' check cnt < 256 and add nothing more.
                    If cnt = 256 Then Exit For
                End If
            Next

            ' Row fields are added only when a task index is given and FieldsFromRow is set. Their
            ' selection matches LimitAmountOfVariablesTo256, so both count the same columns.
            If Taskindex <> "" Then

                'Get the current Row Variables
                If FieldsFromRow AndAlso cnt < 256 Then
                    Dim columnList As New List(Of String)
                    Dim dct As New Dictionary(Of String, Object)

                    Dim VarCols As Dictionary(Of String, Global.QDAPI.ColumnDefiner) = estimate.GetColumnDefinitionMap(Estimate.View.Main, False)
                    For Each varCol In VarCols.Values
                        If varCol.Allowed = 1 AndAlso Not varCol.ReservedForSystem AndAlso varCol.ColumnId <> "QuantityInOptions" AndAlso varCol.ColumnId <> "QuantityInMinutes" Then
                            Select Case varCol.FieldFormat
                                Case FieldFormat.[Integer] To FieldFormat.Date
                                    columnList.Add(varCol.ColumnId)
                                    dct.Add(varCol.ColumnId, Nothing)
                            End Select
                        End If
                    Next
                    columnList.Sort()

                    estimate.GetRowInfo(Taskindex, LineNumber, Estimate.GetRowInfoMode.ValuesByColumnId, dct, MinutesGrouped, 0, True)

                    For Each column In columnList
                        If AllowVariablesForWords.Contains("ROW_" & column) OrElse AllowVariablesForWords.Count = 0 Then
                            Columnsheet.Cells(0, cnt).Value = "ROW_" & column
                            Columnsheet.Cells(1, cnt).Value = If(dct(column) Is Nothing, "", dct(column).ToString)
                            cnt = cnt + 1
                            If cnt = 256 Then Exit For
                        End If
                    Next
                End If
            End If
        End If

        ' Workbook names are not filtered by the allowed list. Only names that refer to exactly
        ' one cell are used, and names with the prefixes listed below are skipped.
        If wbook IsNot Nothing And cnt < 256 Then
            For Each nm As IName In wbook.Names
                If Not IsNothing(nm.RefersToRange) Then
                    Dim rng1 As IRange = nm.RefersToRange
                    If rng1.AreaCount = 1 AndAlso rng1.CellCount = 1 Then
                        Dim value = nm.Name
                        If Not (value.StartsWith("GLV_") OrElse value.StartsWith("SYS_") OrElse value.StartsWith("PMP_") OrElse value.StartsWith("MGT_") OrElse value.StartsWith("IN_") OrElse value.StartsWith("RET_") OrElse value.StartsWith("OVH_")) Then
                            Columnsheet.Cells(0, cnt).Value = value
                            Columnsheet.Cells(1, cnt).Value = rng1.Text
                            cnt = cnt + 1
                            If cnt = 256 Then Exit For
                        End If
                    End If
                End If
            Next
        End If

        If cnt > 0 Then
            ' For example, six columns give the block A1:F2. The name's formula is "=" followed by
            ' that address.
            Dim rangeadr As String = Columnsheet.Range(0, 0, 1, cnt - 1).Address
            MergeWBook.Names.Add("MergingData", "=" & rangeadr)
            ' When ReturnWorkbookInstead is set, the workbook goes back through the ByRef argument
            ' and is not saved. Otherwise it is saved as an .xls temp file and the path is
            ' returned. With no columns, the result is "" and nothing is saved.
            If ReturnWorkbookInstead Then
                WorkbookToReturn = MergeWBook
                Return ""
            Else
                Dim tempFile As String = MyAPI.GetQdvTempFileName("xls", "QDVtemp_", True)
                MergeWBook.SaveAs(tempFile, FileFormat.Excel8)
                Return tempFile
            End If
        Else
            Return ""
        End If
    End Function

    Public Shared Sub RemoveHiddenColumns(wSheet As IWorksheet)
        ' Columns are visited from the last used one down to column 0, so deleting a column never
        ' shifts one that is still to be checked.
        For iColumn As Integer = wSheet.UsedRange.Column + wSheet.UsedRange.ColumnCount - 1 To 0 Step -1
            Dim RangeList As New List(Of IRange)
            If wSheet.Cells(0, iColumn).EntireColumn.Hidden Then
                For iRow As Integer = 0 To wSheet.UsedRange.Row + wSheet.UsedRange.RowCount - 1
                    ' A merged area crossing the hidden column is unmerged and filled from its
                    ' first column, so its value survives even if that value sat in the deleted
                    ' column. Once unmerged, the area is seen as single cells in later rows, so it
                    ' is remembered only once.
                    If wSheet.Cells(iRow, iColumn).MergeArea.ColumnCount > 1 Then
                        Dim MergeAreaToRemove As IRange = wSheet.Cells(iRow, iColumn).MergeArea
                        RangeList.Add(MergeAreaToRemove)
                        CommonUtility.SafeUnMergeRange(MergeAreaToRemove)
                        ' Copying the first column across the whole area also copies that column's
                        ' formatting into the cells that were part of the merge.
                        MergeAreaToRemove.Cells(0, 0, MergeAreaToRemove.RowCount - 1, 0).Copy(MergeAreaToRemove)
                    End If
                Next
                wSheet.Cells(0, iColumn).EntireColumn.Delete()

                For Each Range In RangeList
                    ' After the deletion, each remembered area is taken one column narrower and
                    ' merged again if it still spans more than one cell.
                    Dim RangeAfterDeletedColumn As IRange = Range.Cells(0, 0, Range.RowCount - 1, Range.ColumnCount - 2)
                    If RangeAfterDeletedColumn.CellCount > 1 Then
                        CommonUtility.SafeMergeRange(RangeAfterDeletedColumn)
                    End If
                Next
            End If
        Next
    End Sub

    Public Shared Sub RemoveHiddenRows(wSheet As IWorksheet)
        ' Same method as RemoveHiddenColumns with rows and columns swapped. Rows are walked
        ' bottom-up, and merged areas lose one row before they are merged again.
        For iRow As Integer = wSheet.UsedRange.Row + wSheet.UsedRange.RowCount - 1 To 0 Step -1
            Dim RangeList As New List(Of IRange)
            If wSheet.Cells(iRow, 0).EntireRow.Hidden Then
                For iColumn As Integer = 0 To wSheet.UsedRange.Column + wSheet.UsedRange.ColumnCount - 1
                    If wSheet.Cells(iRow, iColumn).MergeArea.RowCount > 1 Then
                        Dim MergeAreaToRemove As IRange = wSheet.Cells(iRow, iColumn).MergeArea
                        RangeList.Add(MergeAreaToRemove)
                        CommonUtility.SafeUnMergeRange(MergeAreaToRemove)
                        MergeAreaToRemove.Cells(0, 0, 0, MergeAreaToRemove.ColumnCount - 1).Copy(MergeAreaToRemove)
                    End If
                Next
                wSheet.Cells(iRow, 0).EntireRow.Delete()

                For Each Range In RangeList
                    Dim RangeAfterDeletedRow As IRange = Range.Cells(0, 0, Range.RowCount - 2, Range.ColumnCount - 1)
                    If RangeAfterDeletedRow.CellCount > 1 Then
                        CommonUtility.SafeMergeRange(RangeAfterDeletedRow)
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears structure and window protection. If that fails, the workbook is closed and a warning
    ''' is shown, so a False result means the workbook is no longer open.
    ''' </summary>
    Private Shared Function UnprotectWbook(wbook As IWorkbook) As Boolean
        If wbook.ProtectStructure Or wbook.ProtectWindows Then
            Try
                'Remove the spreadsheet sheet protection
                wbook.ProtectStructure = False
                wbook.ProtectWindows = False
                Return True
            Catch exceptionPw As Exception
                wbook.Close()
                MsgBox("Workbooks with protected structure or windows cannot be imported!", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Return False
            End Try
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Opens the file into the view's workbook set, first without a password. When the message
    ''' reports an invalid password, the user is asked for one. A missing file, a cancelled prompt
    ''' or any failure returns Nothing.
    ''' </summary>
    Public Shared Function OpenWbookFromFile(ByVal wbView As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal FileName As String) As IWorkbook
        'In case of a protected file ask for its password (need to be sure that only one file is being imported)

        If File.Exists(FileName) Then
            ' BeginUpdate is matched by EndUpdate in the Finally block on every path, including
            ' the early returns.
            wbView.BeginUpdate()
            Try
                ' An empty string is passed as the password, so an encrypted file fails with the
                ' invalid-password error caught below.
                Dim wbook As IWorkbook = wbView.ActiveWorkbookSet.Workbooks.Open(FileName, "")
                If UnprotectWbook(wbook) Then
                    wbView.ActiveWorkbook = wbook
                    Return wbook
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                ' The exception type cannot tell a wrong password from other errors, so the
                ' decision rests on the message text.
                If ex.Message.Contains("Invalid password") Then
                    Dim fi As New FileInfo(FileName)
                    Dim msg As String = String.Format(My.Resources.FileIsProtected, fi.Name)
                    Dim passwordForm As New frmEnterPassword(msg)
                    If passwordForm.ShowDialog = DialogResult.OK Then
                        Dim pwd As String = passwordForm.password
                        passwordForm.Dispose()
                        Try
                            Dim wbook As IWorkbook = wbView.ActiveWorkbookSet.Workbooks.Open(FileName, pwd)
                            If UnprotectWbook(wbook) Then
                                Dim bData As Byte()
                                ' The unlocked workbook is saved to memory with an empty password
                                ' and reopened from those bytes. The workbook shown in the view
                                ' therefore no longer carries the password. A name ending in "xls"
                                ' keeps the Excel8 format; others become Open XML.
                                If FileName.EndsWith("xls") Then
                                    bData = wbook.SaveToMemory(FileFormat.Excel8, "")
                                Else
                                    bData = wbook.SaveToMemory(FileFormat.OpenXMLWorkbook, "")
                                End If
                                wbook.Close()
                                wbook = wbView.ActiveWorkbookSet.Workbooks.OpenFromMemory(bData)
                                wbView.ActiveWorkbook = wbook
                                Return wbook
                            Else
                                Return Nothing
                            End If
                        Catch ex2 As Exception
                            If ex2.Message.Contains("Invalid password") Then
                                MsgBox(My.Resources.PasswordIsNotCorrect, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                            Else
                                MyError(ex2, True)
                            End If
                        End Try
                    Else
                        passwordForm.Dispose()
                    End If
                Else
                    MyError(ex, True)
                End If
            Finally
                wbView.EndUpdate()
            End Try
        End If
        Return Nothing
    End Function

    Public Shared Sub InitializeWorkbookView(wbView As SpreadsheetGear.Windows.Forms.WorkbookView)
        ' Turns off the explorers, the designer, the edit commands and both context menus, so the
        ' view works as a display with no built-in editing tools.
        wbView.ExtraColor = System.Drawing.Color.LightSteelBlue
        wbView.AllowChartExplorer = False
        wbView.AllowEditCommands = False
        wbView.AllowRangeExplorer = False
        wbView.AllowShapeExplorer = False
        wbView.AllowWorkbookDesigner = False
        wbView.AllowWorkbookExplorer = False
        wbView.ContextMenu = Nothing
        wbView.ContextMenuStrip = Nothing
    End Sub
    ''' <summary>
    ''' Returns the cell linked to a form control, or Nothing for other shapes, controls without a
    ''' link, or links that do not resolve. An unresolvable link also shows a warning naming the
    ''' shape and its top-left cell.
    ''' </summary>
    Public Shared Function GetLinkedCell(shape As SpreadsheetGear.Shapes.IShape) As IRange
        Try
            If shape.Type = SpreadsheetGear.Shapes.ShapeType.FormControl Then
                Dim LinkedCellStr As String = ""
                Try
                    ' A failure to read LinkedCell is treated the same as an empty link.
                    LinkedCellStr = shape.ControlFormat.LinkedCell
                Catch ex As Exception
                End Try
                If LinkedCellStr <> "" Then
                    Try
                        Dim LinkedRange As IRange = Nothing
                        If LinkedCellStr.Contains("!") Then
                            Dim Tmp() As String = LinkedCellStr.Split("!"c)
                            ' A link such as "'Sheet 2'!B3" is split at '!', the quotes are
                            ' trimmed from the sheet name, and B3 is looked up on that sheet of
                            ' the same workbook.
                            LinkedRange = shape.Sheet.Workbook.Worksheets(Tmp(0).Trim("'"c)).Cells(Tmp(1))
                        Else
                            LinkedRange = CType(shape.Sheet, IWorksheet).Cells(LinkedCellStr)
                        End If
                        Return LinkedRange
                    Catch ex2 As Exception
                        MsgBox(String.Format(My.Resources.LinkedCellInvalid, LinkedCellStr, shape.Name & "(" & shape.TopLeftCell.ToString & ")"), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Return Nothing
                    End Try
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
        Return Nothing
    End Function

    Public Shared Function GetListOfSpinnerAndScrollControls(workbook As IWorkbook) As List(Of IRange)
        Dim result As New List(Of IRange)
        For Each ws As IWorksheet In workbook.Worksheets
            For Each shape As SpreadsheetGear.Shapes.IShape In ws.Shapes
                Select Case shape.FormControlType
                    ' Only scroll bars and spinners are collected. A control with an invalid link
                    ' gets a warning from GetLinkedCell and is left out of the list.
                    Case SpreadsheetGear.Shapes.FormControlType.Scroll, SpreadsheetGear.Shapes.FormControlType.Spinner
                        Dim LinkedRange = GetLinkedCell(shape)
                        If LinkedRange IsNot Nothing Then result.Add(LinkedRange)
                End Select
            Next
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds the formula text for a MULTILANG call, without the leading '='. With ';' as the list
    ''' separator and only EN and FR strings found, the result is
    ''' MULTILANG(SYS_LANG_REPORT;"{EN}Yes";"{FR}Oui"). When no culture has the string, the result
    ''' is a single double-quote character.
    ''' </summary>
    Public Shared Function GetMultiLanguageString(ByVal InputString As String, Optional ByVal LanguageVariable As String = "SYS_LANG_REPORT", Optional UseAPIResources As Boolean = False) As String
        'Create the format for using formulas in all QDV languages
        Dim DictOfCultures As New Dictionary(Of String, System.Globalization.CultureInfo)
        DictOfCultures.Add("EN", New System.Globalization.CultureInfo("EN"))
        DictOfCultures.Add("FR", New System.Globalization.CultureInfo("FR"))
        DictOfCultures.Add("ES", New System.Globalization.CultureInfo("ES"))
        DictOfCultures.Add("NL", New System.Globalization.CultureInfo("NL"))
        DictOfCultures.Add("DE", New System.Globalization.CultureInfo("DE"))

        Dim formulastring As String = ""
        'Loop on the Cultures for extracting the values of String and the associated CultureName for the formulas
        For Each cult In DictOfCultures.Keys
            Dim stringToAdd As String
            If UseAPIResources Then
                stringToAdd = My.Resources.ResourceManager.GetString(InputString, DictOfCultures(cult))
            Else
                stringToAdd = My.Resources.ResourceManager.GetString(InputString, DictOfCultures(cult))
            End If
            ' For each culture, GetString falls back to the neutral resources. A culture without
            ' its own text therefore gets the fallback text, and only a resource name that is
            ' missing everywhere gives Nothing.
            If stringToAdd IsNot Nothing Then
                formulastring = formulastring & """{" & cult & "}" & stringToAdd & """" & QDAPI.Common.ListSeparator
            End If
        Next

        If formulastring = "" Then Return """"
        formulastring = "MULTILANG(" & LanguageVariable & QDAPI.Common.ListSeparator & formulastring
        ' TrimEnd drops the separator left after the last language entry before the parenthesis is
        ' closed.
        formulastring = formulastring.TrimEnd(QDAPI.Common.ListSeparator) & ")"
        Return formulastring
    End Function

    ''' <summary>
    ''' Returns the chosen path, or "" when the dialog is cancelled, which leaves FileName empty.
    ''' The dialog is disposed on both paths.
    ''' </summary>
    Public Shared Function GetWordDocumentToImport() As String
        Dim frmOpenFile As New OpenFileDialog
        frmOpenFile.Title = My.Resources.OpenFileToImportFrom
        frmOpenFile.Filter = My.Resources.FILEDIALOG_WORD_FILTER
        frmOpenFile.CheckFileExists = True
        frmOpenFile.ShowDialog()

        'Cancel the process if the user cancel the Open File option
        If frmOpenFile.FileName = "" Then
            frmOpenFile.Dispose()
            Return ""
        End If
        Dim fileName As String = frmOpenFile.FileName
        frmOpenFile.Dispose()

        Return fileName
    End Function

    ''' <summary>
    ''' Writes the Word blob to a path the user chooses. If a merge file is given, it is copied next
    ''' to the document as an .xls file with the same name, and Word is driven to attach that file
    ''' to the document as the mail-merge data source.
    ''' </summary>
    Public Shared Sub ExportWordDocument(myAPI As QDAPI.Common, Wordblob As Byte(), TempXlsFile As String)
        Dim frmSaveFile As New SaveFileDialog
        Dim fileName As String = ""

        Try
            frmSaveFile.Title = My.Resources.SaveDocumentAs
            frmSaveFile.Filter = My.Resources.FILEDIALOG_WORD_FILTER
            frmSaveFile.CheckPathExists = True
            frmSaveFile.ShowDialog()

            'Cancel the process if the user cancel the Save option
            If frmSaveFile.FileName = "" Then
                Exit Sub
            End If
            fileName = frmSaveFile.FileName

            'Check if the xls exist and ask the user for overwriting it otherwise cancel the export but ask also the user if he wants to overwrite the Word File
            Dim xlsfilename As String = System.IO.Path.ChangeExtension(fileName, ".xls")
            ' Answering No to the overwrite question cancels the whole export, so the Word file is
            ' not written either. Without a TempXlsFile, this question is never asked.
            If TempXlsFile <> "" AndAlso File.Exists(xlsfilename) AndAlso MsgBox(String.Format(My.Resources.ThisWillAlsoOverwriteXLSFile, xlsfilename, vbCrLf), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                Exit Sub
            End If

            'Save the Word File As really the fileName
            myAPI.MyBlobManager.ByteArrayToFile(Wordblob, fileName)

            'Save the xls File with the same name but .xls extension
            If TempXlsFile <> "" Then
                ' The .xls data file is written before Word opens the document, so the data source
                ' path exists when OpenDataSource runs.
                File.Copy(TempXlsFile, xlsfilename, True)
                ' The thread culture is saved so that the Finally block can restore it after the
                ' en-US culture used while Word runs.
                Dim selculturesave As System.Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                Dim wordApp As Microsoft.Office.Interop.Word.Application = Nothing
                Dim wordDoc As Microsoft.Office.Interop.Word.Document = Nothing

                Try
                    'If Needed Force US culture to avoid French with comma an problems when saving with a date as OleDate.
                    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                    'Create an instance of Word.Application class:
                    wordApp = New Microsoft.Office.Interop.Word.Application()
                    'Get documents object from Word Application class:

                    '----------------------------------------------------------
                    ' IN THIS SECTION, WE SPECIFIED A CONNECTION BEFORE USING
                    ' THE MERGING FIELD : GetLocationList()
                    ' CODE COPIED FROM THIS ONLINE MICROSOFT WORD TUTORIAL:
                    ' https://msdn.microsoft.com/en-us/library/cc534686(v=vs.90).aspx
                    '----------------------------------------------------------

                    Dim docs As Microsoft.Office.Interop.Word.Documents = wordApp.Documents
                    'Open Microsoft Word document using path specified:

                    wordDoc = docs.Open(fileName)

                    ' Establish a connection.
                    wordDoc.MailMerge.MainDocumentType = Microsoft.Office.Interop.Word.WdMailMergeMainDocType.wdFormLetters

                    ' Connect to the Excel data source file.
                    With wordDoc.MailMerge
                        ' The Jet connection string reads the .xls file read-only, and HDR=YES
                        ' makes its first row the field names. The query selects the MergingData
                        ' range, whose first row holds the variable names written by
                        ' PrepareMergingSourceFile.
                        .OpenDataSource(xlsfilename, ,
                                        False, False, True, False, "",
                                        "", False, "", "",
                                        "Provider=Microsoft.Jet.OLEDB.4.0;Password="""";User ID=Admin;Mode=Read;Extended Properties=""HDR=YES;IMEX=1;"";Jet OLEDB:System database="""";Jet OLEDB:Registry Path="""";Jet OLEDB:Database Password="""";Jet OLEDB:Engine Typ",
                                        "SELECT * FROM `MergingData`", "")
                    End With

                    ' The document is saved macro-enabled when MainForm.WordVersion is 11 or when
                    ' the chosen name ends in .docm. Otherwise it is saved in the standard XML
                    ' document format.
                    If MainForm.WordVersion = 11 Then
                        wordDoc.SaveAs(fileName, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatXMLDocumentMacroEnabled)
                    ElseIf System.IO.Path.GetExtension(fileName).ToLower = ".docm" Then
                        wordDoc.SaveAs(fileName, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatXMLDocumentMacroEnabled)
                    Else
                        wordDoc.SaveAs(fileName, Microsoft.Office.Interop.Word.WdSaveFormat.wdFormatXMLDocument)
                    End If


                Catch exc As Exception
                Finally
                    ' Cleanup happens in this order: restore the culture, close the document
                    ' without saving, release it, quit Word, release the application, then collect
                    ' garbage. Each close call is wrapped because the object may be Nothing if an
                    ' earlier step failed.
                    Threading.Thread.CurrentThread.CurrentCulture = selculturesave
                    Try
                        wordDoc.Close(False)
                    Catch exc As Exception
                    End Try
                    If wordDoc IsNot Nothing Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(wordDoc)
                    wordDoc = Nothing
                    Try
                        wordApp.Quit()
                    Catch exc As Exception
                    End Try
                    If wordApp IsNot Nothing Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(wordApp)
                    wordApp = Nothing
                    ' GC.Collect clears any remaining runtime-callable wrappers, so the Word
                    ' process is not kept alive by references nobody holds any more.
                    GC.Collect()
                End Try

            End If
            ' This message is also shown when Word automation failed inside the inner Try, because
            ' that block catches its exceptions without reporting them.
            MsgBox(String.Format(My.Resources.FileIsCreated, fileName), MsgBoxStyle.Information, My.Resources.General_Information)

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a menu command under a wait cursor. Any exception is shown through MyError, and the
    ''' Finally block always puts the default cursor back.
    ''' </summary>
    Public Shared Sub MenuAction(window As System.Windows.Forms.Form, menuAction As System.Action)
        Try
            window.Cursor = Cursors.WaitCursor
            menuAction.Invoke()
        Catch ex As Exception
            MyError(ex, True)
        Finally
            window.Cursor = Cursors.Default
        End Try
    End Sub

End Class
