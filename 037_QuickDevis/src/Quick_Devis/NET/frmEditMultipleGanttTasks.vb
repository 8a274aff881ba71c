' Lets the user edit several Gantt TaskItem objects at once through one dialog. After loading, a
' one-shot timer reads the selected tasks and shows the last one's values. Wherever the tasks
' disagree, it ticks the matching keep box or resets the matching combo to index 0.
' SetProperVisibility then shows and enables controls from the task-type index and the keep boxes.
' On OK, each task receives every value the user did not leave as keep, index 0 or indeterminate,
' and the public changed flag tells the caller that OK was pressed.
Imports Ixdaza.Gantt

Namespace Quick_Devis.NET
Public Class frmEditMultipleGanttTasks
    ''' <summary>
    ''' Set to True at the start of OK, before any task is touched, so it stays True even when a
    ''' duration syntax error aborts the loop.
    ''' </summary>
    Public changed As Boolean = False
    ''' <summary>
    ''' Guards the task-type handler while Load sets the combo index, so SetProperVisibility only
    ''' runs once the form is set up.
    ''' </summary>
    Dim loaded As Boolean = False
    ''' <summary>
    ''' The caller's own list; OK writes to its tasks in place rather than to copies made here.
    ''' </summary>
    Dim _ListOfSelectedTasks As List(Of TaskItem)
    Public Sub New(ByVal ListOfSelectedTasks As List(Of TaskItem))
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
        _ListOfSelectedTasks = ListOfSelectedTasks
    End Sub
    Private Sub ComboBoxTaskType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxTaskType.SelectedIndexChanged
        ' During Load the index is set to 0 before loaded is True, so that first change does
        ' nothing here.
        If loaded = True Then
            SetProperVisibility()
        End If
    End Sub
    ''' <summary>
    ''' Enabling follows the keep boxes, and visibility follows the task-type index. Index 0 hides
    ''' both the end date and the duration controls, index 1 shows the end date only, and any other
    ''' index shows the duration controls only. The start date controls are never hidden.
    ''' </summary>
    Private Sub SetProperVisibility()
        DateTimePickerStartDate.Enabled = Not CheckBoxKeepStartDate.Checked
        LabelStartDate.Enabled = Not CheckBoxKeepStartDate.Checked
        DateTimePickerEndDate.Enabled = Not CheckBoxKeepEndDate.Checked
        LabelEndDate.Enabled = Not CheckBoxKeepEndDate.Checked
        TextBoxDuration.Enabled = Not CheckBoxKeepDurations.Checked
        Select Case ComboBoxTaskType.SelectedIndex
            Case 0
                DateTimePickerEndDate.Visible = False
                LabelEndDate.Visible = False
                CheckBoxKeepEndDate.Visible = False
                ComboBoxDurationType.Visible = False
                LabelDurationType.Visible = False
                TextBoxDuration.Visible = False
                CheckBoxKeepDurations.Visible = False
                LabelDuration.Visible = False
            Case 1
                DateTimePickerEndDate.Visible = True
                CheckBoxKeepEndDate.Visible = True
                LabelEndDate.Visible = True
                ComboBoxDurationType.Visible = False
                LabelDurationType.Visible = False
                TextBoxDuration.Visible = False
                CheckBoxKeepDurations.Visible = False
                LabelDuration.Visible = False
            Case Else
                DateTimePickerEndDate.Visible = False
                CheckBoxKeepEndDate.Visible = False
                LabelEndDate.Visible = False
                ComboBoxDurationType.Visible = True
                LabelDurationType.Visible = True
                TextBoxDuration.Visible = True
                CheckBoxKeepDurations.Visible = True
                LabelDuration.Visible = True
        End Select
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.Close()
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        changed = True
        ' Each field is written in its own Try, so a setter that throws for one field does not
        ' stop the other fields or the remaining tasks.
        For Each Task In _ListOfSelectedTasks

            'Try setting the task type
            Try
                ' Index 0 is the mixed value set when tasks disagree, so it leaves the task type
                ' as it is.
                Select Case ComboBoxTaskType.SelectedIndex
                    Case 1
                        Task.TaskType = TaskItem.TaskTypes.SpecificDate
                    Case 2
                        Task.TaskType = TaskItem.TaskTypes.Duration
                    Case 3
                        Task.TaskType = TaskItem.TaskTypes.EndDate
                    Case 4
                        Task.TaskType = TaskItem.TaskTypes.Milestone
                    Case Else

                End Select
            Catch

            End Try
            'Try setting the start date
            If CheckBoxKeepStartDate.Checked = False Then
                Try
                    Task.StartDate = DateTimePickerStartDate.Value
                Catch

                End Try
            End If

            'Try setting the end date
            Select Case ComboBoxTaskType.SelectedIndex
                ' Only index 1 writes the end date; every other index, 0 included, takes the
                ' duration branch even when its controls are hidden.
                Case 1
                    If CheckBoxKeepEndDate.Checked = False Then
                        Try
                            Task.EndDate = DateTimePickerEndDate.Value
                        Catch

                        End Try
                    End If
                Case Else
                    'Try setting the duration type
                    Try
                        ' Index 0 keeps each task's current duration type; 1 and 2 map to Work and
                        ' TimeSpan.
                        Select Case ComboBoxDurationType.SelectedIndex
                            Case 1
                                Task.DurationType = TaskItem.DurationTypes.Work 'Working
                            Case 2
                                Task.DurationType = TaskItem.DurationTypes.TimeSpan 'Ecart de date
                            Case Else

                        End Select
                    Catch

                    End Try
                    'Try setting the duration
                    If CheckBoxKeepDurations.Checked = False Then
                        ' The text is split on spaces and each segment adds days, hours or minutes
                        ' according to the resource letter it contains. For example, "2" followed
                        ' by the day letter, then "3" followed by the hour letter, gives 2 days
                        ' plus 3 hours.
                        Dim DurationListSplitText() As String = Split(TextBoxDuration.Text.Trim, " ")
                        Dim TaskDurationT As TimeSpan = TimeSpan.FromDays(0)
                        For i = 0 To DurationListSplitText.Length - 1
                            Dim StrSegT As String = DurationListSplitText(i).Trim.ToLower
                            ' Double spaces produce empty segments, which are skipped.
                            If StrSegT = "" Then Continue For
                            Try
                                ' The day letter is tested first, then the hour letter, then the
                                ' minute letter. A segment containing none of them adds nothing
                                ' and raises no error.
                                If StrSegT.Contains(My.Resources.FirstLetterOfDayLowerCase.Trim) = True Then
                                    StrSegT = StrSegT.Replace(My.Resources.FirstLetterOfDayLowerCase.Trim, "")
                                    ' CInt throws on anything that is not a number once the letter
                                    ' is removed, which leads to the syntax message below.
                                    Dim DoubleT As Integer = CInt(StrSegT)
                                    TaskDurationT = TaskDurationT.Add(TimeSpan.FromDays(DoubleT))
                                ElseIf StrSegT.Contains(My.Resources.FirstLetterOfHourLowerCase.Trim) = True Then
                                    StrSegT = StrSegT.Replace(My.Resources.FirstLetterOfHourLowerCase.Trim, "")
                                    Dim DoubleT As Integer = CInt(StrSegT)
                                    TaskDurationT = TaskDurationT.Add(TimeSpan.FromHours(DoubleT))
                                ElseIf StrSegT.Contains(My.Resources.FirstLetterOfMinuteLowerCase.Trim) = True Then
                                    StrSegT = StrSegT.Replace(My.Resources.FirstLetterOfMinuteLowerCase.Trim, "")
                                    Dim DoubleT As Integer = CInt(StrSegT)
                                    TaskDurationT = TaskDurationT.Add(TimeSpan.FromMinutes(DoubleT))
                                End If
                            Catch ex As Exception
                                ' Exit Sub leaves the dialog open. Tasks earlier in the list keep
                                ' their new values, and this task may already have its new type
                                ' and start date.
                                MsgBox(String.Format(My.Resources.Msg_WrongDurationSyntax, My.Resources.FirstLettersOfDayHourMinute), vbExclamation, My.Resources.Msg_WrongSyntax, Nothing)
                                Exit Sub
                            End Try
                        Next
                        ' The parsed sum replaces the whole duration; text with no recognised
                        ' segment gives a zero duration.
                        Task.Duration = TaskDurationT
                    End If

            End Select

            'Try setting the task as ASAP
            Try
                ' Indeterminate, shown when the tasks disagree, leaves each task's ASAP value
                ' unchanged.
                If CheckBoxASAP.CheckState = CheckState.Checked Then
                    Task.ASAP = True
                ElseIf CheckBoxASAP.CheckState = CheckState.Unchecked Then
                    Task.ASAP = False
                End If
            Catch

            End Try


        Next
        Me.Close()
    End Sub

    Private Sub frmEditMultipleGanttTasks_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Both combos start at index 0, meaning leave unchanged, until the timer fills in the real
        ' values.
        ComboBoxTaskType.SelectedIndex = 0
        ComboBoxDurationType.SelectedIndex = 0
        LabelDuration.Text &= My.Resources.FirstLettersOfDayHourMinute
        loaded = True
        ' Reading the tasks is deferred to the timer so it runs after Load has finished; the Tick
        ' handler switches the timer off, so it runs once.
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        'Set initial values
        Dim coherentTaskType As Boolean = True
        Dim TaskType_Tmp As TaskItem.TaskTypes = TaskItem.TaskTypes.SpecificDate
        Dim StartDate_Tmp As DateTime = DateTime.Now
        Dim EndDate_Tmp As DateTime = DateTime.Now
        Dim DurationType_Tmp As TaskItem.DurationTypes = TaskItem.DurationTypes.Work
        Dim Durationtmp As String = ""
        Dim ASAP_Tmp As Boolean = False

        'Vérifier les variables tmp
        Dim IsFirst As Boolean = False
        Dim differentTaskType As Boolean = False
        Dim differentStartDate As Boolean = False
        Dim differentEndDate As Boolean = False
        Dim differentDurationType As Boolean = False
        Dim differentDuration As Boolean = False
        Dim differentISASAP As Boolean = False

        ' Each task is compared with the one before it, and a flag is set if any neighbouring pair
        ' differs. IsFirst only becomes True after the first pass, so the first task just seeds
        ' the temporaries. For start dates A, A, B, the second comparison sets differentStartDate.
        ' After the loop the temporaries hold the last task's values. With an empty list the
        ' defaults remain: index 1 and the current date and time.
        For Each Task In _ListOfSelectedTasks
            If IsFirst = True Then
                If Task.TaskType <> TaskType_Tmp Then
                    differentTaskType = True
                End If
                If Task.StartDate <> StartDate_Tmp Then
                    differentStartDate = True
                End If
                If Task.EndDate <> EndDate_Tmp Then
                    differentEndDate = True
                End If
                If Task.DurationType <> DurationType_Tmp Then
                    differentDurationType = True
                End If
                If Task.DurationForDisplay <> Durationtmp Then
                    differentDuration = True
                End If
                If Task.ASAP <> ASAP_Tmp Then
                    differentISASAP = True
                End If
            End If
            TaskType_Tmp = Task.TaskType
            StartDate_Tmp = Task.StartDate
            EndDate_Tmp = Task.EndDate
            DurationType_Tmp = Task.DurationType
            Durationtmp = Task.DurationForDisplay
            ASAP_Tmp = Task.ASAP
            IsFirst = True
        Next

        ' A mixed task type shows index 0, which OK treats as no change.
        If differentTaskType = True Then
            ComboBoxTaskType.SelectedIndex = 0
        Else
            Select Case TaskType_Tmp
                Case TaskItem.TaskTypes.SpecificDate
                    ComboBoxTaskType.SelectedIndex = 1
                Case TaskItem.TaskTypes.Duration
                    ComboBoxTaskType.SelectedIndex = 2
                Case TaskItem.TaskTypes.EndDate
                    ComboBoxTaskType.SelectedIndex = 3
                Case TaskItem.TaskTypes.Milestone
                    ComboBoxTaskType.SelectedIndex = 4
                Case Else

            End Select
        End If

        'Start Date
        DateTimePickerStartDate.Value = StartDate_Tmp
        ' The picker shows the last task's date, but when the dates differ the keep box is ticked,
        ' so that date is only written if the user unticks it.
        If differentStartDate Then
            CheckBoxKeepStartDate.Checked = True
        Else
            CheckBoxKeepStartDate.Checked = False
        End If

        DateTimePickerEndDate.Value = EndDate_Tmp
        If differentEndDate Then
            CheckBoxKeepEndDate.Checked = True
        Else
            CheckBoxKeepEndDate.Checked = False
        End If

        ' As with the task type, a mixed duration type shows index 0 so OK leaves it alone.
        If differentDurationType = True Then
            ComboBoxDurationType.SelectedIndex = 0
        Else
            Select Case DurationType_Tmp
                Case TaskItem.DurationTypes.Work
                    ComboBoxDurationType.SelectedIndex = 1
                Case TaskItem.DurationTypes.TimeSpan
                    ComboBoxDurationType.SelectedIndex = 2
                Case Else

            End Select
        End If

        TextBoxDuration.Text = Durationtmp
        ' The text box holds the last task's display string; when durations differ, keep is ticked
        ' so that string is not parsed and applied unless the user unticks it.
        If differentDuration = True Then
            CheckBoxKeepDurations.Checked = True
        Else
            CheckBoxKeepDurations.Checked = False
        End If

        If differentISASAP = True Then
            CheckBoxASAP.CheckState = CheckState.Indeterminate
        Else
            ' coherentTaskType is always True here, so this tests whether the shared ASAP value is
            ' True.
            If ASAP_Tmp = coherentTaskType Then
                CheckBoxASAP.CheckState = CheckState.Checked
            Else
                CheckBoxASAP.CheckState = CheckState.Unchecked
            End If
        End If

        ' Called explicitly because the CheckedChanged handlers fire only when a box actually
        ' changes state.
        SetProperVisibility()
    End Sub

    Private Sub ComboBoxDurationType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxDurationType.SelectedIndexChanged
        ' The handler body is empty, so changing the duration type has no immediate effect on
        ' other controls.
        If loaded = True Then

        End If
    End Sub

    ''' <summary>
    ''' Unlike the task-type handler, the keep-box handlers have no loaded guard and refresh the
    ''' controls on every change, including those made by the timer.
    ''' </summary>
    Private Sub CheckBoxKeepStartDate_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxKeepStartDate.CheckedChanged
        SetProperVisibility()
    End Sub

    Private Sub CheckBoxKeepEndDate_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxKeepEndDate.CheckedChanged
        SetProperVisibility()
    End Sub

    Private Sub CheckBoxKeepDurations_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxKeepDurations.CheckedChanged
        SetProperVisibility()
    End Sub
End Class
End Namespace
