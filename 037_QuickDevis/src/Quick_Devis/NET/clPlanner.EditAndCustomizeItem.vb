' Opens an edit dialog for the row selected in the Gantt grid, first reshaping the stock task,
' group or resource dialog. EditItem chooses the path: more than one selected task goes to a
' multi-task form; otherwise the single item's type picks a dialog, and a CustomizeItem overload
' strips tabs from it. For tasks, it also swaps in a replacement task-type combo. The combo
' ComboSelectTaskType, the dialog DlgChangedGantt and VirtualGroupItemForHammock are shared class
' fields: EditItem creates the combo, CustomizeItem fills it and builds the virtual group, and
' EditItem reads both after the dialog closes to write hammock properties, then clears them.
' MoveControlOutOfTableLayoutPanel works on whatever TaskEditDialog DlgChangedGantt holds at that
' moment.
Imports QDAPI
Imports LorsaTro.API
Imports QDAPI.Common
Imports System.Windows.Forms
Imports MelneRia
Imports System.Runtime.InteropServices
Imports LorsaTro.Common
Imports Ixdaza.Gantt
Imports LorsaTroInterfaceMSProject
Imports QDBridgeVecteurPlus
Imports LorsaTro.ManagementBridge
Imports LorsaTro.WorkbookView
Imports LorsaTro.Dispatcher
Imports System.Reflection
Imports LorsaTroVsConnector

