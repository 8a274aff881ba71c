Imports System.Data
Imports System.Data.SQLite
Imports System.Globalization

Namespace QDAPI

    Partial Public Class Estimate

#Region "Where the fields of the minutes are kept"

        ' A row of the minutes is a row of the table Minutes (LineNumber 0 = the header of the task).
        ' Its fields are: a column of Minutes; a column of DataMinutesMT/WF/PL for one set of fields
        ' (ColumnID = set & "_" & column); a value per period in DataMinutesPLDetail (FromWhichTable 17);
        ' or a user field in DataMinutesExtended. The definitions (MinColsDefinition) tell which.

        ''' <summary>Where one field of the minutes is stored.</summary>
        Friend Class MinuteFieldPlace
            Public ColumnID As String = ""
            ''' <summary>Minutes, DataMinutesMT, DataMinutesWF, DataMinutesPL, DataMinutesPLDetail, DataMinutesExtended or Virtual.</summary>
            Public Table As String = "Minutes"
            ''' <summary>The column of the table (for a virtual field: the name of the computed value).</summary>
            Public Column As String = ""
            Public SetOfFields As String = ""
            ''' <summary>The value is a text (for DataMinutesExtended: TextValue, not NumericValues).</summary>
            Public IsText As Boolean
            Public IsDate As Boolean
            Public IsBlob As Boolean
        End Class

        ''' <summary>The tables whose rows belong to a row of the minutes (IDInMinutes = Minutes.RowID).</summary>
        Friend Shared ReadOnly MinuteChildTables As String() = {"DataMinutesMT", "DataMinutesWF", "DataMinutesPL", "DataMinutesPLDetail", "DataMinutesExtended", "DataMinutesGantt", "VarsUsage"}
        ''' <summary>The tables holding one row per row of the minutes and set of fields.</summary>
        Friend Shared ReadOnly SetOfFieldsTables As String() = {"DataMinutesMT", "DataMinutesWF", "DataMinutesPL"}
        ''' <summary>The blob columns of the minutes: read as "x" (filled) or "" by GetRowInfo, their bytes by GetRowInfoBlob.</summary>
        Private Shared ReadOnly MinuteBlobColumns As String() = {"EmbeddedExcel", "EmbeddedWord", "SetImage"}
        ''' <summary>The keys of a row that are not fields.</summary>
        Private Shared ReadOnly MinuteKeyColumns As String() = {"RowID", "ProgressStatementItBelongs", "TaskIndex", "LineNumber"}

        Private ReadOnly _TableColumns As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        ''' <summary>The physical columns of a table of the estimate with their declared type (cached).</summary>
        Friend Function TableColumnTypes(tableName As String) As Dictionary(Of String, String)
            Dim result As Dictionary(Of String, String) = Nothing
            If _TableColumns.TryGetValue(tableName, result) Then Return result
            result = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Using cmd = NewCommand("PRAGMA table_info([" & tableName.Replace("]", "") & "])")
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        result(CStr(reader("name"))) = CStr(If(reader("type") Is DBNull.Value, "", reader("type"))).ToUpperInvariant()
                    End While
                End Using
            End Using
            _TableColumns(tableName) = result
            Return result
        End Function

        ''' <summary>The definitions of the fields of the minutes (table MinColsDefinition), by ColumnID.</summary>
        Friend Function LoadMinuteFieldDefinitions() As Dictionary(Of String, DataRow)
            Dim result As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
            Dim dt = GetDataTable("SELECT * FROM MinColsDefinition")
            For Each row As DataRow In dt.Rows
                Dim id As String = CStr(row("ColumnID"))
                If id <> "" AndAlso Not result.ContainsKey(id) Then result.Add(id, row)
            Next
            Return result
        End Function

        ''' <summary>The name of a field format value: several names share a value (TXT = FldString...), the Fld name tells what is stored.</summary>
        Private Shared Function FieldFormatName(fieldFormat As Integer) As String
            SyncLock FieldFormatNames
                Dim name As String = Nothing
                If FieldFormatNames.TryGetValue(fieldFormat, name) Then Return name
                Dim names = [Enum].GetNames(GetType(Ixdaza.CommonApi.FieldFormat)).Where(Function(n) CInt([Enum].Parse(GetType(Ixdaza.CommonApi.FieldFormat), n)) = fieldFormat).ToList()
                name = If(names.FirstOrDefault(Function(n) n.StartsWith("Fld")), names.FirstOrDefault())
                FieldFormatNames(fieldFormat) = name
                Return name
            End SyncLock
        End Function
        Private Shared ReadOnly FieldFormatNames As New Dictionary(Of Integer, String)

        ''' <summary>True when a field format keeps texts (rather than numbers or dates).</summary>
        Friend Shared Function IsTextFieldFormat(fieldFormat As Integer) As Boolean
            If fieldFormat = 0 Then Return False
            Dim name As String = FieldFormatName(fieldFormat)
            If name Is Nothing Then Return False
            name = name.ToUpperInvariant()
            Return name.Contains("STRING") OrElse name.Contains("TEXT") OrElse name.Contains("LIST") OrElse name.Contains("GUID") OrElse
                   name.Contains("MEMO") OrElse name.Contains("HYPERLINK") OrElse name.Contains("WORD")
        End Function

        Friend Shared Function IsDateFieldFormat(fieldFormat As Integer) As Boolean
            If fieldFormat = 0 Then Return False
            Dim name As String = FieldFormatName(fieldFormat)
            Return name IsNot Nothing AndAlso name.ToUpperInvariant().Contains("DATE") AndAlso Not name.ToUpperInvariant().Contains("TEXT")
        End Function

        ''' <summary>Where a field of the minutes is stored (Nothing for an empty ColumnID).</summary>
        Friend Function ResolveMinuteField(columnID As String, definitions As Dictionary(Of String, DataRow)) As MinuteFieldPlace
            If String.IsNullOrEmpty(columnID) Then Return Nothing
            Dim minutesColumns = TableColumnTypes("Minutes")
            Dim place As New MinuteFieldPlace With {.ColumnID = columnID}
            Dim definition As DataRow = Nothing
            If definitions IsNot Nothing Then definitions.TryGetValue(columnID, definition)
            Dim fieldFormat As Integer = 0
            If definition IsNot Nothing Then
                Dim hard As String = CStr(definition("HardColumnName"))
                Dim setOfFields As String = CStr(definition("SetOfFields"))
                fieldFormat = CInt(definition("FieldFormat"))
                If CInt(definition("FromWhichTable")) = 17 Then
                    place.Table = "DataMinutesPLDetail"
                    place.SetOfFields = setOfFields
                    place.Column = If(hard = "", columnID, hard)
                    Return place
                End If
                If setOfFields <> "" AndAlso hard <> "" Then
                    For Each table In SetOfFieldsTables
                        If TableColumnTypes(table).ContainsKey(hard) Then
                            place.Table = table
                            place.Column = hard
                            place.SetOfFields = setOfFields
                            Return CompleteMinuteFieldPlace(place, table, fieldFormat)
                        End If
                    Next
                End If
                If hard <> "" AndAlso Not hard.Equals("NumericValues", StringComparison.OrdinalIgnoreCase) AndAlso
                   Not hard.Equals("TextValue", StringComparison.OrdinalIgnoreCase) AndAlso minutesColumns.ContainsKey(hard) Then
                    place.Column = hard
                    Return CompleteMinuteFieldPlace(place, "Minutes", fieldFormat)
                End If
                If hard.Equals("TextValue", StringComparison.OrdinalIgnoreCase) Then fieldFormat = -1
            End If
            If definition Is Nothing OrElse CStr(definition("HardColumnName")) = "" Then
                If minutesColumns.ContainsKey(columnID) Then
                    place.Column = columnID
                    Return CompleteMinuteFieldPlace(place, "Minutes", fieldFormat)
                End If
                ' A field of a set: SetOfFields & "_" & column.
                Dim separator As Integer = columnID.IndexOf("_"c)
                While separator > 0
                    Dim setOfFields As String = columnID.Substring(0, separator)
                    Dim hard As String = columnID.Substring(separator + 1)
                    For Each table In SetOfFieldsTables
                        If TableColumnTypes(table).ContainsKey(hard) AndAlso Not hard.Equals("SetOfFields", StringComparison.OrdinalIgnoreCase) AndAlso
                           Not hard.Equals("IDInMinutes", StringComparison.OrdinalIgnoreCase) AndAlso Not hard.Equals("RowID", StringComparison.OrdinalIgnoreCase) Then
                            place.Table = table
                            place.Column = hard
                            place.SetOfFields = setOfFields
                            Return CompleteMinuteFieldPlace(place, table, fieldFormat)
                        End If
                    Next
                    ' The article databases name the columns of a set without the suffix of its table
                    ' (CostPerUnit, Currency for CostPerUnitMT, CurrencyMT).
                    For Each pair In {"DataMinutesMT:MT", "DataMinutesWF:WF", "DataMinutesPL:PL"}
                        Dim table = pair.Split(":"c)(0)
                        Dim suffixed As String = hard & pair.Split(":"c)(1)
                        If TableColumnTypes(table).ContainsKey(suffixed) Then
                            place.Table = table
                            place.Column = suffixed
                            place.SetOfFields = setOfFields
                            Return CompleteMinuteFieldPlace(place, table, fieldFormat)
                        End If
                    Next
                    If VirtualSetColumns.Contains(hard) Then
                        place.Table = "Virtual"
                        place.Column = hard
                        place.SetOfFields = setOfFields
                        place.IsText = Not (hard.EndsWith("Pct") OrElse hard.StartsWith("CurrencyRate") OrElse hard = "TimePerBasicUnit")
                        Return place
                    End If
                    separator = columnID.IndexOf("_"c, separator + 1)
                End While
            End If
            place.Table = "DataMinutesExtended"
            place.Column = columnID
            place.IsText = (fieldFormat = -1) OrElse IsTextFieldFormat(fieldFormat)
            place.IsDate = IsDateFieldFormat(fieldFormat)
            Return place
        End Function

        ''' <summary>The values computed from the kinds and the currencies for a set of fields (not stored in the row).</summary>
        Private Shared ReadOnly VirtualSetColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "FullNameMT", "KindAndNameMT", "NameAndKindMT", "CoefficientMTPct", "FullNameWF", "KindAndNameWF", "NameAndKindWF",
            "CoefficientWFPct", "CurrencyWF", "CurrencyRateWF", "TimePerBasicUnit", "CurrencyRatePL", "CurrencyRateMT"}

        Private Function CompleteMinuteFieldPlace(place As MinuteFieldPlace, table As String, fieldFormat As Integer) As MinuteFieldPlace
            place.Table = table
            Dim type As String = ""
            TableColumnTypes(table).TryGetValue(place.Column, type)
            place.IsBlob = type.Contains("BLOB")
            place.IsText = type.Contains("TEXT") OrElse type.Contains("CHAR")
            place.IsDate = table = "Minutes" AndAlso (place.Column.Equals("ArticleDate", StringComparison.OrdinalIgnoreCase) OrElse place.Column.Equals("AlterDate", StringComparison.OrdinalIgnoreCase))
            Return place
        End Function

        ''' <summary>A value as it goes into a column of the given SQLite type.</summary>
        Friend Shared Function ToStoredMinuteValue(value As Object, isText As Boolean, isDate As Boolean) As Object
            If value Is Nothing OrElse value Is DBNull.Value Then Return If(isText, CObj(""), CObj(0.0))
            If TypeOf value Is GanttImage Then value = String.Join(";", DirectCast(value, GanttImage).Tasks.Select(Function(t) t.Key))
            If isText Then
                If TypeOf value Is Date Then Return CDate(value).ToString(CultureInfo.CurrentCulture)
                If TypeOf value Is Double Then Return CDbl(value).ToString(CultureInfo.CurrentCulture)
                Return CStr(value)
            End If
            If TypeOf value Is Date Then Return Common.JulianDayFromDateTime(CDate(value))
            If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
            If TypeOf value Is String Then
                Dim text As String = CStr(value).Trim()
                If text = "" Then Return 0.0
                Dim number As Double
                If Double.TryParse(text, NumberStyles.Any, CultureInfo.CurrentCulture, number) OrElse
                   Double.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, number) Then Return number
                Dim asDate As Date
                If isDate AndAlso Date.TryParse(text, asDate) Then Return Common.JulianDayFromDateTime(asDate)
                Return 0.0
            End If
            If TypeOf value Is Byte() Then Return value
            Try
                Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return 0.0
            End Try
        End Function

        ''' <summary>A stored value as the callers read it (dates as Date, nothing stored as Nothing).</summary>
        Private Shared Function FromStoredMinuteValue(value As Object, isDate As Boolean) As Object
            If value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
            If isDate AndAlso (TypeOf value Is Double OrElse TypeOf value Is Long) Then Return Common.DateTimeFromJulianDay(CDbl(value))
            Return value
        End Function

