' Shows a window of article database rows in a SpreadsheetGear sheet and loads more rows on demand
' as the user scrolls, instead of holding the whole table. The nested CScrolling class ties a
' clDynamicScrolling reader to an external VScrollBar and a position label. Key, wheel and scroll
' bar events call the reader, and the reader's ReadingNewData event pastes, inserts or deletes
' sheet rows. The outer view owns the column layout built from the database column definitions,
' the quantity-based article selection, cell editing and the choice of sort column. Sheet
' protection is lifted and restored through a nesting counter, and the mInProgress flag tells
' selection handlers to ignore changes the code makes itself.
Option Explicit On

Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports Ixdaza.CommonApi
Imports System.Threading
Imports QDAPI
Imports System.IO
Imports LorsaTro.Common
Imports System.Drawing
Imports System.Windows.Forms
Imports MelneRia
Imports LorsaTro.Data

''' <summary>
''' Row 0 holds parent group names, HeaderRow 1 the column titles, and data starts at FirstDataRow
''' 2. Column 0 is the quantity/selection column and data fields start at FirstDataColumn 1. Hidden
''' key fields such as RowID are placed in columns after the visible ones.
''' </summary>
Friend Class ArticleWbkView
    Inherits MyWorkbookView
    Implements IEditColumns

    'C'est une classe dérivée de WorkbookView qui proposera le scrolling dynamique


    Private Class CScrolling
        ''' <summary>
        ''' Raises ReadingNewData for each fetched batch. RelativeScrollIndex is the key index of
        ''' the row shown at FirstDataRow, and every scroll bar position below is computed from it.
        ''' </summary>
        Public WithEvents reader As clDynamicScrolling
        Event FilterChanged(filterByColumnName As String, filterValue As String)
        ''' <summary>
        ''' Owning view. WithEvents lets this class handle the view's KeyDown, MouseWheel and
        ''' ScrollPositionChanged events.
        ''' </summary>
        Private WithEvents ww As ArticleWbkView
        ''' <summary>
        ''' External bar that stands for the whole filtered key set, not just the loaded rows; its
        ''' Value is a key index.
        ''' </summary>
        Private WithEvents scrollBar As VScrollBar
        Private positionLabel As Label
        ''' <summary>
        ''' Debounces thumb dragging. It is restarted on every ThumbTrack, so it ticks only after
        ''' the thumb has rested for its 200 ms interval.
        ''' </summary>
        Private WithEvents scrollingTimer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer()
        Private _conMgr As LorsaTro.Data.ConnectionManager
        Private _readViewName As String
        Private _viewName As String

        Private ws As IWorksheet
        Private wi As IWorksheetWindowInfo
        ''' <summary>
        ''' Pane whose ScrollRow is read and moved. After FreezePanes it is the last pane, the one
        ''' that scrolls over the data rather than the frozen headers.
        ''' </summary>
        Private wp As IPane

        ''' <summary>
        ''' Hides headings and zero values and sets the sheet-wide font. The cached worksheet,
        ''' window info and first pane are used by every handler below, and wp is replaced once
        ''' FreezePanes runs.
        ''' </summary>
        Public Sub New(ww As MyWorkbookView, scrollBar As VScrollBar, positionLabel As Label)
            Me.ww = ww
            Me.scrollBar = scrollBar
            Me.positionLabel = positionLabel
            ww.ActiveWorksheetWindowInfo.DisplayHeadings = False
            ww.ActiveWorksheet.WindowInfo.DisplayZeros = False

            ws = ww.ActiveWorksheet
            wi = ws.WindowInfo
            wp = wi.Panes(0)

            Dim f As IFont

            f = ws.Range.Font
            f.Name = "Calibri"
            f.Size = 11
            f.Color = SpreadsheetGear.Colors.LightSteelBlue
            scrollingTimer.Interval = 200

        End Sub

        ''' <summary>
        ''' Freezes the header rows above FirstDataRow and the quantity column left of
        ''' FirstDataColumn. The split changes the pane list, so wp is read again and set to the
        ''' last pane.
        ''' </summary>
        Private Sub FreezePanes()
            wi.ScrollRow = 0
            wi.SplitRows = ww.FirstDataRow
            wi.SplitColumns = ww.FirstDataColumn
            wi.FreezePanes = True
            wp = wi.Panes(wi.Panes.Count - 1)
        End Sub

        ''' <summary>
        ''' Stores the connection and view names that ScrollNew uses, then builds a new reader.
        ''' Because the field is WithEvents, assigning it moves the event handlers to the new
        ''' instance. For file databases Reference and Description are passed with aliased names.
        ''' useArticlesTableForKeys is copied onto the reader after it is built.
        ''' </summary>
        Public Sub Initialize(conMgr As LorsaTro.Data.ConnectionManager, viewName As String, readViewName As String, useArticlesTableForKeys As Boolean)
            Me._conMgr = conMgr
            Me._viewName = viewName
            Me._readViewName = readViewName

            Dim alias_map As New Dictionary(Of String, String)()
            If _conMgr.IsFileDatabase Then
                alias_map.Add("Reference", "LReference")
                alias_map.Add("Description", "LDescription")
            End If
            reader = New clDynamicScrolling(conMgr, readViewName, conMgr.IDColName, ww.C_SORTABLE_COLUMNS, alias_map)
            reader.UseArticlesTableForKeys = useArticlesTableForKeys

        End Sub

        ''' <summary>
        ''' Configures the reader for a fresh load: column list, sort column, filter and page size.
        ''' ScrollToValue is called last, so every other setting is already in place when it runs.
        ''' Protection is lifted for the duration and restored in Finally, also when an unsupported
        ''' provider throws.
        ''' </summary>
        Public Sub ScrollNew(scrollToValue As String, sortByColumnID As String, filterByColumnName As String, filterValues As IEnumerable(Of String))
            Dim columns As String = ""

            Try
                ww.UnProtectContents()
                With reader
                    .TableName = _viewName
                    ' Builds the select list in _columnList order. Each item is prefixed with ", "
                    ' and the first two characters are cut afterwards, so ", Reference, Family"
                    ' becomes "Reference, Family". An empty column list makes that Substring call
                    ' throw.
                    For i As Integer = 0 To ww._columnList.Count - 1
                        Dim colDef As ColumnDefiner = ww._columnList(i)

                        ' Date-time fields are stored as numbers. Each provider turns them into a
                        ' date expression and returns null for the empty marker (0, or the Julian
                        ' day of 1900-01-01 on SQLite), so the cell stays blank. The expression is
                        ' aliased back to the column ID so the result column keeps its name.
                        If colDef.FieldFormat = FieldFormat.TxtFecha24Hora Then
                            Select Case _conMgr.Provider
                                Case EProvider.SQLite
                                    columns &= $", case when {colDef.ColumnId} = julianday('1900-01-01') then null else datetime({colDef.ColumnId}) end as {colDef.ColumnId}"
                                Case EProvider.SQLServer
                                    columns &= $", case when {colDef.ColumnId} = 0 then null else convert(datetime,{colDef.ColumnId}) end as {colDef.ColumnId}"
                                Case EProvider.Oracle
                                    columns &= $", case when {colDef.ColumnId} = 0 then null else to_timestamp('1899-12-30','YYYY-MM-DD') + numtodsinterval({colDef.ColumnId}, 'DAY') end as {colDef.ColumnId}"
                                Case Else
                                    ' Only SQLite, SQL Server and Oracle can serve date-time
                                    ' columns; any other provider stops the load here.
                                    Throw New NotImplementedException
                            End Select
                        Else
                            ' All other columns are selected in the connection's GetAlias form of
                            ' their ID.
                            columns &= ", " & _conMgr.GetAlias(colDef.ColumnId)
                        End If
                    Next

                    .Columns = columns.Substring(2)
                    .SortedColumnName = sortByColumnID
                    .SetFilter(filterByColumnName, filterValues)
                    .VisibleRowsNo = ww.VisibleRows
                    .ScrollToValue(scrollToValue)
                End With
            Finally
                ww.ProtectContents(True)
            End Try
        End Sub

        ''' <summary>
        ''' Applies one batch from the reader to the sheet. The direction decides where the batch is
        ''' pasted (paste_position) and which row is activated afterwards (deletedRowIdx, where 0
        ''' means none). When table is Nothing, only the row bookkeeping, selection and scroll bar
        ''' sync run. ScrollRemove is the exception, because it enumerates the table's rows.
        ''' </summary>
        Private Sub reader_ReadingNewData(direction As clDynamicScrolling.ScrollDirection, table As DataTable) Handles reader.ReadingNewData
            Dim paste_position As Integer = ww.FirstDataRow
            Dim delta_rows As Integer = 0
            Dim deletedRowIdx As Integer = 0
            Dim rng As IRange = Nothing
            ' Column of the selection before the sheet changes. It is reused when choosing the new
            ' active cell, so the user stays in the same column.
            Dim originalColIdx As Integer = ww.RangeSelection.Column

            If table IsNot Nothing Then delta_rows = table.Rows.Count
            ww.UnProtectContents()

            Select Case direction
                Case clDynamicScrolling.ScrollDirection.ScrollToValue
                    ' Deletes all previous data rows. The range ends at UsedRange.RowCount, which
                    ' covers the last used row, and the delete runs under the workbook set lock.
                    ' Any error from it is swallowed, so the reload continues.
                    ws.WorkbookSet.GetLock() 'To prevent error message about locked cells to popup
                    Try
                        ws.Cells(ww.FirstDataRow, 0, ws.UsedRange.RowCount, 0).EntireRow.Delete()
                    Catch
                    Finally
                        ws.WorkbookSet.ReleaseLock()
                    End Try
                    ' The batch is pasted from FirstDataRow and its first row becomes active.
                    ' mLastRowIdx is reset so that OnArticleSelectionChanged treats that row as
                    ' new and raises ActiveArticleChanged.
                    deletedRowIdx = ww.FirstDataRow
                    ww.mLastRowIdx = -1
                    wp.ScrollRow = ww.FirstDataRow
                Case clDynamicScrolling.ScrollDirection.ScrollDown
                    ' UsedRange starts at the group-name row 0, so its RowCount is the index of
                    ' the first empty row below the data. With rows 0 to 51 used, for example, the
                    ' batch goes in at row 52.
                    paste_position = ws.UsedRange.RowCount
                Case clDynamicScrolling.ScrollDirection.ScrollAdd
                    paste_position = ws.UsedRange.RowCount
                    ' The record appended after the loaded rows becomes the active row.
                    deletedRowIdx = paste_position
                Case clDynamicScrolling.ScrollDirection.ScrollUp
                    Dim r As IRange
                    ' Opens room at the top of the data. A1 row FirstDataRow+1 is sheet index
                    ' FirstDataRow, so for 50 fetched rows "3:52" inserts sheet rows 2 to 51. The
                    ' inserted rows then take the formats of the last used row.
                    r = ws.Cells((ww.FirstDataRow + 1).ToString & ":" & (delta_rows + ww.FirstDataRow).ToString)
                    r.Insert()
                    ws.Cells(String.Format("{0}:{0}", ws.UsedRange.RowCount)).Copy(r, PasteType.Formats, PasteOperation.None, False, False)
                    ' The previously active row has moved down by the inserted count and is
                    ' reactivated there; active row 5 with 50 new rows becomes row 55.
                    deletedRowIdx = wi.ActiveCell.Row + delta_rows
                Case clDynamicScrolling.ScrollDirection.ScrollRemove
                    ' Each table row carries a RowID in its first column. The RowID column is
                    ' searched for a whole-value match and that sheet row is deleted. IDs not
                    ' found among the loaded rows are skipped.
                    For Each row As Object In table.Rows
                        Dim v As IRange = ws.cells.Find(CStr(row(0)), ws.Cells(ww.FirstDataRow, ww.VarCols("RowID").SystemPositionOfField), FindLookIn.Values, LookAt.Whole, SearchOrder.ByColumns, SearchDirection.Next, True)
                        If v IsNot Nothing Then ws.Range(v.Row, 0).EntireRow.Delete()
                    Next
                    ' No row stays active after a removal. The first data row is activated only if
                    ' data rows remain.
                    ww.mLastRowIdx = -1
                    If ws.UsedRange.RowCount > ww.FirstDataRow Then deletedRowIdx = ww.FirstDataRow
            End Select


            ' A one-column table, such as the RowID-only table of a removal, pastes nothing.
            ' Otherwise the target range starts at paste_position and FirstDataColumn and spans
            ' delta_rows rows. NoDataConversions copies the values as the table holds them.
            If table IsNot Nothing AndAlso table.Columns.Count > 1 Then
                Dim t As Integer = Utility.StartMeasurePerformance()
                rng = ws.Cells(paste_position, ww.FirstDataColumn, paste_position + delta_rows - 1, table.Columns.Count + ww.FirstDataColumn)
                rng.CopyFromDataTable(table, SpreadsheetGear.Data.SetDataFlags.NoDataConversions)
                Utility.EndMeasurePerformance(t, "CopyFromDataTable", False)

                ' The new rows first get the sort column tint. FormatRange then restores selection
                ' marks, hyperlinks and formula columns on the same rows.
                ww.FormatSortColumn(rng)
                ' On ScrollDown the pane scrolls forward by the number of pasted rows. On
                ' ScrollAdd it aims about five rows above the new record, passed through
                ' AllowedValue with the current ScrollRow and the row count as bounds.
                If direction = clDynamicScrolling.ScrollDirection.ScrollDown Then
                    wp.ScrollRow += delta_rows
                ElseIf direction = clDynamicScrolling.ScrollDirection.ScrollAdd Then
                    wp.ScrollRow = Utility.AllowedValue(deletedRowIdx - 5, wp.ScrollRow, ws.UsedRange.RowCount)
                End If

                ww.FormatRange(rng)
            End If

            ' The display area follows the new row count. After a full reload the header freeze is
            ' applied again, because the data rows were rebuilt.
            ww.SetDisplayReference()
            If direction = clDynamicScrolling.ScrollDirection.ScrollToValue Then
                FreezePanes()
            End If

            ' The new active cell is set with mInProgress raised, so OnRangeSelectionChanged
            ' ignores it. Math.Max keeps the cell out of quantity column 0.
            If deletedRowIdx > 0 Then
                ww.mInProgress = True
                ws.Cells(deletedRowIdx, Math.Max(originalColIdx, 1)).Activate()
                ww.mInProgress = False
            End If

            ' Selection state is refreshed for every direction except ScrollDown, which leaves the
            ' current article unchanged.
            If direction <> clDynamicScrolling.ScrollDirection.ScrollDown Then
                ww.OnArticleSelectionChanged(deletedRowIdx, originalColIdx)
            End If

            'sync scrolling
            scrollBar.Value = Utility.AllowedValue(reader.RelativeScrollIndex, scrollBar.Minimum, scrollBar.Maximum)

            ' Balances the UnProtectContents at the top of the handler.
            ww.ProtectContents(True)

        End Sub

        ''' <summary>
        ''' Builds an xlsx file from a table supplied by the reader. The live sheet is copied into a
        ''' new workbook, its loaded data rows are dropped and replaced by the table, and the live
        ''' sheet's first data row lends its formats to the new rows. The quantity column is
        ''' removed, the file is saved under a temporary name, and the shell opens it with the
        ''' program associated with xlsx.
        ''' </summary>
        Private Sub reader_ExportData(table As DataTable) Handles reader.ExportData
            Dim wbk As IWorkbook = Utility.OpenWorkbook("")
            Dim sourceWS As IWorksheet = CType(ws.CopyBefore(wbk.Worksheets(0)), IWorksheet)

            sourceWS.ProtectContents = False
            'en travaillant avec .Cells(), .Range() ou .EntireColumn les Hyperliens sont perdus
            'En plus les tailles de colonnes sont saugardées par le copyBefore()

            sourceWS.Range(ww.FirstDataRow, 0, Utility.RangeLastRow(sourceWS.Range), 0).EntireRow.Delete()

            ' Without a table the copy keeps only the header rows.
            If table IsNot Nothing Then
                Dim r As IRange = sourceWS.Cells(ww.FirstDataRow, ww.FirstDataColumn, ww.FirstDataRow + table.Rows.Count - 1, ww.FirstDataRow + table.Columns.Count - 1)

                r.CopyFromDataTable(table, SpreadsheetGear.Data.SetDataFlags.NoDataConversions)
                sourceWS.WindowInfo.DisplayHeadings = True
                ' Only the first data row of the live sheet is the format source, so every
                ' exported row gets that row's formats.
                ws.Range(ww.FirstDataRow, ww.FirstDataColumn, ww.FirstDataRow, ww.FirstDataColumn + table.Columns.Count - 1).Copy(r, PasteType.Formats, PasteOperation.None, False, False)
                ww.FormatSortColumn(r)
            End If

            ' Column 0 is removed only after the paste and format copy, because they use the
            ' view's column indexes, where column 0 is the quantity column.
            sourceWS.Range(0, 0).EntireColumn.Delete()
            Dim filename As String = ww.MyAPI.GetQdvTempFileName("xlsx", "QDVtemp_", False)
            sourceWS.SaveAs(filename, FileFormat.OpenXMLWorkbook)
            wbk.Close()

            System.Diagnostics.Process.Start(filename)

        End Sub

        ''' <summary>
        ''' The bar stays hidden while keys load; EndScrollingKeysLoading shows it again with the
        ''' new range.
        ''' </summary>
        Private Sub reader_BeginScrollingKeysLoading() Handles reader.BeginScrollingKeysLoading
            scrollBar.Visible = False
        End Sub

        ''' <summary>
        ''' Applies only if the sort column, filter column and ";"-joined filter values still match
        ''' the reader, so a late key list from an older sort or filter is dropped. Maximum is
        ''' keyCount + LargeChange - 2 because a WinForms bar's highest reachable Value is Maximum -
        ''' LargeChange + 1. For example, 1000 keys with LargeChange 30 give Maximum 1028 and a top
        ''' Value of 999, the last key index.
        ''' </summary>
        Private Sub reader_EndScrollingKeysLoading(sortedColumnName As String, filterByColumnName As String, filterValues As String, keyCount As Integer) Handles reader.EndScrollingKeysLoading
            If reader.SortedColumnName = sortedColumnName AndAlso reader.FilterByColumnName = filterByColumnName AndAlso String.Join(";", reader.FilterValues) = filterValues Then
                scrollBar.Maximum = keyCount + scrollBar.LargeChange - 2
                scrollBar.Value = Utility.AllowedValue(reader.RelativeScrollIndex, scrollBar.Minimum, scrollBar.Maximum)
                scrollBar.Visible = True
            End If
        End Sub

        ''' <summary>
        ''' Turns navigation keys into reader loads. A key's index in Utility.KEY_LIST selects its
        ''' entry in scrollTypes, so both arrays must list their keys in the same order.
        ''' </summary>
        Private Sub ww_KeyDown(sender As Object, e As KeyEventArgs) Handles ww.KeyDown
            Static scrollTypes() As ScrollEventType = {ScrollEventType.SmallDecrement, ScrollEventType.SmallIncrement, ScrollEventType.LargeDecrement,
                                                 ScrollEventType.LargeIncrement, ScrollEventType.First, ScrollEventType.Last}
            Try
                Select Case e.KeyCode
                    Case Keys.PageUp, Keys.PageDown, Keys.Up, Keys.Down
                        ' Up on the first data row while the reader is already at key index 0 is
                        ' swallowed, since no rows lie above.
                        If reader.RelativeScrollIndex = 0 AndAlso e.KeyCode = Keys.Up AndAlso ww.ActiveCell.Row = ww.FirstDataRow Then
                            e.Handled = True
                        Else
                            AdaptScrolling(scrollTypes(Array.IndexOf(Utility.KEY_LIST, e.KeyCode)))
                        End If
                    ' Home and End load only when Ctrl is held, and the key is then consumed;
                    ' plain Home and End fall through to the view.
                    Case Keys.End, Keys.Home
                        If e.Control Then
                            AdaptScrolling(scrollTypes(Array.IndexOf(Utility.KEY_LIST, e.KeyCode)))
                            e.Handled = True
                        End If
                    ' Outside edit mode, Enter and Space toggle the selection of the active
                    ' article.
                    Case Keys.Enter, Keys.Space
                        If Not ww.mEditMode Then
                            ww.SelectArticle(ww.mLastRowIdx)
                            e.Handled = True
                        End If
                    ' Outside edit mode, Left and Right change the sort column instead of the
                    ' cell. Row 0 makes OnArticleSelectionChanged treat the call as a header
                    ' click, so it calls SortByColumn with the next or previous key column.
                    Case Keys.Left, Keys.Right
                        If Not ww.mEditMode Then
                            ww.OnArticleSelectionChanged(0, If(e.KeyCode = Keys.Right, ww.getNextSortColumn(False), ww.getPreviousSortColumn))
                            e.Handled = True
                        End If
                End Select
            Catch ex As Exception
                Utility.MyError(ex, True)
            End Try

        End Sub

        ''' <summary>
        ''' Each wheel step is handled as a page. A positive Delta (wheel up) counts as
        ''' LargeDecrement, anything else as LargeIncrement.
        ''' </summary>
        Private Sub ww_MouseWheel(sender As Object, e As MouseEventArgs) Handles ww.MouseWheel
            Try
                AdaptScrolling(If(e.Delta > 0, ScrollEventType.LargeDecrement, ScrollEventType.LargeIncrement))
            Catch ex As Exception
                Utility.MyError(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Decides from the pane's top row whether the reader must fetch rows for the requested
        ''' move; it does not move the pane itself. Moving above FirstDataRow calls ScrollUp. A
        ''' downward move calls ScrollDown as soon as the row two pages below the top reaches the
        ''' end of the loaded rows. First and Last jump to the ends of the key set.
        ''' </summary>
        Private Function AdaptScrolling(type As ScrollEventType) As Boolean
            'Si le a abouti une modification de la partie invisible est nécessaire retourne TRUE
            If (type = ScrollEventType.SmallDecrement AndAlso wp.ScrollRow - 1 < ww.FirstDataRow) _
                OrElse (type = ScrollEventType.LargeDecrement AndAlso wp.ScrollRow - ww.VisibleRows < ww.FirstDataRow) Then
                ' For example, at ScrollRow 2 a SmallDecrement tests 1 < 2 and loads earlier rows;
                ' a LargeDecrement at ScrollRow 20 with 30 visible rows tests -10 < 2.
                reader.ScrollUp()
            Else
                'check for the last rows
                If type = ScrollEventType.SmallIncrement OrElse type = ScrollEventType.LargeIncrement Then
                    ' With ScrollRow 100 and VisibleRows 30 this gives 160, so a load starts once
                    ' the sheet uses 160 rows or fewer.
                    Dim currentBottomRow As Integer = wp.ScrollRow + 2 * ww.VisibleRows
                    If currentBottomRow >= ws.UsedRange.RowCount Then
                        reader.ScrollDown()
                        Exit Function
                    End If
                End If

                'for Home/End and Home Ctrl/End Ctrl
                If type = ScrollEventType.First Then
                    reader.ScrollHome()
                ElseIf type = ScrollEventType.Last Then
                    reader.ScrollEnd()
                End If

            End If

        End Function

        ''' <summary>
        ''' Keeps the external bar in step with view scrolling: key index = RelativeScrollIndex +
        ''' rows scrolled past FirstDataRow. RelativeScrollIndex 500 with ScrollRow 12 gives 510.
        ''' Skipped while the bar is hidden during key loading.
        ''' </summary>
        Private Sub ww_ScrollPositionChanged(sender As Object, e As ScrollPositionChangedEventArgs) Handles ww.ScrollPositionChanged
            If scrollBar.Visible Then scrollBar.Value = Utility.AllowedValue(wp.ScrollRow + reader.RelativeScrollIndex - ww.FirstDataRow, scrollBar.Minimum, scrollBar.Maximum)
        End Sub

        ''' <summary>
        ''' Passes the reader's filter change on; the outer view raises it again for its own
        ''' listeners.
        ''' </summary>
        Private Sub reader_FilterChanged(filterByColumnName As String, filterValue As String) Handles reader.FilterChanged
            RaiseEvent FilterChanged(filterByColumnName, filterValue)
        End Sub

        ''' <summary>
        ''' Handles the external bar. Arrow and page clicks load rows if needed and then move the
        ''' pane. Thumb dragging only restarts the debounce timer, and the final ThumbPosition jumps
        ''' the reader to the chosen key index. The Sub is Async because the value at that index is
        ''' fetched with Await; exceptions are still caught here.
        ''' </summary>
        Private Async Sub scrollBar_Scroll(sender As Object, e As ScrollEventArgs) Handles scrollBar.Scroll
            Try
                Select Case e.Type
                    Case ScrollEventType.EndScroll
                        scrollingTimer.Stop()
                        positionLabel.Visible = False
                    Case ScrollEventType.SmallDecrement, ScrollEventType.SmallIncrement, ScrollEventType.LargeDecrement, ScrollEventType.LargeIncrement
                        If e.OldValue = e.NewValue Then Exit Sub 'dans cette boucle, on ignore les appels intermédiares provoqués par des changements de valeur de la scrollbar (ajustement automatique lors du scrolling dynamique)

                        Dim valueChange As Integer

                        AdaptScrolling(e.Type)

                        ' The pane moves by SmallChange or LargeChange within FirstDataRow and the
                        ' last used row. For example, LargeDecrement with LargeChange 30 gives
                        ' -30, and the pane moves to ScrollRow - 30 but no higher than
                        ' FirstDataRow.
                        valueChange = If(e.Type = ScrollEventType.LargeDecrement Or e.Type = ScrollEventType.LargeIncrement, scrollBar.LargeChange, scrollBar.SmallChange)
                        If e.Type = ScrollEventType.SmallDecrement Or e.Type = ScrollEventType.LargeDecrement Then
                            valueChange = valueChange * -1
                        End If

                        'adapt the wp.ScrollRow directly
                        wp.ScrollRow = Utility.AllowedValue(wp.ScrollRow + valueChange, ww.FirstDataRow, ws.UsedRange.RowCount - 1)

                        Return

                    ' Each drag step restarts the timer and hides the label; scrollingTimer_Tick
                    ' shows the label again once dragging pauses.
                    Case ScrollEventType.ThumbTrack
                        scrollingTimer.Stop()
                        scrollingTimer.Start()
                        positionLabel.Visible = False
                    Case ScrollEventType.ThumbPosition
                        'users clicks directly on the target pos in the scrollcontrol. This event is fired after the Enditer event, let's ignore it then....
                        If reader.RelativeScrollIndex + wp.ScrollRow - ww.FirstDataRow <> e.NewValue Then
                            ' Acts only when the chosen index differs from the index at the top of
                            ' the pane. The sort value at that index is fetched first and passed
                            ' to ScrollToIndex together with the index.
                            reader.ScrollToIndex(e.NewValue, Await reader.GetScrollToValue(reader.SortedColumnName, e.NewValue))
                            positionLabel.Visible = False
                        End If
                End Select
            Catch ex As Exception
                Utility.MyError(ex, True)
            End Try

        End Sub

        ''' <summary>
        ''' Shows, next to the bar, the sort value found at the thumb's key index. The timer is
        ''' stopped first so it fires once per pause, and negative bar values are ignored.
        ''' </summary>
        Private Async Sub scrollingTimer_Tick(sender As Object, e As EventArgs) Handles scrollingTimer.Tick
            Try
                scrollingTimer.Stop()
                Dim value As Integer = scrollBar.Value
                Dim startKey As ScrollingKey = reader.CurrentScrollingKey
                Dim res As String
                If value < 0 Then Exit Sub
                res = Await reader.GetScrollToValue(startKey.SortedColumnName, value)
                ' Read again after the await. The label is shown only if the bar value and the
                ' reader's sort column, filter column and filter string are all unchanged.
                Dim endKey As ScrollingKey = reader.CurrentScrollingKey
                'sign of not up to date. The user has continued to move during GetScrollToTop
                If value = scrollBar.Value AndAlso startKey.SortedColumnName = endKey.SortedColumnName AndAlso startKey.FilterColumnName = endKey.FilterColumnName AndAlso startKey.FilterString = endKey.FilterString Then
                    With positionLabel
                        .Text = res
                        ' The label sits left of the bar, never at a negative x, and is vertically
                        ' centred on the cursor position in view coordinates.
                        .Location = New Point(Math.Max((scrollBar.Left - .Width - 5), 0), ww.PointToClient(System.Windows.Forms.Cursor.Position).Y - .Height / 2)
                        .Visible = True
                    End With
                End If
            Catch ex As Exception
                Utility.MyError(ex, False)
            End Try

        End Sub

    End Class

    ''' <summary>
    ''' True while cells may be edited. In that mode the quantity cells stay blank, a Quantity
    ''' definer is added to the map, and only the active editable cell is unlocked.
    ''' </summary>
    Private mEditMode As Boolean
    Private mSortColumnIdx As Integer
    Private mWS As IWorksheet
    ''' <summary>
    ''' Raised around selections and cell writes made by code, so OnRangeSelectionChanged ignores
    ''' them. Other classes can read it through InProgress.
    ''' </summary>
    Private mInProgress As Boolean
    Private mSelectEntireRow As Boolean = True
    ''' <summary>
    ''' Nesting depth of UnProtectContents calls. The sheet is protected again only when
    ''' ProtectContents brings it back to 0, so each UnProtect needs exactly one matching Protect.
    ''' </summary>
    Private mProtectContentsCounter As Integer = 0
    Private Scrolling As CScrolling
    ''' <summary>
    ''' True while digits typed for the active row are being appended to its quantity cell. It is
    ''' reset whenever the active article changes.
    ''' </summary>
    Private mSelectingArticle As Boolean
    Friend MyAPI As QDAPI.Common
    ''' <summary>
    ''' Sheet column holding the selection quantity, left of all data fields.
    ''' </summary>
    Const C_QUANTITY_COLIDX As Integer = 0
    ''' <summary>
    ''' Sheet row of the active article, or -1 when none is set. Reads check it against FirstDataRow
    ''' before using it.
    ''' </summary>
    Private mLastRowIdx As Integer = -1
    Event ActiveArticleChanged(RowID As Long)
    Event SelectedArticlesChanged(selectedArticlesNo As Integer)
    Event SortedColumnChanged(colIdx As Integer, colName As String)
    Event FilterChanged(filterByColumnName As String, filterValue As String)
    ''' <summary>
    ''' Selected articles keyed by RowID. The dictionary outlives scrolling, so FormatRange marks a
    ''' selected row again each time it is reloaded.
    ''' </summary>
    Private mSelectedArticles As New Dictionary(Of Long, ArticleDatabase.ArticlesImage.ArticlesImg)
    ''' <summary>
    ''' Key columns. The reader sorts on them, Left/Right navigation steps through them, and
    ''' UpdateArticle writes all five together when one changes.
    ''' </summary>
    ReadOnly C_SORTABLE_COLUMNS() As String = {"Description", "Reference", "Family", "UserDefinedField", "Manufacturer"}
    ''' <summary>
    ''' Column definitions by column ID, rebuilt by GetColumnDefinitionMapInternal. PositionOfField
    ''' is the sheet column of a visible field and is below 1 when the field is hidden.
    ''' SystemPositionOfField is the column given to a hidden key field after the visible ones, and
    ''' -1 otherwise.
    ''' </summary>
    Private VarCols As Dictionary(Of String, ColumnDefiner)
    ''' <summary>
    ''' True while the user drags column widths on the sheet. Headings stay shown and the sheet
    ''' stays unprotected until CancelColumnWidthMode.
    ''' </summary>
    Private ColumnWidthMode As Boolean = False
    Private Structure _CurrentDbase
        Dim fullpath As String
        Dim path As Integer
        Dim filename As String
    End Structure

    ''' <summary>
    ''' Loading order of the sheet columns: visible fields by position, then hidden system fields by
    ''' system position. Entry i goes to sheet column i + FirstDataColumn.
    ''' </summary>
    Private _columnList() As ColumnDefiner
    Private _langCode As String
    Public ReadOnly HeaderRow As Integer = 1
    Public ReadOnly FirstDataRow As Integer = 2
    Public ReadOnly FirstDataColumn As Integer = 1
    Private InnerExceptionLevel As Integer = 0

    ''' <summary>
    ''' Formula template per field ID, built by CreateFormulas, where {0} stands for the row number
    ''' of the first row of a range.
    ''' </summary>
    Private formulas As Dictionary(Of String, String)
    Private provider As LorsaTro.Data.EProvider
    ''' <summary>
    ''' Column IDs kept by ColumnsRemove for a later ColumnsPaste.
    ''' </summary>
    Private ColumnsToPaste As String()

    ''' <summary>
    ''' Page size in rows: control height divided by the height of the first data row, so 600 and 15
    ''' give 40. It is used as the reader's page size and for AdaptScrolling's look-ahead.
    ''' </summary>
    Private Function VisibleRows() As Integer
        Return Me.Height / mWS.Cells(FirstDataRow, 0).RowHeight
    End Function

    ''' <summary>
    ''' mInProgress stays set during setup so selection events raised meanwhile are ignored.
    ''' Explorers, edit commands, context menus, sheet tabs and the built-in vertical scroll bar are
    ''' turned off; vertical movement goes through the external bar that CScrolling handles.
    ''' </summary>
    Sub New(MyAPI As QDAPI.Common, scrollBar As VScrollBar, positionLabel As Label)
        mInProgress = True
        Me.ExtraColor = System.Drawing.Color.LightSteelBlue
        Me.AllowChartExplorer = False
        Me.AllowEditCommands = False
        Me.AllowRangeExplorer = False
        Me.AllowShapeExplorer = False
        Me.AllowWorkbookDesigner = False
        Me.AllowWorkbookExplorer = False
        Me.MyAPI = MyAPI
        mWS = Me.ActiveWorksheet
        Me.BackgroundCalculation = False
        Me.ActiveWorkbookWindowInfo.DisplayWorkbookTabs = False
        Me.ActiveWorkbookWindowInfo.DisplayVerticalScrollBar = False
        Me.ContextMenu = Nothing
        Me.ContextMenuStrip = Nothing
        Scrolling = New CScrolling(Me, scrollBar, positionLabel)

        AddHandler Scrolling.FilterChanged, AddressOf Scrolling_FilterChanged

        mWS.ProtectContents = True
        mInProgress = False
    End Sub

    ''' <summary>
    ''' Column ID of the field at mSortColumnIdx; VarCols must already be built.
    ''' </summary>
    Public ReadOnly Property SortedColumnID As String
        Get
            Return Utility.ColDefOnPosition(VarCols, mSortColumnIdx).ColumnId
        End Get
    End Property

    Public Function getColumn(idx As Integer) As IRange
        'returns the entire column for sort reaons the column with the idx given in parameter
        Return mWS.Cells(0, idx).EntireColumn
    End Function

    ''' <summary>
    ''' The active article's value in the sort column, converted for the provider by
    ''' DataUtility.GetUserString. Reloads use it as the scroll target so the same article stays in
    ''' view. It is empty when no data row is active.
    ''' </summary>
    Public ReadOnly Property CurrentSortColumnValue As String
        Get
            If mLastRowIdx >= FirstDataRow Then
                Dim s As String = Utility.GetDftValueIfNull(mWS.Cells(mLastRowIdx, mSortColumnIdx).Value, "")
                Return DataUtility.GetUserString(provider, s)
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads the RowID from its system column. GetColumnDefinitionMapInternal hides RowID on every
    ''' rebuild and so always gives it one.
    ''' </summary>
    Public Function GetRowID(rowIdx As Integer) As Long
        Return CLng(ActiveWorksheet.Cells(rowIdx, VarCols("RowID").SystemPositionOfField).Value)
    End Function

    ''' <summary>
    ''' Switching modes rebuilds the columns and reloads, since GetColumnDefinitionMapInternal adds
    ''' the Quantity definer only in edit mode. The sort column ID is read before mEditMode changes
    ''' because the reload replaces VarCols. Leaving edit mode clears the reader cache and reloads
    ''' from the start. Entering it unlocks the active cell and reloads at the active article's sort
    ''' value. Setting the current value again only relocks the cells and refreshes the display.
    ''' </summary>
    Public Property EditMode As Boolean
        Get
            Return mEditMode
        End Get
        Set(value As Boolean)
            Dim initialEditMode As Boolean = Me.mEditMode
            Dim columnID As String = SortedColumnID
            UnProtectContents()
            mWS.Cells.Locked = True
            mEditMode = value
            If initialEditMode And Not mEditMode Then
                Scrolling.reader.ClearCache()
                LoadArticles("", Scrolling.reader.FilterByColumnName, Scrolling.reader.FilterValues, columnID, True)
                'SelectedArticles must be cancelled after
                CancelSelectedArticles()
            ElseIf Not initialEditMode And mEditMode Then
                If mLastRowIdx >= FirstDataRow Then
                    mInProgress = True
                    ActiveCell.Locked = False
                    mInProgress = False
                End If
                LoadArticles(CurrentSortColumnValue, Scrolling.reader.FilterByColumnName, Scrolling.reader.FilterValues, columnID, True)
                'SelectedArticles must be cancelled
                CancelSelectedArticles()
            End If
            ' Scrolls horizontally back to the quantity column.
            ActiveWorksheetWindowInfo.ScrollColumn = C_QUANTITY_COLIDX
            SetDisplayReference()
            ProtectContents()
        End Set
    End Property

    Public ReadOnly Property FullPathToDb As String
        Get
            Return ActiveArticleDatabase.FullPathToDb
        End Get
    End Property

    Public ReadOnly Property SelectedArticlesCount As Integer
        Get
            Return mSelectedArticles.Count
        End Get
    End Property

    Public Function ColumnIsSortable(colIdx As Integer) As Boolean
        Return Utility.ColDefOnPosition(VarCols, colIdx).FieldFormat = FieldFormat.SmallText30c
    End Function

    ''' <summary>
    ''' This and the technical-information properties below read the record on get. A set reads it
    ''' again, changes one field and writes the whole record back, so every change costs one read
    ''' and one write.
    ''' </summary>
    Public Property SearchPrefix() As String
        Get
            Return ActiveArticleDatabase.GetTechnicalInformation.SearchPrefix
        End Get
        Set(ByVal value As String)
            Dim x As ArticleDatabase.TechnicalInfoArticlesDB = ActiveArticleDatabase.GetTechnicalInformation

            x.SearchPrefix = value
            ActiveArticleDatabase.WriteTechnicalInformation(x, Nothing)
        End Set
    End Property


    Public Property CentralizedStorage() As Boolean
        Get
            Return ActiveArticleDatabase.GetTechnicalInformation.CentralizedStorage
        End Get
        Set(ByVal value As Boolean)
            Dim x As ArticleDatabase.TechnicalInfoArticlesDB = ActiveArticleDatabase.GetTechnicalInformation

            x.CentralizedStorage = value
            ActiveArticleDatabase.WriteTechnicalInformation(x, Nothing)
        End Set
    End Property

    Public Property QueryForeignProgram() As Boolean
        Get
            Return ActiveArticleDatabase.GetTechnicalInformation.QueryForeignProgram
        End Get
        Set(ByVal value As Boolean)
            Dim x As ArticleDatabase.TechnicalInfoArticlesDB = ActiveArticleDatabase.GetTechnicalInformation

            x.QueryForeignProgram = value
            ActiveArticleDatabase.WriteTechnicalInformation(x, Nothing)
        End Set
    End Property

    Public Property ReferenceRecognitionFlag() As Boolean
        Get
            Return ActiveArticleDatabase.GetTechnicalInformation.ReferenceRecognitionFlag
        End Get
        Set(ByVal value As Boolean)
            Dim x As ArticleDatabase.TechnicalInfoArticlesDB = ActiveArticleDatabase.GetTechnicalInformation

            x.ReferenceRecognitionFlag = value
            ActiveArticleDatabase.WriteTechnicalInformation(x, Nothing)
        End Set
    End Property

    Public Property TreeStructureBound() As QDVDatabase.IndexFields
        Get
            Return ActiveArticleDatabase.GetTechnicalInformation.TreeStructureBoundOn
        End Get
        Set(ByVal value As QDVDatabase.IndexFields)
            Dim x As ArticleDatabase.TechnicalInfoArticlesDB = ActiveArticleDatabase.GetTechnicalInformation

            x.TreeStructureBoundOn = value
            ActiveArticleDatabase.WriteTechnicalInformation(x, Nothing)
        End Set
    End Property

    ''' <summary>
    ''' Setting it raises SortedColumnChanged with the column's shown name. LoadArticles sets it
    ''' through this setter even after FindArticles has written mSortColumnIdx directly.
    ''' </summary>
    Public Property SortedColumnIndex As Integer
        Get
            Return mSortColumnIdx
        End Get
        Private Set(value As Integer)
            mSortColumnIdx = value
            RaiseEvent SortedColumnChanged(mSortColumnIdx, Utility.ColDefOnPosition(VarCols, mSortColumnIdx).ShownFieldNameL(""))
        End Set
    End Property

    Public Property HorizontalScrollbar As Boolean
        'il simule la propriété visible du Scrollbar (mais l'affichage change l'alignement du texe, alors que Visible keeps the alignement)
        Get
            Return Me.ActiveWorkbook.WindowInfo.DisplayHorizontalScrollBar
        End Get
        Set(value As Boolean)
            Me.ActiveWorkbook.WindowInfo.DisplayHorizontalScrollBar = value
        End Set
    End Property

    Property SelectEntireRow As Boolean
        Get
            Return mSelectEntireRow
        End Get
        Set(ByVal value As Boolean)
            mSelectEntireRow = value
        End Set
    End Property

    ''' <summary>
    ''' Finds the nearest visible key column to the right of the sort column. An empty ColumnId in
    ''' the result means none exists; with rollover the leftmost key column is taken instead.
    ''' Without rollover the empty result's PositionOfField is returned.
    ''' </summary>
    Public Function getNextSortColumn(rollover As Boolean) As Integer
        'Move to the next sortable column
        Dim q = (From c As ColumnDefiner In VarCols.Values
                 Where c.PositionOfField > 0 AndAlso C_SORTABLE_COLUMNS.Contains(c.ColumnId) AndAlso c.PositionOfField > mSortColumnIdx
                 Order By c.PositionOfField).FirstOrDefault

        If String.IsNullOrEmpty(q.ColumnId) Then
            If rollover Then
                q = (From c As ColumnDefiner In VarCols.Values
                     Where c.PositionOfField > 0 AndAlso C_SORTABLE_COLUMNS.Contains(c.ColumnId)
                     Order By c.PositionOfField).FirstOrDefault
            End If
        End If
        Return q.PositionOfField
    End Function

    ''' <summary>
    ''' Nearest visible key column to the left of the sort column; there is no wrap-around.
    ''' </summary>
    Public Function getPreviousSortColumn() As Integer
        'Move to the previous sortable column
        Dim q As Integer = (From c As ColumnDefiner In VarCols.Values
                            Where c.PositionOfField > 0 AndAlso C_SORTABLE_COLUMNS.Contains(c.ColumnId) AndAlso c.PositionOfField < mSortColumnIdx
                            Order By c.PositionOfField Descending).FirstOrDefault.PositionOfField

        Return q
    End Function

    ''' <summary>
    ''' Stores the workbook bytes in the article's EmbeddedExcel field, then writes "x" into its
    ''' sheet cell to mark that one exists.
    ''' </summary>
    Public Sub SaveEmbeddedWorkbook(rowIdx As Integer, blob As Byte())
        Dim rowID As Long = GetRowID(rowIdx)
        Dim x As New Dictionary(Of String, Object)

        x.Add("EmbeddedExcel", blob)
        x.Add("RowID", rowID)
        ActiveArticleDatabase.WriteArticleInfo(x, False)

        UpdateEmbeddedWorkbookField(rowIdx, "x")
    End Sub

    ''' <summary>
    ''' Clears the stored workbook and blanks its marker cell.
    ''' </summary>
    Public Sub DeleteEmbeddedWorkbook(rowIdx As Integer)
        Dim rowID As Long = GetRowID(rowIdx)
        Dim x As New Dictionary(Of String, Object)

        x.Add("EmbeddedExcel", Nothing)
        x.Add("RowID", rowID)
        ActiveArticleDatabase.WriteArticleInfo(x, False)

        UpdateEmbeddedWorkbookField(rowIdx, "")
    End Sub

    ''' <summary>
    ''' Clears the stored document in EmbeddedWord and blanks its marker cell.
    ''' </summary>
    Public Sub DeleteEmbeddedDocument(rowIdx As Integer)
        Dim rowID As Long = GetRowID(rowIdx)
        Dim x As New Dictionary(Of String, Object)

        x.Add("EmbeddedWord", Nothing)
        x.Add("RowID", rowID)
        ActiveArticleDatabase.WriteArticleInfo(x, False)

        UpdateEmbeddedDocumentField(rowIdx, "")
    End Sub

    ''' <summary>
    ''' The field sits either at its visible position or at its system position, and the other value
    ''' is below 1, so Math.Max picks the column in use (visible 4 and system -1 give 4). Nothing is
    ''' written when both are below 1.
    ''' </summary>
    Private Sub UpdateEmbeddedWorkbookField(rowIdx As Integer, value As String)
        Dim eww_position As Integer

        eww_position = Math.Max(VarCols("EmbeddedExcel").PositionOfField, VarCols("EmbeddedExcel").SystemPositionOfField)


        If eww_position > 0 Then
            Me.mInProgress = True
            UnProtectContents()
            Me.ActiveWorksheet.Range(rowIdx, eww_position).Value = value
            ProtectContents()
            Me.mInProgress = False
        End If
    End Sub

    Friend Sub UpdateEmbeddedDocumentField(rowIdx As Integer, value As String)
        Dim ew_position As Integer

        ew_position = Math.Max(VarCols("EmbeddedWord").PositionOfField, VarCols("EmbeddedWord").SystemPositionOfField)

        If ew_position > 0 Then
            Me.mInProgress = True
            UnProtectContents()
            Me.ActiveWorksheet.Range(rowIdx, ew_position).Value = value
            ProtectContents()
            Me.mInProgress = False
        End If
    End Sub

    ''' <summary>
    ''' Outside edit mode, a right click toggles the selection of the active article.
    ''' </summary>
    Private Sub ww_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        Try
            If Not mEditMode AndAlso e.Button = MouseButtons.Right Then
                SelectArticle(mLastRowIdx)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Turns user selections into article or sort changes. Changes are ignored while mInProgress is
    ''' set, for the header cells of the quantity column, and outside edit mode for group-name row
    ''' 0. A click on HeaderRow then sorts by that column in OnArticleSelectionChanged.
    ''' </summary>
    Protected Overrides Sub OnRangeSelectionChanged(e As RangeSelectionChangedEventArgs)
        MyBase.OnRangeSelectionChanged(e)

        Try
            Dim selRng As IRange = RangeSelection

            If mInProgress OrElse (selRng.Column = 0 AndAlso selRng.Row < FirstDataRow) OrElse (Not mEditMode AndAlso selRng.Row = 0) Then Exit Sub

            OnArticleSelectionChanged(selRng.Row, selRng.Column)

        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' In column width mode, a width dragged to 0 is set back to 1 so the column stays visible, and
    ''' the selection's widths are stored in the database.
    ''' </summary>
    Private Sub ArticleWbkView_RangeChanged(sender As Object, e As RangeChangedEventArgs) Handles Me.RangeChanged
        Try
            If ColumnWidthMode Then
                If e.Range.ColumnWidth = 0 Then e.Range.ColumnWidth = 1
                WbkViewColumns.ColumnsWidthStore(Me, VarCols, AddressOf ActiveArticleDatabase.SetColumnDefinition, Estimate.View.NotSet, RangeSelection, Nothing)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Any new selection ends column width mode.
    ''' </summary>
    Private Sub ArticleWbkView_RangeSelectionChanged(sender As Object, e As RangeSelectionChangedEventArgs) Handles Me.RangeSelectionChanged
        Try
            CancelColumnWidthMode()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' The ProtectContents here balances the UnProtectContents that ColumnWidth made when it
    ''' entered drag mode; the flag makes it run once.
    ''' </summary>
    Public Sub CancelColumnWidthMode()
        If ColumnWidthMode Then
            mWS.WindowInfo.DisplayHeadings = False
            ColumnWidthMode = False
            ProtectContents()
        End If
    End Sub

    ''' <summary>
    ''' Marks every error as handled, so the view shows no message of its own.
    ''' </summary>
    Private Sub MyWorkbookView_ShowError(sender As Object, e As ShowErrorEventArgs) Handles Me.ShowError
        e.Handled = True
    End Sub


    Public ActiveArticleDatabase As ArticleDatabase
    Public ActiveEstimate As Estimate


    ''' <summary>
    ''' Replaces the open database. Selections are dropped, the old database is closed, the new one
    ''' is opened and the scroller is pointed at its views. The reader takes keys from the articles
    ''' table only when the database info has no Condition. With loadData False only the columns and
    ''' header are built; otherwise LoadArticles builds them and loads from the start. Any failure
    ''' closes the database and rethrows.
    ''' </summary>
    Public Sub OpenArticleDatabase(databaseInfo As QDVDatabaseInfo, sortByColumnID As String, lang As String, loadData As Boolean)
        Try
            _langCode = lang
            mSelectedArticles.Clear()
            Utility.CloseDatabase(ActiveArticleDatabase)

            ActiveArticleDatabase = MyAPI.OpenArticleDatabase(databaseInfo, True, False)
            provider = ActiveArticleDatabase.ConMgr.Provider

            Scrolling.Initialize(databaseInfo.ConnectionManager, databaseInfo.ViewName, databaseInfo.ReadViewName, String.IsNullOrEmpty(databaseInfo.Condition))
            If Not loadData Then
                GetColumnDefinitionMapInternal()
                Me.InitializeHeader()
            End If
            If loadData Then LoadArticles("", "", Nothing, sortByColumnID, True)
        Catch
            Utility.CloseDatabase(ActiveArticleDatabase)
            Throw
        End Try
    End Sub

    Public Sub Close()
        Utility.CloseDatabase(ActiveArticleDatabase)
    End Sub

    ''' <summary>
    ''' Acts only for a different column in SmallText30c format. The active row's value in the new
    ''' column becomes the scroll target, so the reload lands near that article. The filter is
    ''' dropped, the columns are not rebuilt, and the parent shows a wait cursor meanwhile.
    ''' </summary>
    Public Sub SortByColumn(colIdx As Integer)
        If colIdx <> mSortColumnIdx AndAlso Utility.ColDefOnPosition(VarCols, colIdx).FieldFormat = FieldFormat.SmallText30c Then
            Me.Parent.Cursor = Cursors.WaitCursor
            Dim scrollToValue As String = If(mLastRowIdx > -1, ActiveWorksheet.Range(mLastRowIdx, colIdx).Formula, "")
            LoadArticles(scrollToValue, "", Nothing, Utility.ColDefOnPosition(VarCols, colIdx).ColumnId, False)
            Me.Parent.Cursor = Cursors.Default
        End If
    End Sub


    ''' <summary>
    ''' Sets the quantity for a row's article. Without a digit it toggles: a selected article gets 0
    ''' and an unselected one gets 1. With a digit, successive digits on the same row are appended
    ''' (1 then 2 gives "12"), while the first digit after an article change starts over. Text that
    ''' does not parse as a number changes nothing. A quantity above 0 stores a snapshot of the
    ''' row's key fields under its RowID; 0 removes it unless Allow0 keeps it.
    ''' </summary>
    Public Sub SelectArticle(rowIdx As Integer, Optional digit As Char = Chr(0), Optional Allow0 As Boolean = False)
        If rowIdx >= FirstDataRow Then
            Dim value As String = "0"
            Dim rowID As Long = getFieldValue(rowIdx, "RowID")
            Dim selArticle As ArticleDatabase.ArticlesImage.ArticlesImg
            Dim qty As Double
            If rowID < 1 Then Exit Sub

            If digit = Chr(0) Then
                If mSelectedArticles.ContainsKey(rowID) Then
                    value = "0"
                Else
                    value = "1"
                End If
            Else
                If mSelectingArticle Then
                    value = mWS.Cells(rowIdx, 0).Formula & digit
                Else
                    value = digit
                End If
                mSelectingArticle = True
            End If

            If Double.TryParse(value, qty) Then
                UnProtectContents()
                ' The cell is left blank for 0 and in edit mode; rows with a quantity above 0 are
                ' shaded gray.
                mWS.Cells(rowIdx, 0).Formula = If(qty = 0 OrElse mEditMode, "", value)
                FormatSelectedArticle(rowIdx, qty > 0)

                If qty > 0 OrElse Allow0 Then
                    'qty is always 1
                    selArticle = New ArticleDatabase.ArticlesImage.ArticlesImg
                    selArticle.RowID = rowID
                    selArticle.DatabaseName = System.IO.Path.GetFileName(FullPathToDb)
                    selArticle.Description = getFieldValue(rowIdx, "Description")
                    selArticle.Family = getFieldValue(rowIdx, "Family")
                    selArticle.Manufacturer = getFieldValue(rowIdx, "Manufacturer")
                    selArticle.Path = ActiveArticleDatabase.DatabaseInfo.PathNo
                    selArticle.Quantity = qty
                    selArticle.Reference = getFieldValue(rowIdx, "Reference")
                    selArticle.UserDefinedField = getFieldValue(rowIdx, "UserDefinedField")

                    If mSelectedArticles.ContainsKey(rowID) Then
                        mSelectedArticles(rowID) = selArticle
                    Else
                        mSelectedArticles.Add(rowID, selArticle)
                    End If
                Else
                    If mSelectedArticles.ContainsKey(rowID) Then mSelectedArticles.Remove(rowID)
                End If

                OnSelectedArticlesChanged()
                ProtectContents()
            End If
        End If
    End Sub

    Public Function GetCurrentFieldValue(columnID As String) As Object
        Return getFieldValue(Me.RangeSelection.Row, columnID)
    End Function

    ''' <summary>
    ''' Reads a field from its visible column, or from its system column when hidden. An empty cell
    ''' yields the column's DefaultValue.
    ''' </summary>
    Private Function getFieldValue(rowIdx As Integer, columnID As String) As Object
        Dim colDef As ColumnDefiner = VarCols(columnID)
        If colDef.PositionOfField > 0 Then
            Return If(mWS.Cells(rowIdx, colDef.PositionOfField).Value, colDef.DefaultValue)
        Else
            Return If(mWS.Cells(rowIdx, colDef.SystemPositionOfField).Value, colDef.DefaultValue)
        End If
    End Function

    ''' <summary>
    ''' Clears the dictionary. If the sheet has data rows, it also empties the quantity column and
    ''' repaints the data range, which removes the gray shading and reapplies the sort column tint.
    ''' The count event fires in both cases.
    ''' </summary>
    Public Sub CancelSelectedArticles()
        Dim rng As IRange
        mSelectedArticles.Clear()
        If Not Utility.IsEmptySheet(mWS, HeaderRow) Then
            UnProtectContents()
            rng = getCurrentRangeWithoutHeader()
            mWS.Cells(FirstDataRow, 0, mWS.UsedRange.RowCount - 1, 0).Formula = ""
            FormatSortColumn(rng)
            ProtectContents()
        End If
        OnSelectedArticlesChanged()
    End Sub

    ''' <summary>
    ''' Replaces the target list's contents with the current selection.
    ''' </summary>
    Public Sub CopySelectedArticles(ByRef DropDownArticlesImage As ArticleDatabase.ArticlesImage)
        DropDownArticlesImage.Articles.Clear()

        If mSelectedArticles.Count > 0 Then
            For Each s As ArticleDatabase.ArticlesImage.ArticlesImg In mSelectedArticles.Values
                DropDownArticlesImage.Articles.Add(s)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Creates a record from the database's default values, with the current date and time appended
    ''' to the reference, and passes its RowID to the reader.
    ''' </summary>
    Public Sub AddNewArticle()
        Try
            Dim qdvDatabaseInfo As QDVDatabaseInfo = ActiveArticleDatabase.DatabaseInfo
            Dim rowID As Long = ActiveArticleDatabase.CreateArticle( _
                qdvDatabaseInfo.DefaultReference & " " & CStr(DateTime.Now), qdvDatabaseInfo.DefaultDescription, qdvDatabaseInfo.DefaultFamily, qdvDatabaseInfo.DefaultManufacturer, qdvDatabaseInfo.DefaultUserDefinedField)

            Scrolling.reader.AddNewRecord(rowID)

        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every selected article from the database, converting each RowID to Integer for
    ''' DeleteArticle. The keys then go to the reader's RemoveRecord and the selection is cleared.
    ''' </summary>
    Public Sub RemoveSelectedArticles()
        Dim rowID As Integer

        For Each Id In mSelectedArticles.Keys
            rowID = CInt(Id)
            ActiveArticleDatabase.DeleteArticle("", "", "", "", "", rowID)
        Next

        Scrolling.reader.RemoveRecord(mSelectedArticles.Keys.ToList())
        mSelectedArticles.Clear()
        OnSelectedArticlesChanged()

    End Sub

    ''' <summary>
    ''' Hands the export type and the selected RowIDs to the reader.
    ''' </summary>
    Public Sub Export(exportType As EExportType)
        Scrolling.reader.Export(exportType, mSelectedArticles.Keys.ToArray)
    End Sub


    ''' <summary>
    ''' Looks up the row's RowID in the selection. Nothing, or a row above the data, gives False.
    ''' </summary>
    Public Function IsArticleSelected(SelectedRange As IRange) As Boolean
        If SelectedRange IsNot Nothing AndAlso SelectedRange.Row >= FirstDataRow Then
            Return mSelectedArticles.ContainsKey(mWS.Cells(SelectedRange.Row, VarCols("RowID").SystemPositionOfField).Value)
        End If
        Return False
    End Function


    ''' <summary>
    ''' Writes one changed value to the database. For a key column, all five key fields are sent
    ''' with their current sheet values and the new value on top, so every such write carries the
    ''' full key set. When the edited column is the sort column, the reader's sort value for that
    ''' RowID is updated too.
    ''' </summary>
    Private Sub UpdateArticle(columnID As String, rowIdx As Integer, changedColumnIdx As Integer, newValue As Object)
        Dim t As Integer = Utility.StartMeasurePerformance()
        Dim record As New Dictionary(Of String, Object)

        record.Add("RowID", GetRowID(rowIdx))
        If C_SORTABLE_COLUMNS.Contains(columnID) Then
            record("Reference") = getFieldValue(rowIdx, "Reference")
            record("Description") = getFieldValue(rowIdx, "Description")
            record("Family") = getFieldValue(rowIdx, "Family")
            record("Manufacturer") = getFieldValue(rowIdx, "Manufacturer")
            record("UserDefinedField") = getFieldValue(rowIdx, "UserDefinedField")
        End If
        record(columnID) = newValue

        ActiveArticleDatabase.WriteArticleInfo(record, False)
        If changedColumnIdx = mSortColumnIdx Then
            Scrolling.reader.UpdateRecord(CLng(record("RowID")), CStr(newValue))
        End If
        Utility.EndMeasurePerformance(t, "UpdateArticle", True)
    End Sub

    Public Sub SetNewValue(oldValue As Object, value As Object, rowIdx As Integer, colIdx As Integer)
        'this method check the new value
        'When Value can not be selected by Validation, a message is shown and the old value is restored
        Try
            Dim colDef As ColumnDefiner

            ' Rows past the used range and formula columns are not stored.
            If rowIdx >= mWS.UsedRange.RowCount Then Exit Sub
            colDef = Utility.ColDefOnPosition(VarCols, colIdx)

            If colDef.ColumnXLFormula <> "" Then Exit Sub

            If Not WbkViewUtility.CheckColumnValue(colDef, value, True) Then
                mInProgress = True
                Me.ActiveWorksheet.Range(rowIdx, colIdx).Value = oldValue
                mInProgress = False
                Exit Sub
            End If

            ' The database is written before the cell. Every cell write is wrapped in mInProgress
            ' so it is not taken as a user change, and a date-time equal to the default is shown
            ' as an empty cell.
            UpdateArticle(colDef.ColumnId, rowIdx, colIdx, value)

            mInProgress = True
            Me.ActiveWorksheet.Range(rowIdx, colIdx).Value =
                If(colDef.FieldFormat = FieldFormat.TxtFecha24Hora AndAlso value = colDef.DefaultValue, Nothing, value)
            mInProgress = False

        Catch ex As Exception
            mInProgress = True
            Me.ActiveWorksheet.Range(rowIdx, colIdx).Value = oldValue
            mInProgress = False
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads with the filter, keeping the sort column and starting from the top. Assigning
    ''' EditMode its own value reruns the locking and display refresh without a second reload.
    ''' Returns False when no rows match.
    ''' </summary>
    Public Function FilterArticles(filterByColumnName As String, filterValues As IEnumerable(Of String)) As Boolean
        LoadArticles("", filterByColumnName, filterValues, SortedColumnID, False)
        EditMode = mEditMode
        Return Not Utility.IsEmptySheet(mWS, HeaderRow)
    End Function

    Public Sub FindArticles(scrollToValue As String, columnID As String, exactMatch As Boolean)
        'scroll to a particular valued of a column
        'the column lost all its filters
        'exactMatch=TRUE if the search on Ref. is launched by Journal, False when launched bay Article Manager
        If Not exactMatch AndAlso Not String.IsNullOrEmpty(scrollToValue) Then
            ' A non-exact search first resolves the text to the column's nearest existing value;
            ' if there is no match the view stays as it is.
            scrollToValue = Scrolling.reader.FindNearestMatch(columnID, scrollToValue)
            If scrollToValue Is Nothing Then Exit Sub
        End If

        Dim cidx As Integer = VarCols(columnID).PositionOfField
        ' A different column means a full reload sorted on it. For the same column the layout is
        ' kept, and only the filter is cleared before scrolling.
        If cidx <> mSortColumnIdx Then
            'everything is reinitialized
            mSortColumnIdx = cidx
            LoadArticles(scrollToValue, "", Nothing, Me.SortedColumnID, True)
        Else
            'only the scrolling is reinitialized
            Scrolling.reader.SetFilter("", Nothing)
            Scrolling.reader.ScrollToValue(scrollToValue)
        End If
    End Sub

    ''' <summary>
    ''' Shows only the selected articles by filtering on their RowIDs. Returns False when nothing is
    ''' selected.
    ''' </summary>
    Public Function FilterSelectedArticles() As Boolean
        'filter allows to show selected articles (Ctrl-click)
        If SelectedArticlesCount = 0 Then Return False
        Dim rowIDs As New List(Of String)

        For Each a In mSelectedArticles.Values
            rowIDs.Add(CStr(a.RowID))
        Next

        Return FilterArticles("RowID", rowIDs)
    End Function

    ''' <summary>
    ''' Central handler for a new active cell, called from user selection, the key handlers and
    ''' ReadingNewData. It resets digit appending and raises ActiveArticleChanged once per new data
    ''' row, with 0 for an empty sheet. Outside edit mode, a header click sorts by that column.
    ''' </summary>
    Private Sub OnArticleSelectionChanged(rowIdx As Integer, colIdx As Integer)
        mSelectingArticle = False

        If Utility.IsEmptySheet(mWS, HeaderRow) Then
            RaiseEvent ActiveArticleChanged(0)
        Else
            If rowIdx >= FirstDataRow Then
                If rowIdx <> mLastRowIdx Then
                    mLastRowIdx = rowIdx
                    RaiseEvent ActiveArticleChanged(GetCurrentFieldValue("RowID"))
                End If
            ElseIf Not mEditMode Then
                'clic sur le header
                SortByColumn(colIdx)
            End If
        End If

        If Not Utility.IsEmptySheet(mWS, HeaderRow) Then
            ' In edit mode all cells are relocked. A header cell selects its whole column; a data
            ' cell is unlocked only if its column allows entry and is not the quantity column.
            ' Outside edit mode the active row is selected entirely when SelectEntireRow is on.
            If mEditMode Then
                mInProgress = True
                UnProtectContents()
                mWS.Cells.Locked = True
                If ActiveCell.Row < FirstDataRow Then
                    If Not mEditMode Then
                        mWS.Cells(FirstDataRow, ActiveCell.Column).Activate()
                    Else
                        RangeSelection.EntireMergeArea.EntireColumn.Select()
                    End If
                Else
                    'check if column is editable
                    If Utility.ColDefOnPosition(VarCols, colIdx).AllowEntry <> ColumnDefiner.AllowedEntry.NoEntry AndAlso colIdx <> C_QUANTITY_COLIDX Then
                        ActiveCell.Locked = False
                    End If
                End If
                ProtectContents()
                mInProgress = False
            Else
                If mLastRowIdx >= FirstDataRow Then
                    mInProgress = True
                    If mSelectEntireRow Then mWS.Cells(mLastRowIdx, C_QUANTITY_COLIDX).EntireRow.Select()
                    mInProgress = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Full reload with rebuilt columns, no filter, sorted on the current column from the start.
    ''' </summary>
    Private Sub LoadArticles()
        LoadArticles("", "", Nothing, SortedColumnID, True)
    End Sub

    ''' <summary>
    ''' Main reload path. With initColumns the column map and header are rebuilt first, so a layout
    ''' or mode change reaches the sheet.
    ''' </summary>
    Private Sub LoadArticles(scrollToValue As String, filterByColumnName As String, filterValues As IEnumerable(Of String),
                             sortByColumnID As String, initColumns As Boolean)
        If initColumns Then
            GetColumnDefinitionMapInternal()
            InitializeHeader()
        End If


        ' A missing or hidden sort column falls back to a Description column, including language
        ' variants named DESCRIPTION_..., and then to the first visible SmallText30c column; First
        ' throws if there is none. The scroll target is cleared because it belonged to the old
        ' column.
        If sortByColumnID Is Nothing OrElse Not VarCols.ContainsKey(sortByColumnID) OrElse VarCols(sortByColumnID).PositionOfField < 1 Then
            sortByColumnID = (From a As ColumnDefiner In VarCols.Values Where a.PositionOfField > 0 AndAlso (a.ColumnId = "Description" OrElse a.ColumnId.StartsWith("DESCRIPTION_")) Select a.ColumnId).FirstOrDefault
            If String.IsNullOrEmpty(sortByColumnID) Then
                sortByColumnID = (From a As ColumnDefiner In VarCols.Values Where a.PositionOfField > 0 AndAlso a.FieldFormat = FieldFormat.SmallText30c Select a.ColumnId).First
            End If
            scrollToValue = ""
        End If

        ' Set before ScrollNew so that the rows it pastes get the tint of the new sort column.
        SortedColumnIndex = VarCols(sortByColumnID).PositionOfField

        Scrolling.ScrollNew(scrollToValue, sortByColumnID, filterByColumnName, filterValues)

    End Sub

    ''' <summary>
    ''' Ends one UnProtectContents level and protects the sheet again at level 0. With two nested
    ''' pairs, the sheet is unprotected by the first UnProtect and protected by the second Protect.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Sub ProtectContents(Optional locked As Boolean = True)
        mProtectContentsCounter -= 1

        If mProtectContentsCounter = 0 Then
            mWS.ProtectContents = True
        End If
    End Sub

    ''' <summary>
    ''' Unprotects only at level 0, so nested calls only raise the counter; every call needs a
    ''' matching ProtectContents.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Public Sub UnProtectContents()
        'with the debugger out, performance is same as with INCF for LOCK/UNLOCK code block is used by other member 
        'with the debugger active UnProtectContents consum 50% of lockcellsfore isEditmode=true

        If mProtectContentsCounter = 0 Then
            mWS.ProtectContents = False
        End If

        mProtectContentsCounter += 1
    End Sub

    ''' <summary>
    ''' Shades the row from the first data column through the RowID column in light gray, or clears
    ''' it. When clearing, the sort column cell gets its tint back.
    ''' </summary>
    Private Sub FormatSelectedArticle(rowIdx As Integer, addFormat As Boolean)
        Dim c As System.Drawing.Color

        c = If(addFormat, System.Drawing.Color.LightGray, System.Drawing.Color.Transparent)
        mWS.Cells(rowIdx, FirstDataColumn, rowIdx, VarCols("RowID").SystemPositionOfField).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(c)
        If Not addFormat Then
            mWS.Cells(rowIdx, mSortColumnIdx).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(clColorMixer.MixColors(System.Drawing.Color.LightYellow, System.Drawing.Color.LightGray))
        End If
    End Sub

    ''' <summary>
    ''' Clears the range's fill, then tints the sort column. The column index is taken relative to
    ''' the range, so a range starting at column 1 with sort column 3 gives offset 2.
    ''' </summary>
    Private Sub FormatSortColumn(rng As IRange)
        mInProgress = True
        rng.Interior.Color = Colors.Transparent
        rng(0, mSortColumnIdx - rng.Column, rng.RowCount - 1, mSortColumnIdx - rng.Column).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(clColorMixer.MixColors(System.Drawing.Color.LightYellow, System.Drawing.Color.LightGray))
        mInProgress = False
    End Sub

    ''' <summary>
    ''' Data area from FirstDataRow and FirstDataColumn to the end of the used range.
    ''' </summary>
    Private Function getCurrentRangeWithoutHeader() As IRange
        Return mWS.Cells(FirstDataRow, FirstDataColumn, mWS.UsedRange.RowCount - 1, mWS.UsedRange.ColumnCount - 1)
    End Function


    Private Sub FormatRange(rng As IRange)
        'initialize data which have been previously selected
        'only called for demanded rows
        If rng Is Nothing Then Exit Sub
        Dim rowID As Long

        'clear mark of selected articles and columns (rows are not yet selected)
        mWS.Cells(rng.Row, 0, rng.Row + rng.RowCount - 1, 0).Formula = ""
        ' Selected articles get their quantity back (blank in edit mode) and the gray shading.
        ' Text columns whose value is a hyperlink string are turned into hyperlinks.
        For i As Integer = 0 To rng.RowCount - 1
            rowID = CLng(mWS.Cells(rng.Row + i, VarCols("RowID").SystemPositionOfField).Value)
            If mSelectedArticles.ContainsKey(rowID) Then
                mWS.Cells(rng.Row + i, C_QUANTITY_COLIDX).Value = If(mEditMode, "", mSelectedArticles(rowID).Quantity.ToString)
                FormatSelectedArticle(rng.Row + i, True)
            End If

            For Each c As ColumnDefiner In VarCols.Values.Where(Function(a) a.PositionOfField > 0 AndAlso a.FieldFormat = FieldFormat.SmallText30c)
                Dim s As String = mWS.Range(rng.Row + i, c.PositionOfField).Formula
                If CommonUtility.IsHyperLink(s) Then CommonUtility.SetHyperlink(mWS.Range(rng.Row + i, c.PositionOfField), s)
            Next
        Next

        ' Formula columns are filled per range. {0} becomes the 1-based row number of the first
        ' range row (rng.Row 52 gives 53), and the relative references shift for the rows below.
        ' If a formula cannot be set, its column gets a #DIV/0! error instead.
        mInProgress = True
        Try
            For Each kvp As KeyValuePair(Of String, String) In formulas
                Dim colIdx As Integer = VarCols(kvp.Key).PositionOfField
                Try
                    mWS.Range(rng.Row, colIdx, rng.Row + rng.RowCount - 1, colIdx).Formula = String.Format(kvp.Value, rng.Row + 1)
                Catch
                    mWS.Range(rng.Row, colIdx, rng.Row + rng.RowCount - 1, colIdx).Value = ValueError.Div0
                End Try

            Next
        Finally
            mInProgress = False
        End Try

    End Sub

    ''' <summary>
    ''' Limits the displayed area to the visible columns and the used rows, which keeps the hidden
    ''' key columns after them out of view.
    ''' </summary>
    Private Sub SetDisplayReference()
        DisplayReference = String.Format("A1:{0}{1}", Utility.GetSpreadsheetLetters(visibleColumnsCount()), mWS.UsedRange.RowCount)
    End Sub

    ''' <summary>
    ''' Counts the visible columns, not counting RowID.
    ''' </summary>
    Private Function visibleColumnsCount() As Integer
        Return (From v As ColumnDefiner In VarCols.Values
                Where v.PositionOfField > 0 AndAlso v.ColumnId <> "RowID").Count

    End Function

    Private Sub OnSelectedArticlesChanged()
        RaiseEvent SelectedArticlesChanged(mSelectedArticles.Count)
    End Sub

    ''' <summary>
    ''' Rebuilds the sheet from scratch. All cells are cleared under the workbook set lock. Each
    ''' column gets its shown name in HeaderRow, bold for SmallText30c columns, falling back to
    ''' HardColumnName when empty, and its parent name in row 0, and is then formatted. The row-0
    ''' groups are merged last.
    ''' </summary>
    Private Sub InitializeHeader()
        UnProtectContents()
        mWS.WorkbookSet.GetLock() 'To prevent error message about locked cells to popup
        Try
            mWS.Cells.Clear()
        Catch
        Finally
            mWS.WorkbookSet.ReleaseLock()
        End Try
        WbkViewUtility.AdaptMinutesRows(mWS.Range, ActiveWorksheetWindowInfo.DisplayGridlines, "Calibri", 10)

        With mWS
            For i As Integer = 0 To _columnList.Count - 1
                Dim c As Integer = i + FirstDataColumn
                Dim colDef As ColumnDefiner = _columnList(i)

                mWS.Cells(HeaderRow, c).Value = colDef.ShownFieldNameL("")
                mWS.Cells(HeaderRow, c).Font.Bold = colDef.FieldFormat = FieldFormat.SmallText30c
                mWS.Cells(0, c).Value = colDef.ParentNameL("")

                If mWS.Cells(HeaderRow, c).Value Is Nothing Then mWS.Cells(HeaderRow, c).Value = colDef.HardColumnName

                WbkViewUtility.AdaptMinutesColumn(mWS.Cells(HeaderRow, c).EntireColumn, colDef)
            Next

            WbkViewUtility.AdaptMinutesHeader(mWS, 0, HeaderRow, VarCols("RowID").SystemPositionOfField)
            WbkViewUtility.AdaptSelectionColumn(mWS, 0, 0, True)

            With mWS
                .Range("1:2").EntireRow.AutoFit()
                .Range("1:2").EntireRow.WrapText = True
                .Range("1:1").EntireRow.Hidden = False
                .Range(HeaderRow, C_QUANTITY_COLIDX).Value = If(mEditMode, "    ", My.Resources.Resources.Field_Qty) 'a big value is put to draw the column properly
                .Range("A:A").NumberFormat = "@"   'to force Qty to be a string
                .Range("A:A").EntireColumn.AutoFit() 'to get enough large for a big Qty value
            End With

            WbkViewUtility.MergeHeaderFields(Me, mWS, 0, FirstDataColumn, VarCols("RowID").SystemPositionOfField, Nothing, Nothing, True)
            ProtectContents()
        End With
    End Sub

    ''' <summary>
    ''' Refreshes the titles without reloading rows. The two header rows are unmerged so each cell
    ''' can be written, then merged again from the new definitions.
    ''' </summary>
    Public Sub UpdateColumnDefinitionMap()
        UnProtectContents()
        GetColumnDefinitionMapInternal()
        CommonUtility.SafeUnMergeRange(mWS.Range("1:2"))

        With mWS
            For i As Integer = 0 To _columnList.Count - 1
                Dim c As Integer = i + FirstDataColumn
                mWS.Cells(0, c).Value = _columnList(i).ParentNameL("")
                mWS.Cells(HeaderRow, c).Value = _columnList(i).ShownFieldNameL("")
            Next

            WbkViewUtility.MergeHeaderFields(Me, mWS, 0, FirstDataColumn, VarCols("RowID").SystemPositionOfField, Nothing, Nothing, True)
            ProtectContents()
        End With
    End Sub

    ''' <summary>
    ''' Returns the view's own dictionary, so callers see and change the same instance.
    ''' </summary>
    Public Function GetColumnDefinitionMap() As Dictionary(Of String, ColumnDefiner) Implements IEditColumns.GetColumnDefinitionMap
        Return VarCols
    End Function

    ''' <summary>
    ''' This and the IEditColumns queries below report any error through MyError and then return
    ''' Nothing.
    ''' </summary>
    Public Function GetAllColumns() As SortedList(Of String, String) Implements IEditColumns.GetAllColumns
        Dim result As SortedList(Of String, String) = Nothing
        Try
            result = WbkViewColumns.GetAllColumns(VarCols, False, False)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        Return result
    End Function

    Friend Function GetAllSetOfFields() As SortedList(Of String, String) Implements IEditColumns.GetAllSetOfFields
        Dim result As SortedList(Of String, String) = Nothing
        Try
            result = WbkViewColumns.GetAllSetOfFields(VarCols)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        Return result
    End Function

    Public Function GetInvisibleColumns() As SortedList(Of String, String) Implements IEditColumns.GetInvisibleColumns
        Dim result As SortedList(Of String, String) = Nothing
        Try
            result = WbkViewColumns.GetInvisibleColumns(VarCols)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        Return result
    End Function

    Friend Function GetInvisibleSetOfFields() As SortedList(Of String, String) Implements IEditColumns.GetInvisibleSetOfFields
        Dim result As SortedList(Of String, String) = Nothing
        Try
            result = WbkViewColumns.GetInvisibleSetOfFields(VarCols)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Each IEditColumns command here and below raises mInProgress during the change. When the
    ''' helper reports a change, the articles are reloaded with rebuilt columns.
    ''' </summary>
    Friend Sub ColumnsInsert(Columns As String()) Implements IEditColumns.ColumnsInsert
        Try
            mInProgress = True
            If WbkViewColumns.ColumnsInsert(Me, VarCols, Columns, AddressOf ActiveArticleDatabase.SetColumnPositions, Estimate.View.NotSet) Then
                LoadArticles()
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            mInProgress = False
        End Try
    End Sub

    Friend Sub ColumnsRemove(cut As Boolean) Implements IEditColumns.ColumnsRemove
        Try
            mInProgress = True
            If WbkViewColumns.ColumnsRemove(Me, VarCols, cut, AddressOf ActiveArticleDatabase.SetColumnPositions, Estimate.View.All, ColumnsToPaste, Nothing, Nothing) Then
                LoadArticles()
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            mInProgress = False
        End Try
    End Sub

    Friend Sub ColumnsPaste() Implements IEditColumns.ColumnsPaste
        Try
            mInProgress = True
            WbkViewColumns.ColumnsPaste(Me, VarCols, ColumnsToPaste, AddressOf ActiveArticleDatabase.SetColumnPositions, Estimate.View.NotSet, Me)
            LoadArticles()
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            mInProgress = False
        End Try
    End Sub

    Friend Sub ColumnsLeft() Implements IEditColumns.ColumnsLeft
        Try
            mInProgress = True
            If WbkViewColumns.ColumnsLeft(Me, VarCols, AddressOf ActiveArticleDatabase.SetColumnPositions, Estimate.View.NotSet, FirstDataColumn, Nothing) Then
                LoadArticles()
                ' After the reload the moved column is selected again, from HeaderRow down to the
                ' last used row.
                RangeSelection = mWS.Range(1, RangeSelection.Column, Utility.RangeLastRow(mWS.UsedRange), RangeSelection.Column)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            mInProgress = False
        End Try
    End Sub

    Friend Sub ColumnsRight() Implements IEditColumns.ColumnsRight
        Try
            mInProgress = True
            If WbkViewColumns.ColumnsRight(Me, VarCols, AddressOf ActiveArticleDatabase.SetColumnPositions, Estimate.View.NotSet, Nothing) Then
                LoadArticles()
                RangeSelection = mWS.Range(1, RangeSelection.Column, Utility.RangeLastRow(mWS.UsedRange), RangeSelection.Column)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            mInProgress = False
        End Try
    End Sub

    Friend Sub ColumnsDefaultFormat() Implements IEditColumns.ColumnsDefaultFormat
        Try
            mInProgress = True
            If WbkViewColumns.ColumnsDefaultFormat(AddressOf ActiveArticleDatabase.SetColumnDefinitionToDefault, Estimate.View.NotSet) Then
                LoadArticles()
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            mInProgress = False
        End Try
    End Sub

    Friend Sub ColumnsDefaultTitles() Implements IEditColumns.ColumnsDefaultTitles
        Try
            mInProgress = True
            If WbkViewColumns.ColumnsDefaultTitles(AddressOf ActiveArticleDatabase.UpdateShownNames) Then
                LoadArticles()
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            mInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' OK applies a numeric width to the selection and stores it; a non-numeric entry returns, and
    ''' Finally still disposes the form. Drag enters column width mode, which leaves the sheet
    ''' unprotected and the headings shown until CancelColumnWidthMode.
    ''' </summary>
    Friend Sub ColumnWidth() Implements IEditColumns.ColumnWidth
        Dim f As frmColumnWidth = Nothing
        Try
            mInProgress = True
            f = WbkViewColumns.ColumnWidth(Me, True)
            Select Case f.result
                Case "OK"
                    If Not IsNumeric(f.ColumnWidth) Then Exit Sub
                    UnProtectContents()
                    RangeSelection.ColumnWidth = f.ColumnWidth
                    ProtectContents()
                    WbkViewColumns.ColumnsWidthStore(Me, VarCols, AddressOf ActiveArticleDatabase.SetColumnDefinition, Estimate.View.NotSet, RangeSelection, Nothing)
                Case "Drag" ' Drag the column width dirrectly on the sheet
                    If Not ColumnWidthMode Then
                        ColumnWidthMode = True
                        UnProtectContents()
                        mWS.WindowInfo.DisplayHeadings = True
                    End If
            End Select
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            mInProgress = False
            If f IsNot Nothing Then f.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Builds VarCols and _columnList from the database map. A visible RowID is hidden, and the
    ''' fields after it shift left by one to close the gap; RowID at 3 with fields at 4 and 5 moves
    ''' those fields to 3 and 4.
    ''' </summary>
    Private Sub GetColumnDefinitionMapInternal()
        VarCols = ActiveArticleDatabase.GetColumnDefinitionMap()
        Dim a As ColumnDefiner = VarCols("RowID")
        Dim rowIdPosition As Integer = a.PositionOfField
        If rowIdPosition > 0 Then
            a.PositionOfField = -1
            VarCols("RowID") = a
            Dim nextPosition As Integer = rowIdPosition
            For Each k As ColumnDefiner In (From t As ColumnDefiner In VarCols.Values Where t.PositionOfField > rowIdPosition Order By t.PositionOfField)
                k.PositionOfField = nextPosition
                nextPosition = nextPosition + 1
                VarCols(k.ColumnId) = k
            Next
        End If

        ' In edit mode, a Quantity definer cloned from RowID is added at position 0, outside the
        ' data columns. Otherwise the language columns are adapted to _langCode.
        If mEditMode Then
            Dim cd As ColumnDefiner = VarCols("RowID").Clone()

            cd.ColumnId = "Quantity"
            cd.HardColumnName = "Quantity"
            cd.ShownFieldName = My.Resources.Resources.Field_Quantity
            cd.PositionOfField = 0
            cd._ReservedForSystem = False
            VarCols(cd.ColumnId) = cd
        Else
            DatabaseLanguage.AdaptLanguageColumns(VarCols, _langCode)
        End If

        ' Hidden key fields get system positions after the last visible column, in the order of
        ' these calls. With 6 visible columns, a hidden RowID gets 7 and a hidden Reference gets
        ' 8. Visible key fields get -1.
        Dim nextColPar As Integer = visibleColumnsCount()
        moveHiddenColumnToEnd("RowID", nextColPar)
        moveHiddenColumnToEnd("Reference", nextColPar)
        moveHiddenColumnToEnd("Description", nextColPar)
        moveHiddenColumnToEnd("Family", nextColPar)
        moveHiddenColumnToEnd("Manufacturer", nextColPar)
        moveHiddenColumnToEnd("UserDefinedField", nextColPar)
        moveHiddenColumnToEnd("EmbeddedExcel", nextColPar)
        moveHiddenColumnToEnd("EmbeddedWord", nextColPar)

        ' Fields with FromWhichTable 4 or higher are left out. An entry's index plus
        ' FirstDataColumn is the sheet column that InitializeHeader and ScrollNew use.
        _columnList = _
            (From c As ColumnDefiner In VarCols.Values Where c.PositionOfField > 0 AndAlso CInt(c.FromWhichTable) < 4 Order By c.PositionOfField) _
                .Concat _
            (From c As ColumnDefiner In VarCols.Values Where c.SystemPositionOfField > 0 AndAlso CInt(c.FromWhichTable) < 4 Order By c.SystemPositionOfField) _
                .ToArray()

        ' A formula that cannot be built is reported but does not stop the column build.
        Try
            CreateFormulas()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try


    End Sub

    ''' <summary>
    ''' lastIdx advances for each hidden field, so the next hidden field takes the following column.
    ''' </summary>
    Private Sub moveHiddenColumnToEnd(columnID As String, ByRef lastIdx As Integer)
        Dim cd As ColumnDefiner = VarCols(columnID)
        If cd.PositionOfField < 1 Then
            lastIdx += 1
            cd.SystemPositionOfField = lastIdx
        Else
            cd.SystemPositionOfField = -1
        End If
        VarCols(columnID) = cd

    End Sub

    Public Function ColDefOnPosition(colIdx As Integer) As ColumnDefiner
        Return Utility.ColDefOnPosition(VarCols, colIdx)
    End Function

    Public Function GetPositionOfColumn(columnID As String) As Integer
        Return VarCols(columnID).PositionOfField
    End Function

    Public ReadOnly Property InProgress As Boolean
        Get
            Return mInProgress
        End Get
    End Property

    Public Sub FormatCells()
        'needs to be initialized before being passed as referenced (ByRef) CategoryFlags only has OR semantica, so no need to deinitialize it
        Static _refToLastCategoryFlag As MelneRia.FormatCells.CategoryFlags = MelneRia.FormatCells.CategoryFlags.Number

        Try
            ' Covers the selected columns within the used range, minus the two header rows.
            Dim rng As IRange = RangeSelection.EntireColumn.Intersect(ActiveWorksheet.UsedRange).Subtract(ActiveWorksheet.Range(0, 0, 1, 0).EntireRow)
            Dim dialog As MelneRia.FormatCells.FormatCellsDialog = WbkViewUtility.GetFormatCellsDialog(rng, VarCols, _refToLastCategoryFlag, True)

            dialog.DisabledAlignmentCategory = ucFormatCellsAlignment.FormatDefinedFlags.Orientation 'Disable when Vertical Align is Top or Bottom
            With dialog
                If .ShowDialog = DialogResult.OK Then
                    ' The chosen category is kept in the Static variable and offered first next
                    ' time.
                    _refToLastCategoryFlag = .SelectedCategory
                    Dim outputFields As FormatCellsData = .OutputFields

                    Dim cmdl As New clCommandLauncher(Nothing)

                    cmdl.Workbookset = ActiveWorkbookSet
                    Try
                        UnProtectContents()
                        ' Formats go to whole columns. The header rows are then rewrapped and
                        ' recentred, and the settings are stored per column.
                        cmdl.ExcelFormatCells(rng.EntireColumn, outputFields)
                        ActiveWorksheet.Range("1:2").EntireRow.WrapText = True
                        ActiveWorksheet.Range("1:2").HorizontalAlignment = HAlign.Center
                        ActiveWorksheet.Range("1:2").VerticalAlignment = VAlign.Center

                        WbkViewColumns.FormatCellsStore(Me, VarCols, AddressOf ActiveArticleDatabase.SetColumnDefinition, Estimate.View.NotSet, outputFields, Nothing)
                    Finally
                        ProtectContents()
                    End Try

                End If
            End With
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads for a new language with rebuilt columns, keeping the filter, the sort column and the
    ''' active article's position.
    ''' </summary>
    Public Sub ReLoadArticles(lang As String)
        _langCode = lang
        LoadArticles(CurrentSortColumnValue, Scrolling.reader.FilterByColumnName, Scrolling.reader.FilterValues, SortedColumnID, True)
    End Sub

    Private Sub ColumnsSaveLayout() Implements IEditColumns.ColumnsSaveLayout
    End Sub

    Private Sub ColumnsLoadLayout() Implements IEditColumns.ColumnsLoadLayout
    End Sub

    ''' <summary>
    ''' Turns each visible field's formula into a template. Every [FieldID] of a visible field
    ''' becomes that field's column letters followed by {0}, so a field whose letters are D gives
    ''' D{0}, which FormatRange later fills with a row number. References to hidden fields stay as
    ''' written. Each result is converted to the current culture's formula format.
    ''' </summary>
    Private Sub CreateFormulas()
        Dim fa As String

        formulas = New Dictionary(Of String, String)()
        For Each fieldID As String In VarCols.Keys
            Dim col As ColumnDefiner = VarCols(fieldID)
            If col.PositionOfField < 1 Then Continue For
            fa = col.Formula
            If fa = "" Then Continue For

            For Each otherFieldID As String In VarCols.Keys
                Dim fp As Integer = VarCols(otherFieldID).PositionOfField
                If fp < 1 Then Continue For
                fa = fa.Replace("[" & otherFieldID & "]", QDAPI.Common.GetColumnAsLetters(fp) & "{0}")
            Next

            fa = QDAPI.Common.FormatFormulaToCurrentCulture(fa)
            formulas.Add(fieldID, fa)
        Next

    End Sub

    ''' <summary>
    ''' Raises the scroller's filter change as this view's own FilterChanged.
    ''' </summary>
    Private Sub Scrolling_FilterChanged(filterByColumnName As String, filterValue As String)
        RaiseEvent FilterChanged(filterByColumnName, filterValue)
    End Sub
End Class