Namespace Quick_Devis.NET
Partial Public Class clPlanner

    ''' <summary>
    ''' Edits the item at the grid's selected row, or all selected tasks at once when more than one
    ''' task is selected, and then refreshes or recalculates the chart as each path needs.
    ''' </summary>
    Friend Sub EditItem()

        Dim RowIdx As Integer = GanttDataGrid1.SelectedRowIndex
        Dim Item As KS.Gantt.GanttItem = Nothing
        ' Set ByRef by the task overload of CustomizeItem, so the cleanup below removes the
        ' SelectedIndexChanged handler only when it was actually attached.
        Dim handlerAdded As Boolean = False

        ' A fresh combo is made on every call before any dialog opens; only the task-dialog
        ' customization places it on a form, and it is set back to Nothing once editing ends.
        ComboSelectTaskType = New ComboBox

        Me.ResetSharedValuesAtOpeningTime()

        ' A negative index means no grid row is selected, so no dialog opens and only the field
        ' resets at the end run.
        If RowIdx >= 0 Then

            Dim selectedItems As List(Of GanttItem) = Gantt1.SelectedItems.ToList
            Dim numberOfSelectedTasks As Integer = 0
            Dim tasksOptionAllowed As Boolean = False
            Dim listOfTasksSelected As New List(Of KS.Gantt.TaskItem)

            ' Only items of type Task are counted and collected; selected groups or resources are
            ' ignored, so selecting two groups still falls through to the single-item path below.
            If selectedItems.Count > 0 Then
                For Each GItem As KS.Gantt.GanttItem In Gantt1.SelectedItems
                    If GItem.ItemType = KS.Gantt.GanttItemType.Task Then
                        Dim lItem As TaskItem = GItem
                        If IsNothing(lItem) = False Then
                            If AllowHammockTasks Then
                                Dim objHammock As Object = lItem.GetProperty("IsHammock")
                                If IsNothing(objHammock) = False Then

                                    ' A task counts as a hammock only when IsHammock holds "x";
                                    ' any other value, including the empty string written when a
                                    ' hammock is turned back into a normal task, does not.
                                    If CType(objHammock, String) = "x" Then
                                        tasksOptionAllowed = True  'dont allow to plan tasks simutaneously when selected tasks includes hammock task
                                    End If

                                End If
                            End If


                            numberOfSelectedTasks = numberOfSelectedTasks + 1
                            listOfTasksSelected.Add(lItem)
                        End If
                    End If
                Next
            End If

            ' For example, three selected tasks including one hammock show a warning and stop,
            ' while three ordinary tasks open the multi-task form. Exactly one selected task, or
            ' none, goes to the single-item path that uses the grid row.
            If numberOfSelectedTasks > 1 Then
                'MULTIPLE LIFE CYCLE
                If tasksOptionAllowed = True Then
                    'EDIT OF HAMMOCK TASKS NOT ALLOWED
                    MdlCommonQDV.MsgBox(My.Resources.Resources.Msg_OneHammockTask, MsgBoxStyle.Exclamation, My.Resources.Resources.Msg_OneHammockTaskTitle, 0)
                    Exit Sub
                Else

                    ' Layout is suspended while the modal form is open, and the Finally block
                    ' resumes it even if the form throws.
                    Gantt1.SuspendLayout()
                    Try
                        Dim formEditMultipleTasks As New frmEditMultipleGanttTasks(listOfTasksSelected)
                        formEditMultipleTasks.ShowDialog()

                        If IsNothing(formEditMultipleTasks) = False Then
                            ' Rows are rearranged and tasks recalculated only when the form
                            ' reports a change, so cancelling leaves the chart untouched.
                            If formEditMultipleTasks.changed = True Then
                                Gantt1.AutoArrangeRows()
                                Gantt1.AutoMoveItems()
                                Gantt1.RecalculateTasks()

                                Gantt1.Refresh()
                                GanttDataGrid1.Refresh()
                            End If

                            formEditMultipleTasks.Dispose()
                        End If
                    Finally
                        Gantt1.ResumeLayout()
                    End Try
                    Exit Sub
                End If
            Else
                ' The single-item path takes the item from the grid row index, not from the Gantt
                ' selection list used above.
                Item = Gantt1.ItemByRowIndex(RowIdx)
                UndoText = My.Resources.Resources.Undo_GanttEditItem
                If Not Item Is Nothing Then

                    Dim OwnerPath As String = CType(Item.GetProperty("Owner"), String)
                    ' With transparency on and a non-empty UserPath, the item's Owner must start
                    ' with UserPath; for example, UserPath "A/B" allows Owner "A/B/C" but refuses
                    ' "A/X", and a missing Owner is refused too.
                    If estimate.Transparency Then
                        If estimate.UserPath <> "" Then
                            If OwnerPath Is Nothing OrElse OwnerPath.StartsWith(estimate.UserPath) = False Then
                                MdlCommonQDV.MsgBox(My.Resources.Resources.NotAllowedForNotOwnedItems, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                                Exit Sub
                            End If
                        End If
                    End If

                    If Item.ItemType = KS.Gantt.GanttItemType.Task Then
                        'MEMO BUG WORKAROUND
                        Dim initialItem As KS.Gantt.GanttItem = Item
                        ' In resource view, a non-header task row is replaced by the task from
                        ' Gantt1.Tasks with the same key. initialItem keeps the displayed row so
                        ' it can be scrolled back into view afterwards.
                        If Item.ItemType = KS.Gantt.GanttItemType.Task And Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.Resource And Not CType(Item, TaskItem).IsResourceHeaderItem Then
                            Item = Gantt1.Tasks.FindItemByKey(Item.Key)
                        End If
                        If Not MdlCommonQDV.Mainform Is Nothing Then
                            MdlCommonQDV.Mainform.Cursor = Cursors.WaitCursor
                        End If
                        ' The type is read again after the possible substitution; the substituted
                        ' item comes from the task list, so it stays in the Task branch.
                        Dim eItemtype As KS.Gantt.GanttItemType = Item.ItemType
                        If eItemtype = KS.Gantt.GanttItemType.Task Then

                            ' Resource header rows are edited through a ResourceEditDialog on
                            ' their parent item; other tasks go through a TaskEditDialog. Edit
                            ' runs before CustomizeItem so cboTaskType already holds the task's
                            ' type when the replacement combo copies it.
                            If CType(Item, TaskItem).IsResourceHeaderItem Then
                                DlgChangedGantt = New KS.Gantt.Dialogs.ResourceEditDialog()

                                DlgChangedGantt.Edit(Gantt1, CType(Item, KS.Gantt.ResourceItem).ParentItem)
                                Me.CustomizeItem(CType(DlgChangedGantt, KS.Gantt.Dialogs.ResourceEditDialog))
                            Else
                                DlgChangedGantt = New KS.Gantt.Dialogs.TaskEditDialog()

                                DlgChangedGantt.Edit(Gantt1, Item)
                                Me.CustomizeItem(CType(DlgChangedGantt, KS.Gantt.Dialogs.TaskEditDialog), handlerAdded, CType(Item, KS.Gantt.TaskItem))
                            End If
                        End If

                        If Not IsNothing(DlgChangedGantt) Then

                            DlgChangedGantt.ShowDialog(Gantt1)
                            ' Only an OK press applies the extra properties. The hammock choice is
                            ' read from the replacement combo, because the stock cboTaskType has
                            ' no hammock entry.
                            If DlgChangedGantt.OkPressed = True Then
                                'tricks : to consider hammock task as resource tasks and so to get id the task gantt is a hammock task ,we add the info in cbotaskType.seleteditem=Hammock task
                                If Item.ItemType = KS.Gantt.GanttItemType.Task Then
                                    If CType(Item, TaskItem).IsResourceHeaderItem = False Then
                                        Dim ct As TaskItem = CType(Item, TaskItem)

                                        If (AllowHammockTasks) Then
                                            If ComboSelectTaskType.SelectedItem = My.Resources.Resources.Hammock_Task Then

                                                ' A hammock gets its own date limits widened to the
                                                ' minimum and maximum dates, both date rules zeroed
                                                ' and its dependencies cleared before it is flagged.
                                                ct.EarliestStartDate = DateTime.MinValue
                                                ct.EarliestEndDate = DateTime.MinValue
                                                ct.LatestEndDate = DateTime.MaxValue
                                                ct.LatestStartDate = DateTime.MaxValue
                                                ct.StartDateRule = 0
                                                ct.EndDateRule = 0

                                                ct.Dependencies.Clear()

                                                ct.SetProperty("IsHammock", "x")

                                                'ADD LIST OF TASKS ON WHICH IS BONDED THE HAMMOCK (FOR LATER CONTROL ON DEPLACEMENT)
                                                Dim strBoundedTasks As String = ""

                                                ' Builds a "|"-terminated key list from the virtual
                                                ' group's children, whose Description holds the
                                                ' source key copied in CustomizeItem. For example,
                                                ' children "T1", "T2" and "T3" on hammock "T3" give
                                                ' "T1|T2|".
                                                If Not IsNothing(VirtualGroupItemForHammock) Then
                                                    If Not IsNothing(VirtualGroupItemForHammock.ChildItems) Then
                                                        For iniChild As Integer = 0 To VirtualGroupItemForHammock.ChildItems.Count - 1
                                                            ' Empty descriptions are skipped, and the hammock's
                                                            ' own key is skipped so it is never bound to itself.
                                                            If VirtualGroupItemForHammock.ChildItems(iniChild).Description <> "" Then
                                                                If VirtualGroupItemForHammock.ChildItems(iniChild).Description = ct.Key Then
                                                                    'skip the task itself
                                                                Else
                                                                    strBoundedTasks = strBoundedTasks + VirtualGroupItemForHammock.ChildItems(iniChild).Description + "|"
                                                                End If
                                                            End If
                                                        Next
                                                    End If

                                                End If

                                                ct.SetProperty("TasksWhichHammockIsBoundTo", strBoundedTasks)
                                                QDAPI.Common.SetTaksAsHammock(ct)

                                            Else
                                                ' Picking any other type clears both properties, so
                                                ' a task that was a hammock reverts to an ordinary
                                                ' task.
                                                ct.SetProperty("IsHammock", "")
                                                ct.SetProperty("TasksWhichHammockIsBoundTo", "")
                                            End If

                                        End If

                                        ' Runs for every non-header task that was confirmed with
                                        ' OK, whether or not it is a hammock.
                                        QDAPI.Common.AdaptAllGanttProperties(estimate)
                                    End If
                                End If

                                Gantt1.EnsureItemVisible(initialItem)
                                Me.ProperlySetHammockTasks()
                                Gantt1.RaiseItemsChanged()

                            End If
                            ' The dialog is disposed and the field cleared whether or not OK was
                            ' pressed.
                            CType(DlgChangedGantt, System.ComponentModel.Component).Dispose()
                            DlgChangedGantt = Nothing
                        End If
                        If Not IsNothing(ComboSelectTaskType) Then
                            If handlerAdded = True Then
                                ' The handler is attached only by the task-dialog customization,
                                ' so it is removed only when handlerAdded reports that it ran.
                                RemoveHandler ComboSelectTaskType.SelectedIndexChanged, AddressOf HandleComboTypeOfTask
                            End If

                        End If

                        ComboSelectTaskType = Nothing
                        VirtualGroupItemForHammock = Nothing

                        If Not Mainform Is Nothing Then
                            Mainform.Cursor = Cursors.Default
                        End If

                    ElseIf Item.ItemType = KS.Gantt.GanttItemType.Group Then
                        ' Group and resource dialogs are owned by frmestimate rather than Gantt1,
                        ' and their results are not checked here.
                        Dim Dlg As New KS.Gantt.Dialogs.GroupEditDialog()
                        Dlg.Edit(Gantt1, Item)

                        Me.CustomizeItem(Dlg, CType(Item, GroupItem))
                        Dlg.ShowDialog(frmestimate)
                        Dlg.Dispose()
                    ElseIf Item.ItemType = KS.Gantt.GanttItemType.Resource Then
                        Dim Dlg As New KS.Gantt.Dialogs.ResourceEditDialog()
                        Dlg.Edit(Gantt1, Item)

                        Me.CustomizeItem(Dlg)
                        Dlg.ShowDialog(frmestimate)
                        Dlg.Dispose()
                        ' Called after the resource dialog closes, whatever button was used.
                        RemoveMultipleSkills(Item)
                    End If
                    ' Runs after every single-item edit that got past the owner check, whatever
                    ' the item type.
                    Me.ReumberAllWBSTasksIfNeeded()
                End If
            End If
        End If

        ' The earlier Exit Sub paths do not reach these resets.
        UndoText = ""

        ComboSelectTaskType = Nothing
        VirtualGroupItemForHammock = Nothing


    End Sub

    ''' <summary>
    ''' Adapts the stock task dialog: removes tabs, hides stock controls, and puts
    ''' ComboSelectTaskType where cboTaskType was. It preselects the combo from the hammock flag or
    ''' the stock index. When hammocks are allowed, it also adds a child list that shows which tasks
    ''' and groups a hammock is bound to.
    ''' </summary>
    Private Sub CustomizeItem(ByVal DlgChangedGantt As KS.Gantt.Dialogs.TaskEditDialog, ByRef handlerAdded As Boolean, ByVal Item As KS.Gantt.TaskItem)

        'hammock tasks should be defined here = a task without duration, but whom start and end dates are defined
        DlgChangedGantt.tabMain.TabPages.RemoveByKey("tabPageProperties")

        ' Below version 40 the resources and work tabs are removed, and the combo below gets no
        ' Fixed_Work or Fixed_Units entries either.
        If estimate.MyAPI.Mainform.Version < 40 Then
            DlgChangedGantt.tabMain.TabPages.RemoveByKey("tabPageResources")
            DlgChangedGantt.tabMain.TabPages.RemoveByKey("tabPageWork")
        End If

        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.cboPriority)
        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.cboStatus)

        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.lblPriority)
        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.cboPriority)

        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.lblStatus)

        DlgChangedGantt.ucBarFormatStyle1.tabPageProgressBar.Visible = False
        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.lblPercent)
        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.lblPercentDone)
        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.txtPercentDone)
        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.lblTaskType)

        ' DropDownList limits the user to the listed entries, which EditItem later compares by
        ' their resource strings.
        ComboSelectTaskType.DropDownStyle = ComboBoxStyle.DropDownList

        ComboSelectTaskType.Location = New Point(11, 108)


        ComboSelectTaskType.Width = 258
        ComboSelectTaskType.Height = 23

        ComboSelectTaskType.Items.Clear()

        ComboSelectTaskType.Items.Add(My.Resources.Resources.Static_Task)
        ComboSelectTaskType.Items.Add(My.Resources.Resources.Fixed_Duration)
        If estimate.MyAPI.Mainform.Version >= 40 Then
            ComboSelectTaskType.Items.Add(My.Resources.Resources.Fixed_Work)
            ComboSelectTaskType.Items.Add(My.Resources.Resources.Fixed_Units)
        End If

        If AllowHammockTasks Then
            ComboSelectTaskType.Items.Add(My.Resources.Resources.Hammock_Task)
        End If

        ComboSelectTaskType.Name = "ComboSelectTaskType"
        ComboSelectTaskType.Visible = True
        ComboSelectTaskType.Enabled = True

        ' The combo goes into column 0, row 1 of the first control on the task tab. CObj defers
        ' the SetRowSpan and SetColumnSpan calls to late binding at run time.
        DirectCast(DlgChangedGantt.tabPageTask.Controls(0), TableLayoutPanel).Controls.Add(ComboSelectTaskType, 0, 1)
        CObj(DlgChangedGantt.tabPageTask.Controls(0)).SetRowSpan(ComboSelectTaskType, 1)
        CObj(DlgChangedGantt.tabPageTask.Controls(0)).SetColumnSpan(ComboSelectTaskType, 4)

        'tricks : to consider hammock task as resource tasks and so to get id the task gantt is a hammock task ,we add the info in cbotaskType.seleteditem=Hammock task
        Dim isHammock As Boolean = False
        Dim TasksOnWhichBound() As String = Nothing

        If AllowHammockTasks Then
            If IsNothing(Item) = False Then
                Dim objHammock As Object = Item.GetProperty("IsHammock")
                If IsNothing(objHammock) = False Then
                    If CType(objHammock, String) = "x" Then
                        isHammock = True

                        Dim TaskIdsFromPreviousHammock As Object = Item.GetProperty("TasksWhichHammockIsBoundTo")
                        If IsNothing(TaskIdsFromPreviousHammock) = False Then

                            ' Because the stored list ends with "|", Split yields an empty last
                            ' entry, and that entry matches no item key.
                            TasksOnWhichBound = Split(CType(TaskIdsFromPreviousHammock, String), "|")

                        End If
                    Else
                        isHammock = False
                    End If
                End If
            End If
        End If


        If isHammock = True Then
            ComboSelectTaskType.SelectedItem = My.Resources.Resources.Hammock_Task
            ' A hammock sets the stock combo to index 0 and the replacement combo to the hammock
            ' entry.
            DlgChangedGantt.cboTaskType.SelectedIndex = 0
            'Items of controls should be cleared (visible = false, reset items, etc...)
            Me.SetControlsForHammockTask()

        Else
            ' Maps the stock index to the replacement entries: 1 to Fixed_Units, 2 to Fixed_Work,
            ' 3 to Fixed_Duration, and any other index to Static_Task.
            Select Case DlgChangedGantt.cboTaskType.SelectedIndex
                Case 1
                    ComboSelectTaskType.SelectedItem = My.Resources.Resources.Fixed_Units
                Case 2
                    ComboSelectTaskType.SelectedItem = My.Resources.Resources.Fixed_Work
                Case 3
                    ComboSelectTaskType.SelectedItem = My.Resources.Resources.Fixed_Duration
                Case Else
                    ComboSelectTaskType.SelectedItem = My.Resources.Resources.Static_Task
            End Select
        End If


        ' Copies the stock combo's size and position, replacing the fixed values set above, before
        ' the stock combo is moved out of the panel.
        ComboSelectTaskType.Width = DlgChangedGantt.cboTaskType.Width
        ComboSelectTaskType.Height = DlgChangedGantt.cboTaskType.Height
        ComboSelectTaskType.Location = DlgChangedGantt.cboTaskType.Location

        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.cboTaskType)

        ' The handler is attached only after preselection, so the initial SelectedItem assignments
        ' do not trigger HandleComboTypeOfTask.
        AddHandler ComboSelectTaskType.SelectedIndexChanged, AddressOf HandleComboTypeOfTask

        handlerAdded = True
        If AllowHammockTasks Then

            ' The child list is created whenever hammocks are allowed, but it is shown and enabled
            ' only when the task is already a hammock.
            ListOfTasksDependentOnHammock = New KS.Gantt.Dialogs.EditControls.ucGroupChilds()
            ListOfTasksDependentOnHammock.Name = "ListOfTasksDependentOnHammock"

            DirectCast(DlgChangedGantt.tabPageTask.Controls(0), TableLayoutPanel).Controls.Add(ListOfTasksDependentOnHammock, 0, 3)
            CObj(DlgChangedGantt.tabPageTask.Controls(0)).SetColumnSpan(ListOfTasksDependentOnHammock, 9)
            CObj(DlgChangedGantt.tabPageTask.Controls(0)).SetRowSpan(ListOfTasksDependentOnHammock, 8)

            ListOfTasksDependentOnHammock.Width = 900
            ListOfTasksDependentOnHammock.Height = 275

            If isHammock = True Then
                ListOfTasksDependentOnHammock.Visible = True
                ListOfTasksDependentOnHammock.Enabled = True
            Else
                ListOfTasksDependentOnHammock.Visible = False
                ListOfTasksDependentOnHammock.Enabled = False
            End If

            Dim ListOfTasksIdsFromHammock As New List(Of String)
            If IsNothing(TasksOnWhichBound) = False Then
                ListOfTasksIdsFromHammock = TasksOnWhichBound.ToList
            End If

            'Manage here the group of TASKS, BY simulating a Virtual GroupItem
            VirtualGroupItemForHammock = New GroupItem
            Dim VirtualGantt As New KS.Gantt.Gantt

            For Each Igroup As GroupItem In Gantt1.Groups
                Dim GroupAsTask As New KS.Gantt.TaskItem
                GroupAsTask.Description = Igroup.Key
                GroupAsTask.Text = Igroup.Text
                VirtualGantt.AddTask(GroupAsTask)
                If ListOfTasksIdsFromHammock.Contains(Igroup.Key) Then
                    VirtualGroupItemForHammock.AddChild(GroupAsTask)
                End If

            Next

            For Each itm As KS.Gantt.TaskItem In Gantt1.Tasks
                Dim TaskAsTask As New KS.Gantt.TaskItem
                TaskAsTask.Description = itm.Key
                TaskAsTask.Text = itm.Text
                VirtualGantt.AddTask(TaskAsTask)

                If ListOfTasksIdsFromHammock.Contains(itm.Key) Then
                    VirtualGroupItemForHammock.AddChild(TaskAsTask)
                End If

            Next

            ListOfTasksDependentOnHammock.InitData(VirtualGantt, VirtualGroupItemForHammock)


            ' The Apply button is hidden, so changes on this path are applied only through OK.
            DlgChangedGantt.cmdApplyChanges.Visible = False

        End If

        ' so we hide everything except the combotasktype and we add this comboTasktypeSelect with the same localisation and sze than the original attributes

        Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.chkEstimated)
        If estimate.MyAPI.Mainform.Version < 40 Then
            Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.lblProjectCalendarCombinationMode)
            Me.MoveControlOutOfTableLayoutPanel(DlgChangedGantt.cboProjectCalendarCombinationMode)

        End If

    End Sub

    ''' <summary>
    ''' Removes the properties tab from group dialogs; under transparency with a non-empty UserPath,
    ''' the child-items tab is removed as well.
    ''' </summary>
    Private Sub CustomizeItem(ByVal DlgChangedGantt As KS.Gantt.Dialogs.GroupEditDialog, ByVal Item As KS.Gantt.GroupItem)

        DlgChangedGantt.tabMain.TabPages.Remove(DlgChangedGantt.tabPageProperties)
        If estimate.Transparency Then
            If estimate.UserPath <> "" Then
                DlgChangedGantt.tabMain.TabPages.Remove(DlgChangedGantt.tabPageChildItems)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the skills and properties tabs from resource dialogs.
    ''' </summary>
    Private Sub CustomizeItem(ByVal DlgChangedGantt As KS.Gantt.Dialogs.ResourceEditDialog)

        DlgChangedGantt.tabMain.TabPages.Remove(DlgChangedGantt.tpSkills)
        DlgChangedGantt.tabMain.TabPages.Remove(DlgChangedGantt.tabPageProperties)

    End Sub

    ''' <summary>
    ''' Hides the control and moves it from the table panel directly onto the task tab, so it no
    ''' longer takes a cell in the panel. It casts the DlgChangedGantt field, not a parameter, so it
    ''' works only while that field holds the TaskEditDialog being customised.
    ''' </summary>
    Private Sub MoveControlOutOfTableLayoutPanel(ByRef Control As Control)

        Control.Visible = False

        DirectCast(CType(DlgChangedGantt, KS.Gantt.Dialogs.TaskEditDialog).tabPageTask.Controls(0), TableLayoutPanel).Controls.Remove(Control)

        CType(DlgChangedGantt, KS.Gantt.Dialogs.TaskEditDialog).tabPageTask.Controls.Add(Control)

    End Sub

End Class
End Namespace
