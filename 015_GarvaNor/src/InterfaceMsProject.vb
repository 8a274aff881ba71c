' Exports a Gantt chart to a project XML file built with the MSProjectBridge object model, then
' lets the user copy that file elsewhere or open it in MS Project. BuildMSProjectFile runs the
' conversion: it creates calendars first when asked, walks every task and group by export position
' to build tasks, and then adds predecessor links in a second pass. Four class-level arrays carry
' state between these steps, each pairing a source key with the target object stored at the same
' index. The chart's view mode and expansion are changed during the walk and restored in a Finally
' block. ExportToMsProjectXML is the dialog-driven entry point.
Imports MSProjectBridge
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports KS.Gantt

Public Class InterfaceMsProject

    ''' <summary>
    ''' Source item keys indexed by export position x; GetProjectTaskUIDFromKsUID turns a key back
    ''' into the target UID x + 1. It is only valid during and after a BuildMSProjectFile call.
    ''' </summary>
    Dim TasksGuidsItems As String() = Nothing
    ''' <summary>
    ''' Target tasks stored at the same index as their key in TasksGuidsItems, so GetMyTaskByUID can
    ''' map a UID back to its Task.
    ''' </summary>
    Dim MyTasksInTarget As Task() = Nothing

    ''' <summary>
    ''' Calendar keys indexed by position in the chart's CalendarList, filled by CreateCalendars; a
    ''' skipped calendar leaves its slot Nothing.
    ''' </summary>
    Dim TasksGuidsCalendars As String() = Nothing
    ''' <summary>
    ''' Target calendars at the same index as their key in TasksGuidsCalendars, read when a task's
    ''' CalendarUID is set.
    ''' </summary>
    Dim CalendarsInTarget As Calendar() = Nothing

    Public Function BuildMSProjectFile(ByVal GanttViewToExport As Gantt, ByVal ExportCalendars As Boolean, ByVal ExportConstraints As Boolean, ByVal SetTaskAuto As Boolean, ByVal FileName As String, ByVal CollapsedGanttGroups As List(Of String), Optional ByRef ProgressBar As System.Windows.Forms.ProgressBar = Nothing) As String

        ' One progress step per calendar, one per item in each pass, plus one spare. Example: 3
        ' calendars, 10 tasks and 2 groups with both options on give 1 + 3 + 12 + 12 = 28.
        Dim TotalActions As Integer = 1
        If ExportCalendars Then TotalActions += GanttViewToExport.CalendarList.Count
        TotalActions += GanttViewToExport.Tasks.Count + GanttViewToExport.Groups.Count
        If ExportConstraints Then TotalActions += GanttViewToExport.Tasks.Count + GanttViewToExport.Groups.Count

        If Not IsNothing(ProgressBar) Then
            ProgressBar.Minimum = 0 'that's the default value we need to set according to our new requirement. 
            ProgressBar.Maximum = TotalActions
        End If

        'create the MS project XML 
        '#######################################################################################
        Dim MyProjects As New Project()

        'Project info 
        MyProjects.Author = ""
        MyProjects.Manager = ""
        MyProjects.Company = ""
        MyProjects.CreationDate = Now
        MyProjects.Subject = "Created by IXDAZA 7"
        MyProjects.Title = "Sample Project"
        MyProjects.WeekStartDay = 1
        MyProjects.DaysPerMonth = 20
        MyProjects.MinutesPerDay = 8 * 60
        MyProjects.MinutesPerWeek = 5 * 8 * 60

        'create calendars 
        If ExportCalendars Then CreateCalendars(ProgressBar, GanttViewToExport, MyProjects)

        'tasks 
        Dim DateStart As DateTime = Now
        Dim DateFinish As DateTime = Now
        Dim ThisTaskName As String = ""
        Dim IsAMilestone As Boolean = False
        Dim ThisTaskType As TaskItem.TaskTypes = 0

        Dim CurrentGanttItem As GanttItem = Nothing
        ' Both arrays hold every task and group, so each position x from the loops below has a
        ' slot.
        ReDim TasksGuidsItems(GanttViewToExport.Tasks.Count + GanttViewToExport.Groups.Count - 1)
        ReDim MyTasksInTarget(GanttViewToExport.Tasks.Count + GanttViewToExport.Groups.Count - 1)
        Dim CurrentGanttViewMode As Gantt.ViewModes = GanttViewToExport.ViewMode
        Dim ActualCollapsedGanttGroups As New List(Of String) 'copy of original collapsed groups since would expand it. 
        If Not IsNothing(CollapsedGanttGroups) Then
            ActualCollapsedGanttGroups = New List(Of String)(CollapsedGanttGroups)
        End If
        Try

            ' Project mode is switched to Tree and everything is expanded for the walk. The
            ' Finally block puts Project mode back and re-collapses the caller's groups, even on
            ' an early Return.
            If CurrentGanttViewMode = Gantt.ViewModes.Project Then
                GanttViewToExport.ViewMode = Gantt.ViewModes.Tree
            End If

            GanttViewToExport.ExpandAll()

            ' Each position x selects one item. First choice is a task whose Tag is numeric and
            ' equals x, then a group with such a Tag, and otherwise the item at row index x.
            ' Example: a task tagged "4" is exported as UID 5.
            For x As Integer = 0 To GanttViewToExport.Tasks.Count + GanttViewToExport.Groups.Count - 1
                If Not IsNothing(ProgressBar) Then IncrementProgressBar1(ProgressBar)

                CurrentGanttItem = Nothing

                'first loop to get a task. 
                For Each myBaseItem As TaskItem In GanttViewToExport.Tasks
                    If IsNumeric(myBaseItem.Tag) AndAlso myBaseItem.Tag = x Then
                        CurrentGanttItem = myBaseItem
                        Exit For
                    End If
                Next

                'if not found then go browse the group items 
                If IsNothing(CurrentGanttItem) Then
                    For Each myBaseItem As GroupItem In GanttViewToExport.Groups
                        If IsNumeric(myBaseItem.Tag) AndAlso myBaseItem.Tag = x Then
                            CurrentGanttItem = myBaseItem
                            Exit For
                        End If
                    Next
                End If

                'if still unknown 
                If IsNothing(CurrentGanttItem) Then
                    CurrentGanttItem = GanttViewToExport.ItemByRowIndex(x)
                End If

                ' The key is recorded before dependencies are resolved, so later lookups of this
                ' item by key return UID x + 1.
                TasksGuidsItems(x) = CurrentGanttItem.Key

                Dim IsGroup As Boolean = False
                If CurrentGanttItem.ItemType = GanttItemType.GroupItem Then IsGroup = True

                ' An item dated after the year 3000 stops the export and returns the resource
                ' message with the 1-based position. The Finally block still restores the view.
                If CurrentGanttItem.StartDate > CDate("#1/1/3000#") Or CurrentGanttItem.EndDate > CDate("#1/1/3000#") Then
                    Return String.Format(My.Resources.Resources.InvalidDate, x + 1.0)
                End If

                DateStart = CurrentGanttItem.StartDate
                DateFinish = CurrentGanttItem.EndDate
                Dim NumDaysDuration As Integer = CInt(CurrentGanttItem.DurationDays)
                ThisTaskName = CurrentGanttItem.Text

                'calculating the duration for the current instance 
                Dim DurationTimeSpan As TimeSpan = New TimeSpan
                ' Task duration is the working time between start and end under a calendar. The
                ' task's own calendar is used only when calendars are exported and the task has
                ' one; otherwise the chart default is used. Groups use the plain time difference.
                If IsGroup = False Then
                    Dim CurrTask As TaskItem = CurrentGanttItem
                    Dim CurrCalendar As Calendars.Calendar = GanttViewToExport.DefaultCalendar
                    If ExportCalendars AndAlso Not IsNothing(CurrTask.Calendar) Then
                        CurrCalendar = CurrTask.Calendar
                    End If

                    DurationTimeSpan = CurrCalendar.WorkingHoursInRange(DateStart, DateFinish)
                    IsAMilestone = CurrTask.IsMilestone
                    ThisTaskType = CurrTask.TaskType

                Else
                    DurationTimeSpan = DateFinish - DateStart
                    IsAMilestone = False
                    ThisTaskType = 3

                End If

                Dim MyTaskLocal As New Task() With {.Name = ThisTaskName}

                MyTaskLocal.Active = 1
                MyTaskLocal.Summary = CByte(If(IsGroup = True, 1, 0))
                ' Each handled task type maps to a target Type value; any other type value leaves
                ' Type at the Task's default.
                Select Case ThisTaskType
                    Case TaskItem.TaskTypes.Unassigned, TaskItem.TaskTypes.ConstraintBetween2Days
                        MyTaskLocal.Type = 1
                    Case TaskItem.TaskTypes.FixedDuration
                        MyTaskLocal.Type = 0
                    Case TaskItem.TaskTypes.FixedWork
                        MyTaskLocal.Type = 2
                End Select
                If Not IsAMilestone Then
                    'Task is not a milestone 
                    If ExportCalendars AndAlso Not IsGroup Then
                        ' A task with no calendar key is looked up under the fixed key below. The
                        ' returned index addresses CalendarsInTarget, which CreateCalendars filled
                        ' at the same positions as the key array.
                        Dim CalendarKeyToUse As String = CType(CurrentGanttItem, TaskItem).CalendarKey
                        If CalendarKeyToUse = "" Then CalendarKeyToUse = "00000000-0000-0000-0000-000000000000"
                        Dim CalendarNumInSystem As Integer = GetProjectCalendarUIDFromKsUID(CalendarKeyToUse)
                        MyTaskLocal.CalendarUID = CalendarsInTarget(CalendarNumInSystem).UID
                    End If

                Else
                    'Task is a milestone 
                    MyTaskLocal.Milestone = 1

                End If

                ' Tasks are manually scheduled unless SetTaskAuto is set; groups are always left
                ' automatic.
                If Not IsGroup Then
                    If SetTaskAuto Then MyTaskLocal.Manual = 0 Else MyTaskLocal.Manual = 1
                Else
                    MyTaskLocal.Manual = 0
                End If

                MyTaskLocal.Start = DateStart
                MyTaskLocal.Finish = DateFinish
                ' The manual start and finish take the string form of the values just assigned, so
                ' Start and Finish must be set first.
                MyTaskLocal.ManualStart = MyTaskLocal.StartString
                MyTaskLocal.ManualFinish = MyTaskLocal.FinishString

                ' This first Duration of 8 hours per weekday between start and finish is only used
                ' here. The branch below replaces it, and it is replaced again after that branch.
                Dim NoOfWeekDays = Utility.GetNoOfWeekDays(MyTaskLocal.Start, MyTaskLocal.Finish)
                MyTaskLocal.Duration = New TimeSpan(NoOfWeekDays * 8, 0, 0)
                MyTaskLocal.ManualDuration = MyTaskLocal.DurationString
                MyTaskLocal.OutlineLevel = GetOutlineLevel(CurrentGanttItem)
                MyTaskLocal.EarlyStart = DateStart
                MyTaskLocal.EarlyFinish = DateFinish
                MyTaskLocal.LateStart = DateStart
                MyTaskLocal.LateFinish = DateFinish
                MyTaskLocal.ConstraintType = 0

                ' ManualDuration keeps the string taken in this branch. For groups that string
                ' reflects a zero duration, even though Duration is reassigned below.
                If Not IsGroup Then
                    MyTaskLocal.Duration = DurationTimeSpan
                    MyTaskLocal.ActualDuration = DurationTimeSpan
                    MyTaskLocal.ManualDuration = MyTaskLocal.DurationString
                Else
                    MyTaskLocal.Duration = New TimeSpan(0, 0, 0)
                    MyTaskLocal.ActualDuration = New TimeSpan(0, 0, 0)
                    MyTaskLocal.ManualDuration = MyTaskLocal.DurationString
                End If

                ' These assignments fix the final values: the calendar-based span for tasks and
                ' the raw span for groups. Milestones are then forced to zero.
                MyTaskLocal.Duration = DurationTimeSpan
                MyTaskLocal.ActualDuration = DurationTimeSpan
                MyTaskLocal.ActualStart = DateStart
                MyTaskLocal.ActualFinish = DateFinish

                If IsAMilestone Then
                    MyTaskLocal.Duration = New TimeSpan(0, 0, 0)
                    MyTaskLocal.ActualDuration = New TimeSpan(0, 0, 0)
                End If
                ' The UID is the 1-based export position, matching GetProjectTaskUIDFromKsUID. The
                ' ID is the same number.
                MyTaskLocal.UID = x + 1
                MyTaskLocal.ID = MyTaskLocal.UID

                ' A missing parent key gives -1 and no parent task. Both branches add the task the
                ' same way, so the hierarchy is carried by OutlineLevel and by insertion order.
                Dim TasksParent As Integer = GetProjectTaskUIDFromKsUID(CurrentGanttItem.ParentItemKey)
                Dim TaskParentdInTarget As Task = Nothing
                If TasksParent > -1 Then TaskParentdInTarget = MyTasksInTarget(TasksParent - 1)

                If Not IsNothing(TaskParentdInTarget) Then
                    MyProjects.Tasks.Add(MyTaskLocal)
                    MyTasksInTarget(x) = MyTaskLocal
                Else
                    MyProjects.Tasks.Add(MyTaskLocal)
                    MyTasksInTarget(x) = MyTaskLocal
                End If

                'checking whether the task is a group 

                If Not IsGroup Then
                    Dim MyDep As TaskRelationCollection = CType(CurrentGanttItem, TaskItem).Dependencies
                    For y = 0 To MyDep.Count - 1
                        Dim MyDepLocal = MyDep(y)
                        Dim DependsOnUID As String = MyDepLocal.TaskKey 'already guid 
                        Dim MSProjectUIDDependsOn As Integer = GetProjectTaskUIDFromKsUID(DependsOnUID)
                    Next
                End If

            Next

            'adding the task constraints - make this in a separate loop 
            '############################################################
            If ExportConstraints Then
                ' Links are built in a separate pass because a predecessor may sit at a later
                ' position, and its key is only in TasksGuidsItems once the first pass has
                ' finished.
                For x As Integer = 0 To GanttViewToExport.Tasks.Count + GanttViewToExport.Groups.Count - 1

                    If Not IsNothing(ProgressBar) Then IncrementProgressBar1(ProgressBar)

                    CurrentGanttItem = Nothing

                    'first loop to get a task. 
                    For Each myBaseItem As TaskItem In GanttViewToExport.Tasks
                        If IsNumeric(myBaseItem.Tag) AndAlso myBaseItem.Tag = x Then
                            CurrentGanttItem = myBaseItem
                            Exit For
                        End If
                    Next

                    'if not found then go browse the group items 
                    If IsNothing(CurrentGanttItem) Then
                        For Each myBaseItem As GroupItem In GanttViewToExport.Groups
                            If IsNumeric(myBaseItem.Tag) AndAlso myBaseItem.Tag = x Then
                                CurrentGanttItem = myBaseItem
                                Exit For
                            End If
                        Next
                    End If

                    'if still unknown 
                    If IsNothing(CurrentGanttItem) Then
                        CurrentGanttItem = GanttViewToExport.ItemByRowIndex(x)
                    End If

                    Dim IsGroup As Boolean = False
                    If CurrentGanttItem.ItemType = GanttItemType.GroupItem Then IsGroup = True

                    If Not IsGroup Then
                        Dim CurrTask As TaskItem = CurrentGanttItem
                        Dim MyDep As TaskRelationCollection = CurrTask.Dependencies
                        'for getting the project UID we cannot rely on the calculated ID but we need to calculate it based on the source key for this 
                        Dim SourceProjectPredUID As Integer = GetProjectTaskUIDFromKsUID(CurrTask.Key)
                        Dim CurrentMsProjTask As Task = GetMyTaskByUID(SourceProjectPredUID)
                        For y As Integer = 0 To MyDep.Count - 1
                            Dim MyDepLocal As TaskRelation = MyDep(y)

                            Dim PredUID As String = MyDepLocal.TaskKey
                            Dim ProjPredUID As Integer = GetProjectTaskUIDFromKsUID(PredUID)

                            Dim PredLink As New MSProjectBridge.PredecessorLink
                            PredLink.PredecessorUID = ProjPredUID
                            ' Each handled relation type maps to a numeric link type; any other
                            ' relation type leaves Type at the link's default.
                            Select Case MyDepLocal.TaskRelationType
                                Case TaskRelationTypes.FinishToFinish
                                    PredLink.Type = 0
                                Case TaskRelationTypes.FinishToStart
                                    PredLink.Type = 1
                                Case TaskRelationTypes.StartToFinish
                                    PredLink.Type = 2
                                Case TaskRelationTypes.StartToStart
                                    PredLink.Type = 3
                            End Select
                            PredLink.LagFormat = 7
                            ' The lag is DelayDays scaled by 14400. Example: a 2-day delay gives
                            ' 28800.
                            PredLink.LinkLag = MyDepLocal.DelayDays * 14400
                            PredLink.CrossProject = 0
                            CurrentMsProjTask.PredecessorLink.Add(PredLink)
                        Next
                    End If
                Next
            End If

        Finally
            ' Uses the copy of the collapsed group keys taken before ExpandAll. Keys that no
            ' longer match a group are ignored.
            For Each item In ActualCollapsedGanttGroups
                Dim findGroupCollapse = GanttViewToExport.Groups.FindItemByKey(item)
                If Not findGroupCollapse Is Nothing Then findGroupCollapse.Collapse()
            Next

            If CurrentGanttViewMode = Gantt.ViewModes.Project Then
                GanttViewToExport.ViewMode = CurrentGanttViewMode
            End If
        End Try

        ' The project span runs from the earliest task start to the latest task finish. First
        ' throws if no tasks were added, and this happens outside the Try blocks.
        MyProjects.StartDate = MyProjects.Tasks.OrderBy(Function(p) p.Start).[First]().Start
        MyProjects.FinishDate = MyProjects.Tasks.OrderByDescending(Function(p) p.Finish).[First]().Finish

        If Not IsNothing(ProgressBar) Then
            ' Fills the bar, covering the spare step and any steps that were not taken.
            ProgressBar.Value = ProgressBar.Maximum
            ProgressBar.Refresh()
        End If

        Try

            ' A save failure is returned as its message; an empty return means the file was
            ' written.
            MyProjects.Save(FileName)

        Catch ex As System.Exception
            Return ex.Message
        End Try

        Return ""

    End Function

    ''' <summary>
    ''' Starts at 1 for a top-level item and adds one per ancestor. Example: an item with a parent
    ''' and a grandparent gets level 3.
    ''' </summary>
    Private Function GetOutlineLevel(ByVal myItem As GanttItem) As Integer

        GetOutlineLevel = 1
        Do While myItem.ParentItem IsNot Nothing
            GetOutlineLevel += 1
            myItem = myItem.ParentItem
        Loop

    End Function

    ''' <summary>
    ''' Converts a 1-based UID to an array index. Out-of-range values, including -1 from a failed
    ''' key lookup, return Nothing.
    ''' </summary>
    Private Function GetMyTaskByUID(ByVal GUID As Integer) As Task

        If GUID - 1 >= 0 And GUID - 1 <= UBound(MyTasksInTarget) Then
            Return MyTasksInTarget(GUID - 1)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Linear search returning the 1-based UID of the first matching key, or -1 when the key is
    ''' absent.
    ''' </summary>
    Private Function GetProjectTaskUIDFromKsUID(ByVal UUID As String) As Integer
        For index As Integer = 0 To TasksGuidsItems.Length - 1
            If TasksGuidsItems(index) = UUID Then Return index + 1
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Unlike the task lookup, this returns the 0-based array index, or -1 when the key is absent.
    ''' </summary>
    Private Function GetProjectCalendarUIDFromKsUID(ByVal UUID As String) As Integer
        For index As Integer = 0 To TasksGuidsCalendars.Length - 1
            If TasksGuidsCalendars(index) = UUID Then Return index
        Next
        Return -1

    End Function

    Private Sub CreateCalendars(ByRef ProgressBar As System.Windows.Forms.ProgressBar, ByRef GanttViewToExport As Gantt, ByVal myProj As Project)

        ' Sized to the full calendar list so that index i here matches the source position.
        ReDim TasksGuidsCalendars(GanttViewToExport.CalendarList.Count - 1)
        ReDim CalendarsInTarget(GanttViewToExport.CalendarList.Count - 1)

        For i As Integer = 0 To GanttViewToExport.CalendarList.Count - 1

            If Not IsNothing(ProgressBar) Then IncrementProgressBar1(ProgressBar)

            Dim CalendarInGantt As Calendars.Calendar = GanttViewToExport.CalendarList(i)
            'For somereason, one calendar is empty
            If Trim(CalendarInGantt.Key) = "" Or Trim(CalendarInGantt.Text) = "" Then Continue For
            ' The UID is one more than the number of calendars already added, so skipped calendars
            ' leave no gaps in UIDs. Example: if the second of three calendars is skipped, the
            ' third gets UID 2 while stored at index 2.
            Dim c As New Calendar(myProj.Calendars.Count + 1, "[IXDAZA] " & CalendarInGantt.Text)

            'days of the week - place the correct working time in each 
            Dim CalendarWeek As Calendars.WorkingDays = Nothing
            ' A calendar without its own working days uses those of its inherited calendar.
            CalendarWeek = CalendarInGantt.WorkingDays
            Do While IsNothing(CalendarWeek)
                CalendarWeek = CalendarInGantt.InheritedCalendar.WorkingDays
            Loop

            ' Adds the seven weekdays in order from Monday to Sunday, each with its working flag
            ' and hours.
            AssignTimesInDays(System.DayOfWeek.Monday, CalendarWeek, CalendarInGantt, c)
            AssignTimesInDays(System.DayOfWeek.Tuesday, CalendarWeek, CalendarInGantt, c)
            AssignTimesInDays(System.DayOfWeek.Wednesday, CalendarWeek, CalendarInGantt, c)
            AssignTimesInDays(System.DayOfWeek.Thursday, CalendarWeek, CalendarInGantt, c)
            AssignTimesInDays(System.DayOfWeek.Friday, CalendarWeek, CalendarInGantt, c)
            AssignTimesInDays(System.DayOfWeek.Saturday, CalendarWeek, CalendarInGantt, c)
            AssignTimesInDays(System.DayOfWeek.Sunday, CalendarWeek, CalendarInGantt, c)

            Dim CalExc As Calendars.CalendarExceptionCollection = Nothing
            CalExc = CalendarInGantt.Exceptions
            Do While IsNothing(CalExc)
                CalExc = CalendarInGantt.InheritedCalendar.Exceptions
            Loop

            ' One exception is added per source exception. Every entry gets the same fixed period,
            ' recurrence and type values, and only the name varies, numbered from 1.
            For x As Integer = 0 To CalExc.Count - 1
                'exceptions
                Dim MyZeCurrException As New MSProjectBridge.Exception()
                MyZeCurrException.TimePeriod = New TimePeriod
                MyZeCurrException.TimePeriod.FromDate = CDate("#12/01/2012#")
                MyZeCurrException.TimePeriod.ToDate = CDate("#12/01/2050#")
                MyZeCurrException.Name = "Exception" & x + 1.ToString
                MyZeCurrException.DayWorking = 0
                MyZeCurrException.DaysOfWeek = 3
                MyZeCurrException.Period = 1
                MyZeCurrException.WorkingTimes = Nothing
                MyZeCurrException.MonthDay = 25
                MyZeCurrException.Month = 11
                MyZeCurrException.EnteredByOccurrences = 1
                MyZeCurrException.Occurrences = 100
                MyZeCurrException.Type = 6
                c.Exceptions.Add(MyZeCurrException)
            Next
            myProj.Calendars.Add(c)
            TasksGuidsCalendars(i) = Trim(CalendarInGantt.Key)
            ' The calendar just added is the last in the list, so this stores c under the same
            ' index as its key.
            CalendarsInTarget(i) = myProj.Calendars(myProj.Calendars.Count - 1)

        Next


    End Sub

    Private Sub AssignTimesInDays(ByVal DayOfWeek As System.DayOfWeek, ByRef Wd As Calendars.WorkingDays, ByRef MyCalendar As Calendars.Calendar, ByVal myCal As Calendar)

        Dim IsWorking As Boolean = Wd.IsWorkingDay(DayOfWeek)
        ' The target day type is the .NET DayOfWeek value plus one. Example: Sunday (0) becomes 1
        ' and Saturday (6) becomes 7.
        Dim ThisDay As New WeekDay(CType(DayOfWeek + 1, DayType), IsWorking)
        If IsWorking = True Then

            'place the default working times 
            ThisDay.DayWorking = 1
            Dim MyWorkingHours As Calendars.WorkingHourCollection = Nothing
            ' Working hours missing for this day are taken from the inherited calendar's working
            ' days.
            MyWorkingHours = Wd.WorkingHours(DayOfWeek)
            Do While IsNothing(MyWorkingHours)
                MyWorkingHours = MyCalendar.InheritedCalendar.WorkingDays.WorkingHours(DayOfWeek)
            Loop
            For Y As Integer = 0 To MyWorkingHours.Count - 1
                'place it in the 8 default... 
                Dim toInsert As New MSProjectBridge.WorkingTime
                ' Hours are converted to TimeSpan ticks (10^7 per second). Example: StartHour 8
                ' gives 8 × 3600 × 10^7 ticks, a time of 08:00.
                toInsert.FromTime = New TimeSpan(MyWorkingHours(Y).StartHour * 3600 * 10 ^ 7)
                toInsert.ToTime = New TimeSpan(MyWorkingHours(Y).EndHour * 3600 * 10 ^ 7)
                ThisDay.WorkingTimes.Add(toInsert)
            Next
        End If

        myCal.WeekDays.Add(ThisDay)

    End Sub

    ''' <summary>
    ''' The flags are ByRef, so after the dialog closes with OK, the caller receives the choices
    ''' made in the form. A cancelled dialog returns an empty string and leaves the flags unchanged.
    ''' </summary>
    Public Function ExportToMsProjectXML(ByRef GanttViewToExport As Gantt,
                                         ByRef ExportCalendars As Boolean, ByRef ExportContraints As Boolean, ByRef SetTasksAuto As Boolean,
                                         ByRef RunMsProject As Boolean, ByVal MsProjectFileToBeOpened As String, ByVal CollapsedGanttGroups As List(Of String)) As String

        Dim ProjectToBeCreated As New frmExportMsProject(MsProjectFileToBeOpened)
        ProjectToBeCreated.ExportCalendars = ExportCalendars
        ProjectToBeCreated.ExportConstraints = ExportContraints
        ProjectToBeCreated.SetTaskAuto = SetTasksAuto
        ProjectToBeCreated.MsProjectFileToBeOpened = MsProjectFileToBeOpened
        ProjectToBeCreated.GanttViewToExport = GanttViewToExport
        ProjectToBeCreated.OpenUnderMsProject = RunMsProject
        ProjectToBeCreated.CollapsedGanttGroups = CollapsedGanttGroups

        ProjectToBeCreated.ShowDialog()

        If ProjectToBeCreated.OKDone = False Then Return ""

        ExportCalendars = ProjectToBeCreated.ExportCalendars
        ExportContraints = ProjectToBeCreated.ExportConstraints
        SetTasksAuto = ProjectToBeCreated.SetTaskAuto
        RunMsProject = ProjectToBeCreated.OpenUnderMsProject

        ' RunUnderMsProject returns True only when starting the process threw. In that case the
        ' user is offered the save dialog instead. After a successful launch the temporary file
        ' path is returned.
        If RunMsProject = True Then
            If RunUnderMsProject(MsProjectFileToBeOpened) = True Then
                Return PrompForAFileXML(MsProjectFileToBeOpened)
            Else
                Return MsProjectFileToBeOpened
            End If
        Else
            Return PrompForAFileXML(MsProjectFileToBeOpened)
        End If

    End Function

    ''' <summary>
    ''' Stops at Maximum, so the spare and repeated steps never push Value past the range the
    ''' ProgressBar accepts.
    ''' </summary>
    Private Sub IncrementProgressBar1(ByRef ProgressBar As System.Windows.Forms.ProgressBar)

        If ProgressBar.Value < ProgressBar.Maximum Then
            ProgressBar.Value += 1
            ProgressBar.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Copies the temporary file to the chosen path, overwriting any existing file. Returns the new
    ''' path, or an empty string on cancel or copy failure.
    ''' </summary>
    Private Function PrompForAFileXML(ByVal TemporaryFileCreated As String) As String

        Dim WriteDialog As New SaveFileDialog()
        WriteDialog.Filter = My.Resources.Resources.XMLFilesQuery
        WriteDialog.FilterIndex = 1

        If WriteDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim FileTowriteTo As String = WriteDialog.FileName
            Try
                IO.File.Copy(TemporaryFileCreated, FileTowriteTo, True)
                MsgBox(String.Format(My.Resources.Resources.FileWasWrittenSuccess, FileTowriteTo), MsgBoxStyle.Information)
                Return FileTowriteTo
            Catch ex As System.Exception
                MsgBox(My.Resources.Resources.CannotWriteToLocation & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
                Return ""
            End Try
        End If

        Return ""

    End Function

    ''' <summary>
    ''' Launches the project application with the file as its argument. Returns False when the start
    ''' succeeds and True after showing a message when it throws.
    ''' </summary>
    Public Function RunUnderMsProject(ByVal FileToBeOpened As String) As Boolean

        Try

            'should run under MS Project:
            Dim MyInfo As New ProcessStartInfo("WINPROJ.exe")
            MyInfo.Arguments = FileToBeOpened
            Process.Start(MyInfo)
            Return False

        Catch ex As System.Exception
            MsgBox(My.Resources.Resources.MSProjectNotInstalled, MsgBoxStyle.Exclamation)
            Return True
        End Try

    End Function

End Class
