' Builds the SQLite temporary views and tables that the windows query over an estimate's minutes
' and BoQ, and copies minutes and BoQ items between estimates through temporary tables.
' CreateMinutesView turns each requested field into an SQL expression with MinuteFieldSql.
' MinuteFieldSql records the left joins it needs in a dictionary shared with SetJoinAlias, and the
' fields are split over several views once the join count would pass MaxJoins. CreateBaseTable
' fills the table Base that IsBase views join, and CreateTemporaryTask adds an item whose minute
' rows those views can reach. The copy methods run in pairs: an InsertIntoTemp call fills Temp
' tables that keep the source RowIDs in OldRowID, then the matching InsertFromTemp call inserts
' them under new RowIDs and points the child rows at them.
Imports System.Data
Imports System.Data.SQLite
Imports System.Globalization
Imports System.Text

Namespace QDAPI

    Partial Public Class Estimate

#Region "Views of the minutes and of the BoQ (temporary views the windows query)"

        ' A view of the minutes shows one row per row of the minutes with its fields as columns named
        ' by their ColumnID, beside RowID, TaskIndex, LineNumber and ProgressStatementItBelongs. In
        ' the SQL given by the callers (conditions, joins), the aliases are: mn = Minutes, bq = BoQ
        ' (the items using the minute), Gantt1 = DataMinutesGantt, ba = Base (the views of the
        ' database of the estimate). QtyPart1s and QtyPart2s are the factors of the amounts of a row
        ' in the estimate: its quantity times the quantity of its item, and the quantity of its item;
        ' QTYPart1 and QTYPart1o the quantity of its item when the item is no option, and when it is one.
        ' A field of a set or of DataMinutesExtended needs a join: a view holds at most MaxJoins of
        ' them; more fields give more views (name, name$1, name$2...).

        Private Shared Function SqlText(value As String) As String
            ' Makes an SQL string literal: single quotes are doubled and Nothing becomes an empty
            ' literal, so it's becomes 'it''s'.
            Return "'" & If(value, "").Replace("'", "''") & "'"
        End Function

        ''' <summary>
        ''' Brackets an identifier for SQLite and doubles any closing bracket inside it, so a]b
        ''' becomes [a]]b].
        ''' </summary>
        Private Shared Function SqlName(name As String) As String
            Return "[" & name.Replace("]", "]]") & "]"
        End Function

        ''' <summary>The SQL of one field of the minutes in a view (joins added to Joins).</summary>
        Private Function MinuteFieldSql(place As MinuteFieldPlace, joins As Dictionary(Of String, String), ByRef joinCount As Integer) As String
            ' A field that could not be resolved still gets a column, holding NULL, so the caller
            ' records it like any other.
            If place Is Nothing Then Return "NULL"
            Select Case place.Table
                Case "Minutes"
                    ' Blob columns are reduced to a marker: 'x' when the blob holds any bytes, an
                    ' empty string otherwise, NULL included.
                    If place.IsBlob Then Return "CASE WHEN LENGTH(mn." & SqlName(place.Column) & ") > 0 THEN 'x' ELSE '' END"
                    Return "mn." & SqlName(place.Column)
                Case "DataMinutesExtended"
                    ' Extended fields are joined once per ColumnID, keyed case-insensitively, so
                    ' two requests for the same ColumnID share one join.
                    Dim key As String = "E|" & place.ColumnID.ToUpperInvariant()
                    If Not joins.ContainsKey(key) Then
                        ' joinCount counts only joins added here, which lets CreateMinutesView see
                        ' whether this field pushed the view over MaxJoins.
                        joinCount += 1
                        ' Extended and set joins share one dictionary and one numbering, so
                        ' aliases run like e1, s2, e3 in the order the joins were first needed.
                        Dim n As Integer = joins.Count + 1
                        joins.Add(key, "LEFT JOIN DataMinutesExtended e" & n & " ON e" & n & ".IDInMinutes = mn.RowID AND e" & n & ".ColumnID = " & SqlText(place.ColumnID))
                    End If
                    ' The alias number is the key's position plus one; this method and
                    ' SetJoinAlias only add entries, so it equals the n given when the join was
                    ' created.
                    Dim aliasName As String = "e" & (joins.Keys.ToList().IndexOf(key) + 1)
                    ' A missing extended row reads as an empty text or as zero, not as NULL.
                    Return If(place.IsText, "COALESCE(" & aliasName & ".TextValue, '')", "COALESCE(" & aliasName & ".NumericValues, 0)")
                Case "DataMinutesPLDetail"
                    ' DataMinutesPLDetail rows are summed in a correlated subquery rather than
                    ' joined, so they never count toward MaxJoins and several matching rows add up
                    ' instead of repeating the view's rows.
                    Return "(SELECT COALESCE(SUM(Value), 0) FROM DataMinutesPLDetail pd WHERE pd.IDInMinutes = mn.RowID AND pd.SetOfFields = " & SqlText(place.SetOfFields) &
                           " AND pd.ColumnID = " & SqlText(place.ColumnID) & ")"
                Case "Virtual"
                    ' Virtual fields are computed from the set's row in DataMinutesMT,
                    ' DataMinutesWF or DataMinutesPL; the case of Column does not matter here.
                    Select Case place.Column.ToUpperInvariant()
                        Case "COEFFICIENTMTPCT"
                            ' The coefficient is shown times 100, so 0.25 becomes 25.
                            Return SetJoinAlias("DataMinutesMT", place.SetOfFields, joins, joinCount) & ".CoefficientMT * 100"
                        Case "COEFFICIENTWFPCT"
                            Return SetJoinAlias("DataMinutesWF", place.SetOfFields, joins, joinCount) & ".CoefficientWF * 100"
                        Case "FULLNAMEMT", "KINDANDNAMEMT", "NAMEANDKINDMT"
                            Dim a = SetJoinAlias("DataMinutesMT", place.SetOfFields, joins, joinCount)
                            ' The name is read from Material by the kind of the joined row, with
                            ' at most one match; KindNameSql then places the kind beside it as the
                            ' column asks.
                            Dim name As String = "(SELECT FullNameMT FROM Material k WHERE k.SetOfFields = " & SqlText(place.SetOfFields) & " AND k.MaterialKindID = " & a & ".MaterialKindID LIMIT 1)"
                            Return KindNameSql(place.Column, a & ".MaterialKindID", name)
                        Case "FULLNAMEWF", "KINDANDNAMEWF", "NAMEANDKINDWF"
                            Dim a = SetJoinAlias("DataMinutesWF", place.SetOfFields, joins, joinCount)
                            Dim name As String = "(SELECT FullNameWF FROM Workforce k WHERE k.SetOfFields = " & SqlText(place.SetOfFields) & " AND k.TimeKindID = " & a & ".TimeKindID LIMIT 1)"
                            Return KindNameSql(place.Column, a & ".TimeKindID", name)
                        Case "CURRENCYWF"
                            Dim a = SetJoinAlias("DataMinutesWF", place.SetOfFields, joins, joinCount)
                            Return "(SELECT CurrencyWF FROM Workforce k WHERE k.SetOfFields = " & SqlText(place.SetOfFields) & " AND k.TimeKindID = " & a & ".TimeKindID LIMIT 1)"
                        Case "TIMEPERBASICUNIT"
                            Dim a = SetJoinAlias("DataMinutesWF", place.SetOfFields, joins, joinCount)
                            ' When no workforce row matches, the time per basic unit defaults to
                            ' 1; the currency rates below default to 1 in the same way.
                            Return "COALESCE((SELECT k.TimePerBasicUnit FROM Workforce k WHERE k.SetOfFields = " & SqlText(place.SetOfFields) & " AND k.TimeKindID = " & a & ".TimeKindID LIMIT 1), 1)"
                        Case "CURRENCYRATEWF"
                            Dim a = SetJoinAlias("DataMinutesWF", place.SetOfFields, joins, joinCount)
                            Return "COALESCE((SELECT c.CurrencyRate FROM Workforce k INNER JOIN Currency c ON c.CurrencyID = k.CurrencyWF WHERE k.SetOfFields = " & SqlText(place.SetOfFields) &
                                   " AND k.TimeKindID = " & a & ".TimeKindID LIMIT 1), 1)"
                        Case "CURRENCYRATEMT"
                            Dim a = SetJoinAlias("DataMinutesMT", place.SetOfFields, joins, joinCount)
                            Return "COALESCE((SELECT c.CurrencyRate FROM Currency c WHERE c.CurrencyID = " & a & ".CurrencyMT), 1)"
                        Case "CURRENCYRATEPL"
                            Dim a = SetJoinAlias("DataMinutesPL", place.SetOfFields, joins, joinCount)
                            Return "COALESCE((SELECT c.CurrencyRate FROM Currency c WHERE c.CurrencyID = " & a & ".CurrencyPL), 1)"
                    End Select
                    ' An unknown virtual column yields NULL instead of failing.
                    Return "NULL"
                Case Else
                    ' Any other table is taken as a table of a set of fields, joined once per
                    ' table and set, and the column is read from that join.
                    Return SetJoinAlias(place.Table, place.SetOfFields, joins, joinCount) & "." & SqlName(place.Column)
            End Select
        End Function

        Private Shared Function KindNameSql(column As String, kind As String, name As String) As String
            ' KindAndName columns give kind - name, NameAndKind columns give name - kind, and the
            ' others give the name alone; with kind 12 and name Steel the first gives 12 - Steel.
            ' A missing name becomes an empty text.
            If column.StartsWith("KindAndName", StringComparison.OrdinalIgnoreCase) Then Return kind & " || ' - ' || COALESCE(" & name & ", '')"
            If column.StartsWith("NameAndKind", StringComparison.OrdinalIgnoreCase) Then Return "COALESCE(" & name & ", '') || ' - ' || " & kind
            Return "COALESCE(" & name & ", '')"
        End Function

        Private Shared Function SetJoinAlias(table As String, setOfFields As String, joins As Dictionary(Of String, String), ByRef joinCount As Integer) As String
            ' The key holds table and set in upper case, so the same set asked with a different
            ' case reuses one join.
            Dim key As String = "S|" & table.ToUpperInvariant() & "|" & setOfFields.ToUpperInvariant()
            If Not joins.ContainsKey(key) Then
                joinCount += 1
                Dim n As Integer = joins.Count + 1
                ' The set's values are matched to the minute row by IDInMinutes and to the set by
                ' name; LEFT JOIN keeps the minute rows that have no data in that set.
                joins.Add(key, "LEFT JOIN " & table & " s" & n & " ON s" & n & ".IDInMinutes = mn.RowID AND s" & n & ".SetOfFields = " & SqlText(setOfFields))
            End If
            Return "s" & (joins.Keys.ToList().IndexOf(key) + 1)
        End Function

        ''' <summary>Drops the temporary views of a name (name, name$1, name$2...).</summary>
        Private Sub DropViews(viewName As String)
            ' Temporary views named ViewName, or ViewName$ followed by anything, are dropped; this
            ' covers the extra views CreateMinutesView makes when fields overflow MaxJoins.
            For Each row As DataRow In GetDataTable("SELECT name FROM sqlite_temp_master WHERE type = 'view' AND (name = @Name OR name LIKE @Like)",
                                                    P("@Name", viewName), P("@Like", viewName & "$%")).Rows
                ExecSql("DROP VIEW IF EXISTS temp." & SqlName(CStr(row("name"))))
            Next
            ' A view of the same name in the main schema is dropped too.
            ExecSql("DROP VIEW IF EXISTS main." & SqlName(viewName))
        End Sub

        ''' <summary>
        ''' Creates the temporary views of the minutes showing the fields of Columns (key = ColumnID;
        ''' the value receives the index of the view holding it). Usage 4 and 5 (sums for the summary:
        ''' per unit of the task or for the whole estimate) and the nomenclatures join the items of the
        ''' BoQ (bq) and the Gantt split (Gantt1); IsBase builds the view of the database of the
        ''' estimate through the table Base (ba). WhereClause and JoinClause are added as given.
        ''' Returns the views (ViewName, Columns).
        ''' </summary>
        Public Function CreateMinutesView(ViewKind As ViewType, ByRef Columns As Dictionary(Of String, Integer), ViewName As String,
                                          Optional KindAndName As KindAndNames = KindAndNames.None, Optional MaxJoins As Integer = 60,
                                          Optional WithBoQ As Boolean = False, Optional FieldsToSum As Object = Nothing, Optional Formulas As Object = Nothing,
                                          Optional Usage As ViewUsage = CType(0, ViewUsage), Optional IsBase As Boolean = False, Optional WhereClause As String = "",
                                          Optional JoinClause As String = "", Optional OnlyTaskHeaders As Boolean = False, Optional WithoutTaskHeaders As Boolean = False,
                                          Optional ReferenceColumnName As String = "", Optional Materialized As Boolean = False) As List(Of ViewInfo)
            Dim result As New List(Of ViewInfo)
            ' Columns may come in as Nothing; the caller then gets back a filled dictionary.
            If Columns Is Nothing Then Columns = New Dictionary(Of String, Integer)
            ' MaxJoins is held in 1 to 60; zero, negative or larger values fall back to 60.
            If MaxJoins <= 0 OrElse MaxJoins > 60 Then MaxJoins = 60
            ' Views of the same name from an earlier call are dropped first, so a call with fewer
            ' fields leaves no stale ViewName$N behind.
            DropViews(ViewName)
            Dim definitions = LoadMinuteFieldDefinitions()
            ' Items are joined when asked, for the base view, for usages 4 and 5, for
            ' nomenclatures, or when the caller's SQL mentions bq. or Gantt1.; that check is a
            ' case-sensitive text search.
            Dim withItems As Boolean = WithBoQ OrElse IsBase OrElse CInt(Usage) = 4 OrElse CInt(Usage) = 5 OrElse Usage = ViewUsage.Nomenclatures OrElse
                                       (If(WhereClause, "") & If(JoinClause, "")).Contains("bq.") OrElse (If(WhereClause, "") & If(JoinClause, "")).Contains("Gantt1.")
            ' Fields are placed in the dictionary's key order; position runs across all views,
            ' while index is the number of the view being built.
            Dim keys = Columns.Keys.ToList()
            Dim index As Integer = 0
            Dim position As Integer = 0
            ' Do ... Loop While builds at least one view, even when Columns is empty.
            Do
                ' Joins are counted per view, so each view starts again at zero.
                Dim joins As New Dictionary(Of String, String)
                Dim joinCount As Integer = 0
                Dim selectList As New List(Of String) From {"mn.RowID AS RowID", "mn.TaskIndex AS TaskIndex", "mn.LineNumber AS LineNumber",
                                                             "mn.ProgressStatementItBelongs AS ProgressStatementItBelongs"}
                Dim viewColumns As New List(Of String)
                While position < keys.Count
                    Dim id As String = keys(position)
                    ' Key columns get no expression of their own; they are only recorded as
                    ' belonging to this view.
                    If MinuteKeyColumns.Contains(id, StringComparer.OrdinalIgnoreCase) Then
                        Columns(id) = index
                        viewColumns.Add(id)
                        position += 1
                        Continue While
                    End If
                    Dim place = ResolveMinuteField(id, definitions)
                    ' A copy of the joins and of their count is kept so that a field that
                    ' overflows can be taken back out.
                    Dim joinsBefore As New Dictionary(Of String, String)(joins)
                    Dim countBefore = joinCount
                    Dim sql = MinuteFieldSql(place, joins, joinCount)
                    ' Example with MaxJoins 60: a field needing the 61st join is rolled back and
                    ' starts the next view. If the view has no column yet the field stays, so one
                    ' field needing many joins cannot stop the loop from advancing.
                    If joinCount > MaxJoins AndAlso viewColumns.Count > 0 Then
                        ' This field goes into the next view.
                        joins = joinsBefore
                        joinCount = countBefore
                        Exit While
                    End If
                    selectList.Add(sql & " AS " & SqlName(id))
                    Columns(id) = index
                    viewColumns.Add(id)
                    position += 1
                End While
                Dim statement As New StringBuilder
                statement.Append("SELECT ").Append(String.Join(", ", selectList))
                If withItems Then
                    ' The base view takes the quantity of the referring row from Base, not the
                    ' row's own quantity.
                    Dim quantity As String = If(IsBase, "ba.Quantity", "mn.Quantity")
                    ' Usage 4 counts per unit of the task, so the item quantity is 1.
                    Dim itemQuantity As String = If(CInt(Usage) = 4, "1", "COALESCE(bq.BoQInternalQuantity, 1)")
                    ' Gantt views take only the row's share: with quantity 3, item quantity 2 and
                    ' Percent 50, QtyPart1s is 3 * 2 * 50 / 100 = 3 and QtyPart2s is 2 * 50 / 100
                    ' = 1. A row missing from DataMinutesGantt counts at 100.
                    Dim ganttShare As String = If(ViewKind = ViewType.Gantt, " * COALESCE(Gantt1.Percent, 100) / 100", "")
                    statement.Append(", ").Append(quantity).Append(" * ").Append(itemQuantity).Append(ganttShare).Append(" AS QtyPart1s")
                    statement.Append(", ").Append(itemQuantity).Append(ganttShare).Append(" AS QtyPart2s")
                    ' the nomenclatures multiply the amounts of a row by the quantity of its item, apart for the items that are options
                    statement.Append(", CASE WHEN bq.BoQIsAnOption <> 0 THEN 0 ELSE ").Append(itemQuantity).Append(ganttShare).Append(" END AS QTYPart1")
                    ' QTYPart1o is the complement of QTYPart1: the item quantity for options, zero
                    ' otherwise, so each row's item quantity appears in just one of the two.
                    statement.Append(", CASE WHEN bq.BoQIsAnOption <> 0 THEN ").Append(itemQuantity).Append(ganttShare).Append(" ELSE 0 END AS QTYPart1o")
                    statement.Append(", bq.BoQHexIndex AS BoQHexIndex, bq.BoQPosOnScreen AS PosOnScreen")
                    ' IDInMinutes and BaseLineNumber refer to the base row in the base view, and
                    ' to the row itself otherwise.
                    statement.Append(If(IsBase, ", ba.IDInMinutes AS IDInMinutes, ba.LineNumber AS BaseLineNumber", ", mn.RowID AS IDInMinutes, mn.LineNumber AS BaseLineNumber"))
                End If
                statement.Append(" FROM Minutes mn")
                If withItems Then
                    If IsBase Then
                        ' In the base view each minute row is reached through Base, once per item
                        ' referring to it, and it must share the item's version.
                        statement.Append(" INNER JOIN Base ba ON ba.IDInMinutes = mn.RowID INNER JOIN BoQ bq ON bq.BoQHexIndex = ba.BoQHexIndex AND bq.ProgressStatementItBelongs = mn.ProgressStatementItBelongs")
                    Else
                        ' Otherwise a minute row appears once for each item of its version that
                        ' links to its task and is flagged as using a minute; rows of tasks with
                        ' no such item drop out.
                        statement.Append(" INNER JOIN BoQ bq ON bq.BoQLinkedToParent = mn.TaskIndex AND bq.ProgressStatementItBelongs = mn.ProgressStatementItBelongs AND bq.BoQIsAMinute <> 0")
                    End If
                    ' The Gantt split is a left join, so rows without one remain.
                    statement.Append(" LEFT JOIN DataMinutesGantt Gantt1 ON Gantt1.IDInMinutes = mn.RowID")
                End If
                For Each joinSql In joins.Values
                    statement.Append(" ").Append(joinSql)
                Next
                Dim joinText As String = If(JoinClause, "").Trim()
                Dim condition As String = If(WhereClause, "").Trim()
                ' a second condition given in the place of the joins (the nomenclatures' filters) narrows the first
                If joinText.StartsWith("WHERE ", StringComparison.OrdinalIgnoreCase) Then
                    ' Example: WhereClause mn.Quantity > 0 and JoinClause WHERE bq.X = 1 give
                    ' WHERE mn.Quantity > 0 AND (bq.X = 1).
                    condition = AddCondition(condition, "(" & joinText.Substring(6).Trim() & ")")
                    joinText = ""
                End If
                If joinText <> "" Then statement.Append(" ").Append(joinText)
                ' OnlyTaskHeaders keeps the header rows (LineNumber 0) and WithoutTaskHeaders
                ' keeps the others; setting both leaves no rows.
                If OnlyTaskHeaders Then condition = AddCondition(condition, "mn.LineNumber = 0")
                If WithoutTaskHeaders Then condition = AddCondition(condition, "mn.LineNumber > 0")
                If condition <> "" Then
                    ' The caller's condition may come with or without WHERE; AddCondition may
                    ' already have added it.
                    If Not condition.StartsWith("WHERE", StringComparison.OrdinalIgnoreCase) Then condition = "WHERE " & condition
                    statement.Append(" ").Append(condition)
                End If
                ' The first view keeps ViewName and the next ones are ViewName$1, ViewName$2 and
                ' so on, which is the pattern DropViews removes.
                Dim name As String = If(index = 0, ViewName, ViewName & "$" & index.ToString(CultureInfo.InvariantCulture))
                ' Every view repeats the same FROM, item joins and conditions, and differs only in
                ' its fields and their joins.
                ExecSql("CREATE TEMP VIEW " & SqlName(name) & " AS " & statement.ToString())
                result.Add(New ViewInfo With {.ViewName = name, .Columns = viewColumns})
                index += 1
            Loop While position < keys.Count
            Return result
        End Function

        ''' <summary>
        ''' Starts a WHERE clause when there is no condition yet; an existing condition, with or
        ''' without its WHERE, is extended with AND.
        ''' </summary>
        Private Shared Function AddCondition(condition As String, extra As String) As String
            If condition = "" Then Return "WHERE " & extra
            Return condition & " AND " & extra
        End Function

        ''' <summary>
        ''' Creates the temporary view of the items of the BoQ (every column of BoQ) with the fields
        ''' asked: free columns of the WBS (DataBoQFreeCols, by ColumnID) and fields of the header row
        ''' of the minute of each item.
        ''' </summary>
        Public Sub CreateBoQView(ViewName As String, Optional KindAndName As KindAndNames = KindAndNames.None, Optional Fields As List(Of String) = Nothing)
            ' Earlier views of this name are dropped so the view can be created again with other
            ' fields.
            DropViews(ViewName)
            Dim boqColumns = TableColumnTypes("BoQ")
            Dim minutesColumns = TableColumnTypes("Minutes")
            Dim selectList As New List(Of String) From {"b.*"}
            Dim joins As New List(Of String)
            Dim needsHeader As Boolean = False
            If Fields IsNot Nothing Then
                Dim n As Integer = 0
                ' Each field is taken once, case-insensitively; empty names and columns already in
                ' BoQ are skipped because b.* brings them.
                For Each field In Fields.Distinct(StringComparer.OrdinalIgnoreCase)
                    If String.IsNullOrEmpty(field) OrElse boqColumns.ContainsKey(field) Then Continue For
                    ' A non-key column of Minutes is read from the header row of the item's
                    ' minute; any other name is taken as the ColumnID of a free column.
                    If minutesColumns.ContainsKey(field) AndAlso Not MinuteKeyColumns.Contains(field, StringComparer.OrdinalIgnoreCase) Then
                        needsHeader = True
                        selectList.Add("mh." & SqlName(field) & " AS " & SqlName(field))
                    Else
                        ' Each free column gets its own join, with aliases f1, f2 and so on.
                        n += 1
                        joins.Add("LEFT JOIN DataBoQFreeCols f" & n & " ON f" & n & ".IDInBoQ = b.RowID AND f" & n & ".ColumnID = " & SqlText(field))
                        ' No free-column row gives NULL; a row with UseWhat 0 and an empty text
                        ' gives its number; any other row gives its text.
                        selectList.Add("CASE WHEN f" & n & ".RowID IS NULL THEN NULL WHEN f" & n & ".UseWhat = 0 AND f" & n & ".TextValue = '' THEN f" & n &
                                       ".NumericValues ELSE f" & n & ".TextValue END AS " & SqlName(field))
                    End If
                Next
            End If
            Dim statement As String = "SELECT " & String.Join(", ", selectList) & " FROM BoQ b"
            If needsHeader Then
                ' The header row is the LineNumber 0 row of the task the item links to, in the
                ' item's version; it is joined only when a minutes field was asked for.
                statement &= " LEFT JOIN Minutes mh ON mh.TaskIndex = b.BoQLinkedToParent AND mh.LineNumber = 0 AND mh.ProgressStatementItBelongs = b.ProgressStatementItBelongs"
            End If
            If joins.Count > 0 Then statement &= " " & String.Join(" ", joins)
            ExecSql("CREATE TEMP VIEW " & SqlName(ViewName) & " AS " & statement)
        End Sub

        ''' <summary>
        ''' Creates the temporary table Base: for every item of the BoQ using a row that refers to an
        ''' internal article, the rows of that article in the database of the estimate (BoQHexIndex,
        ''' IDInMinutes, TaskIndex, LineNumber) with the quantity of the referring row (Quantity).
        ''' </summary>
        Public Sub CreateBaseTable()
            ' Base is rebuilt from nothing on each call, for the current version only.
            ExecSql("DROP TABLE IF EXISTS temp.Base")
            ExecSql("CREATE TEMP TABLE Base (BoQHexIndex TEXT, IDInMinutes INTEGER, TaskIndex TEXT, LineNumber INTEGER, Quantity REAL)")
            Dim tree = New DatabaseOfEstimateTree(Me)
            ' Maps each LineNumber of the database of the estimate to its RowID; a repeated line
            ' number keeps the last RowID read.
            Dim baseRows As New Dictionary(Of Integer, Long)
            For Each row As DataRow In GetDataTable("SELECT RowID, LineNumber FROM Minutes WHERE ProgressStatementItBelongs = @Version AND TaskIndex = @Base",
                                                    P("@Version", ProgressStatement), P("@Base", DatabaseOfEstimateIndex)).Rows
                baseRows(CInt(row("LineNumber"))) = CLng(row("RowID"))
            Next
            ' Reads the rows outside the database of the estimate that name an internal article
            ' and whose task is used as a minute by an item of the same version.
            For Each row As DataRow In GetDataTable("SELECT b.BoQHexIndex, m.ReferenceToInternalArticle, m.Quantity FROM Minutes m INNER JOIN BoQ b ON b.BoQLinkedToParent = m.TaskIndex AND b.ProgressStatementItBelongs = m.ProgressStatementItBelongs " &
                                                    "WHERE m.ProgressStatementItBelongs = @Version AND m.ReferenceToInternalArticle <> '' AND m.TaskIndex <> @Base AND b.BoQIsAMinute <> 0",
                                                    P("@Version", ProgressStatement), P("@Base", DatabaseOfEstimateIndex)).Rows
                Dim first As Integer, last As Integer
                ' The article name gives a range of line numbers; a first line below zero skips
                ' the row.
                tree.GetLineNrsFromArticleName(CStr(row("ReferenceToInternalArticle")), first, last)
                If first < 0 Then Continue For
                For line As Integer = first To last
                    If Not baseRows.ContainsKey(line) Then Continue For
                    ExecSql("INSERT INTO Base (BoQHexIndex, IDInMinutes, TaskIndex, LineNumber, Quantity) VALUES (@Hex, @ID, @Task, @Line, @Quantity)",
                            P("@Hex", row("BoQHexIndex")), P("@ID", baseRows(line)), P("@Task", DatabaseOfEstimateIndex), P("@Line", line), P("@Quantity", row("Quantity")))
                Next
            Next
        End Sub

        ''' <summary>Creates the temporary table TaskReferences (RowID) of the rows of the minutes given.</summary>
        Public Sub CreateTaskRefTable(TaskRefs As TaskReference())
            ExecSql("DROP TABLE IF EXISTS temp.TaskReferences")
            ' The primary key, together with INSERT OR IGNORE, keeps each RowID once.
            ExecSql("CREATE TEMP TABLE TaskReferences (RowID INTEGER PRIMARY KEY)")
            ' With no references the table is still created, empty.
            If TaskRefs Is Nothing Then Return
            For Each reference In TaskRefs
                ' A base RowID above zero is used as it is; otherwise the row is looked up by task
                ' and line, and an id of zero or less is skipped.
                Dim id As Long = If(reference.RowIDInBase > 0, reference.RowIDInBase, GetMinuteRowID(reference.Taskindex, reference.Linenumber))
                If id > 0 Then ExecSql("INSERT OR IGNORE INTO TaskReferences (RowID) VALUES (@ID)", P("@ID", id))
            Next
        End Sub

        ''' <summary>Creates a temporary task (an item of the BoQ out of the tree, with its minute) to work on rows.</summary>
        Public Sub CreateTemporaryTask(TaskIndex As String)
            ' Removing first makes repeated calls leave one item and one set of rows.
            RemoveTemporaryTask(TaskIndex)
            ' The item is its own parent and is flagged as a minute, so the item join of
            ' CreateMinutesView (BoQLinkedToParent = TaskIndex, BoQIsAMinute <> 0) finds the
            ' task's rows.
            ExecSql("INSERT INTO BoQ (ProgressStatementItBelongs, BoQGuid, BoQHexIndex, BoQLinkedToParent, BoQIsAMinute, BoQPosOnScreen) VALUES (@Version, @Guid, @Hex, @Hex, 1, -10)",
                    P("@Version", ProgressStatement), P("@Guid", NewGuid()), P("@Hex", TaskIndex))
            EnsureMinuteHeaderRow(TaskIndex)
        End Sub

        ''' <summary>Removes a temporary task and its rows.</summary>
        Public Sub RemoveTemporaryTask(TaskIndex As String)
            ' Rows are deleted in the main schema before the item, for the current version only.
            DeleteMinuteRowsIn("main", ProgressStatement, TaskIndex)
            ExecSql("DELETE FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", TaskIndex))
        End Sub

#End Region

#Region "Copies of minutes and items between estimates (through temporary tables)"

        ' The rows are first copied into temporary tables (Temp + name, the RowID of the source kept
        ' in OldRowID), then inserted with new keys, the child rows following their parent.

        Private Sub CopyIntoTemp(sourceSchema As String, table As String, condition As String)
            ' Each call replaces the temporary copy; condition is appended after the table name as
            ' written, such as a WHERE clause.
            ExecSql("DROP TABLE IF EXISTS temp.Temp" & table)
            ' OldRowID keeps the source RowID so that child rows can be matched to their parent
            ' after they are inserted again.
            ExecSql("CREATE TEMP TABLE Temp" & table & " AS SELECT RowID AS OldRowID, * FROM " & sourceSchema & "." & table & " " & condition)
        End Sub

        ''' <summary>Copies the minutes (with their data) of another estimate attached under AliasName into temporary tables; Condition is on its table Minutes.</summary>
        Public Sub InsertIntoTempMinutesTables(AliasName As String, Condition As String, Optional Command As SQLiteCommand = Nothing, Optional WithPlannerData As Boolean = True)
            ' An empty alias reads from the estimate's own main schema.
            Dim schema As String = If(String.IsNullOrEmpty(AliasName), "main", AliasName)
            CopyIntoTemp(schema, "Minutes", If(Condition, ""))
            ' Child rows are limited to those whose IDInMinutes is among the copied rows, which is
            ' why Minutes is copied first.
            For Each child In MinuteChildTables
                If child = "DataMinutesGantt" AndAlso Not WithPlannerData Then
                    ' Dropping the Gantt copy, rather than keeping an older one, makes the insert
                    ' step skip that table through TableExists.
                    ExecSql("DROP TABLE IF EXISTS temp.TempDataMinutesGantt")
                    Continue For
                End If
                CopyIntoTemp(schema, child, "WHERE IDInMinutes IN (SELECT OldRowID FROM temp.TempMinutes)")
            Next
        End Sub

        ''' <summary>
        ''' Inserts the minutes kept in the temporary tables into the estimate (current version): the
        ''' minutes of the same tasks are replaced.
        ''' </summary>
        Public Sub InsertFromTempMinutesTables(AliasName As String, Condition As String, Optional Command As SQLiteCommand = Nothing, Optional WithPlannerData As Boolean = True,
                                               Optional MarkAsChanged As Boolean = True, Optional FlagForRecalc As Boolean = True)
            ' Every task present in the copy first loses its rows in the current version, so the
            ' copy replaces them rather than adding to them.
            For Each row As DataRow In GetDataTable("SELECT DISTINCT TaskIndex FROM temp.TempMinutes").Rows
                DeleteMinuteRowsIn("main", ProgressStatement, CStr(row("TaskIndex")))
            Next
            Dim columns = TableColumnTypes("Minutes").Keys.Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
            Dim tempColumns = ColumnsOfSchemaTable("temp", "TempMinutes")
            ' Only the columns both tables share are copied, so a source with fewer or more
            ' columns still inserts.
            columns = columns.Where(Function(c) tempColumns.Contains(c)).ToList()
            Dim columnList As String = String.Join(", ", columns.Select(Function(c) SqlName(c)))
            ' The version column is given the current ProgressStatement, so rows land in the
            ' current version whatever version they came from.
            Dim selectList As String = String.Join(", ", columns.Select(Function(c) If(c.Equals("ProgressStatementItBelongs", StringComparison.OrdinalIgnoreCase), "@Version", SqlName(c))))
            ' Rows are inserted one at a time, in task and line order, because each new RowID is
            ' needed for its child rows.
            For Each row As DataRow In GetDataTable("SELECT OldRowID FROM temp.TempMinutes ORDER BY TaskIndex, LineNumber").Rows
                ExecSql("INSERT INTO Minutes (" & columnList & ") SELECT " & selectList & " FROM temp.TempMinutes WHERE OldRowID = @Old", P("@Version", ProgressStatement), P("@Old", row("OldRowID")))
                ' last_insert_rowid is read right after the row's insert, before the child inserts
                ' change it.
                Dim newID = CLng(Scalar("SELECT last_insert_rowid()"))
                For Each child In MinuteChildTables
                    If Not TableExists("Temp" & child) Then Continue For
                    ' Child rows use the target table's columns minus RowID, so their temporary
                    ' copies need each of those columns; IDInMinutes is replaced by the new RowID.
                    Dim childColumns = TableColumnTypes(child).Keys.Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
                    ExecSql("INSERT INTO " & child & " (" & String.Join(", ", childColumns.Select(Function(c) SqlName(c))) & ") SELECT " &
                            String.Join(", ", childColumns.Select(Function(c) If(c.Equals("IDInMinutes", StringComparison.OrdinalIgnoreCase), "@New", SqlName(c)))) &
                            " FROM temp.Temp" & child & " WHERE IDInMinutes = @Old", P("@New", newID), P("@Old", row("OldRowID")))
                Next
            Next
            ' Without planner data, TaskInGantt is cleared on every row of the current version,
            ' not only on the inserted ones.
            If Not WithPlannerData Then ExecSql("UPDATE Minutes SET TaskInGantt = '' WHERE ProgressStatementItBelongs = @Version", P("@Version", ProgressStatement))
            If FlagForRecalc Then SetMightNeedRecalc()
            If MarkAsChanged Then mustrecord = True
        End Sub

        ''' <summary>Copies the items of the BoQ (with their free columns, variables and minutes) of another estimate attached under AliasName into temporary tables.</summary>
        Public Sub InsertIntoTempBoQTables(AliasName As String, Condition As String, Optional Command As SQLiteCommand = Nothing)
            Dim schema As String = If(String.IsNullOrEmpty(AliasName), "main", AliasName)
            CopyIntoTemp(schema, "BoQ", If(Condition, ""))
            ' Free columns and LocalVars follow their items through OldRowID, keyed by IDInBoQ and
            ' IDInWBS.
            CopyIntoTemp(schema, "DataBoQFreeCols", "WHERE IDInBoQ IN (SELECT OldRowID FROM temp.TempBoQ)")
            CopyIntoTemp(schema, "LocalVars", "WHERE IDInWBS IN (SELECT OldRowID FROM temp.TempBoQ)")
            Dim minutesCondition As String = "WHERE TaskIndex IN (SELECT BoQHexIndex FROM temp.TempBoQ)"
            ' The minutes taken are those of the copied items' tasks; a leading WHERE is cut from
            ' Condition, so WHERE X = 1 gives WHERE TaskIndex IN (...) AND  X = 1.
            If Not String.IsNullOrWhiteSpace(Condition) Then minutesCondition &= " AND " & Condition.Trim().Substring(If(Condition.Trim().StartsWith("WHERE", StringComparison.OrdinalIgnoreCase), 5, 0))
            ' Planner data is copied whenever items are copied.
            InsertIntoTempMinutesTables(AliasName, minutesCondition, Command, True)
        End Sub

        ''' <summary>Inserts the items kept in the temporary tables into the BoQ of the estimate (current version), with their minutes.</summary>
        Public Sub InsertFromTempBoQTables(AliasName As String, Condition As String, Optional Command As SQLiteCommand = Nothing, Optional MarkAsChanged As Boolean = True,
                                           Optional FlagForRecalc As Boolean = True)
            Dim columns = TableColumnTypes("BoQ").Keys.Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
            Dim tempColumns = ColumnsOfSchemaTable("temp", "TempBoQ")
            columns = columns.Where(Function(c) tempColumns.Contains(c)).ToList()
            Dim columnList As String = String.Join(", ", columns.Select(Function(c) SqlName(c)))
            Dim selectList As String = String.Join(", ", columns.Select(Function(c) If(c.Equals("ProgressStatementItBelongs", StringComparison.OrdinalIgnoreCase), "@Version", SqlName(c))))
            ' Each item replaces any item with the same BoQHexIndex in the current version.
            For Each row As DataRow In GetDataTable("SELECT OldRowID, BoQHexIndex FROM temp.TempBoQ").Rows
                ExecSql("DELETE FROM BoQ WHERE ProgressStatementItBelongs = @Version AND BoQHexIndex = @Hex", P("@Version", ProgressStatement), P("@Hex", row("BoQHexIndex")))
                ExecSql("INSERT INTO BoQ (" & columnList & ") SELECT " & selectList & " FROM temp.TempBoQ WHERE OldRowID = @Old", P("@Version", ProgressStatement), P("@Old", row("OldRowID")))
                Dim newID = CLng(Scalar("SELECT last_insert_rowid()"))
                ' Each entry pairs a child table with the column that points at its item, split on
                ' the colon.
                For Each child In {"DataBoQFreeCols:IDInBoQ", "LocalVars:IDInWBS"}
                    Dim table = child.Split(":"c)(0)
                    Dim key = child.Split(":"c)(1)
                    Dim childColumns = TableColumnTypes(table).Keys.Where(Function(c) Not c.Equals("RowID", StringComparison.OrdinalIgnoreCase)).ToList()
                    ExecSql("INSERT INTO " & table & " (" & String.Join(", ", childColumns.Select(Function(c) SqlName(c))) & ") SELECT " &
                            String.Join(", ", childColumns.Select(Function(c) If(c.Equals(key, StringComparison.OrdinalIgnoreCase), "@New", SqlName(c)))) &
                            " FROM temp.Temp" & table & " WHERE " & key & " = @Old", P("@New", newID), P("@Old", row("OldRowID")))
                Next
            Next
            ' Minutes go in after the items, with planner data, and only when a minutes copy
            ' exists.
            If TableExists("TempMinutes") Then InsertFromTempMinutesTables(AliasName, Condition, Command, True, MarkAsChanged, FlagForRecalc)
            ' Recalculation and recording are flagged again here, because items may have been
            ' inserted without any minutes copy.
            If FlagForRecalc Then SetMightNeedRecalc()
            If MarkAsChanged Then mustrecord = True
        End Sub

#End Region

    End Class

End Namespace
