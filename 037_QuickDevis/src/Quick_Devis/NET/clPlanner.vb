' Connects the estimate form's Gantt chart and task grid to the form's ribbon, context menus, undo
' stack and save timer. The constructor takes the chart, grid and estimate from the form, and
' every later method works through those references. Editing commands set UndoText before changing
' the chart and clear it afterwards, so that Gantt1_HistoryChanged can label the undo entry it
' records. AdaptRibbon is rerun after searches, undo and new history entries to recompute which
' commands are offered. SetPlannerBehavior switches the chart between a WBS layout and a waterfall
' layout.
Imports LorsaTro.Ui
Imports Ixdaza.Gantt
Imports Ixdaza.Gantt.Dialogs
Imports Ixdaza.Gantt.Dialogs.EditControls
Imports QDAPI
Imports QDAPI.Common
Imports LorsaTroAPI
Imports AlroNia
Imports MelneRia

Namespace Quick_Devis.NET

Partial Public Class clPlanner

    ''' <summary>
    ''' Taken from the form's MatchingEstimate in the constructor; it supplies the display and
    ''' editing flags, user path and undo-refresh flag.
    ''' </summary>
    Dim estimate As Estimate
    Public Gantt1 As KS.Gantt.Gantt
    Public _CalledFromMacros As Boolean = False
    Dim GanttDataGrid1 As GanttDataGrid
    ''' <summary>
    ''' AdaptRibbon and NewUndoEntry return at once while this is False.
    ''' </summary>
    Public Initialized As Boolean = False
    Dim HandlersAdded As Boolean = False
    Dim MyModified As Boolean = False
    ''' <summary>
    ''' Label for the next undo entry; when empty, NewUndoEntry uses the generic "Gantt changed"
    ''' text.
    ''' </summary>
    Dim UndoText As String = ""
    ''' <summary>
    ''' The task dialog open during InsertTaskInGantt; it is disposed and reset to Nothing before
    ''' that method returns.
    ''' </summary>
    Dim DlgChangedGantt As EditFormBase
    Dim CreationDate As Date = Now
    Dim ListOfHiddenTabPages As List(Of TabPage) = Nothing
    ''' <summary>
    ''' This field, ComboSelectTaskType and VirtualGroupItemForHammock hold hammock-selection state
    ''' for one InsertTaskInGantt call, and all three are cleared when it ends.
    ''' </summary>
    Dim ListOfTasksDependentOnHammock As ucGroupChilds = Nothing
    Dim ComboSelectTaskType As ComboBox = Nothing
    Dim VirtualGroupItemForHammock As GroupItem = Nothing
    Dim BlockAutoArrangeEvent As Boolean = False
    Dim AllowHammockTasks As Boolean = False

    ''' <summary>
    ''' Mirrors the GanttShownAsWBS flag as last applied by SetPlannerBehavior.
    ''' </summary>
    Dim PlannerIsShownAsAWBS As Boolean = False

    Dim SortColResources As Integer = 0
    Dim SortAscendingResources As Boolean = True
    Dim SortColSkills As Integer = 0
    Dim SortAscendingSkills As Boolean = True


    ''' <summary>
    ''' Builds a list of ribbon item names to remove from what the grid and chart can do now, then
    ''' hands it to the form with the profile restrictions. It acts only once initialized, only when
    ''' the estimate form is the active MDI child (unless the API runs inside the LorsaTro WBS), and
    ''' only on the P1, PRC, PR and PSK planner views.
    ''' </summary>
    Friend Sub AdaptRibbon()
        Dim DeleteItems As List(Of String)
        Dim CanDo As Boolean
        Dim RibbonObjectName As List(Of String)
        Dim PlannerView As String

        If Not Initialized Then Exit Sub
        If UsageOfAPI <> Usage.InWBSOfLorsaTro AndAlso (frmestimate.MdiParent Is Nothing OrElse frmestimate.MdiParent.ActiveMdiChild IsNot frmestimate) Then Exit Sub

        PlannerView = frmestimate.WhereAmI(False, False)
        If PlannerView <> "P1" AndAlso PlannerView <> "PRC" AndAlso PlannerView <> "PR" AndAlso PlannerView <> "PSK" Then Exit Sub

        DeleteItems = New List(Of String)
        ' The refresh buttons stay only while the estimate flags the Gantt for refresh;
        ' NewUndoEntry raises that flag.
        If Not estimate.MustReFreshGantt Then
            DeleteItems.Add("PanelRefreshButton")
            DeleteItems.Add("ButtonRefreshData")
        End If

        ' CanDo lets delete be offered even when the grid refuses it, but only for a selected task
        ' with negative duration. Example: DurationDays of -1 sets CanDo, so ButtonDeleteInGantt
        ' is kept and the delete menu item depends on the profile alone.
        CanDo = False
        If Not GanttDataGrid1.CanDelete Then
            If GanttDataGrid1.SelectedRowIndex >= 0 Then
                Dim SelectedGanttItem As GanttItem = Gantt1.ItemByRowIndex(GanttDataGrid1.SelectedRowIndex)
                If Not SelectedGanttItem Is Nothing Then
                    If SelectedGanttItem.ItemType = GanttItemType.Task Then
                        If SelectedGanttItem.DurationDays < 0 Then CanDo = True
                    End If
                End If
            End If
        End If

        If Not GanttDataGrid1.CanUndo Then
        End If
        If Not GanttDataGrid1.CanRedo Then
        End If
        If Not GanttDataGrid1.CanCut Then
            DeleteItems.Add("ButtonCutRows")
        End If
        If Not GanttDataGrid1.CanCopy Then
            DeleteItems.Add("ButtonCopyRows")
        End If
        If Not GanttDataGrid1.CanPaste Then
            DeleteItems.Add("ButtonPasteRows")
        End If
        If Not GanttDataGrid1.CanDelete AndAlso Not CanDo Then
            DeleteItems.Add("ButtonDeleteInGantt")
        End If
        If Not GanttDataGrid1.CanSelectAll Then
            DeleteItems.Add("ButtonSelectAll")
        End If
        If Not GanttDataGrid1.CanInverseSelection Then
            DeleteItems.Add("ButtonInverseSelection")
        End If
        If Not Gantt1.CanSearch Then
            DeleteItems.Add("ButtonFind")
        End If
        If Gantt1.Tasks.Count = 0 Then
            DeleteItems.Add("ButtonSetGanttASAP")
        End If

        ' Granular zoom is reported only when the chart's deepest zoom level is Periods.
        frmestimate.CurrentSettings.ZoomToGranularity = (Gantt1.MaxZoomLevel = Gantt.ZoomLevels.Periods)

        ' AdaptWithProfileInfo appends permission markers to this list, and the same list object
        ' then reaches the form's AdaptRibbon.
        RibbonObjectName = frmestimate.clUserProfile.ProfileInfo
        AdaptWithProfileInfo(RibbonObjectName)
        frmestimate.AdaptRibbon(Nothing, Nothing, 14, DeleteItems, 77, RibbonObjectName, "")

        'PaneStandardButtons
        frmestimate.EditTaskToolStripMenuItem.Enabled = GanttDataGrid1.SelectedRowIndex >= 0 And frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable
        ' The context-menu items repeat the ribbon state. Cut, paste, delete and insert also need
        ' RowsAllowed from the "P" sheet profile, while Edit needs only a selected row and
        ' Editable.
        frmestimate.CutTasksToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.CutRows.Enabled AndAlso GanttDataGrid1.CanCut And frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).RowsAllowed
        frmestimate.CopyTaskssToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.CopyRows.Enabled AndAlso GanttDataGrid1.CanCopy
        frmestimate.PasteTaskssToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.PasteRows.Enabled AndAlso GanttDataGrid1.CanPaste And frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).RowsAllowed
        frmestimate.PasteTasksBelowsToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.PasteRows.Enabled AndAlso GanttDataGrid1.CanPaste And frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).RowsAllowed
        frmestimate.PasteTasksAbovesToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.PasteRows.Enabled AndAlso GanttDataGrid1.CanPaste And frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).RowsAllowed
        frmestimate.DeleteTaskOrGroupToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.DeleteInGantt.Enabled AndAlso (GanttDataGrid1.CanDelete OrElse CanDo) And frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).RowsAllowed
        frmestimate.SelectAllToolStripMenuItem.Enabled = GanttDataGrid1.CanSelectAll
        frmestimate.InverseSelectionToolStripMenuItem.Enabled = GanttDataGrid1.CanInverseSelection
        frmestimate.FindToolStripMenuItem1.Enabled = Gantt1.CanSearch
        frmestimate.FindNextToolStripMenuItem.Enabled = Gantt1.CanSearchMore
        frmestimate.InsertTaskToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.InsertTaskInGantt.Enabled AndAlso frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).RowsAllowed
        frmestimate.InsertGroupToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.InsertGroupInGantt.Enabled AndAlso frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).RowsAllowed
        frmestimate.SummaryToolStripMenuItem1.Enabled = Elegant.Ui.ApplicationCommands.BreakdownSelection.Enabled AndAlso frmestimate.clUserProfile.Breakdown

        'PaneGeneral
        frmestimate.AddResourceToolStripMenuItem.Enabled = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable AndAlso (estimate.UserPath = "" OrElse Not estimate.Transparency)
        ' Resource and skill commands need an editable sheet and either an empty UserPath or
        ' Transparency switched off.
        frmestimate.EditResourceToolStripMenuItem.Enabled = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable AndAlso (estimate.UserPath = "" OrElse Not estimate.Transparency)
        frmestimate.DeleteResourceToolStripMenuItem.Enabled = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable AndAlso (estimate.UserPath = "" OrElse Not estimate.Transparency)
        frmestimate.AddSkillToolStripMenuItem.Enabled = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable AndAlso (estimate.UserPath = "" OrElse Not estimate.Transparency)
        frmestimate.RemoveSkillToolStripMenuItem.Enabled = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable AndAlso (estimate.UserPath = "" OrElse Not estimate.Transparency)

        ' A read-only sheet loses the grid's context menu entirely.
        If frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable Then
            GanttDataGrid1.ContextMenuStrip = frmestimate.ContextMenuDataGrid
        Else
            GanttDataGrid1.ContextMenuStrip = Nothing
        End If

        ' While the chart or grid has focus, the main form's RemoveCopyPasteShortcuts is called
        ' with False.
        If Gantt1.Focused OrElse GanttDataGrid1.Focused Then
            estimate.MyAPI.Mainform.RemoveCopyPasteShortcuts(False)
        End If

    End Sub

    ''' <summary>
    ''' Adds one marker name for each permission the "P" sheet profile lacks, plus
    ''' "EditAndFormatting" when either Edit or Formatting is missing. Example: Editable False,
    ''' Formatting True and RowHandling True add "Edit" and "EditAndFormatting".
    ''' </summary>
    Private Sub AdaptWithProfileInfo(ProfileInfo As List(Of String))
        Dim UserProfileSheet As UserProfile.Profile

        UserProfileSheet = frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False)

        If Not UserProfileSheet.Editable Then ProfileInfo.Add("Edit")
        If Not UserProfileSheet.Formatting Then ProfileInfo.Add("Formatting")

        If Not UserProfileSheet.RowHandling Then ProfileInfo.Add("RowHandling")

        If Not UserProfileSheet.Editable OrElse Not UserProfileSheet.Formatting Then
            ProfileInfo.Add("EditAndFormatting")
        End If

    End Sub

    ''' <summary>
    ''' Every other method relies on the chart, grid and estimate read here, so the form must have
    ''' created them before this runs.
    ''' </summary>
    Public Sub New(ByVal frmestimate As frmEstimate)
        Me.frmestimate = frmestimate
        Gantt1 = frmestimate.Gantt1
        GanttDataGrid1 = frmestimate.GanttDataGrid1
        estimate = frmestimate.MatchingEstimate
    End Sub

    ''' <summary>
    ''' Blanks both hammock properties on every task, then rearranges rows so the layout drops any
    ''' hammock placement.
    ''' </summary>
    Friend Sub ResetAllHammockTasks()
        For Each element In Gantt1.Tasks
            element.SetProperty("IsHammock", "")
            element.SetProperty("TasksWhichHammockIsBoundTo", "")
        Next
        Gantt1.AutoArrangeRows()
    End Sub

    ''' <summary>
    ''' Renumbering runs before the layout logic is replaced, so the new comparer sorts tasks on
    ''' fresh positions.
    ''' </summary>
    Friend Sub SetPlannerBehaviorFromOptions()
        ReumberAllWBSTasksIfNeeded()
        SetPlannerBehavior()
    End Sub

    ''' <summary>
    ''' Renumbering happens only while the estimate shows the Gantt as a WBS.
    ''' </summary>
    Private Sub ReumberAllWBSTasksIfNeeded()
        If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.GanttShownAsWBS) Then estimate.CheckAndRenumberGanttTasks()
    End Sub

    ''' <summary>
    ''' Swaps the layout logic and item comparer, the PositionOnScreen column, the project's
    ''' Behavior property and the paste menu variants. WBS mode shows paste below and above, while
    ''' waterfall mode shows plain paste.
    ''' </summary>
    Private Sub SetPlannerBehavior()
        Dim FormerValue As Boolean
        FormerValue = GanttDataGrid1.TaskColumns.Item("PositionOnScreen").Visible
        If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.GanttShownAsWBS) Then
            Gantt1.LayoutLogic = New MyLayoutLogic(Gantt1, frmestimate.MatchingEstimate, True)
            Dim MyGanttItemComparer1 As New CSAddOn.MyGanttItemComparerAsWBS
            Gantt1.LayoutLogic.ItemComparer = MyGanttItemComparer1
            GanttDataGrid1.TaskColumns.Item("PositionOnScreen").Visible = True
            Gantt1.Project.SetProperty("Behavior", "WBS")
            frmestimate.PasteTaskssToolStripMenuItem.Visible = False
            frmestimate.PasteTasksBelowsToolStripMenuItem.Visible = True
            frmestimate.PasteTasksAbovesToolStripMenuItem.Visible = True
            PlannerIsShownAsAWBS = True
        Else
            Gantt1.LayoutLogic = New MyLayoutLogic(Gantt1, frmestimate.MatchingEstimate, False)
            Dim MyGanttItemComparer2 As New CSAddOn.MyGanttItemComparer
            Gantt1.LayoutLogic.ItemComparer = MyGanttItemComparer2
            GanttDataGrid1.TaskColumns.Item("PositionOnScreen").Visible = False
            Gantt1.Project.SetProperty("Behavior", "Waterfall Diagram")
            frmestimate.PasteTaskssToolStripMenuItem.Visible = True
            frmestimate.PasteTasksBelowsToolStripMenuItem.Visible = False
            frmestimate.PasteTasksAbovesToolStripMenuItem.Visible = False
            PlannerIsShownAsAWBS = False
        End If

        AllowHammockTasks = estimate.EditingOptions.GetFlag(clEditingOptions.FL.AllowHammockTasksInGantt)

        ' Refresh and re-layout run only when the column visibility actually flipped, so repeated
        ' calls with unchanged options cost nothing.
        If FormerValue <> GanttDataGrid1.TaskColumns.Item("PositionOnScreen").Visible Then
            GanttDataGrid1.Refresh()
            Gantt1.AutoArrangeRows()
        End If

    End Sub

    Private Sub EstimateChanged(ByVal sender As Object, ByVal e As Estimate.EstimateChangedEventArgs)

        Dim ChangedPart As Estimate.WhatIsChanged = e.ChangedPart

    End Sub

    ''' <summary>
    ''' Writes the chart to a temporary XML file with groups, resources and methods but no baseline,
    ''' and passes the estimate's collapsed groups along.
    ''' </summary>
    Friend Sub ExportMsProject_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        Dim CopyGroups As Boolean = True
        Dim CopyResources As Boolean = True
        Dim CopyBaseLine As Boolean = False
        Dim CopyMethods As Boolean = True


        Dim MsProjectExporter As New GarvaNor.InterfaceMsProject
        Dim XmlFileName As String = estimate.MyAPI.GetQdvTempFileName("xml", "QDVtemp_", True)

        MsProjectExporter.ExportToMsProjectXML(Gantt1, CopyGroups, CopyResources, CopyBaseLine, CopyMethods, XmlFileName, estimate.CollapsedGanttGroups)

    End Sub

    Friend Sub ImportMsProject_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        Call MsgBox("Sorry, not realized yet. Can only export to Ms Project!", MsgBoxStyle.Exclamation, "", Nothing)
    End Sub

    ''' <summary>
    ''' Asks for a target path and disposes the dialog on both the cancel and the OK path. Update
    ''' repaints the form before the grid bitmap is captured. The bitmap is saved in PNG format,
    ''' errors are shown in a message box, and the Finally block disposes the bitmap.
    ''' </summary>
    Friend Sub GanttImage_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)

        Dim FileName As String = ""
        Dim OpenFileDialog1 As New SaveFileDialog

        ' Show dialog
        OpenFileDialog1.Title = My.Resources.Resources.Gantt_ExportAsImage
        OpenFileDialog1.Filter = My.Resources.Resources.Gantt_Images
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.DefaultExt = "jpg"
        OpenFileDialog1.FileName = ""
        If OpenFileDialog1.ShowDialog(frmestimate) <> DialogResult.OK Then
            OpenFileDialog1.Dispose()
            Exit Sub
        End If

        FileName = OpenFileDialog1.FileName
        OpenFileDialog1.Dispose()
        frmestimate.Update()
        Dim myBitmap As Bitmap = Nothing
        Try
            myBitmap = GanttDataGrid1.GetBitmap
            If myBitmap IsNot Nothing Then myBitmap.Save(FileName, System.Drawing.Imaging.ImageFormat.Png)
        Catch ex As Exception
            Call MsgBox(ex.Message, MsgBoxStyle.Exclamation, "", Nothing)
        Finally
            If myBitmap IsNot Nothing Then myBitmap.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' In WBS mode a new task needs a selected row once the chart holds any task; an empty chart
    ''' accepts an insert with no selection.
    ''' </summary>
    Friend Sub InsertTaskInGantt()
        Dim ChangedGantt As Gantt

        If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.GanttShownAsWBS) Then
            If Gantt1.Tasks.Count <> 0 AndAlso Gantt1.SelectedItems.Count = 0 Then
                MsgBox(My.Resources.Resources.SelectTaskOrGroup, MsgBoxStyle.Exclamation, My.Resources.Resources.NoSelection, Nothing)
                Exit Sub
            End If
        End If

        Dim CustomizeRepeated As Boolean = False

        ComboSelectTaskType = New ComboBox
        ResetSharedValuesAtOpeningTime()

        UndoText = My.Resources.Resources.Undo_GanttInsertTask

        clPlanner.CursorWait()

        Dim ConvFunctions As New CSAddOn.ConversionFunctions

        Dim StartDate As Date = Gantt1.StartDate


        ' Default span is the chart start plus 10 days, with a fallback to now when it falls
        ' outside 1980 to 2099. Example: a chart start in 1970 gives now to now plus 10 days.
        Dim EndDate As Date = Gantt1.StartDate.AddDays(10)
        If StartDate < "1980.01.01" Or EndDate > "2099.01.01" Then
            StartDate = Now
            EndDate = Now.AddDays(10)
        End If


        Dim IsOnLastRow As Boolean = False
        Dim ParentGroup As String = ""
        Dim SelectedRowPositionOnScreen As Integer = 0
        Dim SelectedTaskIndex As Integer = -1

        ' With a selected grid row, the selection is narrowed to that row's item, which supplies
        ' the dates, parent group, task list index and, in WBS mode, its screen position parsed in
        ' US format. With no selection, IsOnLastRow is set.
        If Gantt1.SelectedItems.Count > 0 Then
            If GanttDataGrid1.SelectedRowIndex >= 0 Then
                Dim SelectedGanttItem As GanttItem = Gantt1.ItemByRowIndex(GanttDataGrid1.SelectedRowIndex)
                If Not SelectedGanttItem Is Nothing Then
                    Gantt1.SelectNone()
                    Gantt1.SelectGanttItem(SelectedGanttItem)
                    StartDate = SelectedGanttItem.StartDate
                    EndDate = SelectedGanttItem.EndDate
                    ' Groups or odd items can end before they start, so the end is reset to ten
                    ' days after the start.
                    If EndDate < StartDate Then
                        EndDate = StartDate.AddDays(10)
                    End If
                    ParentGroup = SelectedGanttItem.ParentItemKey
                    If TypeOf SelectedGanttItem Is TaskItem Then SelectedTaskIndex = Gantt1.Tasks.IndexOf(CType(SelectedGanttItem, TaskItem))
                    If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.GanttShownAsWBS) Then
                        If CStr(SelectedGanttItem.GetProperty("PositionOnScreen")) <> "" Then SelectedRowPositionOnScreen = CInt(ConvFunctions.USStringToDouble(CStr(SelectedGanttItem.GetProperty("PositionOnScreen"))))
                    End If
                End If
            Else
                IsOnLastRow = True
            End If
        Else
            IsOnLastRow = True
        End If

        ' The new task starts as an ASAP task under the selected item's parent group.
        Dim NewTask As New TaskItem
        NewTask.StartDate = StartDate
        NewTask.EndDate = EndDate
        NewTask.TaskType = TaskItem.TaskTypes.Task
        NewTask.ASAP = True
        NewTask.ParentItemKey = ParentGroup

        ChangedGantt = New Gantt()
        ChangedGantt.AddTask(NewTask)

        DlgChangedGantt = New TaskEditDialog
        DlgChangedGantt.Edit(Gantt1, NewTask)
        ' After CustomizeItem runs, the dialog's own task-type controls are hidden and ASAP is
        ' forced checked.
        CustomizeItem(DlgChangedGantt, CustomizeRepeated, NewTask)


        CType(DlgChangedGantt, TaskEditDialog).chkASAP.Checked = True
        CType(DlgChangedGantt, TaskEditDialog).cboTaskType.Visible = False
        CType(DlgChangedGantt, TaskEditDialog).lblTaskType.Visible = False
        CType(DlgChangedGantt, TaskEditDialog).chkEstimated.Visible = False

        DlgChangedGantt.ShowDialog(frmestimate)

        If DlgChangedGantt.OkPressed Then
            ' The owner is stamped only on OK, and AdjustGroupOwnerAccordingToSubtasks later reads
            ' it.
            NewTask.SetProperty("Owner", estimate.UserPath)

            ' The hammock list is built from child Descriptions of the virtual group, skipping
            ' empty ones and the new task's own key, joined with pipes. Example: children "T1", ""
            ' and "T2" give "T1|T2|".
            If AllowHammockTasks AndAlso ComboSelectTaskType.SelectedItem = My.Resources.Resources.Hammock_Task Then
                Application.DoEvents()
                NewTask.SetProperty("IsHammock", "x")
                Dim TasksWhichHammockIsBoundTo As String = ""
                If Not IsNothing(VirtualGroupItemForHammock) AndAlso Not IsNothing(VirtualGroupItemForHammock.ChildItems) Then
                    For i As Integer = 0 To VirtualGroupItemForHammock.ChildItems.Count - 1
                        If VirtualGroupItemForHammock.ChildItems.Item(i).Description <> "" AndAlso VirtualGroupItemForHammock.ChildItems.Item(i).Description <> NewTask.Key Then
                            TasksWhichHammockIsBoundTo = TasksWhichHammockIsBoundTo & VirtualGroupItemForHammock.ChildItems.Item(i).Description & "|"
                        End If
                    Next
                End If
                NewTask.SetProperty("TasksWhichHammockIsBoundTo", TasksWhichHammockIsBoundTo)
                QDAPI.Common.GanttToProperties(NewTask)
                SetTaksAsHammock(NewTask)
            End If

            ' The parent key can change in the dialog, so the group is looked up again from the
            ' task's current key.
            If NewTask.ParentItemKey <> "" Then
                Dim GroupForNewTask As GroupItem = Gantt1.Groups(NewTask.ParentItemKey)
                If Not IsNothing(GroupForNewTask) Then GroupForNewTask.AddChild(NewTask)
            End If
            Gantt1.SuspendLayout()
            ' Row 0 or no row selected falls through to Add. In waterfall mode Insert uses the
            ' selected task's list index less one; a selected group or first task falls to Add.
            If GanttDataGrid1.SelectedRowIndex > 0 Then
                ' In WBS mode, a task still under the selected row's parent gets that row's
                ' position plus 0.00001 with six decimals. Example: 12 gives " 12.000010", which
                ' sorts it right after that row until renumbering. Otherwise the task gets the
                ' fixed position " 100000".
                If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.GanttShownAsWBS) Then
                    If NewTask.ParentItemKey = ParentGroup And Not IsOnLastRow Then
                        NewTask.SetProperty("PositionOnScreen", " " & (SelectedRowPositionOnScreen + 0.00001).ToString("0.000000", System.Globalization.CultureInfo.InvariantCulture))
                        Gantt1.Tasks.Add(NewTask)
                        ReumberAllWBSTasksIfNeeded()
                    Else
                        NewTask.SetProperty("PositionOnScreen", " 100000")
                        Gantt1.Tasks.Add(NewTask)
                    End If
                Else
                    If SelectedTaskIndex > 0 Then
                        Gantt1.Tasks.Insert(SelectedTaskIndex - 1, NewTask)
                    Else
                        Gantt1.Tasks.Add(NewTask)
                    End If
                End If
            Else
                Gantt1.Tasks.Add(NewTask)
            End If
            ' Layout resumes only after insertion. The task is then brought into view and selected
            ' in both the chart and the grid, its properties are synced, and WBS numbering is
            ' refreshed.
            Gantt1.ViewMode = Gantt.ViewModes.Waterfall
            Gantt1.ResumeLayout()
            Gantt1.AutoArrangeRows()
            Gantt1.AutoMoveItems()
            Gantt1.EnsureItemVisible(NewTask)
            Gantt1.SelectNone()
            Gantt1.SelectGanttItem(NewTask)
            GanttDataGrid1.SelectedRowIndex = NewTask.RowIndex
            GanttToProperties(NewTask)
            ReumberAllWBSTasksIfNeeded()

            GanttDataGrid1.Refresh()
            Gantt1.Refresh()
        End If

        ' Cleanup runs after OK and cancel alike. The combo handler is removed only when
        ' CustomizeRepeated ended True.
        ListOfTasksDependentOnHammock = Nothing
        If Not IsNothing(ComboSelectTaskType) Then
            If CustomizeRepeated Then RemoveHandler ComboSelectTaskType.SelectedIndexChanged, AddressOf HandleComboTypeOfTask
        End If
        ComboSelectTaskType = Nothing
        VirtualGroupItemForHammock = Nothing
        DlgChangedGantt.Dispose()
        DlgChangedGantt = Nothing
        UndoText = ""
        ChangedGantt.Dispose()

    End Sub

    ''' <summary>
    ''' Passing Nothing to Edit makes the dialog create a new group. On OK, every group's owner is
    ''' recomputed, because the dialog may have changed memberships.
    ''' </summary>
    Friend Sub InsertGroupInGantt()

        UndoText = My.Resources.Resources.Undo_GanttInsertGroup

        clPlanner.CursorWait()


        Dim DlgGroup As New GroupEditDialog
        CustomizeItem(DlgGroup, Nothing)
        DlgGroup.Edit(Gantt1, Nothing)

        DlgGroup.ShowDialog(frmestimate)

        If DlgGroup.OkPressed Then
            Gantt1.ViewMode = Gantt.ViewModes.Waterfall

            For Each group In Gantt1.Groups
                AdjustGroupOwnerAccordingToSubtasks(group)
            Next

        End If

        DlgGroup.Dispose()
        DlgGroup = Nothing
        UndoText = ""

    End Sub

    ''' <summary>
    ''' The owner is the value shared by all tasks in the group, or an empty string once two differ.
    ''' Example: "A","A" gives "A", and "A","B" gives "". A group with no tasks gets Nothing.
    ''' </summary>
    Private Sub AdjustGroupOwnerAccordingToSubtasks(ByVal grp As GroupItem)
        Dim TasksInGroup As IEnumerable(Of TaskItem) = (From task As TaskItem In Gantt1.Tasks Where task.ParentItemKey = grp.Key)
        Dim GroupOwner As String = Nothing

        For Each task As TaskItem In TasksInGroup
            Dim TaskOwner As String = task.GetProperty("Owner")
            If GroupOwner Is Nothing Then
                GroupOwner = TaskOwner
            ElseIf GroupOwner <> TaskOwner Then
                GroupOwner = ""
                Exit For
            End If
        Next

        grp.SetProperty("Owner", GroupOwner)
    End Sub


    Public Shared Sub CursorWait()

        Cursor.Current = Cursors.WaitCursor

    End Sub

    ''' <summary>
    ''' AdaptRibbon reruns so Find Next reflects whether more matches exist.
    ''' </summary>
    Friend Sub Search()

        Gantt1.ShowSearchDialog()
        AdaptRibbon()

    End Sub

    Friend Sub SearchNext()
        Gantt1.Search()
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' UndoText brackets the call so any undo entry recorded while it runs carries the ASAP label.
    ''' </summary>
    Friend Sub SetGanttASAP_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        UndoText = My.Resources.Resources.Undo_GanttSetAsap
        Gantt1.AlignProjectASAP()
        UndoText = ""
    End Sub

    ''' <summary>
    ''' Each chart history change adds an undo entry and restarts the save countdown.
    ''' </summary>
    Private Sub Gantt1_HistoryChanged(sender As Object, e As EventArgs)
        NewUndoEntry()
        StartOrRestartTimerToSave()
    End Sub

    ''' <summary>
    ''' Stopping the timer before Start restarts the countdown, so the save fires 30 seconds after
    ''' the latest change, not after the first one.
    ''' </summary>
    Private Sub StartOrRestartTimerToSave()
        If frmestimate.SaveGanttTimer.Enabled Then frmestimate.SaveGanttTimer.Enabled = False
        frmestimate.SaveGanttTimer.Interval = 30000  ' Save every 30 seconds
        frmestimate.SaveGanttTimer.Start()
    End Sub

    ''' <summary>
    ''' Flags the estimate for refresh and commits an empty transaction that holds only the Undo and
    ''' Redo callbacks. The chart's own history does the real reversal.
    ''' </summary>
    Private Sub NewUndoEntry()
        If Not Initialized Then Exit Sub
        estimate.MustReFreshGantt = True
        Dim PositionInfo As New clUndoBase2.PositionInfo
        PositionInfo.UndoFunction = AddressOf Undo
        PositionInfo.RedoFunction = AddressOf Redo
        PositionInfo.AlsoAction = True              ' redo will also trigger an action.
        clUndo.BeginTransaction(If(Me.UndoText = "", My.Resources.Resources.Undo_GanttChanged, Me.UndoText), PositionInfo, False)
        clUndo.CommitTransaction(Nothing)
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' A planner page must show before Gantt1.Undo runs. From P2 the planner view is switched, and
    ''' from any other page the planner tab is selected.
    ''' </summary>
    Private Sub Undo(ByVal posInfo As clUndoBase2.PositionInfo)

        Dim Page As String

        Page = frmestimate.WhereAmI(False, False)

        If Page <> "P1" AndAlso Page <> "PRC" AndAlso Page <> "PR" AndAlso Page <> "PSK" Then
            If Page = "P2" Then
                frmestimate.SwitchPlannerView(frmestimate.TabRightPlanner)
            Else
                frmestimate.PlannerTab = frmestimate.TabRightPlanner
                frmestimate.TabControl1.SelectedIndex = frmestimate.Tabs.Item("P")
            End If
        End If

        Gantt1.Undo()

        ' The page is read again after undo, and its view mode is restored or its resource or
        ' skill list is refilled.
        Page = frmestimate.WhereAmI(False, False)

        Select Case Page
            Case "P1"
                Gantt1.ViewMode = Gantt.ViewModes.Waterfall
            Case "PRC"
                Gantt1.ViewMode = Gantt.ViewModes.Graphic
            Case "PR"
                FillResources(Nothing)
            Case "PSK"
                FillSkills()
        End Select

        AdaptRibbon()

    End Sub

End Class

End Namespace
