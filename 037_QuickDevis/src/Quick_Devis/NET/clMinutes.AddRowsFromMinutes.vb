' Builds the minutes worksheet view of an estimate in windows of tasks and keeps that window
' moving as the user scrolls. AddRowsFromMinutes reads the BoQ tasks of the current progress
' statement in screen order, starting from a given task. It writes header, minute-line and total
' rows into the sheet, registers each task in TasksLoaded and records TaskindexBottom.
' ExtendVisibleRangeIfNeeded watches the selected row and calls AdaptRange, which only moves
' TaskIndexTop or TaskindexBottom by about one and a half screens of rows and then leaves
' RepaintView to rebuild the sheet. Shared fields such as LastRow, RowsOnScreen and the Stored
' article cache carry state between calls.
Option Strict Off
Option Explicit On

Imports QDAPI
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports MelneRia
Imports LorsaTro.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports GemBox.Spreadsheet


Namespace Quick_Devis.NET
Partial Public Class clMinutes
    Implements IEditColumns

#Region "Members Declarations"

#End Region

#Region "Methods"
    ''' <summary>
    ''' Writes rows into the sheet from Startrow onward, returns how many were written and adds that
    ''' count to LastRow. About max(40, RowsOnScreen) × 1.5 rows are produced. When MustHaveTask is
    ''' given, that limit is suspended until that task has been written, so the window reaches it.
    ''' When UseNomenclaturesPos is set, the cell of the position stored in CurrentEnvironment is
    ''' selected and scrolled into view.
    ''' </summary>
    Private Function AddRowsFromMinutes(ByVal taskindex As String, ByVal Startrow As Integer, ByVal MustHaveTask As String,
                                        ByVal UseNomenclaturesPos As Boolean, Optional ByVal ArticleName As String = "") As Integer
        Dim NumberOfRows As Integer = 0
        Dim TaskRow As Integer
        Dim FirstTaskRow As Integer = Startrow
        Dim WaitingForTask As Boolean = True
        AlreadySelected = False
        Performancetest = False
        Dim n As Integer = 0
        Dim ti As New QDAPI.Estimate.TaskInfo()
        Dim PosOnScreen As String = "1"
        ' If the task can't be resolved, PosOnScreen keeps "1", so the query starts from that
        ' screen position.
        Try
            estimate.GetTaskInfo(taskindex, ti)
            PosOnScreen = ti.PosOnScreen
        Catch ex As Exception

        End Try
        ' One dictionary per column name, keyed by row index. GetRowInfo fills it for each task
        ' and the inner loop reads it back as Colls(name)(i1).
        Dim Colls As Dictionary(Of String, Dictionary(Of Integer, Object)) = GetRelevantCols()

        ' Setting WaitingForTask to False switches off the row limit in the loop until
        ' MustHaveTask has been passed.
        If MustHaveTask <> "" Then
            WaitingForTask = False
        End If
        ' Example: RowsOnScreen 30 gives 40 × 1.5 = 60 rows, and RowsOnScreen 50 gives 75.
        n = CInt(Math.Max(40, RowsOnScreen) * 1.5)

        ' Selects the tasks at or after the start task's screen position, in screen order. The
        ' values are concatenated into the SQL text.
        Dim SelectString = "SELECT BOQHexIndex,BOQIsAMinute, BOQLinkedToParent, BoQTheTaskOwner FROM Boq " &
                " WHERE ProgressStatementItBelongs = " & estimate.ProgressStatement &
                " AND BOQPosOnScreen >= " & PosOnScreen &
                " order by BOQPosOnScreen"

        Dim mysqlr As SQLiteDataReader = estimate.GetReader(SelectString)
        Dim TaskIsParent As Boolean = False, LinkedTaskIsParent As Boolean = False
        Dim IsReadOnly As Boolean = False
        ' An empty result returns 0 before LastRow or FirstNonHeaderRow are touched.
        If mysqlr.HasRows = False Then
            mysqlr.Close()
            Return 0
        End If
        FirstNonHeaderRow = -1
        ' Stays True only when the reader runs out of rows. The closing total row after the loop
        ' depends on it.
        Dim AllTasksProcessed As Boolean = True
        While mysqlr.Read()
            ' The limit is checked before a task is read, so a task is never cut in half and the
            ' last task may push the count past n.
            If NumberOfRows >= n And WaitingForTask Then
                AllTasksProcessed = False
                Exit While
            End If
            Dim taskid As String = mysqlr.GetString(mysqlr.GetOrdinal("BoQHexIndex"))
            Dim IsaMinute As Boolean = (mysqlr.GetDouble(mysqlr.GetOrdinal("BOQIsAMinute")) <> 0)
            Dim ParentTask As String = mysqlr.GetString(mysqlr.GetOrdinal("BOQLinkedToParent"))
            Dim TheOwner As String = mysqlr.GetString(mysqlr.GetOrdinal("BoQTheTaskOwner"))
            ' Base rule: when a user path is set, tasks owned outside that path are read-only. The
            ' prefix rules below override it.
            IsReadOnly = (estimate.UserPath <> "") AndAlso Not TheOwner.StartsWith(estimate.UserPath)
            ' Under transparency, "YYY" tasks follow CanEditDbOfEstimate and "ZZZ" tasks are
            ' read-only. Without transparency, every task not starting with "001" becomes
            ' editable.
            If estimate.UserPath <> "" Then
                If estimate.Transparency Then
                    If taskid.StartsWith("YYY") Then
                        If frmEstimate.CanEditDbOfEstimate Then
                            IsReadOnly = False
                        Else
                            IsReadOnly = True
                        End If
                    ElseIf taskid.StartsWith("ZZZ") Then
                        IsReadOnly = True
                    End If
                ElseIf Not taskid.StartsWith("001") Then
                    IsReadOnly = False
                End If
            End If
            TaskIsParent = False
            ' A task counts as linked when its parent differs from itself. CheckIfParent is only
            ' queried for minute tasks in Normal view.
            LinkedTaskIsParent = (ParentTask <> taskid)
            If ActualViewType = ViewType.Normal And IsaMinute Then
                TaskIsParent = estimate.CheckIfParent(taskid, 0)
            End If
            Dim bHasMinutesWbook As Boolean = False

            ' bHasMinutesWbook is False here, so this branch handles every non-minute task. Such a
            ' task gets a single header row only when MinutesShowAll is set.
            If Not IsaMinute OrElse
                (bHasMinutesWbook AndAlso taskid <> ParentTask) Then
                If MinutesShowAll OrElse (bHasMinutesWbook AndAlso taskid <> ParentTask) Then
                    'Vorherige nicht als Minuten angelegte Tasks
                    Cells.SetNumber(FirstTaskRow, ColLineNr, 0)
                    Cells.SetText(FirstTaskRow, ColTaskId, taskid)
                    TaskRow = FillTaskHeaderTaskRow(FirstTaskRow, False, True, taskid, ParentTask, TaskIsParent, LinkedTaskIsParent, IsReadOnly)
                    FirstTaskRow += TaskRow
                    NumberOfRows += TaskRow
                End If
            Else
                'est une minute
                Dim FirstLine As Integer = -1
                Dim SecondLine As Integer = -1
                ' In Database view the article's line range is cached in StoredArticleName,
                ' StoredFirstLineNr and StoredLastLineNr, so repeated calls for the same article
                ' skip the tree lookup. Other views clear the cache and pass -1 for both bounds.
                If ActualViewType = ViewType.Database AndAlso ArticleName <> "" Then
                    If StoredArticleName <> ArticleName Then
                        Dim hhh As String = ArticleName
                        estimate.DbaseTree.GetLineNrsFromArticleName(ArticleName, StoredFirstLineNr, StoredLastLineNr)
                        ' hhh keeps the requested name. When GetLineNrsFromArticleName replaced it
                        ' with the main database branch, the tree view is moved to that branch and
                        ' repainted.
                        If ArticleName = String.Concat("#Branch#", My.Resources.Resources.DbaseMain) AndAlso ArticleName <> hhh Then
                            frmEstimate.WantedArticleInDatabaseView = (String.Concat("#Branch#", My.Resources.Resources.DbaseMain))
                            frmEstimate.RepaintTreeView3()
                        End If
                        StoredArticleName = ArticleName
                    End If
                    FirstLine = StoredFirstLineNr
                    SecondLine = StoredLastLineNr
                Else
                    StoredArticleName = ""
                    StoredFirstLineNr = -1
                    StoredLastLineNr = -1
                End If

                ' Returns the number of lines of the task and fills Colls with their values.
                ' Grouping is requested only when the view isn't forced to always-expanded.
                TaskRow = estimate.GetRowInfo(taskid, FirstLine, SecondLine,
                                               Colls,
                                               (Not frmEstimate.ShowAlwaysExpanded) AndAlso MinutesGrouped, False,
                                               frmEstimate.ShowAlwaysExpanded, True, QDAPI.Estimate.KindAndNames.None, False,
                                               0, False, True, False
                                               )

                Dim myftd As Dictionary(Of Integer, List(Of String)) = estimate.GetReturnColumnIds(ParentTask, -1, -1, False)

                ' Set from the first minute task only, and moved past the task header row when
                ' that row is shown.
                If FirstNonHeaderRow = -1 Then
                    FirstNonHeaderRow = FirstTaskRow
                    If MinutesShowFirstRow Then
                        FirstNonHeaderRow += 1
                    End If
                End If

                Dim DesiredTask As String = frmEstimate.CurrentEnvironment.taskindex
                Dim DesiredNomenclature As Integer = frmEstimate.CurrentEnvironment.linenumber
                Dim DesiredRowId As Long = frmEstimate.CurrentEnvironment.RowID
                ' A set row id takes precedence over the plain row id. In Database view the task
                ' and line are then resolved from that id.
                If frmEstimate.CurrentEnvironment.RowIdOfSet > 0 Then
                    DesiredRowId = frmEstimate.CurrentEnvironment.RowIdOfSet
                End If


                Dim TargetRow As Integer = 0
                If ActualViewType = ViewType.Database Then
                    estimate.GetTaskAndLineNr(DesiredRowId, DesiredTask, DesiredNomenclature)
                End If


                Dim TaskInMinutesAlreadyFound As Boolean = False
                ' Line number 0 is the task's own line: it becomes a header row when shown, and it
                ' registers the task. Every other line becomes one body row in the sheet.
                For i1 = 0 To TaskRow - 1
                    Dim LineNr As Integer = CInt(Colls("LineNumber")(i1))
                    Dim RowId As Long = CLng(Colls("RowID")(i1))

                    If LineNr <> 0 OrElse MinutesShowFirstRow Then
                        AddRow(i1, Colls, FirstTaskRow, False, myftd, TaskIsParent, LinkedTaskIsParent, IsReadOnly)
                    End If

                    Dim RowAdded As Integer = 0

                    If LineNr = 0 Then
                        If MinutesShowFirstRow Then
                            RowAdded = FillTaskHeaderTaskRow(FirstTaskRow, False, False, taskid, ParentTask, TaskIsParent, LinkedTaskIsParent, IsReadOnly)

                            ' The dictionary indexer needs the task to be registered already,
                            ' which is expected of FillTaskHeaderTaskRow.
                            TasksLoaded(taskid).HasMinutesWbook = (Colls("EmbeddedExcel")(i1) = "x")
                            TasksLoaded(taskid).nrOfBodyRows = TaskRow - 1

                            FirstTaskRow += RowAdded
                            NumberOfRows += RowAdded
                        Else
                            ' Without a visible header, the task is registered with zero header
                            ' rows and points at its first body row. nrOfBodyRows excludes the
                            ' line-0 entry.
                            If Not TasksLoaded.ContainsKey(taskid) Then
                                Dim infi As New LoadedTaskInfo With {.row = FirstTaskRow, .nrRowsInHeader = RowAdded, .nrOfBodyRows = TaskRow - 1,
                        .ParentTask = ParentTask, .IsBranch = False, .HasMinutesWbook = (Colls("EmbeddedExcel")(i1) = "x"), .WBSHeaderFields = GetWBSValues(taskid)}
                                TasksLoaded.Add(taskid, infi)
                            End If
                        End If
                        If estimate.GanttFeature = QDAPI.Estimate.EGantt.EntirelyGanttBased Then
                            If Colls.ContainsKey("TaskInGantt") Then
                                TasksLoaded(taskid).TaskInGantt = CStr(Colls("TaskInGantt")(i1))
                            End If
                        End If
                    Else
                        ' Covers tasks whose first returned line isn't 0, so those are also
                        ' registered in TasksLoaded.
                        If i1 = 0 AndAlso Not TasksLoaded.ContainsKey(taskid) Then
                            Dim infi As New LoadedTaskInfo With {.row = FirstTaskRow, .nrRowsInHeader = RowAdded, .nrOfBodyRows = TaskRow - 1,
                        .ParentTask = ParentTask, .IsBranch = False, .TaskInGantt = ""}
                            TasksLoaded.Add(taskid, infi)
                        End If

                        If UseNomenclaturesPos AndAlso DesiredTask = taskid Then
                            If TaskInMinutesAlreadyFound AndAlso LineNr <> 100000 Then
                                TaskInMinutesAlreadyFound = False
                            End If
                            If TaskInMinutesAlreadyFound AndAlso DesiredRowId = RowId Then
                                TargetRow = FirstTaskRow
                                If frmEstimate.CurrentEnvironment.RowIdOfSet > 0 Then
                                    TargetRow += frmEstimate.CurrentEnvironment.PositionInSet
                                End If
                                TaskInMinutesAlreadyFound = False
                            End If
                            If DesiredNomenclature = LineNr Then
                                TargetRow = FirstTaskRow
                                If frmEstimate.CurrentEnvironment.RowIdOfSet > 0 Then
                                    TargetRow += frmEstimate.CurrentEnvironment.PositionInSet
                                End If
                                TaskInMinutesAlreadyFound = True
                            End If
                        End If
                        FirstTaskRow += 1
                        NumberOfRows += 1
                    End If
                Next
                ' The column is the wanted column when it is a variable column placed before
                ' FirstSysCol, otherwise the first visible column. Both quantity variants map to
                ' the plain Quantity column.
                If TargetRow > 0 Then
                    Dim myindex As Object = 1
                    Dim myVarCol = frmEstimate.CurrentEnvironment.HardColumn

                    If myVarCol = "QuantityInOptions" OrElse myVarCol = "QuantityInMinutes" Then
                        myVarCol = "Quantity"
                    End If

                    If myVarCol IsNot Nothing AndAlso VarColsMinutes.ContainsKey(myVarCol) Then
                        Dim ColDef As QDAPI.ColumnDefiner = VarColsMinutes(myVarCol)
                        If ColDef.PositionOfField > 0 And ColDef.PositionOfField < FirstSysCol Then
                            myindex = ColDef.PositionOfField
                        End If
                    End If

                    ' myindex is an Object, so this comparison is loose under Option Strict Off.
                    ' When every column is hidden, the loop leaves myindex at Maxcol + 1.
                    If myindex = 1 Then
                        For myindex = 1 To Maxcol
                            If Not wsheet.Cells(TargetRow, CInt(myindex)).EntireColumn.Hidden Then
                                Exit For
                            End If
                        Next
                    End If
                    wbView.RangeSelection = wsheet.Cells(TargetRow, CInt(myindex))
                    ActualTaskIndex = DesiredTask
                    AlreadySelected = True
                    wsheet.WindowInfo.Panes(3).ScrollColumn = 1
                    AdaptHorizontalScrollPos()
                    ' Scrolls so the selected row sits near mid-screen, never above row 2.
                    ' Example: active row 100 with 40 rows on screen gives scroll row 80.
                    wsheet.WindowInfo.Panes(3).ScrollRow = CInt(Math.Max(2, (wbView.ActiveCell.Row - (RowsOnScreen / 2))))
                End If
                ' TaskindexBottom ends as the last task written, and AdaptRange continues from it.
                TaskindexBottom = taskid
                ' Once MustHaveTask has been written, the row limit applies again.
                If MustHaveTask = taskid Then
                    WaitingForTask = True
                End If
                ' Database view shows a single minute task, and Hat view below also stops after
                ' one task.
                If ActualViewType = ViewType.Database Then
                    Exit While
                End If

                ' After a task whose last written row is a minute line, a total row (line number
                ' -1) follows if totals are shown. Otherwise the next row gets a thin black bottom
                ' border as a separator.
                If FirstTaskRow > Startrow Then
                    If GetLineNr(FirstTaskRow - 1) > 0 Then
                        If MinutesShowTotal Then
                            'probably row should stay open
                            Cells.SetNumber(FirstTaskRow, ColLineNr, -1)
                            FillTaskHeaderTotalRow(FirstTaskRow, TaskIsParent, LinkedTaskIsParent, False, False, IsReadOnly)
                            FirstTaskRow += 1
                            NumberOfRows += 1
                        Else
                            With wsheet.Cells(FirstTaskRow, 1, FirstTaskRow, Maxcol).Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                                .Color = SpreadsheetGear.Colors.Black
                                .LineStyle = SpreadsheetGear.LineStyle.Continuous
                                .Weight = SpreadsheetGear.BorderWeight.Thin
                            End With
                        End If
                    End If
                End If
                If ActualViewType = ViewType.Hat Then
                    Exit While
                End If
            End If
        End While
        mysqlr.Close()

        ' When the loop ran out of tasks, a closing total row is added in Database view or when
        ' per-task totals are hidden. Its call differs from the per-task total only by passing
        ' True as the fifth argument.
        If AllTasksProcessed And (ActualViewType = ViewType.Database OrElse Not MinutesShowTotal) Then
            Cells.SetNumber(FirstTaskRow, ColLineNr, -1)
            FillTaskHeaderTotalRow(FirstTaskRow, TaskIsParent, LinkedTaskIsParent, False, True, IsReadOnly)
            FirstTaskRow += 1
            NumberOfRows += 1
        End If

        ' LastRow accumulates across calls.
        LastRow += NumberOfRows

        Invalidated = False
        Return NumberOfRows
    End Function
    ''' <summary>
    ''' Writes no sheet rows: it moves TaskIndexTop (AddOnTop) or TaskindexBottom (AddOnBottom) by
    ''' about max(40, RowsOnScreen) × 1.5 rows of minute lines. It returns the count, which the
    ''' caller uses to decide on a repaint. With RemoveAtTopAndBottom, the opposite edge is also
    ''' pulled toward the visible area.
    ''' </summary>
    Private Function AdaptRange(ByVal Type As AddRowsType, ByVal RemoveAtTopAndBottom As Boolean) As Integer
        Dim mycommand As New SQLiteCommand("", estimate.EstimateConnection)

        Dim RowsAdded As Integer = 0
        Dim myTask As String = ""

        Dim myNewPos As New PositionInfo()
        Dim myn As Integer = 0
        If Type = AddRowsType.AddOnBottom Then
            myTask = TaskindexBottom
        ElseIf Type = AddRowsType.AddOnTop Then
            myTask = TaskIndexTop
        End If
        Dim ti As New QDAPI.Estimate.TaskInfo()
        ' The starting point is the current edge task's screen position, and neighbours are read
        ' strictly beyond it.
        estimate.GetTaskInfo(myTask, ti)
        Dim PosOnScreen As String = ti.PosOnScreen


        If Type = AddRowsType.AddOnBottom Then
            myn = CInt(Math.Max(40, RowsOnScreen) * 1.5)
            mycommand.CommandText = "SELECT m.taskindex, m.linenumber FROM Minutes m" &
                                    " INNER JOIN BoQ b ON m.TaskIndex = b.BOQHexIndex" &
                                    " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                    " AND BOQPosOnScreen > " & PosOnScreen &
                                    " order by BOQPosOnScreen,m.LineNumber"

        ElseIf Type = AddRowsType.AddOnTop Then
            myn = CInt(Math.Max(40, RowsOnScreen) * 1.5)
            If MinutesShowAll Then
                mycommand.CommandText = "SELECT b.BoQHexIndex as taskindex, m.linenumber FROM BoQ b" &
                                        " LEFT Join Minutes m ON m.TaskIndex = b.BOQHexIndex AND b.ProgressStatementItBelongs = m.ProgressStatementItBelongs" &
                                        " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND BOQPosOnScreen < " & PosOnScreen &
                                        " AND BOQPosOnScreen >= 0 order by BOQPosOnScreen desc,m.LineNumber desc"
            Else
                mycommand.CommandText = "SELECT m.taskindex, m.linenumber FROM Minutes m" &
                                        " INNER JOIN BoQ b ON m.TaskIndex = b.BOQHexIndex" &
                                        " WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                        " AND BOQPosOnScreen < " & PosOnScreen &
                                        " AND BOQPosOnScreen >= 0 order by BOQPosOnScreen desc,m.LineNumber desc"
            End If

        End If

        Dim myreader As New SQLiteDataAdapter(mycommand)
        Dim mytable As New DataTable
        myreader.Fill(mytable)
        mycommand.Dispose()

        For Each myrow As DataRow In mytable.Rows
            If (RowsAdded >= myn) AndAlso Type = AddRowsType.AddOnBottom AndAlso (myrow("Linenumber") = 0) Then
                Exit For
            End If
            If Not IsDBNull(myrow("LineNumber")) AndAlso myrow("LineNumber") = 0 Then
                RowsAdded += 1
            End If
            If Type = AddRowsType.AddOnTop Then
                ' Each row overwrites the edge task, so after the loop it names the farthest task
                ' reached.
                TaskIndexTop = CStr(myrow("taskindex"))
                If myNewPos.TaskToShow = "" Then
                    myNewPos.TaskToShow = CStr(myrow("taskindex"))
                    myNewPos.FirstLineToShow = If(IsDBNull(myrow("LineNumber")), 0, CInt(myrow("LineNumber")))
                    myNewPos.LastLineToShow = myNewPos.FirstLineToShow
                    myNewPos.ColumnToScroll = wsheet.WindowInfo.Panes(3).ScrollColumn
                    myNewPos.TaskToScroll = myNewPos.TaskToShow
                    myNewPos.LineToScroll = myNewPos.FirstLineToShow
                End If
            Else
                TaskindexBottom = CStr(myrow("taskindex"))
                If myNewPos.TaskToShow = "" Then
                    ' Captured once, on the first row, from the row below the active cell. It
                    ' falls back to the active row when that row carries no task, and it also
                    ' records the scroll column and scroll row.
                    myNewPos.TaskToShow = GetTaskId(wbView.ActiveCell.Row + 1)
                    myNewPos.FirstLineToShow = GetLineNrAndPosition(wbView.ActiveCell.Row + 1, myNewPos.FirstPositionToShow)
                    myNewPos.LastLineToShow = GetLineNrAndPosition(wbView.ActiveCell.Row + 1, myNewPos.LastPositionToShow)

                    If myNewPos.TaskToShow = "" Then
                        myNewPos.TaskToShow = GetTaskId(wbView.ActiveCell.Row)

                        myNewPos.FirstLineToShow = GetLineNrAndPosition(wbView.ActiveCell.Row, myNewPos.FirstPositionToShow)
                    End If


                    myNewPos.ColumnToScroll = wsheet.WindowInfo.Panes(3).ScrollColumn
                    myNewPos.TaskToScroll = GetTaskId(wsheet.WindowInfo.Panes(3).ScrollRow)

                    myNewPos.LineToScroll = GetLineNrAndPosition(wsheet.WindowInfo.Panes(3).ScrollRow, myNewPos.PositionToScroll)
                End If
            End If
            RowsAdded += 1
            If (RowsAdded >= myn) AndAlso Type = AddRowsType.AddOnTop AndAlso (IsDBNull(myrow("LineNumber")) OrElse (myrow("Linenumber") = 0)) Then
                Exit For
            End If
        Next

        If RemoveAtTopAndBottom Then
            If (Type = AddRowsType.AddOnBottom) And (wsheet.WindowInfo.Panes(3).ScrollRow > 3) And (RowsAdded > 0) Then
                'Es soll auch oberid etwas entfernt werden
                Dim i2 As Integer
                For i2 = 3 To wsheet.WindowInfo.Panes(3).ScrollRow
                    Dim myLineNumber As Integer = GetLineNr(i2)
                    If (myLineNumber = 0) OrElse ((myLineNumber = 1) AndAlso Not MinutesShowFirstRow) Then
                        TaskIndexTop = GetTaskId(i2)
                    End If
                Next
            End If
            ' After extending upward, if LastRow lies more than max(40, RowsOnScreen) below the
            ' scroll row, rows are scanned upward from LastRow to the scroll row plus 1.5 screens
            ' to find task ends.
            If (Type = AddRowsType.AddOnTop) And ((wsheet.WindowInfo.Panes(3).ScrollRow + Math.Max(40, RowsOnScreen)) < LastRow) And (RowsAdded > 0) Then
                'Count, how many Minute-Lines the last Task has:
                Dim BiggestLineNumber As Integer = 10000
                For i2 As Integer = LastRow To CInt(wsheet.WindowInfo.Panes(3).ScrollRow + (Math.Max(40, RowsOnScreen) * 1.5)) Step -1
                    Dim myLineNumber As Integer = GetLineNr(i2)
                    ' Lines numbered 100000 are ignored. A total row (-1) marks a task end;
                    ' without totals, a line number not lower than the one just below marks an
                    ' earlier task's last line. Example, reading upward: 3, 2, 1, then 5, where 5
                    ' belongs to a new task. The last assignment, nearest the cutoff, becomes
                    ' TaskindexBottom.
                    If myLineNumber <> 100000 Then
                        If myLineNumber = -1 OrElse (myLineNumber >= BiggestLineNumber AndAlso Not MinutesShowTotal) Then
                            TaskindexBottom = GetTaskId(i2)
                        End If
                        BiggestLineNumber = myLineNumber
                    End If
                Next
            End If
        End If


        Return RowsAdded
    End Function
    ''' <summary>
    ''' Acts only in Normal view. When the range's row is within max(40, RowsOnScreen) of LastRow,
    ''' the window is extended downward; on row 1 it is extended upward. The view is repainted if
    ''' anything was added. Example: LastRow 200 and RowsOnScreen 30 make rows above 160 extend
    ''' downward.
    ''' </summary>
    Private Function ExtendVisibleRangeIfNeeded(ByVal range As IRange, ByVal RemoveAtTopAndBottom As Boolean) As Integer
        Dim RowsAdded As Integer = 0
        If ActualViewType <> ViewType.Normal Then
            Return (0)
        End If
        If range.Row > (LastRow - (Math.Max(40, RowsOnScreen))) Or range.Row = 1 Then
            If range.Row = 1 Then
                RowsAdded = AdaptRange(AddRowsType.AddOnTop, RemoveAtTopAndBottom)
            Else
                RowsAdded = AdaptRange(AddRowsType.AddOnBottom, RemoveAtTopAndBottom)
            End If
            If RowsAdded > 0 Then
                RepaintView(False)
            End If
        End If
        Return RowsAdded
    End Function
    ''' <summary>
    ''' Divides the view height by the difference of the left coordinates returned for rows 2 and 3
    ''' in FirstVisiblecolumn. Without a view, or on any exception, the stored RowsOnScreen is
    ''' returned. RowHeight and Init are Static, so they keep their values across calls.
    ''' </summary>
    Private Function GetRowsOnScreen() As Integer
        Try
            If wbView Is Nothing Then
                Return RowsOnScreen
            End If
            Dim vheight As Integer = wbView.Height
            Static RowHeight As Double = 0
            Static Init As Boolean = False

            Dim top As Double
            Dim left As Double
            wbView.RangeToLocation(2, FirstVisiblecolumn, top, left, SpreadsheetGear.Controls.RangeLocationFlags.UseExactLocation)
            Dim nextTop As Double
            Dim nextLeft As Double
            wbView.RangeToLocation(3, FirstVisiblecolumn, nextTop, nextLeft, SpreadsheetGear.Controls.RangeLocationFlags.UseExactLocation)
            RowHeight = nextLeft - left
            Init = True

            Return CInt(vheight / RowHeight)
        Catch ex As Exception
            Return RowsOnScreen
        End Try

    End Function

#End Region

End Class
End Namespace
