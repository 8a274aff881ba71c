' Moves planner data between the Gantt chart and Excel workbooks through SpreadsheetGear. Import
' reads the active worksheet of a chosen file. Row 0 names the columns, data starts at row 2, and
' row outline levels decide which rows become groups and which become tasks nested under them.
' Export writes the visible task-grid columns in the same layout: keys in row 0, captions in row
' 1, and each item on the row at its Tag plus 2. Import sets an undo point before changing the
' chart and returns to it on an outline error or any exception.
Imports Ixdaza.Gantt
Imports Ixdaza.CommonApi
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports IxbeTec
Imports LorsaTro.Common
Imports LorsaTro.Data

Namespace Quick_Devis.NET
Partial Public Class clPlanner
#Region "Common Declarations"



#End Region

#Region "Excel Import Export"


    ''' <summary>
    ''' Builds tasks and groups from a worksheet in one pass over its rows. A row is a group when
    ''' the row below it is exactly one outline level deeper, and a task otherwise. After the pass,
    ''' the chart rearranges rows, moves items and recalculates.
    ''' </summary>
    Public Sub ImportFromExcel()
        Dim sFileName As String = ""
        Try

            ' The dialog's result is not checked. A cancelled dialog leaves FileName empty, and
            ' the test below ends the import on that.
            Dim dlgOpen As New OpenFileDialog()

            dlgOpen.Title = "Open an excel file containing planner data"
            dlgOpen.Filter = My.Resources.XLS_XLSX_Filter
            dlgOpen.CheckFileExists = True
            dlgOpen.ShowDialog()

            If dlgOpen.FileName = "" Then Exit Sub
            sFileName = dlgOpen.FileName


            If IO.File.Exists(sFileName) Then
                ' Only the active worksheet is read. Errors from opening the workbook reach the
                ' outer Catch, before any undo point exists.
                Dim iWorkbook As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(sFileName)
                Dim iWorksheet As SpreadsheetGear.IWorksheet = iWorkbook.ActiveWorksheet

                ' Maps each recognised header text in row 0 to its column index. Header text must
                ' match exactly, unknown headers are ignored, and a missing header simply skips
                ' that field for every row.
                Dim ColNames As New Dictionary(Of String, Integer)

                ' A header that appears twice stops the import here, before the chart has been
                ' changed.
                For iCol As Integer = iWorksheet.UsedRange.Column To iWorksheet.UsedRange.Column + iWorksheet.UsedRange.ColumnCount - 1
                    Select Case iWorksheet.Cells(0, iCol).Text
                        Case "Text", "MyASAP", "StartDate", "EndDate", "Duration", "PercentDone", "Owner", "Key", "TaskType"
                            If Not ColNames.ContainsKey(iWorksheet.Cells(0, iCol).Text) Then
                                ColNames.Add(iWorksheet.Cells(0, iCol).Text, iCol)
                            Else
                                MsgBox(String.Format(My.Resources.DoubleColumn, iWorksheet.Cells(0, iCol).Text), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                Exit Sub
                            End If
                    End Select
                Next

                ' Rows 0 and 1 are headers, so row 2 must be a top-level row. The first group
                ' therefore fills Groups(1), which the nesting step reads from.
                If iWorksheet.Cells(2, 0).EntireRow.OutlineLevel > 1 Then
                    MsgBox(My.Resources.FirstRowMustHaveOutlineLevel1, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Exit Sub
                End If

                ' Everything from the undo point onward is inside this Try, so a failure can undo
                ' the rows already added.
                Try
                    UndoText = My.Resources.ImportFromExcel
                    Gantt1.HistorySetUndoPoint()
                    UndoText = ""
                    ' NewKeys collects every key in use so imported keys never duplicate existing
                    ' tasks, groups or resources. After replacing everything it starts with the
                    ' resource keys only.
                    Dim NewKeys As New List(Of String)

                    Dim nPositionOnScreen As Double = 0
                    ' Asks about replacing only when the chart already has tasks or groups. On an
                    ' empty chart, NewKeys starts with resource keys alone.
                    If Gantt1.Tasks.Count > 0 OrElse Gantt1.Groups.Count > 0 Then


                        If MsgBox(My.Resources.ReplaceAllExistingTasks, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.General_Question) = MsgBoxResult.Yes Then
                            Gantt1.Tasks.Clear(True)
                            Gantt1.Groups.Clear(True)
                        Else
                            ' When existing items are kept, their keys are reserved. Their highest
                            ' PositionOnScreen is also found so that new items are numbered after
                            ' them.
                            For Each task As TaskItem In Gantt1.Tasks
                                NewKeys.Add(task.Key)
                                ' The property is read only while the resource-shape display flag
                                ' is on. When the flag is off, nPositionOnScreen stays 0.
                                If estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.DisplayResourceShape) AndAlso task.GetProperty("PositionOnScreen") > nPositionOnScreen Then
                                    nPositionOnScreen = CType(task.GetProperty("PositionOnScreen"), Double)
                                End If
                            Next
                            For Each group As GroupItem In Gantt1.Groups
                                NewKeys.Add(group.Key)
                                If estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.DisplayResourceShape) AndAlso group.GetProperty("PositionOnScreen") > nPositionOnScreen Then
                                    nPositionOnScreen = CType(group.GetProperty("PositionOnScreen"), Double)
                                End If
                            Next
                        End If
                    End If
                    For Each res As ResourceItem In Gantt1.Resources
                        NewKeys.Add(res.Key)
                    Next


                    ' Holds the most recent group at each outline level, in slots 0 to 8. A row at
                    ' level L is attached to the group stored at L minus 1.
                    Dim Groups(8) As GroupItem

                    ' Numbering continues one above the highest existing value. For example, a
                    ' kept maximum of 4.0 gives new items " 5", " 6" and so on.
                    Dim IncPositionOnScreen As Integer = CInt(nPositionOnScreen) + 1
                    Dim min As Integer = 0
                    ' The loop runs from row 2 to UsedRange.RowCount minus 1. Each row is compared
                    ' with the row below it, so the last row is compared with the first row after
                    ' the used range.
                    For iRow As Integer = 2 To iWorksheet.UsedRange.RowCount - 1
                        Dim isTask As Boolean = False
                        Dim BaseItem As GanttItem = Nothing
                        Dim Task As TaskItem = Nothing
                        Dim Group As GroupItem = Nothing
                        ' Worked example with levels 1, 2, 2, 1 on rows 2 to 5. Row 2 becomes a
                        ' group in Groups(1). Rows 3 and 4 become tasks attached to Groups(1). Row
                        ' 5 is judged by its own level against the row after it.
                        If iWorksheet.Cells(iRow, 0).EntireRow.OutlineLevel >= iWorksheet.Cells(iRow + 1, 0).EntireRow.OutlineLevel Then
                            isTask = True
                            Task = New TaskItem()
                            BaseItem = Task
                        ElseIf iWorksheet.Cells(iRow, 0).EntireRow.OutlineLevel = iWorksheet.Cells(iRow + 1, 0).EntireRow.OutlineLevel - 1 Then
                            Group = New GroupItem()
                            Groups(iWorksheet.Cells(iRow, 0).EntireRow.OutlineLevel) = Group
                            BaseItem = Group
                        Else
                            ' A jump of two or more levels down is rejected. iRow plus 1 turns the
                            ' zero-based row into the row number shown in Excel. All items added
                            ' so far are undone through the undo point.
                            MsgBox(String.Format(My.Resources.InvalidOutlineAtRow, iRow + 1), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                            clUndo.Undo()
                            Exit Sub
                        End If

                        Dim iCol As Integer

                        ' A sheet key is used only when it is non-empty and not already taken by
                        ' an existing or earlier imported item, and IsAlphaNumeric does not return
                        ' 1. Otherwise the item keeps the key it was created with.
                        If ColNames.ContainsKey("Key") Then
                            iCol = ColNames.Item("Key")
                            If iWorksheet.Cells(iRow, iCol).Text <> "" Then
                                If Not NewKeys.Contains(iWorksheet.Cells(iRow, iCol).Text) Then
                                    If QDAPI.Common.IsAlphaNumeric(iWorksheet.Cells(iRow, iCol).Text, False, False, True) <> 1 Then
                                        BaseItem.Key = iWorksheet.Cells(iRow, iCol).Text
                                        NewKeys.Add(BaseItem.Key)
                                    End If
                                End If
                            End If
                        End If

                        ' The position is stored as text with a leading space, followed by the
                        ' running counter.
                        If estimate.DisplayOptions.GetFlag(QDAPI.clDisplayOptions.FL.DisplayResourceShape) Then
                            BaseItem.SetProperty("PositionOnScreen", " " & IncPositionOnScreen)
                            IncPositionOnScreen += 1
                        End If

                        ' The key and PositionOnScreen are applied before the item is added to the
                        ' chart. Text, dates and the remaining fields are set afterwards.
                        If isTask Then
                            Gantt1.AddTask(Task)
                        Else
                            Gantt1.AddGroup(Group)
                        End If

                        If ColNames.ContainsKey("Text") Then
                            iCol = ColNames.Item("Text")
                            BaseItem.Text = iWorksheet.Cells(iRow, iCol).Text

                        End If
                        If isTask Then
                            ' Task-type cells are compared with the invariant-culture resource
                            ' strings, so the sheet must hold that exact text. Any other value, or
                            ' a missing column, gives Gantt1.DefaultTaskType.
                            If ColNames.ContainsKey("TaskType") Then
                                iCol = ColNames.Item("TaskType")
                                Dim TaskType As String = iWorksheet.Cells(iRow, iCol).Text
                                If TaskType = My.Resources.ResourceManager.GetString("Fixed_Duration", Globalization.CultureInfo.InvariantCulture) Then
                                    Task.TaskType = TaskItem.TaskTypes.FixedDuration
                                ElseIf TaskType = My.Resources.ResourceManager.GetString("Fixed_Units", Globalization.CultureInfo.InvariantCulture) Then
                                    Task.TaskType = TaskItem.TaskTypes.FixedUnits
                                    ' When WhichVersion returns less than 40, Fixed Units and
                                    ' Fixed Work both fall back to Fixed Duration.
                                    If LicenseVersion.WhichVersion() < 40 Then
                                        Task.TaskType = TaskItem.TaskTypes.FixedDuration
                                    End If
                                ElseIf TaskType = My.Resources.ResourceManager.GetString("Fixed_Work", Globalization.CultureInfo.InvariantCulture) Then
                                    Task.TaskType = TaskItem.TaskTypes.FixedWork
                                    If LicenseVersion.WhichVersion() < 40 Then
                                        Task.TaskType = TaskItem.TaskTypes.FixedDuration
                                    End If
                                ElseIf TaskType = My.Resources.ResourceManager.GetString("Static_Task", Globalization.CultureInfo.InvariantCulture) Then
                                    Task.TaskType = TaskItem.TaskTypes.Static
                                ElseIf TaskType = My.Resources.ResourceManager.GetString("Hammock_Task", Globalization.CultureInfo.InvariantCulture) Then
                                    ' Hammock rows are imported as Static tasks. They are counted
                                    ' in min so that one warning with the count can be shown after
                                    ' the loop.
                                    Task.TaskType = TaskItem.TaskTypes.Static
                                    min += 1
                                Else
                                    Task.TaskType = Gantt1.DefaultTaskType

                                End If
                            Else
                                Task.TaskType = Gantt1.DefaultTaskType

                            End If
                            ' StartDate plus Duration takes precedence over StartDate plus
                            ' EndDate. When neither pair is present, the task gets the current
                            ' time and 10 days.
                            If ColNames.ContainsKey("StartDate") AndAlso ColNames.ContainsKey("Duration") Then
                                Dim iCol1 As Integer = ColNames.Item("StartDate")
                                Dim sd As New Date
                                Try
                                    ' The start cell must hold an OLE Automation date number. Any
                                    ' failure in this block, including while reading the duration,
                                    ' resets the task to Now and 10 days.
                                    sd = Date.FromOADate(CType(iWorksheet.Cells(iRow, iCol1).Value, Double))
                                    Task.StartDate = sd
                                    Dim iCol2 As Integer = ColNames.Item("Duration")
                                    ' A numeric duration counts in days, and 0 makes the task a
                                    ' milestone. For example, a cell value of 2.5 gives a duration
                                    ' of 2.5 days.
                                    If IsNumeric(iWorksheet.Cells(iRow, iCol2).Value) Then
                                        If iWorksheet.Cells(iRow, iCol2).Value = 0 Then
                                            Task.IsMilestone = True
                                        Else
                                            Task.Duration = TimeSpan.FromDays(iWorksheet.Cells(iRow, iCol2).Value)
                                            Task.DurationType = TaskItem.DurationTypes.Days
                                        End If
                                    Else
                                        ' Text durations are split on spaces, and each chunk is
                                        ' read by its last letter: d for days, h for hours, m for
                                        ' minutes. For example, "2d 4h 30m" gives 2 + 4/24 +
                                        ' 30/1440 = 2.1875 days with DurationType Days. "6h" gives
                                        ' 0.25 days with PureHours.
                                        If iWorksheet.Cells(iRow, iCol2).Text <> "" Then
                                            Dim Chunks() As String = iWorksheet.Cells(iRow, iCol2).Text.Split(" ")
                                            Dim bDays As Boolean = False
                                            Dim dDays As Double = 0
                                            ' Chunks with a non-numeric prefix or any other ending
                                            ' add nothing. Text such as "abc" therefore yields a
                                            ' zero duration of type PureHours.
                                            For Each Chunk As String In Chunks
                                                Chunk = Chunk.Trim.ToLower
                                                If Chunk.EndsWith("d") Then
                                                    bDays = True
                                                    If IsNumeric(Chunk.TrimEnd("d")) Then
                                                        dDays += CType(Chunk.TrimEnd("d"), Double)
                                                    End If
                                                End If
                                                If Chunk.EndsWith("h") Then
                                                    If IsNumeric(Chunk.TrimEnd("h")) Then
                                                        dDays += CType(Chunk.TrimEnd("h"), Double) / 24
                                                    End If
                                                End If
                                                If Chunk.EndsWith("m") Then
                                                    If IsNumeric(Chunk.TrimEnd("m")) Then
                                                        dDays += CType(Chunk.TrimEnd("m"), Double) / 24 / 60
                                                    End If
                                                End If
                                            Next
                                            ' The Days type is chosen only when at least one chunk
                                            ' ends in d, even if that chunk's number could not be
                                            ' read.
                                            If bDays = True Then
                                                Task.DurationType = TaskItem.DurationTypes.Days
                                            Else
                                                Task.DurationType = TaskItem.DurationTypes.PureHours
                                            End If
                                            Task.Duration = TimeSpan.FromDays(dDays)
                                        Else
                                            ' An empty duration cell makes the task a milestone.
                                            Task.IsMilestone = True
                                        End If
                                    End If

                                Catch ex As Exception
                                    Task.StartDate = Now
                                    Task.Duration = TimeSpan.FromDays(10)
                                End Try
                            ElseIf ColNames.ContainsKey("StartDate") AndAlso ColNames.ContainsKey("EndDate") Then
                                ' In this branch the start must convert, or the task falls back to
                                ' Now and 10 days. An end that fails to convert keeps the start
                                ' and sets 10 days.
                                Dim iCol1 As Integer = ColNames.Item("StartDate")
                                Dim iCol2 As Integer = ColNames.Item("EndDate")
                                Dim sd As New Date
                                Dim ed As New Date
                                Try
                                    sd = Date.FromOADate(CType(iWorksheet.Cells(iRow, iCol1).Value, Double))
                                    Task.StartDate = sd
                                    Try
                                        ' An empty end cell, or an end equal to the start, makes
                                        ' the task a milestone.
                                        If iWorksheet.Cells(iRow, iCol2).Value Is Nothing Then
                                            Task.IsMilestone = True
                                        Else
                                            ed = Date.FromOADate(CType(iWorksheet.Cells(iRow, iCol2).Value, Double))
                                            Task.EndDate = ed
                                            If Task.EndDate = Task.StartDate Then
                                                Task.IsMilestone = True
                                            End If
                                        End If
                                    Catch ex As Exception
                                        Task.Duration = TimeSpan.FromDays(10)
                                    End Try
                                Catch ex As Exception
                                    Task.StartDate = Now
                                    Task.Duration = TimeSpan.FromDays(10)
                                End Try
                            Else
                                Task.StartDate = Now
                                Task.Duration = TimeSpan.FromDays(10)
                            End If

                            If ColNames.ContainsKey("MyASAP") Then
                                iCol = ColNames.Item("MyASAP")
                                ' Only a lowercase "x" sets ASAP. Any other value leaves the
                                ' task's default.
                                If iWorksheet.Cells(iRow, iCol).Text = "x" Then
                                    Task.ASAP = True
                                End If
                            End If

                            If ColNames.ContainsKey("PercentDone") Then
                                iCol = ColNames.Item("PercentDone")
                                ' The raw cell value is assigned. A cell shown as 50% under the
                                ' export's 0% format therefore carries 0.5.
                                If IsNumeric(iWorksheet.Cells(iRow, iCol).Value) Then
                                    Task.PercentDone = iWorksheet.Cells(iRow, iCol).Value
                                End If
                            End If
                            ' Runs after every task field has been set, so GanttToProperties
                            ' receives the recalculated values.
                            Task.Recalculate(False)
                            QDAPI.Common.GanttToProperties(Task)
                        End If

                        ' Owner applies to both tasks and groups, and is written only when the
                        ' cell is non-empty.
                        If ColNames.ContainsKey("Owner") Then
                            iCol = ColNames.Item("Owner")
                            If iWorksheet.Cells(iRow, iCol).Text <> "" Then
                                BaseItem.SetProperty("Owner", iWorksheet.Cells(iRow, iCol).Text)
                            End If
                        End If

                        ' Top-level rows stay unparented. Deeper rows join the latest group one
                        ' level up, whichever of the loop's earlier rows created it.
                        If iWorksheet.Cells(iRow, 0).EntireRow.OutlineLevel > 1 Then
                            Groups(iWorksheet.Cells(iRow, 0).EntireRow.OutlineLevel - 1).AddChild(BaseItem)
                        End If
                    Next
                    ' Rows, positions and schedules are refreshed once for the whole import, not
                    ' after each item.
                    Gantt1.AutoArrangeRows()
                    Gantt1.AutoMoveItems()
                    Gantt1.RecalculateTasks()

                    ' Shows the hammock count in a single warning after the import has finished.
                    If min > 0 Then
                        MsgBox(String.Format(My.Resources.HammockTasksNoImport, min, vbNewLine), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    End If
                Catch ex As Exception
                    ' Any failure inside the import goes to clUndo.Undo, after the undo point set
                    ' before the first change, and is then reported.
                    clUndo.Undo()
                    MyError(ex, True)
                End Try

            End If

        Catch ex As Exception
            ' Reports errors raised before the undo point, such as a file that cannot be opened.
            ' Nothing has changed in the chart at that stage.
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the visible task-grid columns to a new workbook and opens it. Each column's cells are
    ''' filled by looping over every group and task. The column and item data then go to
    ''' FillOutLine.
    ''' </summary>
    Public Sub ExportToExcel()

        ' The workbook is created with the application's current culture.
        Dim wk As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(Application.CurrentCulture)
        Dim ws As SpreadsheetGear.IWorksheet = wk.ActiveWorksheet
        wk.WorkbookSet.BackgroundCalculation = False
        ' These two maps are passed to every FillValue call and then to FillOutLine, which reads
        ' whatever the fills recorded.
        Dim TaskStartColByTaskBaseItem As New Dictionary(Of GanttItem, Integer)
        Dim TaskEndColByTaskBaseItem As New Dictionary(Of GanttItem, Integer)

        Try
            Dim iCol As Integer = 0

            ' iCol counts only the columns actually written. Skipped keys do not leave a gap in
            ' the sheet.
            For Each Column As GanttDataColumn In GanttDataGrid1.TaskColumns
                If Column.Visible AndAlso Column.Key <> "Icons" Then
                    Select Case Column.Key
                        ' PositionOnScreen, Icons, StartTime and EndTime are never exported. The
                        ' other listed keys fall through to the shared header and fill code below.
                        Case "PositionOnScreen"
                            Continue For
                        Case "Text"
                        Case "Icons"
                            Continue For
                        Case "MyASAP"
                        Case "StartDate"
                            ' Day granularity gets a date-only format, and any other granularity
                            ' gets a date-and-time format. The format is set on the whole column.
                            Select Case Gantt1.Granularity
                                Case Granularities.Day
                                    ws.Cells(0, iCol).EntireColumn.NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(FieldFormat.DateTime, "ShortDate")
                                Case Else
                                    ws.Cells(0, iCol).EntireColumn.NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(FieldFormat.DateTime, "ShortDateShortTime")
                            End Select
                        Case "EndDate"
                            Select Case Gantt1.Granularity
                                Case Granularities.Day
                                    ws.Cells(0, iCol).EntireColumn.NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(FieldFormat.DateTime, "ShortDate")
                                Case Else
                                    ws.Cells(0, iCol).EntireColumn.NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(FieldFormat.DateTime, "ShortDateShortTime")
                            End Select
                        Case "StartTime"
                            Continue For
                        Case "EndTime"
                            Continue For
                        Case "Duration"
                        Case "PercentDone"
                            ' Percent cells use a 0% format. A stored 0.5 therefore displays as
                            ' 50% and imports back as 0.5.
                            ws.Cells(0, iCol).EntireColumn.NumberFormat = "0%"
                        Case "Owner"
                        Case "Key"
                        Case "MyDuration"
                        Case "TaskType"
                        Case "Milestone"
                    End Select
                    ' Row 0 holds the column key that import matches against, and row 1 holds the
                    ' readable caption.
                    ws.Cells(0, iCol).Value = Column.Key
                    ws.Cells(1, iCol).Value = Column.Caption

                    Select Case Column.TextAlignment
                        Case StringAlignment.Near
                            ws.Cells(0, iCol).EntireColumn.HorizontalAlignment = SpreadsheetGear.HAlign.Left
                        Case StringAlignment.Far
                            ws.Cells(0, iCol).EntireColumn.HorizontalAlignment = SpreadsheetGear.HAlign.Right
                        Case StringAlignment.Center
                            ws.Cells(0, iCol).EntireColumn.HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    End Select

                    For Each group As GroupItem In Gantt1.Groups
                        ' An item's row is its Tag plus 2, so a Tag of 0 lands on the first row
                        ' below the two header rows.
                        Dim i As Integer = group.Tag + 2
                        ws.Cells(i, 0).EntireRow.Font.Bold = True
                        ws.Cells(i, 0).EntireRow.Font.Italic = True
                        FillValue(ws, i, iCol, Column.Key, group, TaskStartColByTaskBaseItem, TaskEndColByTaskBaseItem)

                    Next
                    ' Tasks are written after groups in each column. Both kinds use the same
                    ' Tag-to-row rule.
                    For Each task As TaskItem In Gantt1.Tasks
                        Dim i As Integer = task.Tag + 2
                        FillValue(ws, i, iCol, Column.Key, task, TaskStartColByTaskBaseItem, TaskEndColByTaskBaseItem)
                    Next
                    iCol += 1
                End If
            Next

            ' AutoFit runs after every column is filled so that widths match the written values.
            ws.UsedRange.EntireColumn.AutoFit()
            ws.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
            ' The first two sheet rows, keys and captions, get a grey, bold and centred header
            ' style, limited to the used columns.
            ws.UsedRange.Intersect(ws.Cells("1:2").EntireRow).Interior.Color = SpreadsheetGear.Colors.LightGray
            ws.UsedRange.Intersect(ws.Cells("1:2").EntireRow).Font.Bold = True
            ws.UsedRange.Intersect(ws.Cells("1:2").EntireRow).HorizontalAlignment = SpreadsheetGear.HAlign.Center

            ' Runs after all values are written, using the maps collected by FillValue.
            FillOutLine(TaskStartColByTaskBaseItem, TaskEndColByTaskBaseItem, ws)

            Dim iCol1 As Integer = ws.UsedRange.Column
            Dim iCol2 As Integer = ws.UsedRange.ColumnCount - 1

            ' Each column is widened by 10 percent after AutoFit. For example, a fitted width of
            ' 20 becomes 22.
            For iCol0 As Integer = iCol1 To iCol2
                With ws.Cells(0, iCol0).EntireColumn
                    .ColumnWidth = .ColumnWidth * 1.1
                End With
            Next

            ' The workbook is saved as an xlsx temp file. Process.Start then opens it with the
            ' program registered for that file type.
            Dim sFileName As String = estimate.MyAPI.GetQdvTempFileName(".xlsx", "QDVtemp_", False)
            wk.SaveAs(sFileName, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            Process.Start(sFileName)

        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub


#End Region

End Class
End Namespace
