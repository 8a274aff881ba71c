' Links the task selected in the owning estimate form's tree to a Gantt task or group, and lets
' the user create, remove, edit or reassign Gantt entries. The constructor takes the planner,
' estimate, BoQ and undo objects from the estimate form. AdaptTaskInfoAndCombo then loads all
' Gantt info, builds the combo's parallel key and text arrays, and calls SelectTask to match the
' UI to the BoQKeyInGantt stored in SQLite for the selected node. Every assignment change goes
' through AssignGanttTask inside an undo transaction, while removals clear keys directly through
' UnAssignGanttTask. The shared Busy flag stops the combo handler from reacting while code sets
' the selection itself, and the Load event lowers the rights flags that gate the buttons.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports QDAPI
Imports QDAPI.Gantt
Imports System.Data.SQLite
Imports System.Data
Imports System.ComponentModel
Imports Utils
Imports Quick_Devis.NET.ResultItem
Imports System.Drawing.Imaging
Imports MelneRia
Imports QDV

Namespace Quick_Devis.NET
Public Class frmGantt

    ''' <summary>
    ''' First 24 characters of the selected tree node's Tag, used as the BoQHexIndex in every query
    ''' on the BoQ table.
    ''' </summary>
    Dim CurrentTask As String = ""
    ''' <summary>
    ''' Read from BoQIsAminute for the current task; when True, groups can be neither created nor
    ''' assigned.
    ''' </summary>
    Dim IsAMinute As Boolean = False
    Dim clPlanner As clPlanner
    Dim estimate As QDAPI.Estimate
    Dim clBoq As clBoq
    ''' <summary>
    ''' Gantt info keyed by KeyInGantt, reloaded by AdaptTaskInfoAndCombo after every planner
    ''' change.
    ''' </summary>
    Dim TaskInfo As Dictionary(Of String, Estimate.GanttInfo)
    ''' <summary>
    ''' KeyInGantt is the key currently shown; OldKeyInGantt is the key stored before the pending
    ''' change and is what AssignGanttTask compares against.
    ''' </summary>
    Dim KeyInGantt As String = ""
    Dim OldKeyInGantt As String = ""
    ''' <summary>
    ''' Set while code changes the combo so that cmbTask_SelectedIndexChanged ignores those changes.
    ''' </summary>
    Dim Busy As Boolean = False
    ''' <summary>
    ''' Parallel to cmbTask.Items; index 0 holds an empty key, which means no Gantt task.
    ''' </summary>
    Dim KeysInGantt As String()
    Dim TextsInGantt As String()
    ''' <summary>
    ''' All three start True and are only lowered in frmGantt_Load according to the user profile.
    ''' </summary>
    Dim EditAllowed As Boolean = True
    Dim AddRemoveTasksAllowed As Boolean = True
    Dim AssignAllowed As Boolean = True

    ''' <summary>
    ''' Busy is raised before InitializeComponent and AdaptTaskInfoAndCombo, so filling the combo
    ''' cannot trigger an assignment. The fields are set first because AdaptTaskInfoAndCombo and
    ''' SelectTask read them.
    ''' </summary>
    Sub New(Byval frmestimate As frmEstimate)

        ' Cet appel est requis par le concepteur.
        Busy = True
        Try
            Me.frmestimate = frmestimate
            clPlanner = frmestimate.clPlanner
            estimate = frmestimate.MatchingEstimate
            clundo = frmestimate.clUndo
            clBoq = frmestimate.clBoq
            InitializeComponent()

            ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
            AdaptTaskInfoAndCombo()
        Catch ex As Exception
            MyError(ex, True)
        Finally
            Busy = False
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the label, combo, dates and buttons from the current tree selection. It saves and
    ''' restores Busy instead of clearing it, so it can be called from handlers that already hold
    ''' Busy.
    ''' </summary>
    Public Sub SelectTask()
        Dim OldBusy As Boolean = Busy
        Busy = True

        Try
            If frmestimate.TreeView1.SelectedNode IsNot Nothing Then
                CurrentTask = Microsoft.VisualBasic.Left(CStr(frmestimate.TreeView1.SelectedNode.Tag), 24)
                lblSelectedTask.Text = GetDescriptionFromTask(CurrentTask, True)
            Else
                CurrentTask = ""
                lblSelectedTask.Text = ""
            End If
            ' The combo starts disabled and is re-enabled only for the BoQ, quick, resource,
            ' dry-cost and margin contexts listed below, and then only if AssignAllowed.
            cmbTask.Enabled = False
            If CurrentTask <> "" Then
                clBoq.GetContext2(Nothing, False, False)
                Select Case clBoq.GetContext2(Nothing, False, False)
                    Case Common.Context.BoqNode, Common.Context.BoqDetail, Common.Context.BoqSummary, Common.Context.QuickNode,
                         Common.Context.QuickDetail, Common.Context.QuickSummary, Common.Context.Ressource, Common.Context.DeboursSec, Common.Context.Resume_MarginInterv
                        cmbTask.Enabled = AssignAllowed
                    Case Else
                        cmbTask.Enabled = False
                End Select

                ' The lookup is limited to the estimate's current progress statement, and the hex
                ' index is passed as a parameter.
                Dim CmdSelKeyInGantt As New SQLiteCommand("Select BoQKeyInGantt From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexindex = @HexIndex", estimate.EstimateConnection)
                CmdSelKeyInGantt.Parameters.AddWithValue("@HexIndex", CurrentTask)
                Dim CmdRes = CmdSelKeyInGantt.ExecuteScalar
                ' A missing row or a NULL key falls through to the reset at the end of the Try
                ' block.
                If CmdRes IsNot Nothing AndAlso Not IsDBNull(CmdRes) Then
                    KeyInGantt = CmdRes.ToString
                    OldKeyInGantt = KeyInGantt
                    CmdSelKeyInGantt.CommandText = "Select BoQIsAminute From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexindex = @HexIndex"
                    IsAMinute = CmdSelKeyInGantt.ExecuteScalar
                    If TaskInfo.ContainsKey(KeyInGantt) Then
                        Dim GantInf As Estimate.GanttInfo = TaskInfo(KeyInGantt)
                        ' KeysInGantt was built from the same TaskInfo, so a key found in TaskInfo
                        ' has a matching combo index.
                        cmbTask.SelectedIndex = Array.IndexOf(KeysInGantt, KeyInGantt)
                        txtStartDate.Text = CStr(GantInf.StartDate)
                        txtEnddate.Text = CStr(GantInf.EndDate)
                        ' With the week display flag the stored Duration is shown. Otherwise the
                        ' value is the calendar gap in days: a start on the 1st at 08:00 and an
                        ' end on the 3rd at 20:00 gives 2.5.
                        If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.Week) Then
                            txtDuration.Text = GantInf.Duration.ToString
                        Else
                            txtDuration.Text = (GantInf.EndDate - GantInf.StartDate).TotalDays.ToString
                        End If
                        btnNewTask.Enabled = False
                        btnNewGroup.Enabled = False
                        btnRemoveTask.Enabled = (Not GantInf.IsGroup) AndAlso AddRemoveTasksAllowed
                        btnRemoveGroup.Enabled = GantInf.IsGroup AndAlso AddRemoveTasksAllowed
                        ' Exit Sub inside Try still runs Finally, so Busy is restored.
                        Exit Sub
                    End If
                End If
            End If
            ' Reached when nothing is selected, when no key is stored, or when the stored key is
            ' no longer in TaskInfo; the blank entry is selected and only creation stays possible.
            KeyInGantt = ""
            OldKeyInGantt = ""
            cmbTask.SelectedIndex = 0
            btnNewTask.Enabled = AddRemoveTasksAllowed
            btnNewGroup.Enabled = (Not IsAMinute) AndAlso AddRemoveTasksAllowed
            btnRemoveTask.Enabled = False
            btnRemoveGroup.Enabled = False
        Catch ex As Exception
            MyError(ex, True)
        Finally
            Busy = OldBusy
        End Try
    End Sub
    Private Sub frmGantt_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the owner's reference so the estimate form knows this window is gone.
        frmestimate.frmGantt = Nothing
    End Sub

    ''' <summary>
    ''' Asks the estimate for the current task's DataMemo and Label only, through a mask, then takes
    ''' the exact localised description of the first buffer entry in the memo blob.
    ''' </summary>
    Private Function GetDescriptionFromTask(Taskindex As String, WithLabel As Boolean) As String
        Dim TaskInfo As New Estimate.TaskInfo
        Dim Mask As New Estimate.TaskMask
        TaskInfo.TaskMaskObject = Mask
        TaskInfo.UseTaskMask = True
        Mask.DataMemo = True
        Mask.Label = True
        estimate.GetTaskInfo(CurrentTask, TaskInfo)
        Dim description As String = ""
        If TaskInfo.DataMemo IsNot Nothing Then
            description = LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(BlobManager.GetBoqTaskImage(TaskInfo.DataMemo).BoQTaskBuffer(0).Description, "")
        End If
        If WithLabel Then
            ' With a label "1.2" and a description "Walls", this returns "1.2 - Walls".
            Return TaskInfo.Label & " - " & description
        Else
            Return description
        End If
    End Function

    ''' <summary>
    ''' Writes KeyInGantt into the task's KeyInGantt free field inside the caller's undo
    ''' transaction. It returns False only when the user cancels or rights forbid the edit, and the
    ''' caller then rolls back. The asking path runs when the key being set, or when clearing the
    ''' key being removed, names an existing task that is not a group.
    ''' </summary>
    Private Function AssignGanttTask(OldKeyInGantt As String, KeyInGantt As String, TaskIndex As String) As Boolean
        Dim MustAsk As Boolean = False
        If KeyInGantt = "" Then
            If TaskInfo.ContainsKey(OldKeyInGantt) AndAlso Not TaskInfo(OldKeyInGantt).IsGroup Then
                MustAsk = True
            End If
        Else
            If TaskInfo.ContainsKey(KeyInGantt) AndAlso Not TaskInfo(KeyInGantt).IsGroup Then
                MustAsk = True
            End If
        End If

        If MustAsk Then
            Dim CopyOption As Estimate.ChildOptions = Estimate.ChildOptions.Link
            ' Only when a non-minute task is being cleared does the user choose how child tasks
            ' are handled; Cancel aborts, and every other case uses Link.
            If Not IsAMinute And KeyInGantt = "" Then
                Dim frmDeleteChildOptions As New frmDeleteChildOptions
                Select Case frmDeleteChildOptions.ShowDialog()
                    Case DialogResult.Cancel
                        Return False
                End Select

                CopyOption = frmDeleteChildOptions.DeleteChildOption
            End If

            ' A False result from EditFreeField is treated as a refusal because of parent rights.
            If Not clundo.EditFreeField(KeyInGantt, "KeyInGantt", TaskIndex, CopyOption, True) Then
                MsgBox(My.Resources.NotAllowedBecauseOfParentRights, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Return False
            End If

            ' Recomputes the Gantt info shown in the WBS, then records the new key as the baseline
            ' for the next change.
            frmestimate.EstimateCalc.AdaptAllGanttInfoInWBS()
            Me.OldKeyInGantt = KeyInGantt
        Else
            ' On this path the EditFreeField result is not checked, so the function always returns
            ' True.
            clundo.EditFreeField(KeyInGantt, "KeyInGantt", TaskIndex, Estimate.ChildOptions.Link, True)
            frmestimate.EstimateCalc.AdaptAllGanttInfoInWBS()
            Me.OldKeyInGantt = KeyInGantt
        End If
        Return True
    End Function

    ''' <summary>
    ''' Without TaskIndex, the key is cleared from every BoQ row of the progress statement that uses
    ''' it; with TaskIndex, only from that row. The estimate is then flagged for saving, for
    ''' overhead-cost reload and for a Gantt refresh.
    ''' </summary>
    Private Sub UnAssignGanttTask(KeyInGantt As String, Optional TaskIndex As String = "")
        If TaskIndex = "" Then
            Dim CmdUpdateKeyInGantt As New SQLiteCommand("Update BoQ Set BoQKeyInGantt = '' Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQKeyInGantt = @KeyInGantt", estimate.EstimateConnection)
            CmdUpdateKeyInGantt.Parameters.AddWithValue("@KeyInGantt", KeyInGantt)
            CmdUpdateKeyInGantt.ExecuteNonQuery()
        Else
            Dim CmdUpdateKeyInGantt As New SQLiteCommand("Update BoQ Set BoQKeyInGantt = '' Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQKeyInGantt = @KeyInGantt AND BoQHexIndex = @HexIndex", estimate.EstimateConnection)
            CmdUpdateKeyInGantt.Parameters.AddWithValue("@KeyInGantt", KeyInGantt)
            CmdUpdateKeyInGantt.Parameters.AddWithValue("@HexIndex", TaskIndex)
            CmdUpdateKeyInGantt.ExecuteNonQuery()
        End If
        frmestimate.EstimateCalc.AdaptAllGanttInfoInWBS()
        estimate.mustrecord = True
        estimate.MustReloadOverheadCosts = True
        estimate.MustReFreshGantt = True
    End Sub

    ''' <summary>
    ''' Handles both creation buttons, and the sender decides between a task and a group. The WBS
    ''' description becomes the caption, so a blank description creates nothing.
    ''' </summary>
    Private Sub btnNewTask_Click(sender As Object, e As EventArgs) Handles btnNewTask.Click, btnNewGroup.Click
        Busy = True
        Try
            Dim WBSCaption As String = GetDescriptionFromTask(CurrentTask, False)
            WBSCaption = WBSCaption.Trim
            If WBSCaption <> "" Then
                clPlanner.Initialize(False, False)
                ' Layout is suspended while items and group links are added, and resumed in
                ' Finally even if creation fails.
                clPlanner.Gantt1.SuspendItemLayout()
                Dim NewTask As Estimate.GanttInfo
                Try
                    If sender Is btnNewTask Then
                        NewTask = clPlanner.CreateNewTask(WBSCaption)
                    Else
                        NewTask = clPlanner.CreateNewGroup(WBSCaption)
                    End If

                    ' Drops the last three characters of the significant part and pads back to 24
                    ' with "0": if GetSignificantPart returns "001002", this looks up "001"
                    ' followed by 21 zeros.
                    Dim SummaryTaskBoqHexindex As String = GetSignificantPart(CurrentTask)
                    SummaryTaskBoqHexindex = SummaryTaskBoqHexindex.Substring(0, SummaryTaskBoqHexindex.Length - 3)
                    Dim FirstChildHexIndex As String = SummaryTaskBoqHexindex.PadRight(24, CChar("0"))

                    Dim CmdSelKeyInGantt As New SQLiteCommand("Select BoQKeyInGantt from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex = @HexIndex", estimate.EstimateConnection)
                    CmdSelKeyInGantt.Parameters.AddWithValue("@HexIndex", FirstChildHexIndex)
                    ' When no row matches, ExecuteScalar gives Nothing, which VB compares as equal
                    ' to "", so the group test below is skipped.
                    Dim KeyGroup As String = CmdSelKeyInGantt.ExecuteScalar
                    If KeyGroup <> "" AndAlso TaskInfo.ContainsKey(KeyGroup) AndAlso TaskInfo(KeyGroup).IsGroup Then
                        Dim TextInGantt As String = TaskInfo(KeyGroup).TextInGantt
                        If MsgBox(String.Format(My.Resources.AddNewTaskToGroup, TextInGantt), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                            clPlanner.AddItemToGroup(NewTask.KeyInGantt, KeyGroup)
                        End If

                    End If
                    ' For a new group on a non-minute task, the pattern base & "___000%" matches
                    ' rows one three-character level below the current one. With base "001",
                    ' "001004000…" matches but "001004005…" does not. If any such row has a key,
                    ' the user may move all those distinct keys under the new group.
                    If Not IsAMinute AndAlso NewTask.IsGroup Then
                        SummaryTaskBoqHexindex = GetSignificantPart(CurrentTask)
                        CmdSelKeyInGantt.CommandText = "Select count(*) from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex like @Pattern AND BoQKeyInGantt <> ''"
                        CmdSelKeyInGantt.Parameters.Clear()
                        CmdSelKeyInGantt.Parameters.AddWithValue("@Pattern", SummaryTaskBoqHexindex & "___000%")
                        If CInt(CmdSelKeyInGantt.ExecuteScalar) > 0 Then
                            If MsgBox(My.Resources.PlaceAllGanttTasksUnderThisGroup, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                                CmdSelKeyInGantt.CommandText = "Select distinct BoQKeyInGantt from BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQHexIndex like @Pattern AND BoQKeyInGantt <> ''"
                                Dim DAChilds As New SQLiteDataAdapter(CmdSelKeyInGantt)
                                Dim ChildsTable As New DataTable
                                DAChilds.Fill(ChildsTable)
                                For Each DRow As DataRow In ChildsTable.Rows
                                    Dim KeyChild As String = DRow("BoQKeyInGantt")
                                    clPlanner.AddItemToGroup(KeyChild, NewTask.KeyInGantt)
                                Next
                            End If
                        End If
                    End If

                Finally
                    clPlanner.Gantt1.ResumeItemLayout()
                    ' Row auto-arrangement runs only when a group was created.
                    If NewTask.IsGroup Then clPlanner.Gantt1.AutoArrangeRows()
                End Try

                ' The planner is saved and the undo stack is reinitialised before the new item is
                ' assigned through an undo transaction.
                clPlanner.Save(True)
                clundo.InitUndoStack()

                ' Reloading also runs SelectTask, which resets the buttons from the old stored
                ' key; the block below then overrides them for the new item.
                AdaptTaskInfoAndCombo()

                Dim Ind As Integer = Array.IndexOf(KeysInGantt, NewTask.KeyInGantt)
                ' Index 0 is the blank entry and -1 means the key was not found, so only a
                ' positive index is shown and assigned.
                If Ind > 0 Then
                    cmbTask.SelectedIndex = Ind
                    NewTask = TaskInfo(NewTask.KeyInGantt)

                    If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.Week) Then
                        txtDuration.Text = NewTask.Duration.ToString
                    Else
                        txtDuration.Text = (NewTask.EndDate - NewTask.StartDate).TotalDays.ToString
                    End If
                    txtStartDate.Text = CStr(NewTask.StartDate)
                    txtEnddate.Text = CStr(NewTask.EndDate)
                    btnNewTask.Enabled = False
                    btnNewGroup.Enabled = False
                    btnRemoveTask.Enabled = (Not NewTask.IsGroup) AndAlso AddRemoveTasksAllowed
                    btnRemoveGroup.Enabled = NewTask.IsGroup AndAlso AddRemoveTasksAllowed


                    ' If the assignment is refused, the transaction is rolled back and SelectTask
                    ' restores the UI from the database.
                    clundo.BeginTransaction(My.Resources.AssignGanttTask, Nothing, False)
                    If AssignGanttTask(OldKeyInGantt, NewTask.KeyInGantt, CurrentTask) Then
                        clundo.CommitTransaction(Nothing)
                        KeyInGantt = NewTask.KeyInGantt
                        OldKeyInGantt = KeyInGantt
                    Else
                        clundo.RollBackTransaction()
                        SelectTask()
                    End If
                End If
            End If
        Catch ex As Exception
            MyError(ex, True)
        Finally
            Busy = False
        End Try
    End Sub

    ''' <summary>
    ''' Handles both removal buttons. When more than one BoQ row uses the key, the user confirms
    ''' with that count; answering No leaves everything unchanged, and Finally still clears Busy.
    ''' </summary>
    Private Sub btnRemoveTask_Click(sender As Object, e As EventArgs) Handles btnRemoveTask.Click, btnRemoveGroup.Click
        Busy = True
        Try
            If KeyInGantt <> "" Then
                Dim CmdSelcountKeyInGantt As New SQLiteCommand("Select Count(*) From BoQ Where ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND BoQKeyInGantt = @KeyInGantt", estimate.EstimateConnection)
                CmdSelcountKeyInGantt.Parameters.AddWithValue("@KeyInGantt", KeyInGantt)
                Dim CountNb As Integer = CInt(CmdSelcountKeyInGantt.ExecuteScalar)
                If CountNb > 1 Then
                    If MsgBox(String.Format(My.Resources.DoYouWantToRemoveGanttTask, CountNb), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If

                clPlanner.Initialize(False, False)
                ' The planner item is removed first; UnAssignGanttTask below then clears the key
                ' from every row that used it, not only the current task.
                clPlanner.RemoveTask(KeyInGantt)
                clundo.InitUndoStack()

                UnAssignGanttTask(KeyInGantt)

                AdaptTaskInfoAndCombo()
                ' Busy is still True here, so selecting the blank entry does not start an
                ' unassignment.
                cmbTask.SelectedIndex = 0

                btnNewTask.Enabled = AddRemoveTasksAllowed
                btnNewGroup.Enabled = (Not IsAMinute) AndAlso AddRemoveTasksAllowed
                btnRemoveTask.Enabled = False
                btnRemoveGroup.Enabled = False

                KeyInGantt = ""
                OldKeyInGantt = KeyInGantt
            End If

        Catch ex As Exception
            MyError(ex, True)
        Finally
            Busy = False
        End Try
    End Sub
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' While the list is closed the wheel event is marked handled, so scrolling over the combo
    ''' cannot change the selection, which would reassign the task at once.
    ''' </summary>
    Private Sub cmbTask_MouseWheel(sender As Object, e As MouseEventArgs) Handles cmbTask.MouseWheel

        If Not cmbTask.DroppedDown Then
            DirectCast(e, HandledMouseEventArgs).Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Ignored while Busy, so only user selections reach the assignment code. Index 0 unassigns,
    ''' and any other index assigns the matching Gantt key.
    ''' </summary>
    Private Sub cmbTask_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTask.SelectedIndexChanged
        If Busy Then Exit Sub
        Busy = True
        Try
            If cmbTask.SelectedIndex = 0 Then
                KeyInGantt = ""
                btnNewTask.Enabled = AddRemoveTasksAllowed
                btnNewGroup.Enabled = (Not IsAMinute) AndAlso AddRemoveTasksAllowed
                btnRemoveTask.Enabled = False
                btnRemoveGroup.Enabled = False
                clundo.BeginTransaction(My.Resources.AssignGanttTask, Nothing, False)
                If Not AssignGanttTask(OldKeyInGantt, KeyInGantt, CurrentTask) Then
                    clundo.RollBackTransaction()
                Else
                    clundo.CommitTransaction(Nothing)
                End If
            Else
                ' KeysInGantt shares its indexes with cmbTask.Items, so the selected index gives
                ' the key directly.
                Dim Key As String = KeysInGantt(cmbTask.SelectedIndex)
                For Each Taskinf As Estimate.GanttInfo In TaskInfo.Values
                    If Taskinf.KeyInGantt = Key Then
                        ' A group cannot be assigned to a minute task; SelectTask puts back the
                        ' stored selection, and Exit Sub still runs Finally.
                        If Taskinf.IsGroup AndAlso IsAMinute Then
                            MsgBox(My.Resources.NotAllowedToAssignGanttGroupToWBSTask, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                            SelectTask()
                            Exit Sub
                        End If
                        KeyInGantt = Taskinf.KeyInGantt
                        If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.Week) Then
                            txtDuration.Text = Taskinf.Duration.ToString
                        Else
                            txtDuration.Text = (Taskinf.EndDate - Taskinf.StartDate).TotalDays.ToString
                        End If
                        txtStartDate.Text = CStr(Taskinf.StartDate)
                        txtEnddate.Text = CStr(Taskinf.EndDate)
                        btnNewTask.Enabled = False
                        btnNewGroup.Enabled = False
                        btnRemoveTask.Enabled = (Not Taskinf.IsGroup) AndAlso AddRemoveTasksAllowed
                        btnRemoveGroup.Enabled = Taskinf.IsGroup AndAlso AddRemoveTasksAllowed

                        clundo.BeginTransaction(My.Resources.AssignGanttTask, Nothing, False)
                        If Not AssignGanttTask(OldKeyInGantt, KeyInGantt, CurrentTask) Then
                            clundo.RollBackTransaction()
                        Else
                            clundo.CommitTransaction(Nothing)
                        End If
                    End If
                Next

            End If
        Finally
            Busy = False

        End Try
    End Sub

    ''' <summary>
    ''' After the planner editor closes, the undo stack is reinitialised, the WBS Gantt info is
    ''' recomputed and the combo is rebuilt with the edited data.
    ''' </summary>
    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        clPlanner.Initialize(False, False)
        clPlanner.EditTask(KeyInGantt)
        clundo.InitUndoStack()
        frmestimate.EstimateCalc.AdaptAllGanttInfoInWBS()
        AdaptTaskInfoAndCombo()
    End Sub

    ''' <summary>
    ''' Orders tasks by RowIndex for the combo. A repeated RowIndex is given a key counting up from
    ''' 100000 so it sorts after the real rows: row indexes 3, 1, 3 become 3, 1, 100000 and are
    ''' listed in the order 1, 3, 100000. Each text is indented five spaces per parent level.
    ''' </summary>
    Private Sub AdaptTaskInfoAndCombo()
        Dim OldBusy = Busy
        Busy = True
        Try
            TaskInfo = estimate.GetAllGanttTaskInfo(True, False, False)
            Dim TaskInfIntKey As New Dictionary(Of Integer, Estimate.GanttInfo)
            Dim counter As Integer = 100000
            For Each GanttInfo As Estimate.GanttInfo In TaskInfo.Values
                If Not TaskInfIntKey.ContainsKey(GanttInfo.RowIndex) Then
                    TaskInfIntKey.Add(GanttInfo.RowIndex, GanttInfo)
                Else
                    TaskInfIntKey.Add(counter, GanttInfo)
                    counter += 1
                End If
            Next
            Dim KeyList As New List(Of Integer)
            KeyList.AddRange(TaskInfIntKey.Keys)
            KeyList.Sort()
            ' The bound 0 To Count gives Count + 1 slots, with slot 0 set aside for the blank
            ' entry.
            ReDim KeysInGantt(0 To TaskInfIntKey.Count)
            ReDim TextsInGantt(0 To TaskInfIntKey.Count)
            KeysInGantt(0) = ""
            TextsInGantt(0) = ""
            For i As Integer = 0 To KeyList.Count - 1
                Dim GantInfo = TaskInfIntKey(KeyList(i))
                KeysInGantt(i + 1) = GantInfo.KeyInGantt
                Dim IndentLevel As Integer = GetIndentationLevel(GantInfo.KeyInGantt)
                Dim indentString As String = ""
                If IndentLevel > 0 Then
                    indentString = "".PadRight(IndentLevel * 5)
                End If
                TextsInGantt(i + 1) = indentString & GantInfo.TextInGantt
            Next
            cmbTask.Items.Clear()
            cmbTask.Items.AddRange(TextsInGantt)
            ' Re-syncs the selection and buttons with the new item list while Busy is still held.
            SelectTask()
        Finally
            Busy = OldBusy
        End Try
    End Sub

    ''' <summary>
    ''' Counts ParentKey steps up to a task with no parent: a task whose parent has a root parent
    ''' returns 2. The loop stops once the count passes 10, so the largest value returned is 11.
    ''' </summary>
    Private Function GetIndentationLevel(Byval KeyInGantt As Object) As Integer
        Dim IndentLvl As Integer = 0
        Do
            If TaskInfo(KeyInGantt).ParentKey = "" Then
                Return IndentLvl
            End If
            IndentLvl += 1
            KeyInGantt = TaskInfo(KeyInGantt).ParentKey
        Loop Until IndentLvl > 10
        Return IndentLvl
    End Function

    ''' <summary>
    ''' Lowers the rights flags from the user profile. A user path combined with transparency blocks
    ''' editing and adding or removing. When the TaskInGantt column is not editable, assigning is
    ''' blocked, and so is adding, because a new task is assigned immediately.
    ''' </summary>
    Private Sub frmGantt_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If estimate.UserPath <> "" AndAlso estimate.Transparency Then
            EditAllowed = False
            AddRemoveTasksAllowed = False
        End If
        If Not estimate.UserProfile.GetSheetProfile("P", "P", "", "", False).Editable Then EditAllowed = False
        If Not estimate.UserProfile.GetSheetProfile("P", "P", "", "", False).RowsAllowed Then AddRemoveTasksAllowed = False
        If Not estimate.UserProfile.GetColumnProfile("B", "TaskInGantt", "User", "").Editable Then
            AssignAllowed = False
            AddRemoveTasksAllowed = False
        End If
        If Not EditAllowed Then btnEdit.Enabled = False
        If Not AddRemoveTasksAllowed Then
            btnNewGroup.Enabled = False
            btnNewTask.Enabled = False
            btnRemoveGroup.Enabled = False
            btnRemoveTask.Enabled = False
        End If
        If Not AssignAllowed Then
            cmbTask.Enabled = False
        End If
    End Sub

End Class
End Namespace