#End Region

#Region "Reading rows of the minutes"

        ''' <summary>A row of the minutes with its data in the child tables.</summary>
        Friend Class MinuteRowImage
            Public Row As DataRow
            ''' <summary>The rows of DataMinutesMT/WF/PL by table & "|" & set of fields.</summary>
            Public SetRows As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
            ''' <summary>The rows of DataMinutesExtended by ColumnID.</summary>
            Public ExtendedRows As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
            ''' <summary>The values per period (DataMinutesPLDetail) by set of fields & "|" & ColumnID.</summary>
            Public Details As New Dictionary(Of String, Dictionary(Of Integer, Object))(StringComparer.OrdinalIgnoreCase)
            Public Gantt As New List(Of DataRow)

            Public ReadOnly Property RowID As Long
                Get
                    Return CLng(Row("RowID"))
                End Get
            End Property

            Public ReadOnly Property LineNumber As Integer
                Get
                    Return CInt(Row("LineNumber"))
                End Get
            End Property
        End Class

        ''' <summary>The rows of a task from line FromLine to ToLine (-1 = no limit), in the order of their lines.</summary>
        Friend Function LoadMinuteRows(taskIndex As String, fromLine As Integer, toLine As Integer) As List(Of MinuteRowImage)
            Return LoadMinuteRowsWhere("ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber >= @From AND LineNumber <= @To",
                                       P("@Version", ProgressStatement), P("@Task", taskIndex), P("@From", If(fromLine < 0, 0, fromLine)),
                                       P("@To", If(toLine < 0, Integer.MaxValue, toLine)))
        End Function

        ''' <summary>Rows of the minutes chosen by a condition on the table Minutes, with their data in the child tables.</summary>
        Friend Function LoadMinuteRowsWhere(condition As String, ParamArray params As SQLiteParameter()) As List(Of MinuteRowImage)
            Dim result As New List(Of MinuteRowImage)
            Dim byID As New Dictionary(Of Long, MinuteRowImage)
            Dim rows = GetDataTable("SELECT * FROM Minutes WHERE " & condition & " ORDER BY TaskIndex, LineNumber", CloneParameters(params))
            For Each row As DataRow In rows.Rows
                Dim image As New MinuteRowImage With {.Row = row}
                result.Add(image)
                byID(image.RowID) = image
            Next
            If result.Count = 0 Then Return result
            Dim ids As String = "IDInMinutes IN (SELECT RowID FROM Minutes WHERE " & condition & ")"
            For Each table In SetOfFieldsTables
                For Each row As DataRow In GetDataTable("SELECT * FROM " & table & " WHERE " & ids, CloneParameters(params)).Rows
                    Dim image As MinuteRowImage = Nothing
                    If byID.TryGetValue(CLng(row("IDInMinutes")), image) Then image.SetRows(table & "|" & CStr(row("SetOfFields"))) = row
                Next
            Next
            For Each row As DataRow In GetDataTable("SELECT * FROM DataMinutesExtended WHERE " & ids, CloneParameters(params)).Rows
                Dim image As MinuteRowImage = Nothing
                If byID.TryGetValue(CLng(row("IDInMinutes")), image) Then image.ExtendedRows(CStr(row("ColumnID"))) = row
            Next
            For Each row As DataRow In GetDataTable("SELECT * FROM DataMinutesPLDetail WHERE " & ids & " ORDER BY Position", CloneParameters(params)).Rows
                Dim image As MinuteRowImage = Nothing
                If byID.TryGetValue(CLng(row("IDInMinutes")), image) Then
                    Dim key As String = CStr(row("SetOfFields")) & "|" & CStr(row("ColumnID"))
                    If Not image.Details.ContainsKey(key) Then image.Details.Add(key, New Dictionary(Of Integer, Object))
                    image.Details(key)(CInt(row("Position"))) = row("Value")
                End If
            Next
            For Each row As DataRow In GetDataTable("SELECT * FROM DataMinutesGantt WHERE " & ids, CloneParameters(params)).Rows
                Dim image As MinuteRowImage = Nothing
                If byID.TryGetValue(CLng(row("IDInMinutes")), image) Then image.Gantt.Add(row)
            Next
            Return result
        End Function

        Private Shared Function CloneParameters(params As SQLiteParameter()) As SQLiteParameter()
            If params Is Nothing Then Return New SQLiteParameter() {}
            Return params.Select(Function(p) New SQLiteParameter(p.ParameterName, p.Value)).ToArray()
        End Function

        ''' <summary>The value of a field in a row (Nothing when the row has none).</summary>
        Friend Function MinuteFieldValue(image As MinuteRowImage, place As MinuteFieldPlace) As Object
            If place Is Nothing Then Return Nothing
            Select Case place.Table
                Case "Minutes"
                    If Not image.Row.Table.Columns.Contains(place.Column) Then Return Nothing
                    Dim value = image.Row(place.Column)
                    If place.IsBlob Then Return If(value Is DBNull.Value OrElse DirectCast(value, Byte()).Length = 0, "", "x")
                    Return FromStoredMinuteValue(value, place.IsDate)
                Case "DataMinutesExtended"
                    Dim row As DataRow = Nothing
                    If Not image.ExtendedRows.TryGetValue(place.ColumnID, row) Then Return If(place.IsText, CObj(""), Nothing)
                    If place.IsText Then Return CStr(row("TextValue"))
                    If CStr(row("TextValue")) <> "" AndAlso CDbl(row("NumericValues")) = 0 Then Return CStr(row("TextValue"))
                    Return FromStoredMinuteValue(row("NumericValues"), place.IsDate)
                Case "DataMinutesPLDetail"
                    Dim values As Dictionary(Of Integer, Object) = Nothing
                    If image.Details.TryGetValue(place.SetOfFields & "|" & place.ColumnID, values) Then Return New Dictionary(Of Integer, Object)(values)
                    Return New Dictionary(Of Integer, Object)
                Case "Virtual"
                    Return VirtualMinuteFieldValue(image, place)
                Case Else
                    Dim row As DataRow = Nothing
                    If Not image.SetRows.TryGetValue(place.Table & "|" & place.SetOfFields, row) Then Return Nothing
                    Return FromStoredMinuteValue(row(place.Column), place.IsDate)
            End Select
        End Function

        ''' <summary>The values computed from the kind of a set (names, percentages, currency rates).</summary>
        Private Function VirtualMinuteFieldValue(image As MinuteRowImage, place As MinuteFieldPlace) As Object
            Dim column As String = place.Column
            Dim setRow As DataRow = Nothing
            Select Case column.ToUpperInvariant()
                Case "COEFFICIENTMTPCT"
                    If image.SetRows.TryGetValue("DataMinutesMT|" & place.SetOfFields, setRow) Then Return CDbl(setRow("CoefficientMT")) * 100
                    Return Nothing
                Case "COEFFICIENTWFPCT"
                    If image.SetRows.TryGetValue("DataMinutesWF|" & place.SetOfFields, setRow) Then Return CDbl(setRow("CoefficientWF")) * 100
                    Return Nothing
                Case "FULLNAMEMT", "KINDANDNAMEMT", "NAMEANDKINDMT", "CURRENCYRATEMT"
                    If Not image.SetRows.TryGetValue("DataMinutesMT|" & place.SetOfFields, setRow) Then Return Nothing
                    Dim kind As String = CStr(setRow("MaterialKindID"))
                    If column.ToUpperInvariant() = "CURRENCYRATEMT" Then Return GetCurrencyRate(CStr(setRow("CurrencyMT")))
                    Return KindName(column, kind, CStr(If(Scalar("SELECT FullNameMT FROM Material WHERE SetOfFields = @Set AND MaterialKindID = @Kind",
                                                                     P("@Set", place.SetOfFields), P("@Kind", kind)), "")))
                Case "FULLNAMEWF", "KINDANDNAMEWF", "NAMEANDKINDWF", "CURRENCYWF", "CURRENCYRATEWF", "TIMEPERBASICUNIT"
                    If Not image.SetRows.TryGetValue("DataMinutesWF|" & place.SetOfFields, setRow) Then Return Nothing
                    Dim kind As String = CStr(setRow("TimeKindID"))
                    Dim workforce = GetDataTable("SELECT FullNameWF, CurrencyWF, TimePerBasicUnit FROM Workforce WHERE SetOfFields = @Set AND TimeKindID = @Kind",
                                                 P("@Set", place.SetOfFields), P("@Kind", kind))
                    Dim found As DataRow = If(workforce.Rows.Count > 0, workforce.Rows(0), Nothing)
                    Select Case column.ToUpperInvariant()
                        Case "CURRENCYWF" : Return If(found Is Nothing, GetDefaultCurrency(), CStr(found("CurrencyWF")))
                        Case "CURRENCYRATEWF" : Return GetCurrencyRate(If(found Is Nothing, "", CStr(found("CurrencyWF"))))
                        Case "TIMEPERBASICUNIT" : Return If(found Is Nothing, 1.0, CDbl(found("TimePerBasicUnit")))
                        Case Else : Return KindName(column, kind, If(found Is Nothing, "", CStr(found("FullNameWF"))))
                    End Select
                Case "CURRENCYRATEPL"
                    If Not image.SetRows.TryGetValue("DataMinutesPL|" & place.SetOfFields, setRow) Then Return Nothing
                    Return GetCurrencyRate(CStr(setRow("CurrencyPL")))
            End Select
            Return Nothing
        End Function

        Private Shared Function KindName(column As String, kind As String, fullName As String) As String
            If column.StartsWith("KindAndName", StringComparison.OrdinalIgnoreCase) Then Return kind & If(fullName = "", "", " - " & fullName)
            If column.StartsWith("NameAndKind", StringComparison.OrdinalIgnoreCase) Then Return If(fullName = "", "", fullName & " - ") & kind
            Return fullName
        End Function

        ''' <summary>The value of a field for a key column of the row (RowID, LineNumber...) or a field.</summary>
        Private Function MinuteRowValue(image As MinuteRowImage, columnID As String, definitions As Dictionary(Of String, DataRow),
                                        places As Dictionary(Of String, MinuteFieldPlace)) As Object
            If MinuteKeyColumns.Contains(columnID, StringComparer.OrdinalIgnoreCase) Then Return image.Row(columnID)
            Dim place As MinuteFieldPlace = Nothing
            If Not places.TryGetValue(columnID, place) Then
                place = ResolveMinuteField(columnID, definitions)
                places(columnID) = place
            End If
            Return MinuteFieldValue(image, place)
        End Function

        ''' <summary>
        ''' Reads fields of the rows FromRow to ToRow of a task (-1, -1 = every row, the header row 0
        ''' included). For each requested field (the keys of ColumnValues), the value receives the values
        ''' of the rows read, by their position (0 = the first row read). Returns the number of rows read
        ''' (for a whole task: its last line + 1). A field may also be RowID, LineNumber or TaskIndex.
        ''' IsDatabaseOfEstimate reads the rows of the database of the estimate as they are stored.
        ''' With CollapsedSets the rows inside sets and groups are left out and the header of a group
        ''' receives the sums of its rows (see InitializeCalcForCollapsedGroups).
        ''' The values are read whatever WithValues says: its callers pass False for rows they read back as
        ''' stored (rows about to be replaced, rows of another version) and use their values.
        ''' </summary>
        Public Function GetRowInfo(TaskIndex As String, Optional FromRow As Integer = -1, Optional ToRow As Integer = -1,
                                   Optional ByRef ColumnValues As Dictionary(Of String, Dictionary(Of Integer, Object)) = Nothing,
                                   Optional CollapsedSets As Boolean = False, Optional IsDatabaseOfEstimate As Boolean = False,
                                   Optional ShowAlwaysExpanded As Boolean = True, Optional WithValues As Boolean = True,
                                   Optional KindAndName As KindAndNames = KindAndNames.None, Optional OnlyVisibleRows As Boolean = False,
                                   Optional MinimumQuantity As Double = 0, Optional WithoutHeader As Boolean = False,
                                   Optional WithReturnColumns As Boolean = False, Optional OnlyFirstLevel As Boolean = False) As Integer
            If ColumnValues Is Nothing Then ColumnValues = New Dictionary(Of String, Dictionary(Of Integer, Object))
            Dim rows = LoadMinuteRows(TaskIndex, FromRow, ToRow)
            If WithoutHeader Then rows.RemoveAll(Function(r) r.LineNumber = 0)
            If OnlyFirstLevel AndAlso rows.Count > 0 Then
                ' The rows of a set below its first row are left out.
                Dim firstDepth As Integer = CInt(rows(0).Row("SetDepth"))
                rows = rows.Where(Function(r, i) i = 0 OrElse CInt(r.Row("SetDepth")) <= firstDepth).ToList()
            End If
            If OnlyVisibleRows AndAlso Not ShowAlwaysExpanded Then
                ' The rows inside a collapsed set (its header's SetVisibility is 1) are hidden.
                Dim collapsedAt As Integer = Integer.MaxValue
                rows = rows.Where(Function(r)
                                      Dim depth As Integer = CInt(r.Row("SetDepth"))
                                      If depth > collapsedAt Then Return False
                                      collapsedAt = If(CInt(r.Row("SetVisibility")) = 1, depth, Integer.MaxValue)
                                      Return True
                                  End Function).ToList()
            End If
            Dim groupMembers As Dictionary(Of Integer, List(Of MinuteRowImage)) = Nothing
            If CollapsedSets Then
                ' Collapsed: the rows of a set go under their header (whose totals hold them) and
                ' the rows of a group (IsGroupHeader 2) under the header of the group (1), which
                ' receives their sums.
                groupMembers = New Dictionary(Of Integer, List(Of MinuteRowImage))
                Dim kept As New List(Of MinuteRowImage)
                Dim openSet As Integer = Integer.MaxValue
                Dim groupHeader As Integer = -1
                For Each r In rows
                    Dim depth As Integer = CInt(r.Row("SetDepth"))
                    If depth > openSet Then Continue For
                    openSet = Integer.MaxValue
                    Dim mark As Integer = CInt(r.Row("IsGroupHeader"))
                    If depth >= 1 Then openSet = depth
                    If mark = 2 AndAlso groupHeader >= 0 Then
                        groupMembers(groupHeader).Add(r)
                        Continue For
                    End If
                    groupHeader = -1
                    kept.Add(r)
                    If mark = 1 Then
                        groupHeader = kept.Count - 1
                        groupMembers(groupHeader) = New List(Of MinuteRowImage)
                    End If
                Next
                rows = kept
            End If
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim places As New Dictionary(Of String, MinuteFieldPlace)(StringComparer.OrdinalIgnoreCase)
            For Each key In ColumnValues.Keys.ToList()
                Dim values As New Dictionary(Of Integer, Object)
                Dim summed As Boolean = groupMembers IsNot Nothing AndAlso groupMembers.Count > 0 AndAlso IsCollapsedGroupSumField(key, definitions)
                For i As Integer = 0 To rows.Count - 1
                    values(i) = MinuteRowValue(rows(i), key, definitions, places)
                    Dim members As List(Of MinuteRowImage) = Nothing
                    If summed AndAlso groupMembers.TryGetValue(i, members) Then
                        Dim total As Double = ToDoubleOrZero(values(i))
                        For Each member In members
                            total += ToDoubleOrZero(MinuteRowValue(member, key, definitions, places))
                        Next
                        values(i) = total
                    End If
                Next
                ColumnValues(key) = values
            Next
            Return rows.Count
        End Function

        Private _CollapsedGroupSumFields As HashSet(Of String)

        ''' <summary>
        ''' Prepares the reading of collapsed groups for a report (GetRowInfo with CollapsedSets):
        ''' the fields of Fields that are sums (totals of the rows, fields summed on groups) are
        ''' the ones a group header receives the sums of its rows in; the fields the collapsing
        ''' needs are added to Fields.
        ''' </summary>
        Public Sub InitializeCalcForCollapsedGroups(Fields As Dictionary(Of String, Dictionary(Of Integer, Object)))
            If Fields Is Nothing Then Return
            Dim definitions = LoadMinuteFieldDefinitions()
            _CollapsedGroupSumFields = Nothing
            Dim sums As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each key In Fields.Keys
                If IsCollapsedGroupSumField(key, definitions) Then sums.Add(key)
            Next
            _CollapsedGroupSumFields = sums
            For Each needed In {"SetDepth", "IsGroupHeader", "SetVisibility"}
                If Not Fields.ContainsKey(needed) Then Fields.Add(needed, Nothing)
            Next
        End Sub

        ''' <summary>True when a field of the minutes adds up over the rows of a group (a total, or a field summed on groups).</summary>
        Private Function IsCollapsedGroupSumField(columnID As String, definitions As Dictionary(Of String, DataRow)) As Boolean
            If _CollapsedGroupSumFields IsNot Nothing Then Return _CollapsedGroupSumFields.Contains(columnID)
            Dim definition As DataRow = Nothing
            If definitions IsNot Nothing AndAlso definitions.TryGetValue(columnID, definition) Then
                If definition.Table.Columns.Contains("SumGroupsKind") AndAlso CInt(definition("SumGroupsKind")) <> 0 Then Return True
                If definition.Table.Columns.Contains("WhichTotal") AndAlso CInt(definition("WhichTotal")) <> 0 Then Return True
            End If
            Dim name As String = If(columnID.Contains("_"), columnID.Substring(columnID.IndexOf("_"c) + 1), columnID)
            Return name.StartsWith("Total", StringComparison.OrdinalIgnoreCase) OrElse name.StartsWith("LineSellingTotal", StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function ToDoubleOrZero(value As Object) As Double
            If value Is Nothing OrElse value Is DBNull.Value Then Return 0
            Dim result As Double
            If TypeOf value Is Double Then Return CDbl(value)
            If Double.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, result) Then Return result
            Return 0
        End Function

        ''' <summary>
        ''' Reads the fields of one row (the keys of Fields; an empty dictionary receives every field of
        ''' the row). Returns False when the row does not exist (the values are then Nothing).
        ''' </summary>
        Public Function GetRowInfo(TaskIndex As String, LineNumber As Integer, Mode As GetRowInfoMode, Fields As Dictionary(Of String, Object),
                                   Optional MinutesGrouped As Boolean = False, Optional Sequence As Integer = 0, Optional WithValues As Boolean = True,
                                   Optional WithDefaults As Boolean = True, Optional KindAndName As KindAndNames = KindAndNames.None,
                                   Optional RawValues As Boolean = False) As Boolean
            ' Fields is filled in place (ByVal: C# 022 passes it without ref).
            If Fields Is Nothing Then Return LoadMinuteRows(TaskIndex, LineNumber, LineNumber).Count > 0
            Dim rows = LoadMinuteRows(TaskIndex, LineNumber, LineNumber)
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim places As New Dictionary(Of String, MinuteFieldPlace)(StringComparer.OrdinalIgnoreCase)
            If rows.Count = 0 Then
                For Each key In Fields.Keys.ToList()
                    Fields(key) = Nothing
                Next
                Return False
            End If
            Dim image = rows(0)
            Select Case Mode
                Case GetRowInfoMode.ReturnOnlyRowIdAndLevel
                    Fields("RowID") = image.Row("RowID")
                    Fields("SetDepth") = image.Row("SetDepth")
                Case GetRowInfoMode.QuantitiesOnly
                    If Fields.Count = 0 Then
                        Fields("Quantity") = Nothing
                        Fields("QuantityPerUnit") = Nothing
                    End If
            End Select
            ' The sum modes read the sums (clMinutes keeps them as its SumFields).
            If Fields.Count = 0 AndAlso (Mode = GetRowInfoMode.FirstNonNullValPlusSum OrElse Mode = GetRowInfoMode.MultipleGBLinesStartingAt__OR___Specific) Then AddSumFields(Fields)
            If Fields.Count = 0 OrElse Mode = GetRowInfoMode.AllFields OrElse Mode = GetRowInfoMode.LoadAllFields OrElse
               Mode = GetRowInfoMode.CompleteWithSubCarac AndAlso Fields.Count = 0 Then
                ' Every field the row holds (columns that are no field of the estimate are left out).
                For Each column As DataColumn In image.Row.Table.Columns
                    If definitions.Count > 0 AndAlso Not definitions.ContainsKey(column.ColumnName) Then Continue For
                    If Not Fields.ContainsKey(column.ColumnName) Then Fields.Add(column.ColumnName, Nothing)
                Next
                For Each id In definitions.Keys
                    If Not Fields.ContainsKey(id) Then Fields.Add(id, Nothing)
                Next
                For Each id In image.ExtendedRows.Keys
                    If Not Fields.ContainsKey(id) Then Fields.Add(id, Nothing)
                Next
                ' The fields of the sets of fields the row has.
                For Each setRow In image.SetRows.Values
                    For Each column As DataColumn In setRow.Table.Columns
                        If {"RowID", "IDInMinutes", "SetOfFields"}.Contains(column.ColumnName, StringComparer.OrdinalIgnoreCase) Then Continue For
                        Dim id As String = CStr(setRow("SetOfFields")) & "_" & column.ColumnName
                        If definitions.Count > 0 AndAlso Not definitions.ContainsKey(id) Then Continue For
                        If Not Fields.ContainsKey(id) Then Fields.Add(id, Nothing)
                    Next
                Next
            End If
            For Each key In Fields.Keys.ToList()
                If Mode = GetRowInfoMode.ReturnOnlyRowIdAndLevel AndAlso (key = "RowID" OrElse key = "SetDepth") Then Continue For
                Fields(key) = If(WithValues, MinuteRowValue(image, key, definitions, places), Nothing)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Reads fields of every row of a task: the result holds, for the task, the values of each row
        ''' (by its line number, the header row 0 included) by field.
        ''' </summary>
        Public Function GetRowInfo(TaskIndex As String, Fields As List(Of String)) As Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of String, Object)))
            Dim result As New Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of String, Object)))
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim places As New Dictionary(Of String, MinuteFieldPlace)(StringComparer.OrdinalIgnoreCase)
            Dim byLine As New Dictionary(Of Integer, Dictionary(Of String, Object))
            For Each image In LoadMinuteRows(TaskIndex, -1, -1)
                Dim values As New Dictionary(Of String, Object)
                For Each field In Fields
                    values(field) = MinuteRowValue(image, field, definitions, places)
                Next
                byLine(image.LineNumber) = values
            Next
            result.Add(TaskIndex, byLine)
            Return result
        End Function

        ''' <summary>
        ''' Reads fields of the detail rows of every task of a branch (or of one task): by hex index of
        ''' the task, the values of its rows (by line number) by field.
        ''' </summary>
        Public Function GetRowInfoWithRawData(HexID As String, Fields As List(Of String), Optional IncludeHeaderRows As Boolean = False,
                                              Optional KindAndName As KindAndNames = KindAndNames.None) As Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of String, Object)))
            Dim result As New Dictionary(Of String, Dictionary(Of Integer, Dictionary(Of String, Object)))
            Dim definitions = LoadMinuteFieldDefinitions()
            Dim places As New Dictionary(Of String, MinuteFieldPlace)(StringComparer.OrdinalIgnoreCase)
            Dim tasks As New List(Of KeyValuePair(Of String, String))
            If HexID.Length = 24 AndAlso Not IsWbsHexIndex(HexID) Then
                tasks.Add(New KeyValuePair(Of String, String)(HexID, HexID))
            Else
                Dim prefix As String = SignificantPartOf(ResolveTaskKey(HexID))
                For Each row As DataRow In GetDataTable("SELECT BoQHexIndex, BoQLinkedToParent FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQIsAMinute <> 0 AND BoQHexIndex LIKE @Prefix ORDER BY BoQPosOnScreen, BoQHexIndex",
                                                        P("@Version", ProgressStatement), P("@Prefix", prefix & "%")).Rows
                    Dim owner As String = CStr(row("BoQLinkedToParent"))
                    tasks.Add(New KeyValuePair(Of String, String)(CStr(row("BoQHexIndex")), If(owner = "", CStr(row("BoQHexIndex")), owner)))
                Next
            End If
            For Each task In tasks
                Dim byLine As New Dictionary(Of Integer, Dictionary(Of String, Object))
                For Each image In LoadMinuteRows(task.Value, If(IncludeHeaderRows, 0, 1), -1)
                    Dim values As New Dictionary(Of String, Object)
                    For Each field In Fields
                        values(field) = MinuteRowValue(image, field, definitions, places)
                    Next
                    byLine(image.LineNumber) = values
                Next
                result(task.Key) = byLine
            Next
            Return result
        End Function

        ''' <summary>True for the hex index of an item of the WBS (not a special task such as the database of the estimate).</summary>
        Friend Shared Function IsWbsHexIndex(hexIndex As String) As Boolean
            If hexIndex Is Nothing OrElse hexIndex.Length <> 24 Then Return False
            For Each c In hexIndex
                If Not Uri.IsHexDigit(c) Then Return False
            Next
            Return True
        End Function

        ''' <summary>The bytes of a blob field of a row (EmbeddedExcel, EmbeddedWord, SetImage, a document field); RowType tells whether the row is a set.</summary>
        Public Function GetRowInfoBlob(TaskIndex As String, LineNumber As Integer, ColumnID As String, Optional ByRef RowType As Common.RowType = Common.RowType.Line) As Byte()
            Dim id = GetMinuteRowID(TaskIndex, LineNumber)
            If id <= 0 Then Return Nothing
            Return GetRowInfoBlob(id, ColumnID, RowType)
        End Function

        ''' <summary>The bytes of a blob field of the row with this RowID.</summary>
        Public Function GetRowInfoBlob(RowID As Long, ColumnID As String, Optional ByRef RowType As Common.RowType = Common.RowType.Line) As Byte()
            Dim setImage = Scalar("SELECT SetImage FROM Minutes WHERE RowID = @ID", P("@ID", RowID))
            RowType = If(TypeOf setImage Is Byte() AndAlso DirectCast(setImage, Byte()).Length > 0, Common.RowType.Set, Common.RowType.Line)
            If TableColumnTypes("Minutes").ContainsKey(ColumnID) Then
                Return TryCast(Scalar("SELECT [" & ColumnID & "] FROM Minutes WHERE RowID = @ID", P("@ID", RowID)), Byte())
            End If
            ' A document field of the user: kept compressed in DataMinutesExtended as a base 64 text.
            Dim text = Scalar("SELECT TextValue FROM DataMinutesExtended WHERE IDInMinutes = @ID AND ColumnID = @Column", P("@ID", RowID), P("@Column", ColumnID))
            If text Is Nothing OrElse CStr(text) = "" Then Return Nothing
            Dim bytes = BlobManager.StrToByteArray(CStr(text))
            Return If(bytes.Length = 0, Nothing, bytes)
        End Function

        ''' <summary>The Gantt tasks a row of the minutes is assigned to (table DataMinutesGantt).</summary>
        Public Function GetRowInfoGantt(TaskIndex As String, LineNumber As Integer) As GanttImage
            Dim result As New GanttImage
            Dim id = GetMinuteRowID(TaskIndex, LineNumber)
            If id <= 0 Then Return result
            For Each row As DataRow In GetDataTable("SELECT KeyInGantt, Percent FROM DataMinutesGantt WHERE IDInMinutes = @ID ORDER BY RowID", P("@ID", id)).Rows
                result.Tasks.Add(New GanttImage.GanttImg With {.Key = CStr(row("KeyInGantt")), .TaskID = CStr(row("KeyInGantt")), .Percent = CDbl(row("Percent"))})
            Next
            If result.Tasks.Count = 0 Then
                ' A row assigned by its text only (older files).
                Dim text = CStr(If(Scalar("SELECT TaskInGantt FROM Minutes WHERE RowID = @ID", P("@ID", id)), ""))
                Dim keys = text.Split(";"c).Where(Function(k) k.Trim() <> "" AndAlso Not k.StartsWith("#Error")).ToList()
                For Each key In keys
                    result.Tasks.Add(New GanttImage.GanttImg With {.Key = key.Trim(), .TaskID = key.Trim(), .Percent = 100.0 / keys.Count})
                Next
            End If
            Return result
        End Function

        ''' <summary>The RowID of a row of the minutes (0 when it does not exist).</summary>
        Friend Function GetMinuteRowID(taskIndex As String, lineNumber As Integer) As Long
            Dim found = Scalar("SELECT RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber = @Line",
                               P("@Version", ProgressStatement), P("@Task", taskIndex), P("@Line", lineNumber))
            Return If(found Is Nothing, 0L, CLng(found))
        End Function

        ''' <summary>The RowID of a row of the minutes (0 when it does not exist).</summary>
        Public Function GetRowID(TaskIndex As String, LineNumber As Integer) As Long
            Return GetMinuteRowID(TaskIndex, LineNumber)
        End Function

        ''' <summary>The task and the line of the row of the minutes with this RowID (unchanged when there is none).</summary>
        Public Sub GetTaskAndLineNr(RowID As Long, ByRef TaskIndex As String, ByRef LineNumber As Integer)
            Dim dt = GetDataTable("SELECT TaskIndex, LineNumber FROM Minutes WHERE RowID = @ID", P("@ID", RowID))
            If dt.Rows.Count = 0 Then Return
            TaskIndex = CStr(dt.Rows(0)("TaskIndex"))
            LineNumber = CInt(dt.Rows(0)("LineNumber"))
        End Sub

        ''' <summary>The last line of a task (0 when it has only its header).</summary>
        Public Function GetTaskMaxLineNumber(TaskIndex As String) As Integer
            Dim found = Scalar("SELECT MAX(LineNumber) FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task",
                               P("@Version", ProgressStatement), P("@Task", TaskIndex))
            Return If(found Is Nothing, 0, CInt(found))
        End Function

        ''' <summary>
        ''' The internal article a row belongs to: for a row of the database of the estimate, the
        ''' article it is part of (the nearest name at or above it); for another row, the internal
        ''' article it refers to ("" when none).
        ''' </summary>
        Public Function GetArticleName(TaskIndex As String, LineNumber As Integer) As String
            If TaskIndex = DatabaseOfEstimateIndex Then
                Dim name = Scalar("SELECT InternalArticleName FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber <= @Line AND LineNumber > 0 " &
                                  "AND InternalArticleName <> '' ORDER BY LineNumber DESC LIMIT 1",
                                  P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@Line", LineNumber))
                Return If(name Is Nothing, "", CStr(name))
            End If
            Dim found = Scalar("SELECT ReferenceToInternalArticle FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber = @Line",
                               P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@Line", LineNumber))
            Return If(found Is Nothing, "", CStr(found))
        End Function

        ''' <summary>The internal article (database of the estimate) a row refers to ("" when none).</summary>
        Public Function GetReferenceToInternalArticle(TaskIndex As String, LineNumber As Integer) As String
            Dim found = Scalar("SELECT ReferenceToInternalArticle FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Task AND LineNumber = @Line",
                               P("@Version", ProgressStatement), P("@Task", TaskIndex), P("@Line", LineNumber))
            Return If(found Is Nothing, "", CStr(found))
        End Function

        ''' <summary>Every task owning a minute (its hex index) with the RowID of its header row.</summary>
        Public Function GetAllMinuteIndexes() As Dictionary(Of String, Long)
            Dim result As New Dictionary(Of String, Long)
            For Each row As DataRow In GetDataTable("SELECT TaskIndex, RowID FROM Minutes WHERE ProgressStatementItBelongs = @Version AND LineNumber = 0 ORDER BY TaskIndex",
                                                    P("@Version", ProgressStatement)).Rows
                result(CStr(row("TaskIndex"))) = CLng(row("RowID"))
            Next
            Return result
        End Function

#End Region

    End Class

End Namespace
