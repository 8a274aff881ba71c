' Pages the rows of one table into a grid in blocks of at most 200. Instead of offsets, it uses
' the sort column value and RowID of the first and last shown rows as boundaries. Scroll builds a
' provider-specific query from the filter, that boundary and an exclusion list of rows added or
' updated since the last jump, then records the new boundary and hands the rows to listeners
' through ReadingNewData. After construction, and after a sort change, a filter change or
' ClearCache, the next Scroll also loads every matching RowID in sort order on a background task,
' cached per sort and filter combination. ScrollEnd, ScrollToIndex and GetScrollToValue use that
' cached list to turn a row position into a starting RowID and sort value. KeyCount,
' GetScrollToValue, AddNewRecord and RemoveRecord take a shared lock around the cached lists
' because a worker thread fills them.
Imports LorsaTro.Data
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports MelneRia

''' <summary>
''' Contains properties and methods for dynamically reading datasource data records 
''' that will be progressively displayed on a control (Datagrid or SpreadsheeetGear)
''' </summary>
''' <remarks>
''' Only the data records that are displayed on the screen(the ones that are visible) should be copied in memory
''' For this reason when the user scrolls the displayed rows one by one-
''' the scrolled upper or lower rows should disappear and be replaced by the next ones-
''' </remarks>
Public Class clDynamicScrolling

    ''' <summary>
    ''' Event triggered when new datarecords are read from the datasource
    ''' </summary>
    ''' <param name="direction">The way new data are returned</param>
    ''' <param name="dataTable">DataTable containing the refreshed records</param>
    Public Event ReadingNewData(direction As ScrollDirection, dataTable As DataTable)

    ''' <summary>
    ''' Event for exporting
    ''' </summary>
    Public Event ExportData(dataTable As DataTable)

    ''' <summary>
    ''' Raised on the calling thread just before a RowID list starts loading, so listeners can show
    ''' a busy state.
    ''' </summary>
    Public Event BeginScrollingKeysLoading()
    ''' <summary>
    ''' Raised with the RowID count for the current sort and filter, either from the load task's
    ''' continuation or at once when the list is already cached.
    ''' </summary>
    Public Event EndScrollingKeysLoading(sortedColumnName As String, filterByColumnName As String, filterValue As String, keyCount As Integer)

    Public Event FilterChanged(filterByColumnName As String, filterValue As String)

    ''' <summary>
    ''' Cache of sort column values by RowID, filled by GetScrollToValue and emptied by ClearCache
    ''' and whenever SortedColumnName changes.
    ''' </summary>
    Public CurrentScrollingValues As New ConcurrentDictionary(Of Long, String)

    ''' <summary>
    ''' Position in the current RowID list of the first displayed row; Scroll sets it on a jump and
    ''' lowers it by the rows fetched on ScrollUp.
    ''' </summary>
    Public RelativeScrollIndex As Integer

    ''' <summary>
    ''' Passed as the index to Scroll when no RowID list position is given, so no RowID limit is
    ''' derived from the list.
    ''' </summary>
    Private Const C_NO_SCROLLTOVALUE As Integer = -1
    ''' <summary>
    ''' Matches the -1 that List.IndexOf returns for a missing item, and is also what KeyCount
    ''' reports while no RowID list is ready.
    ''' </summary>
    Private Const C_INDEX_NOT_FOUND As Integer = -1
    ''' <summary>
    ''' Maximum rows fetched per Scroll, used as Datasource.RowCountLimit and as the Oracle ROWNUM
    ''' bound.
    ''' </summary>
    Private Const C_DEFAULT_SCROLL_LIMIT As Integer = 200

    Private _filter As String = ""
    Private _filterByColumnName As String

    ''' <summary>
    ''' Filter values are combined with OR against _filterByColumnName; an empty list means no
    ''' filter.
    ''' </summary>
    Private _filterValues As New List(Of String)

    Public VisibleRowsNo As Integer

    ''' <summary>
    ''' Need for reading Key values infast mode
    ''' </summary>
    Public UseArticlesTableForKeys As Boolean

    ''' <summary>
    ''' ListOf primary keys of newly inserted/updated record.-
    ''' It is needed to know which keys shouldn't be retrieved using the history of scrolling-
    ''' Using this list scrolling to end(a real time new inserted record) is smoothly retrieved
    ''' </summary>
    Private _newOrUpdatedPrimaryKeys As List(Of Long)

    ''' <summary>
    ''' One RowID list per sort column and filter combination, ordered like the scroll queries (sort
    ''' column, then RowID); the value is Nothing while its background load is still running.
    ''' </summary>
    Private _scrollingKeys As New ConcurrentDictionary(Of ScrollingKey, List(Of Long))

    ''' <summary>
    ''' Used without New, so it is a value type; copying it, as Export does, gives an independent
    ''' set of settings.
    ''' </summary>
    Private Datasource As DatasourceStructure

    ''' <summary>
    ''' Sort columns listed here make GetSourceTableName read from the Articles table.
    ''' </summary>
    Private ReadOnly KeyFields As String()

    ''' <summary>
    ''' Boundary of the datarecords curently displayed on the datagrid or spreadsheetGear
    ''' </summary>
    Private Structure ScrollBoundary
        ''' <summary>
        ''' RowIDs of the first and last displayed rows; together with the sort values they are the
        ''' tie-breakers for the next ScrollUp or ScrollDown query.
        ''' </summary>
        Public FirstID As Integer
        Public LastID As Integer

        Public FirstSortedValue As String
        Public LastSortedValue As String

    End Structure

    ''' <summary>
    ''' Indicating the direction of the scroll
    ''' </summary>
    Enum ScrollDirection
        ScrollUp
        ScrollDown
        ScrollToValue
        ScrollAdd
        ScrollRemove
    End Enum

    ''' <summary>
    ''' Updated by every Scroll that returns rows; ScrollDown only moves the last edge, ScrollUp
    ''' only the first, and a jump moves both.
    ''' </summary>
    Private Boundary As ScrollBoundary

    Private ReadOnly _conMgr As ConnectionManager

    ''' <summary>
    ''' Starts True so that the first Scroll also loads the RowID list.
    ''' </summary>
    Private _reloadScrollingKeys As Boolean = True
    ''' <summary>
    ''' Maps a field name to the expression used for case-insensitive search and sort; getSQLSearch
    ''' lowers values for these fields through the database.
    ''' </summary>
    Private ReadOnly _loweredFields As Dictionary(Of String, String)

    ''' <summary>
    ''' Guards the RowID lists in _scrollingKeys, which the background load fills while the UI
    ''' thread reads and edits them.
    ''' </summary>
    Private lock As Object = New Object

    ''' <summary>
    ''' Column positions of the primary key and sort column in the tables GetDataTable returns;
    ''' Scroll keeps the previous value when a query does not report one.
    ''' </summary>
    Public primaryKeyIdx As Integer
    Public sortedColumnIdx As Integer

    ''' <summary>
    ''' Stores the connection, table and key settings; no data is read until the first Scroll.
    ''' </summary>
    Public Sub New(conMgr As ConnectionManager, tableName As String,
                   primaryKey As String, keyFields As String(), loweredFields As Dictionary(Of String, String))
        _conMgr = conMgr
        With Datasource
            .Connection = conMgr.Connection
            .TableName = tableName
            .PrimaryKey = primaryKey

            ' Every scroll query is capped at 200 rows.
            .RowCountLimit = C_DEFAULT_SCROLL_LIMIT

        End With
        ' Empty boundary values mean the first ScrollDown adds no sort range condition.
        With Boundary
            .FirstSortedValue = String.Empty
            .LastSortedValue = String.Empty
        End With

        Me.KeyFields = keyFields
        _loweredFields = loweredFields
    End Sub

    Public ReadOnly Property FilterByColumnName As String
        Get
            Return _filterByColumnName
        End Get
    End Property

    Public ReadOnly Property FilterValues As List(Of String)
        Get
            Return _filterValues
        End Get
    End Property

    Public ReadOnly Property KeyCount As Integer
        Get
            ' The lock keeps the count consistent with concurrent edits in AddNewRecord and
            ' RemoveRecord.
            SyncLock lock
                Dim keys As List(Of Long) = Nothing
                ' Returns -1 both when this sort and filter combination was never requested and
                ' while its list is still loading (stored as Nothing).
                If Not _scrollingKeys.TryGetValue(CurrentScrollingKey, keys) OrElse keys Is Nothing Then Return C_INDEX_NOT_FOUND
                Return keys.Count
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' sort the data records according the value of the column
    ''' </summary>
    ''' <value>sorted column name</value>
    Public Property SortedColumnName As String
        Get
            Return Datasource.SortedColumnName
        End Get
        Set(ByVal Value As String)
            ' Only a real change invalidates state; setting the same column again keeps the cached
            ' values and RowID lists.
            If Datasource.SortedColumnName <> Value Then
                _reloadScrollingKeys = True
                Datasource.SortedColumnName = Value
                ' Cached values belong to the old column, so they are dropped; RowID lists of
                ' other sort orders stay cached in _scrollingKeys.
                CurrentScrollingValues.Clear()

            End If
        End Set
    End Property

    Public Property Columns As String
        Get
            Return Datasource.Columns
        End Get
        Set(value As String)
            Datasource.Columns = value
        End Set
    End Property

    Public Property TableName As String
        Get
            Return Datasource.TableName
        End Get
        Set(value As String)
            Datasource.TableName = value
        End Set
    End Property

    Friend ReadOnly Property CurrentScrollingKey As ScrollingKey
        Get
            ' A new key object is built on each access, so lookups in _scrollingKeys only find
            ' cached lists if ScrollingKey compares by its contents.
            Return New ScrollingKey(Datasource.SortedColumnName, Me.FilterByColumnName, FilterValues)
        End Get
    End Property

    Friend ReadOnly Property CurrentScrollingKeys As List(Of Long)
        Get
            ' The dictionary indexer throws KeyNotFoundException for a combination never
            ' registered by LoadScrollingKeys, and returns Nothing while its load is running.
            Return _scrollingKeys(CurrentScrollingKey)
        End Get
    End Property

    ''' <summary>
    ''' Runs on a worker thread and returns the number of RowIDs loaded.
    ''' </summary>
    Private Function LoadScrollingKeys(scrollKey As ScrollingKey) As Integer

        Threading.Thread.Sleep(300)

        Array.IndexOf(KeyFields, scrollKey.SortedColumnName)

        ' For file databases or when UseArticlesTableForKeys is set, the keys may come from the
        ' Articles table chosen by GetSourceTableName.
        Dim sourceTable = Datasource.TableName
        If _conMgr.IsFileDatabase OrElse UseArticlesTableForKeys Then sourceTable = GetSourceTableName()

        ' The list is ordered by the sort column and then RowID, the same order the scroll queries
        ' use, so a list position matches a row position in the grid.
        Dim sqlStr As String = String.Format("SELECT RowID FROM {0} {1} ORDER BY {2}, RowID", sourceTable,
                                         buildSQLWhereConditions({GetFilterConditions(scrollKey.FilterColumnName, scrollKey.Filters)}),
                                         scrollKey.SortedColumnName)

        Dim keys = New List(Of Long)
        Using ddr = _conMgr.GetDataReader(sqlStr)
            While ddr.Read()
                keys.Add(ddr.GetInt64(0))
            End While
        End Using

        ' Replaces the Nothing placeholder, marking the list as ready for KeyCount and
        ' CurrentScrollingKeys.
        _scrollingKeys(scrollKey) = keys

        Return keys.Count
    End Function

    ''' <summary>
    ''' Must run on a thread with a synchronization context, such as the UI thread, because the
    ''' continuation is scheduled with FromCurrentSynchronizationContext.
    ''' </summary>
    Private Sub LoadScrollingKeys()
        ' Cleared first so a later Scroll does not start a second load for the same change.
        _reloadScrollingKeys = False
        RaiseEvent BeginScrollingKeysLoading()

        Dim key = CurrentScrollingKey

        If Not _scrollingKeys.ContainsKey(key) Then
            ' The Nothing placeholder registers the key at once, so repeated calls during the load
            ' take the Else branch and do not start another task.
            _scrollingKeys(key) = Nothing
            ' The continuation runs back on the caller's context, so EndScrollingKeysLoading
            ' reaches UI listeners on their own thread.
            Task.Run(Function() LoadScrollingKeys(key)).ContinueWith(
            Sub(loadKeysTask)
                ' If the load faults or is canceled, no end event is raised and the Nothing
                ' placeholder stays until ClearCache removes it.
                If loadKeysTask.Status = TaskStatus.RanToCompletion Then
                    RaiseEvent EndScrollingKeysLoading(
                        key.SortedColumnName, key.FilterColumnName, key.FilterString, loadKeysTask.Result)
                End If
            End Sub, TaskScheduler.FromCurrentSynchronizationContext())

        Else

            ' Don't reload, because previously loaded data can be reused.
            ' But to simulate a chain of events start with the sortedColumn
            ' as argument.
            If _scrollingKeys(key) IsNot Nothing Then
                RaiseEvent EndScrollingKeysLoading(
               key.SortedColumnName, key.FilterColumnName, key.FilterString, _scrollingKeys(key).Count)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Drops all cached RowID lists and values; the next Scroll reloads the list for the current
    ''' sort and filter.
    ''' </summary>
    Friend Sub ClearCache()
        SyncLock lock
            _scrollingKeys.Clear()
            CurrentScrollingValues.Clear()
            _reloadScrollingKeys = True
        End SyncLock
    End Sub

    Public Sub ScrollUp()
        Scroll(ScrollDirection.ScrollUp, C_NO_SCROLLTOVALUE, "")
    End Sub

    Public Sub ScrollDown()
        Scroll(ScrollDirection.ScrollDown, C_NO_SCROLLTOVALUE, "")
    End Sub

    ''' <summary>
    ''' An empty value and no index add neither a range condition nor a RowID limit, so the first
    ''' page of the sort order is fetched.
    ''' </summary>
    Public Sub ScrollHome()
        ScrollToValue("")
    End Sub

    Public Sub ScrollToIndex(NewScrollIndex As Integer, scrollToValue As String)
        Dim start = StartMeasurePerformance()
        Scroll(ScrollDirection.ScrollToValue, newScrollIndex, scrollToValue)
        EndMeasurePerformance(start, $"ScrollToIndex {newScrollIndex}", True)
    End Sub

    Public Sub ScrollToValue(value As String)
        Scroll(ScrollDirection.ScrollToValue, C_NO_SCROLLTOVALUE, value)
    End Sub

    ''' <summary>
    ''' Does nothing while the RowID list is missing or loading (KeyCount is -1) or empty.
    ''' </summary>
    Public Async Sub ScrollEnd()
        Dim count = KeyCount
        If count > 0 Then
            ' Aims at five rows before the end, bounded by AllowedValue to 0 and count - 1; for
            ' 100 keys the index is 95.
            Dim lastIndex As Long = AllowedValue(CLng(count - 5), 0L, CLng(count - 1))
            Scroll(ScrollDirection.ScrollToValue, CInt(lastIndex), Await GetScrollToValue(SortedColumnName, CInt(lastIndex)))
        End If
    End Sub

    ''' <summary>
    ''' Maps a position in the current RowID list to that row's sort column value, querying the
    ''' database only on a cache miss.
    ''' </summary>
    Public Async Function GetScrollToValue(sortedColumnName As String, index As Integer) As Task(Of String)
        ' Read before the lock, so a list replaced by a reload is not seen here; a Nothing list
        ' returns an empty string.
        Dim keys = CurrentScrollingKeys
        Dim rowID As Long
        SyncLock lock
            If keys IsNot Nothing Then
                ' An index past the end is moved to the last row, e.g. index 120 with 100 keys
                ' reads position 99.
                If index >= keys.Count Then
                    index = keys.Count - 1
                End If
                rowID = keys(index)
            Else
                Return ""
            End If
        End SyncLock

        Dim value As String
        ' Values are cached per RowID in CurrentScrollingValues, which is emptied by ClearCache
        ' and when the sort column changes.
        If CurrentScrollingValues.ContainsKey(rowID) Then
            value = CurrentScrollingValues(rowID)
        Else
            ' Reads from the same table GetSourceTableName picks for the RowID lists.
            Dim sourceTable = GetSourceTableName()
            value = CStr(Await _conMgr.ExecuteScalarAsync("SELECT " & sortedColumnName & " FROM " & sourceTable & " WHERE RowID = " & rowID, Nothing))
            CurrentScrollingValues(rowID) = value
        End If
        Return value
    End Function

    ''' <summary>
    ''' This method fills the datatable with new actual datarecords
    ''' </summary>
    ''' <param name="direction">The direction of the data retrieval(Scrollup/scrollDown or scrollToValue)</param>
    ''' <param name="newScrollIndex">Index of the scrolling key to start from-
    ''' only with ScrollToValue</param>
    ''' <param name="scrollToValue">The value to scroll to-
    ''' only with ScrollToValue method</param>
    Private Sub Scroll(direction As ScrollDirection, newScrollIndex As Integer, scrollToValue As String)

        ' rowCount is filled by GetDataTable with the number of rows returned.
        Dim rowCount As Integer
        Dim newScrollCondition As String = ""
        ' Holds a RowID used as the tie-break bound in the scrolling condition, not a row count.
        Dim limit As Long = C_INDEX_NOT_FOUND

        If direction = ScrollDirection.ScrollToValue Then
            ' A jump re-reads the list positions, so rows added or updated earlier are no longer
            ' excluded from later queries.
            If _newOrUpdatedPrimaryKeys IsNot Nothing Then
                _newOrUpdatedPrimaryKeys.Clear()
                _newOrUpdatedPrimaryKeys = Nothing
            End If

            ' With a list position, the row at that index becomes the inclusive RowID bound; e.g.
            ' value 'B' and RowID 42 fetch rows after 'B' or equal to 'B' with RowID at least 42.
            If newScrollIndex > C_INDEX_NOT_FOUND Then
                limit = CurrentScrollingKeys(newScrollIndex)
                newScrollCondition = scrollingConditionToValue
            End If

        Else

            ' ScrollDown continues after the last shown row and ScrollUp before the first, using
            ' that row's sort value and RowID.
            scrollToValue = If(direction = ScrollDirection.ScrollDown, Boundary.LastSortedValue, Boundary.FirstSortedValue)
            limit = If(direction = ScrollDirection.ScrollDown, Boundary.LastID, Boundary.FirstID)
            ' The RowID tie-break skips the boundary row itself and rows sharing its sort value
            ' that were already shown.
            newScrollCondition = If(direction = ScrollDirection.ScrollDown, scrollingConditionASC, scrollingConditionDESC)

            ' Oracle uses Row_ID as the identity column name, so the template's RowID is renamed.
            If _conMgr.Provider = EProvider.ORACLE Then newScrollCondition = newScrollCondition.Replace("RowID", "Row_ID")
        End If

        Dim sqlSearch As SQLSearch = getSQLSearch(Datasource.SortedColumnName, scrollToValue)
        If newScrollCondition.Length > 0 Then
            ' Fills the condition template: {0} sort field, {1} quoted sort value, {2} RowID
            ' bound.
            newScrollCondition = String.Format(newScrollCondition, sqlSearch.SortFieldName, sqlSearch.SortValue, limit)
        End If
        Dim key = CurrentScrollingKey
        ' Empty conditions are dropped by buildSQLWhereConditions; Oracle caps rows with ROWNUM in
        ' the WHERE because its template has no row limit clause.
        Dim whereConditions As String = buildSQLWhereConditions({GetFilterConditions(key.FilterColumnName, key.Filters), getSQLScrollToValueCondition(scrollToValue, direction),
                                                                 newScrollCondition, ExcludeNewOrUpdatedRecordsCondition(),
                                                                 If(_conMgr.Provider = EProvider.ORACLE,
                                                                    "(ROWNUM <= " & C_DEFAULT_SCROLL_LIMIT & ")", "")})

        Dim queryString As String
        Select Case _conMgr.Provider
            Case EProvider.SQLSERVER, EProvider.WebServices
                queryString = selectMSSQLQueryAll
            Case EProvider.ORACLE
                queryString = selectOracleQueryAll
            Case EProvider.SQLITE
                queryString = selectSQLiteQueryAll
            Case Else
                Throw New NotImplementedException
        End Select

        ' Arguments: {0} row limit (empty for Oracle), {1} columns, or * for ScrollUp, {2} table,
        ' {3} WHERE clause, {4} sort field, {5} direction.
        queryString = String.Format(queryString, If(_conMgr.Provider = EProvider.ORACLE, "", Datasource.RowCountLimit.ToString), If(direction = ScrollDirection.ScrollUp, "*", Datasource.Columns),
                                    Datasource.TableName, whereConditions, sqlSearch.SortFieldName, If(direction = ScrollDirection.ScrollUp, "DESC", "ASC"))
        ' ScrollUp reads the nearest rows before the boundary in descending order, then this outer
        ' query returns them in ascending order for display.
        If direction = ScrollDirection.ScrollUp Then
            queryString = String.Format("select {2} from ({0}) a order by {1}, {3}", queryString, sqlSearch.SortFieldName, Datasource.Columns, _conMgr.IDColName)
        End If

        Dim oldPrimaryKeyIdxValue = primaryKeyIdx
        Dim oldSortedColumnIdxValue = sortedColumnIdx

        ' Also returns the column positions of the primary key and sort column in the result.
        Dim scrollingDataTable As DataTable = GetDataTable(_conMgr, Datasource, queryString, primaryKeyIdx, sortedColumnIdx, rowCount)

        If primaryKeyIdx = C_INDEX_NOT_FOUND Then
            primaryKeyIdx = oldPrimaryKeyIdxValue
        End If
        If sortedColumnIdx = C_INDEX_NOT_FOUND Then
            sortedColumnIdx = oldSortedColumnIdxValue
        End If

        ' Only a non-empty result moves the boundary, so scrolling past either end leaves the
        ' current rows in place.
        If rowCount > 0 Then

            Select Case direction
                Case ScrollDirection.ScrollToValue
                    With Boundary
                        ' Null sort values become empty strings in the boundary.
                        .FirstID = CInt(scrollingDataTable.Rows(0).Item(primaryKeyIdx))
                        .FirstSortedValue = GetDftValueIfNull(scrollingDataTable.Rows(0).Item(sortedColumnIdx), "")

                        .LastID = CInt(scrollingDataTable.Rows(rowCount - 1).Item(primaryKeyIdx))
                        .LastSortedValue = GetDftValueIfNull(scrollingDataTable.Rows(rowCount - 1).Item(sortedColumnIdx), "")

                        ' Without a list position the jump counts as the top; otherwise the first
                        ' row's position in the current list is used.
                        RelativeScrollIndex = If(newScrollIndex = -1, 0, CurrentScrollingKeys.IndexOf(.FirstID))
                    End With
                Case ScrollDirection.ScrollDown
                    With Boundary
                        .LastID = CInt(scrollingDataTable.Rows(rowCount - 1).Item(primaryKeyIdx))
                        .LastSortedValue = GetDftValueIfNull(scrollingDataTable.Rows(rowCount - 1).Item(sortedColumnIdx), "")
                    End With
                Case ScrollDirection.ScrollUp
                    With Boundary
                        .FirstID = CInt(scrollingDataTable.Rows(0).Item(primaryKeyIdx))
                        .FirstSortedValue = GetDftValueIfNull(scrollingDataTable.Rows(0).Item(sortedColumnIdx), "")
                    End With
                    ' The first shown row moved up by the number of rows fetched, e.g. index 200
                    ' with 50 new rows becomes 150.
                    RelativeScrollIndex -= rowCount
            End Select

            Dim startTime = StartMeasurePerformance()
            RaiseEvent ReadingNewData(direction, scrollingDataTable)
            EndMeasurePerformance(startTime, $"ReadingNewData(values, {direction})", False)
        ElseIf direction = ScrollDirection.ScrollToValue Then
            RelativeScrollIndex = 0
            RaiseEvent ReadingNewData(direction, Nothing)
        End If

        ' The RowID list loads after the page is shown, so the visible rows are not held up by the
        ' full key query.
        If _reloadScrollingKeys Then
            LoadScrollingKeys()
        End If

    End Sub

    ''' <summary>
    ''' Add a new record on the existing scrollinKeys(scroll to end)
    ''' </summary>
    ''' <param name="PKEY">Primary key of newly insert record</param>
    Public Sub AddNewRecord(PKEY As Long)
        ' Re-reads the single row so the event carries its current column values.
        Dim sqlSearch As String = $"FROM {Datasource.TableName} {buildSQLWhereConditions({$"{_conMgr.IDColName} = {PKEY}"})}"

        Dim unused1, unused2, rowCount As Integer
        Dim queryString As String = $"SELECT {Datasource.Columns} {sqlSearch}"

        Dim dataTable As DataTable = GetDataTable(_conMgr, Datasource, queryString, unused1, unused2, rowCount)
        If rowCount > 0 Then

            ' Appended at the end of the list rather than at its sorted position, so ScrollEnd
            ' reaches it.
            Dim keys = CurrentScrollingKeys
            SyncLock lock
                ' After a sort change CurrentScrollingKeys can be Nothing
                If keys IsNot Nothing Then
                    If keys.IndexOf(PKEY) = C_INDEX_NOT_FOUND Then
                        keys.Add(PKEY)
                    End If
                End If
            End SyncLock

            ' The new RowID is excluded from later ScrollUp and ScrollDown queries, so the row,
            ' already delivered by this event, is not fetched again.
            If _newOrUpdatedPrimaryKeys Is Nothing Then
                _newOrUpdatedPrimaryKeys = New List(Of Long)
            End If
            _newOrUpdatedPrimaryKeys.Add(PKEY)

            Dim direction As ScrollDirection = ScrollDirection.ScrollAdd
            Dim start = StartMeasurePerformance()
            RaiseEvent ReadingNewData(direction, dataTable)
            EndMeasurePerformance(start, $"ReadingNewData(values, {direction})", False)
        End If

    End Sub

    ''' <summary>
    ''' Only adds the RowID to the exclusion list, so scroll queries skip the row until the next
    ''' jump clears the list; it does not read or send the row.
    ''' </summary>
    Public Sub UpdateRecord(PKEY As Long, newSortKey As String)
        If _newOrUpdatedPrimaryKeys Is Nothing Then
            _newOrUpdatedPrimaryKeys = New List(Of Long)
        End If
        If Not _newOrUpdatedPrimaryKeys.Contains(PKEY) Then
            _newOrUpdatedPrimaryKeys.Add(PKEY)
        End If

    End Sub

    ''' <summary>
    ''' Removes each RowID from every cached list and the exclusion list, then sends all of them in
    ''' one ScrollRemove event; an empty input still raises the event with an empty table.
    ''' </summary>
    Public Sub RemoveRecord(rowIDList As List(Of Long))
        ' Inform about scrolling key change
        Dim newTable As New DataTable()
        newTable.Columns.Add("RowID")

        For Each rowid In rowIDList
            Dim keyIdx As Integer
            SyncLock lock
                ' Every sort and filter combination is updated, not just the current one, so a
                ' later switch back does not show deleted rows.
                For Each key In _scrollingKeys
                    Dim keyRowIds As List(Of Long) = key.Value
                    ' Lists still loading are skipped.
                    If keyRowIds Is Nothing Then Continue For
                    keyIdx = keyRowIds.IndexOf(rowid)
                    If keyIdx <> C_INDEX_NOT_FOUND Then
                        keyRowIds.RemoveAt(keyIdx)
                    End If
                Next

                Dim lst As List(Of Long) = CurrentScrollingKeys
                If lst IsNot Nothing Then
                    keyIdx = lst.IndexOf(rowid)
                    If keyIdx <> C_INDEX_NOT_FOUND Then
                        lst.RemoveAt(keyIdx)
                    End If
                End If
            End SyncLock
            If _newOrUpdatedPrimaryKeys IsNot Nothing Then
                Dim newOrUpdatedIndex As Integer = _newOrUpdatedPrimaryKeys.IndexOf(rowid)
                If newOrUpdatedIndex <> C_INDEX_NOT_FOUND Then
                    _newOrUpdatedPrimaryKeys.RemoveAt(newOrUpdatedIndex)
                End If
            End If
            ' The event table has one RowID column with one row per removed record.
            newTable.Rows.Add(rowid)
        Next
        RaiseEvent ReadingNewData(ScrollDirection.ScrollRemove, newTable)
    End Sub

    ''' <summary>
    ''' Sends the rows to ExportData in sort order, or Nothing when no row matches.
    ''' </summary>
    Public Sub Export(exportType As EExportType, Optional SelectedItems As Long() = Nothing)
        Dim sortingDirection = "ASC", sqlSearch As String = Nothing
        Dim rowCount As Integer
        Select Case exportType
            ' EntireDB ignores the filter; FilteredDB applies the current filter conditions.
            Case EExportType.EntireDB
                sqlSearch = $"FROM {Datasource.TableName}"
            Case EExportType.FilteredDB
                sqlSearch = $"FROM {Datasource.TableName} {buildSQLWhereConditions({GetFilterConditions(Me.FilterByColumnName, Me.FilterValues)})}"
            ' Selection needs a non-empty SelectedItems array: Substring(2) strips the leading ",
            ' " and throws on an empty string.
            Case EExportType.Selection
                Dim Str = String.Empty
                For i As Integer = 0 To SelectedItems.Count - 1
                    Str = Str & ", " & SelectedItems(i)
                Next
                sqlSearch = $"FROM {Datasource.TableName} {buildSQLWhereConditions({"RowID IN(" & Str.Substring(2) & ")"})}"
        End Select
        Dim queryString As String = $"SELECT {Datasource.Columns} {sqlSearch} ORDER BY {Datasource.SortedColumnName} {sortingDirection}"

        Dim unuseCount, unuseIdx As Integer
        Dim exportDatasource As DatasourceStructure = Datasource
        ' Replaces the scroll cap of 200 with -1 on the copy only, so Datasource keeps its scroll
        ' limit.
        exportDatasource.RowCountLimit = -1

        Dim scrollingDataTable As DataTable = GetDataTable(_conMgr, exportDatasource, queryString, unuseCount, unuseIdx, rowCount)
        If rowCount > 0 Then

            Dim startTime = StartMeasurePerformance()
            RaiseEvent ExportData(scrollingDataTable)
            EndMeasurePerformance(startTime, $"ExportData(values, {exportType})", False)
        Else
            RaiseEvent ExportData(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Get the ScrollingToValue condition
    ''' </summary>
    Private Function getSQLScrollToValueCondition(scrollToValue As String, direction As ScrollDirection) As String

        ' ScrollUp always gets a range condition, even with an empty value; other directions only
        ' when a value is given.
        If scrollToValue.Length > 0 OrElse direction = ScrollDirection.ScrollUp Then
            ' ScrollUp reads rows at or below the boundary value, other directions rows at or
            ' above it.
            Dim inequalitySign As String = If(direction = ScrollDirection.ScrollUp, "<=", ">=")
            Dim sqlSearch As SQLSearch = getSQLSearch(Datasource.SortedColumnName, scrollToValue)
            Return $"{sqlSearch.SortFieldName} {inequalitySign} {sqlSearch.SortValue}"
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Joins the non-empty conditions with AND; e.g. {"", "a=1", "b=2"} gives "WHERE  a=1 AND b=2",
    ''' and all-empty input gives an empty string.
    ''' </summary>
    Private Function buildSQLWhereConditions(conditions As IEnumerable(Of String)) As String
        Dim whereConditions = String.Empty
        For Each condition As String In conditions
            If condition.Length > 0 Then
                whereConditions &= " AND " & condition
            End If
        Next
        If whereConditions.Length > 0 Then
            ' Substring(4) strips the first " AND" but keeps its trailing space.
            Return "WHERE " & whereConditions.Substring(4)
        End If
        Return whereConditions
    End Function

    ''' <summary>
    ''' Joins one condition per non-empty filter value with OR in parentheses, so values like "A*"
    ''' and "B" match either pattern; no usable values give an empty string.
    ''' </summary>
    Private Function GetFilterConditions(filterByColName As String, conditions As IEnumerable(Of String)) As String
        Dim whereConditions = String.Empty
        For Each condition As String In conditions
            Dim filterCondition = GetFilterCondition(filterByColName, condition)
            If filterCondition.Length > 0 Then
                whereConditions &= " OR " & filterCondition
            End If
        Next
        If whereConditions.Length > 0 Then
            Return "(" & whereConditions.Substring(4) & ")"
        End If
        Return whereConditions
    End Function

    Private Function GetSourceTableName() As String
        Dim sourceTable = Datasource.TableName
        ' Sort columns in KeyFields, or one of four named columns, are read from the Articles
        ' table; any other column uses the configured table.
        If Array.IndexOf(KeyFields, Datasource.SortedColumnName) > C_INDEX_NOT_FOUND Then
            sourceTable = "Articles"
        Else
            Select Case Datasource.SortedColumnName.ToLower()
                Case "unit", "currencyofforcedprice", "lastuserinformation", "databasesource"
                    sourceTable = "Articles"     'for reading Key values infast mode
            End Select

        End If
        Return sourceTable
    End Function

    ''' <summary>
    ''' Set filter criteria
    ''' </summary>
    Public Sub SetFilter(filterByColumnName As String, filterValues As IEnumerable(Of String))
        ' Nothing is treated as an empty list, which means no filter.
        filterValues = If(filterValues Is Nothing, New List(Of String), filterValues)
        ' Lists are compared by their values joined with semicolons, so the same values in another
        ' order count as a change.
        If _filterByColumnName <> filterByColumnName OrElse String.Join(";", _filterValues) <> String.Join(";", filterValues) Then
            _reloadScrollingKeys = True
            _filterByColumnName = filterByColumnName
            ' A copy is stored, so later changes to the caller's sequence do not affect the
            ' filter.
            _filterValues = filterValues.ToList
            ' The RowID list is reloaded on the next Scroll, not here.
            RaiseEvent FilterChanged(_filterByColumnName, String.Join(";", _filterValues))
        End If
    End Sub

    Private Function GetFilterCondition(filterByColName As String, filterValue As String) As String

        ' An empty value yields no condition, so it does not restrict the filter.
        If filterValue.Length > 0 Then
            ' The user's * and ? wildcards are translated into the connection's own wildcard
            ' characters before quoting.
            Dim sqlSearch = getSQLSearch(filterByColName,
                filterValue.Replace("*", _conMgr.GlobWildCardMoreCharacters).Replace("?", _conMgr.GlobWildCardOneCharacter))
            Return $"{sqlSearch.SearchFieldName} {_conMgr.GetGlobOperator()} {sqlSearch.SearchValue}"
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    '''  Get the search condition which names and values are lowered-if they are not categorical field
    ''' </summary>
    Private Function getSQLSearch(fieldName As String, fieldValue As String) As SQLSearch
        Dim sqlSearch As New SQLSearch

        ' For lowered fields the value is lowered by the database itself with a SELECT lower(...)
        ' round trip, so it matches the lowered field expression.
        If _loweredFields.ContainsKey(fieldName) Then
            sqlSearch.SearchFieldName = _loweredFields(fieldName)
            sqlSearch.SearchValue = DataUtility.SQLString(_conMgr.ExecuteScalar(String.Format("select lower({0})", DataUtility.SQLString(fieldValue)), Nothing))

            sqlSearch.SortFieldName = sqlSearch.SearchFieldName
            sqlSearch.SortValue = sqlSearch.SearchValue
        Else
            ' Other fields use the column name and the quoted value unchanged; search and sort
            ' parts are always equal.
            sqlSearch.SearchFieldName = fieldName
            sqlSearch.SearchValue = SQLString(fieldValue)

            sqlSearch.SortFieldName = sqlSearch.SearchFieldName
            sqlSearch.SortValue = sqlSearch.SearchValue
        End If

        Return sqlSearch

    End Function

    ''' <summary>
    ''' Returns the smallest value of colName that starts with the input, dropping trailing
    ''' characters until some match exists, or Nothing when none does.
    ''' </summary>
    Public Function FindNearestMatch(colName As String, scrollToValue As String) As String
        Dim moreCharacters As String = _conMgr.GlobWildCardMoreCharacters

        ' The * wildcard is only translated when the connection uses %.
        If moreCharacters = "%" Then
            scrollToValue = scrollToValue.Replace("*", moreCharacters)
        End If

        Dim sqlSearch As SQLSearch = getSQLSearch(colName, scrollToValue & moreCharacters)

        ' The value slot is kept as {0} so only the pattern changes between retries.
        Dim query = "SELECT min({0}) FROM {1} WHERE {2} {3} {4}"
        query = String.Format(query, sqlSearch.SortFieldName, Datasource.TableName, sqlSearch.SearchFieldName,
                              _conMgr.GetGlobOperator(), "{0}")

        Using cmd As DbCommand = _conMgr.CreateCommand(String.Format(query, sqlSearch.SearchValue))

            Dim result As Object = cmd.ExecuteScalar()
            ' E.g. "Smx" finds nothing, so "Sm" plus the wildcard is tried next; the loop stops
            ' once a value is found or the input is empty.
            While IsDBNull(result) AndAlso scrollToValue.Length > 0

                scrollToValue = scrollToValue.Substring(0, scrollToValue.Length - 1)
                sqlSearch = getSQLSearch(colName, scrollToValue & moreCharacters)

                cmd.CommandText = String.Format(query, sqlSearch.SearchValue)
                result = cmd.ExecuteScalar()
            End While

            ' ExecuteScalar returns Nothing when the query yields no row, and DBNull when min
            ' finds no match.
            If IsDBNull(result) OrElse result Is Nothing Then
                Return Nothing
            Else
                Return result.ToString
            End If

        End Using

    End Function

    ''' <summary>
    ''' Builds a NOT IN list, e.g. keys 7 and 9 give "RowID NOT IN (7, 9)"; no keys give an empty
    ''' string.
    ''' </summary>
    Private Function ExcludeNewOrUpdatedRecordsCondition() As String
        Dim newOrUpdatedRowIDs = String.Empty
        If _newOrUpdatedPrimaryKeys IsNot Nothing Then
            For i As Integer = 0 To _newOrUpdatedPrimaryKeys.Count - 1
                newOrUpdatedRowIDs &= ", " & _newOrUpdatedPrimaryKeys(i)
            Next
        End If
        If newOrUpdatedRowIDs.Length > 0 Then
            Return "RowID NOT IN (" & newOrUpdatedRowIDs.Substring(2) & ")"
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' RowID sorts in the same direction as the sort column, so rows with equal sort values keep a
    ''' stable order across pages.
    ''' </summary>
    Const selectMSSQLQueryAll As String = "select top {0} {1} from {2}
 {3} order by {4} {5}, RowID {5}"

    ''' <summary>
    ''' {0} is left empty for Oracle because its row cap is the ROWNUM condition in the WHERE
    ''' clause.
    ''' </summary>
    Const selectOracleQueryAll As String = "{0}select {1} from {2} 
 {3} order by {4} {5}, Row_ID {5}"

    ''' <summary>
    ''' SQLite puts the row cap at the end with limit instead of top.
    ''' </summary>
    Const selectSQLiteQueryAll As String = "select {1} from {2}
 {3} order by {4} {5}, RowID {5} limit {0}"

    ''' <summary>
    ''' Selects rows after the boundary: either a different sort value, which the range condition
    ''' makes larger, or the same value with a larger RowID.
    ''' </summary>
    Const scrollingConditionASC As String = "({0} <> {1} or RowID > {2})"
    ''' <summary>
    ''' Like the ascending form but inclusive, so a jump to a list position starts with the row at
    ''' that RowID.
    ''' </summary>
    Const scrollingConditionToValue As String = "({0} <> {1} or RowID >= {2})"
    ''' <summary>
    ''' Selects rows before the boundary, used with descending order on ScrollUp.
    ''' </summary>
    Const scrollingConditionDESC As String = "({0} <> {1} or RowID < {2})"

End Class
