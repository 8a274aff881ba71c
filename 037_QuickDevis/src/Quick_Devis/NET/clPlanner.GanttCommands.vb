' Handles the planner's Gantt chart: it adjusts the task edit dialog when the task type changes,
' reacts to clicks, double-clicks, moves and collapse/expand on chart items, and carries out
' commands such as clipboard operations, zooming, printing, settings, resource adjustment and
' saving. The hammock task case hides the constraints and dependencies tab pages and keeps them in
' ListOfHiddenTabPages until they are put back, so a hide must always be matched by a restore.
' UndoText is filled just before an operation that records history and emptied right after.
' MyModified, estimate.mustrecord and the save timer together decide when Save writes the Gantt
' back to the estimate.
Imports System.Collections.Generic
Imports Ixdaza.Gantt
Imports Ixdaza.Gantt.Dialogs
Imports Ixdaza.Gantt.Dialogs.EditControls
Imports QDAPI

Namespace Quick_Devis.NET
Partial Public Class clPlanner

#Region "Private Members"

    ' SHARED VALUES USED BY SMART FORMS :

#End Region


#Region "Specific to Changed Gantt Dialogs / example"
    ''' <summary>
    ''' Resets the dialog to its non-hammock layout first, then maps the chosen text onto the hidden
    ''' task type combo: Fixed_Units gives index 1, Fixed_Work 2, Fixed_Duration 3, and Hammock_Task
    ''' or any other text gives 0. Only the hammock case then hides the date and milestone controls
    ''' again. The sender must be a ComboBox, otherwise CType throws.
    ''' </summary>
    Private Sub HandleComboTypeOfTask(sender As Object, e As EventArgs)
        DirectCast(DlgChangedGantt, TaskEditDialog).chkIsMileStone.Visible = True
        DirectCast(DlgChangedGantt, TaskEditDialog).chkASAP.Visible = True
        DirectCast(DlgChangedGantt, TaskEditDialog).txtStartDate.Visible = True
        DirectCast(DlgChangedGantt, TaskEditDialog).txtEndDate.Visible = True
        DirectCast(DlgChangedGantt, TaskEditDialog).lblStartDate.Visible = True
        DirectCast(DlgChangedGantt, TaskEditDialog).lblEndDate.Visible = True
        ' Restoring before a possible hammock setup keeps hide and restore balanced: without it,
        ' choosing Hammock twice would look up pages that are already removed and store Nothing in
        ' place of the real pages.
        RestoreTabPagesForNonHammock()
        Dim s As String = CType(sender, ComboBox).Text
        Select Case s
            Case My.Resources.Resources.Fixed_Units
                DirectCast(DlgChangedGantt, TaskEditDialog).cboTaskType.SelectedIndex = 1
            Case My.Resources.Resources.Fixed_Work
                DirectCast(DlgChangedGantt, TaskEditDialog).cboTaskType.SelectedIndex = 2
            Case My.Resources.Resources.Fixed_Duration
                DirectCast(DlgChangedGantt, TaskEditDialog).cboTaskType.SelectedIndex = 3

            Case My.Resources.Resources.Hammock_Task
                DirectCast(DlgChangedGantt, TaskEditDialog).cboTaskType.SelectedIndex = 0
                SetControlsForHammockTask()
            Case Else
                DirectCast(DlgChangedGantt, TaskEditDialog).cboTaskType.SelectedIndex = 0
        End Select
        ' The built-in type combo, its label and the estimated checkbox stay hidden whatever was
        ' chosen, so the sender combo remains the only visible type selector.
        DirectCast(DlgChangedGantt, TaskEditDialog).cboTaskType.Visible = False
        DirectCast(DlgChangedGantt, TaskEditDialog).lblTaskType.Visible = False
        DirectCast(DlgChangedGantt, TaskEditDialog).chkEstimated.Visible = False
    End Sub

    ''' <summary>
    ''' Does something only while pages are stored. Constraints goes back at index 1 before
    ''' dependencies goes to index 3, so the first insert shifts the later pages into the positions
    ''' the second insert expects.
    ''' </summary>
    Private Sub RestoreTabPagesForNonHammock()
        If Not IsNothing(ListOfHiddenTabPages) Then
            ' Restore tab pages :
            DlgChangedGantt.tabMain.TabPages.Insert(1, ListOfHiddenTabPages(0))
            DlgChangedGantt.tabMain.TabPages.Insert(3, ListOfHiddenTabPages(1))
            ' Setting the list to Nothing marks that no pages are hidden, so a second restore call
            ' does nothing.
            ListOfHiddenTabPages = Nothing

            ' restore generic controls :
            DirectCast(DlgChangedGantt, TaskEditDialog).cboEndDateRule.Enabled = True

        End If

        If Not IsNothing(ListOfTasksDependentOnHammock) Then
            ListOfTasksDependentOnHammock.Visible = False
            ListOfTasksDependentOnHammock.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Hides the date and milestone controls and removes the constraints and dependencies pages.
    ''' The list of dependent tasks is shown and enabled only if it exists.
    ''' </summary>
    Private Sub SetControlsForHammockTask()
        DirectCast(DlgChangedGantt, TaskEditDialog).chkIsMileStone.Visible = False
        DirectCast(DlgChangedGantt, TaskEditDialog).chkASAP.Visible = False
        DirectCast(DlgChangedGantt, TaskEditDialog).txtStartDate.Visible = False
        DirectCast(DlgChangedGantt, TaskEditDialog).txtEndDate.Visible = False
        DirectCast(DlgChangedGantt, TaskEditDialog).lblStartDate.Visible = False
        DirectCast(DlgChangedGantt, TaskEditDialog).lblEndDate.Visible = False
        ' The pages are captured by key before RemoveByKey runs, because a key lookup afterwards
        ' would no longer find them and the restore would have nothing to insert.
        ListOfHiddenTabPages = New List(Of TabPage)
        ListOfHiddenTabPages.Add(DlgChangedGantt.tabMain.TabPages("tabPageConstraints"))
        ListOfHiddenTabPages.Add(DlgChangedGantt.tabMain.TabPages("tabPageDependencies"))

        DirectCast(DlgChangedGantt, TaskEditDialog).cboEndDateRule.Enabled = False

        DlgChangedGantt.tabMain.TabPages.RemoveByKey("tabPageConstraints")
        DlgChangedGantt.tabMain.TabPages.RemoveByKey("tabPageDependencies")

        If Not IsNothing(ListOfTasksDependentOnHammock) Then
            ListOfTasksDependentOnHammock.Visible = True
            ListOfTasksDependentOnHammock.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Clearing the stored pages at dialog opening stops pages captured for an earlier dialog from
    ''' being inserted into a new one.
    ''' </summary>
    Private Sub ResetSharedValuesAtOpeningTime()
        CreationDate = Now()
        ListOfHiddenTabPages = Nothing
    End Sub

    ''' <summary>
    ''' On a right-click with at most one item selected, the grid row and the chart selection are
    ''' both moved to the clicked item, so the two controls agree on which item is selected.
    ''' </summary>
    Private Sub Gantt1_ItemClick(ByVal sender As Object, ByVal e As KS.Gantt.GanttItemMouseEventArgs)
        ' Multiple selections are left untouched :
        If Gantt1.SelectedItems.Count <= 1 AndAlso e.Mouse.Button = MouseButtons.Right Then
            Gantt1.SelectNone()
            GanttDataGrid1.SelectItem(e.Item.RowIndex)
            GanttDataGrid1.SelectedRowIndex = e.Item.RowIndex
            Gantt1.SelectGanttItem(e.Item)
        End If
    End Sub

    ''' <summary>
    ''' Resource items edit themselves, and resource header task items edit their parent resource;
    ''' both need the "P" sheet profile to be editable and either an empty UserPath or Transparency
    ''' off. Groups need only the editable profile, and other task items switch to the minutes view.
    ''' The header check runs before the plain task branch because header items are task items too.
    ''' RemoveMultipleSkills runs only after the resource dialog has closed.
    ''' </summary>
    Private Sub Gantt1_ItemDoubleClick(ByVal sender As Object, ByVal e As KS.Gantt.GanttItemMouseEventArgs)
        If e.Item.ItemType = GanttItemType.ResourceItem Then
            If frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable = True Then
                If estimate.UserPath = "" Or estimate.Transparency = False Then

                    Dim dlg As New ResourceEditDialog
                    dlg.Edit(Gantt1, CType(e.Item, KS.Gantt.BaseItemText))
                    CustomizeItem(dlg)
                    dlg.ShowDialog(frmestimate)
                    dlg.Dispose()
                    RemoveMultipleSkills(CType(e.Item, KS.Gantt.ResourceItem))
                End If
            End If
        ElseIf e.Item.ItemType = GanttItemType.TaskItem AndAlso (CType(e.Item, KS.Gantt.TaskItem)).IsResourceHeaderItem = True Then
            If frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable = True Then
                If estimate.UserPath = "" Or estimate.Transparency = False Then

                    Dim dlg As New ResourceEditDialog
                    dlg.Edit(Gantt1, CType(e.Item.ParentItem, KS.Gantt.BaseItemText))
                    CustomizeItem(dlg)
                    dlg.ShowDialog(frmestimate)
                    dlg.Dispose()
                    RemoveMultipleSkills(CType(e.Item.ParentItem, KS.Gantt.ResourceItem))
                End If
            End If
        ElseIf e.Item.ItemType = GanttItemType.Group Then
            If frmestimate.clUserProfile.GetSheetProfile("P", "P", "", "", False).Editable = True Then
                Dim GanttDialog As New GroupEditDialog
                GanttDialog.Edit(Gantt1, CType(e.Item, KS.Gantt.BaseItemText))
                CustomizeItem(GanttDialog, CType(e.Item, KS.Gantt.GroupItem))
                GanttDialog.ShowDialog(frmestimate)
                GanttDialog.Dispose()
            End If
        ElseIf e.Item.ItemType = GanttItemType.TaskItem Then
            frmestimate.SwitchPlannerView(frmestimate.TabRightPlannerMinutes)
        End If
    End Sub

    Private Sub Gantt1_MovingItem(ByVal sender As Object, ByVal e As KS.Gantt.GanttItemEventArgs)
        ShowItemStatus(e.Item)
    End Sub

    ''' <summary>
    ''' Keeps estimate.CollapsedGanttGroups in step with the group's state. The Contains checks stop
    ''' a key from being added twice or removed when it is absent. The item is cast to GroupItem, so
    ''' this handler expects group items only.
    ''' </summary>
    Private Sub Gantt1_AfterItemCollapseExpand(ByVal sender As Object, ByVal e As KS.Gantt.GanttItemEventArgs)
        MyModified = True
        estimate.mustrecord = True
        If CType(e.Item, KS.Gantt.GroupItem).IsExpanded Then
            If estimate.CollapsedGanttGroups.Contains(e.Item.Key) Then
                estimate.CollapsedGanttGroups.Remove(e.Item.Key)
            End If
        Else
            If Not estimate.CollapsedGanttGroups.Contains(e.Item.Key) Then
                estimate.CollapsedGanttGroups.Add(e.Item.Key)
            End If
        End If

        ' Save settings :
        StartOrRestartTimerToSave()
    End Sub

    ''' <summary>
    ''' After a move, the undo label is cleared and the Gantt properties are recomputed for the
    ''' estimate.
    ''' </summary>
    Private Sub Gantt1_ItemsMoved(ByVal sender As Object, ByVal e As System.EventArgs)
        UndoText = ""
        ShowItemStatus(Nothing)
        QDAPI.Common.AdaptAllGanttProperties(estimate)
    End Sub

    ''' <summary>
    ''' Same steps as after a move, applied after a resize.
    ''' </summary>
    Private Sub Gantt1_ItemsResized(ByVal sender As Object, ByVal e As System.EventArgs)
        UndoText = ""
        ShowItemStatus(Nothing)
        QDAPI.Common.AdaptAllGanttProperties(estimate)
    End Sub

    Private Sub Gantt1_ItemHover(ByVal sender As Object, ByVal e As KS.Gantt.GanttItemEventArgs)
        ShowItemStatus(e.Item)
    End Sub

    Private Sub ShowItemStatus(ByVal item As KS.Gantt.GanttItem)
    End Sub
#End Region

#Region "Internal Use"
    ''' <summary>
    ''' Renumbering follows the cut because removing rows can leave gaps in WBS numbers.
    ''' </summary>
    Friend Sub Cut()
        GanttDataGrid1.Cut()
        ReumberAllWBSTasksIfNeeded()
    End Sub

    Friend Sub Copy()
        GanttDataGrid1.Copy()
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' In WBS mode, pasted items are given PositionOnScreen values just before or just after the
    ''' selected row, and are moved under that row's parent group.
    ''' </summary>
    Friend Sub Paste(Optional PasteBelowSelection As Boolean = False)

        Dim ParentKey As String = ""
        ' -1 means no position is known; the WBS reordering after the paste runs only when this
        ' ends up above 0.
        Dim PaneB1Val As Integer = -1

        ' The parent key and position of the selected row are read before pasting, because the
        ' paste replaces the selection with the pasted items.
        If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.WBS) = True Then
            Dim ConversionObject As New CSAddOn.ConversionFunctions

            If GanttDataGrid1.SelectedRowIndex >= 0 Then
                Dim g As KS.Gantt.GanttItem = Gantt1.ItemByRowIndex(GanttDataGrid1.SelectedRowIndex)
                Dim o_PositionOnScreen As Object

                If g IsNot Nothing Then
                    Gantt1.SelectNone()
                    Gantt1.SelectGanttItem(g)

                    ParentKey = g.ParentItemKey
                    o_PositionOnScreen = GanttDataGrid1.GetItemProperty(g, "PositionOnScreen")

                    If Not IsNothing(o_PositionOnScreen) Then

                        Dim s_PositionOnScreen As String = CStr(o_PositionOnScreen)

                        If s_PositionOnScreen.Trim <> "" Then
                            ' The position is stored as a US-format string, so " 12.000000"
                            ' becomes 12.
                            PaneB1Val = CInt(ConversionObject.USStringToDouble(s_PositionOnScreen.Trim))

                        End If
                    End If 'If Not IsNothing(o_PositionOnScreen) Then
                End If 'If g IsNot Nothing Then
            End If 'If GanttDataGrid1.SelectedRowIndex >= 0 Then
        End If 'If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.WBS) = True Then

        ' Both controls stay suspended during the paste and reordering; Finally resumes them even
        ' when an exception is caught.
        Me.GanttDataGrid1.SuspendLayout()
        Me.Gantt1.SuspendLayout()

        Try

            UndoText = My.Resources.Resources.Undo_GanttPaste

            GanttDataGrid1.Paste()
            UndoText = ""
            ' With Transparency on and a user path set, each pasted item, which is selected after
            ' the paste, is stamped with that path as Owner.
            If estimate.Transparency = True AndAlso (estimate.UserPath <> "") Then
                For Each Gitm As KS.Gantt.GanttItem In Gantt1.SelectedItems
                    Gitm.SetProperty("Owner", estimate.UserPath)
                Next Gitm
            End If

            If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.WBS) = True And PaneB1Val > 0 Then

                Dim itmGroupHead As Boolean = False

                Dim column As System.Collections.Generic.List(Of KS.Gantt.GanttItem)
                column = Gantt1.SelectedItems.ToList

                If column.Count > 0 Then

                    ' 10000 acts as a sentinel for the smallest selected row index. The index must
                    ' be above 0 so that a row above it exists.
                    Dim it0 As Integer = 10000

                    For Each it As KS.Gantt.GanttItem In Gantt1.SelectedItems
                        If it.RowIndex < it0 Then
                            it0 = it.RowIndex
                        End If
                    Next it

                    If it0 < 10000 And it0 > 0 Then

                        ' If the row above the pasted block is a group and all its children are in
                        ' the pasted selection, that group is added to the selection so it is
                        ' repositioned with them. A single unselected child means the group was
                        ' already there before the paste.
                        If Gantt1.ItemByRowIndex(it0 - 1).ItemType = KS.Gantt.GanttItemType.Group Then

                            Dim grp As KS.Gantt.GroupItem = CType(Gantt1.ItemByRowIndex(it0 - 1), KS.Gantt.GroupItem)

                            For Each itmc As KS.Gantt.GanttItem In grp.ChildItems
                                If Not column.Contains(itmc) Then
                                    itmGroupHead = True
                                    Exit For
                                End If
                            Next itmc

                            If itmGroupHead = False Then
                                Gantt1.SelectedItems.Add(Gantt1.ItemByRowIndex(it0 - 1))
                            End If

                        End If

                    End If

                End If

                Dim OffsetScreenPos As Integer = 0

                ' With PaneB1Val 12 and no offset, positions run 12.000010, 12.000020 and so on,
                ' just after the selected row. With offset 1 they run 11.000010, 11.000020,
                ' placing the items before it.
                If PasteBelowSelection = True Then
                    OffsetScreenPos = 0
                Else
                    OffsetScreenPos = 1
                End If

                Dim lst As System.Collections.Generic.List(Of KS.Gantt.GanttItem)
                lst = Gantt1.SelectedItems.ToList
                ' sort the list
                Dim scp As New CSAddOn.MyGanttItemComparerAsWBS

                ' Sorting in WBS order makes the small position steps follow the pasted hierarchy.
                lst.Sort(scp)

                Dim lstGrp As New System.Collections.Generic.List(Of String)

                If PaneB1Val < 0 Then
                    PaneB1Val = 0
                End If

                Dim ChildPosition As Double = PaneB1Val + 0.00001
                For Each itT As KS.Gantt.GanttItem In lst

                    ' Pasted groups are recorded so that items listed after them whose parent is
                    ' one of those groups keep that parent. Every other item is moved under
                    ' ParentKey, or taken out of its group when ParentKey is empty.
                    If itT.ItemType = KS.Gantt.GanttItemType.Group Then
                        lstGrp.Add(itT.Key)
                    End If

                    ' The value is written with a leading space and six decimals in the invariant
                    ' culture, for example " 11.000010".
                    itT.SetProperty("PositionOnScreen", " " & (ChildPosition - OffsetScreenPos).ToString("0.000000", System.Globalization.CultureInfo.InvariantCulture))
                    ChildPosition += 0.00001

                    If ParentKey <> itT.ParentItemKey Then

                        If lstGrp.Contains(itT.ParentItemKey) = False Then

                            If ParentKey <> "" Then
                                ' The group lookup may yield Nothing, in which case the item keeps
                                ' its current parent.
                                Dim grp As KS.Gantt.GroupItem = CType(Gantt1.Groups(ParentKey), KS.Gantt.GroupItem)

                                If IsNothing(grp) = False Then

                                    grp.AddChild(itT)

                                End If

                            Else

                                If itT.ParentItem IsNot Nothing Then itT.ParentItem.RemoveChild(itT)

                            End If 'If ParentKey <> "" Then
                        End If 'If lstGrp.Contains(itT.ParentItemKey) = False Then

                    End If


                Next itT

                ' Rows are rearranged before renumbering so that WBS numbers follow the new order.
                Gantt1.AutoArrangeRows()

                ReumberAllWBSTasksIfNeeded()

            End If

        Catch ex As Exception
            ' Any error during the paste is only reported, and the paste is left as far as it got.
            MdlCommonQDV.MsgBox("Error: " & ex.Message, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
        Finally

            Me.GanttDataGrid1.ResumeLayout()
            Me.Gantt1.ResumeLayout()

        End Try

    End Sub

    ''' <summary>
    ''' Each view command refreshes the ribbon so its buttons match the new zoom or position.
    ''' </summary>
    Friend Sub ZoomIn_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Gantt1.ZoomIn()
        AdaptRibbon()
    End Sub

    Friend Sub ZoomOut_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Gantt1.ZoomOut()
        AdaptRibbon()
    End Sub

    Friend Sub ZoomToFit_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Gantt1.ZoomToFit()
        AdaptRibbon()
    End Sub

    Friend Sub CenterToday_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Gantt1.CenterNow()
        AdaptRibbon()
    End Sub

    Friend Sub SelectAll()
        GanttDataGrid1.SelectAll()
    End Sub

    Friend Sub InverseSelection()
        GanttDataGrid1.InverseSelection()
    End Sub

    Friend Sub CollapseAll()
        Gantt1.CollapseAll()
        AdaptRibbon()
    End Sub

    Friend Sub ExpandAll()
        Gantt1.ExpandAll()
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' Does nothing when called from macros. When the grid cannot delete the selection, a group row
    ''' with negative DurationDays is marked selected and the delete is tried once more. Items are
    ''' deleted through the selection, never by row index.
    ''' </summary>
    Friend Sub DeleteInGantt()
        If Not _CalledFromMacros Then
            ' kill items, do not kill by rowindex !!!
            If GanttDataGrid1.CanDelete = True Then
                GanttDataGrid1.Delete()
            ElseIf GanttDataGrid1.SelectedRowIndex >= 0 Then
                Dim g As KS.Gantt.GanttItem = Gantt1.ItemByRowIndex(GanttDataGrid1.SelectedRowIndex)
                If g.ItemType = KS.Gantt.GanttItemType.Group AndAlso g.DurationDays < 0 Then
                    g.Selected = True
                    If GanttDataGrid1.CanDelete = True Then
                        GanttDataGrid1.Delete()
                    End If
                End If
            End If
            ReumberAllWBSTasksIfNeeded()
        End If
    End Sub

    Friend Sub PageSetup()
        Gantt1.Printing.PrintPageSetup()
    End Sub

    Friend Sub PrintPreview()
        Gantt1.Printing.PrintPreview()
    End Sub

    Friend Sub Print()
        Gantt1.Printing.Print()
    End Sub

    ''' <summary>
    ''' On a main form version below 40, a default task type of FixedUnits or FixedWork chosen in
    ''' the dialog is changed back to FixedDuration. Properties are then recomputed and the grid is
    ''' redrawn.
    ''' </summary>
    Friend Sub GanttSettings_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        UndoText = My.Resources.Resources.Undo_GanttSettings
        Gantt1.ShowProjectSettingsDialog()

        If CInt(mainform.Version) < 40 Then
            Select Case Gantt1.DefaultTaskType
                Case TaskItem.TaskTypes.FixedUnits, TaskItem.TaskTypes.FixedWork
                    Gantt1.DefaultTaskType = TaskItem.TaskTypes.FixedDuration
            End Select
        End If
        QDAPI.Common.AdaptAllGanttProperties(estimate)
        GanttDataGrid1.Refresh()
        UndoText = ""

    End Sub

    ''' <summary>
    ''' The choice dialog appears only when resources or skills already exist. Otherwise all
    ''' defaults apply: remove all, keep needed ones, do not adapt rates. Cancelling returns before
    ''' any undo point or change is made.
    ''' </summary>
    Friend Sub GanttAdjustResources_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim RemoveAllBool As Boolean = True
        Dim RemoveNotNeeded As Boolean = False
        Dim AdaptRates As Boolean = False
        Dim dlg As frmGanttAdjustResources

        If Gantt1.Resources.Count > 0 OrElse Gantt1.Skills.Count > 0 Then
            ' Ask if all resources should be removed, or only unused resources
            dlg = New frmGanttAdjustResources
            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                RemoveAllBool = dlg.RemoveAll
                RemoveNotNeeded = dlg.RemoveNotNeeded
                AdaptRates = dlg.AdaptRates
                dlg.Dispose()
            Else
                dlg.Dispose()
                Return
            End If
        End If

        UndoText = My.Resources.Resources.UndoAdjustResources
        ' The undo point is set under its label before the estimate changes the resources, so the
        ' adjustment can be undone as one step.
        Gantt1.HistorySetUndoPoint()
        UndoText = ""
        estimate.AdaptGanttWithResources(Gantt1, RemoveAllBool, RemoveNotNeeded, AdaptRates)
        ' In time table view, switching to GanttView and back makes the chart show the time table
        ' again after the resources have changed.
        If Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.TimeTableView Then
            Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.GanttView
            Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.TimeTableView
        End If

        ' adapt the displayed lists
        Select Case frmestimate.WhereAmI(False, False)
            Case "PR"
                FillResources(Nothing)
            Case "PSK"
                FillSkills()
        End Select
        MdlCommonQDV.MsgBox(My.Resources.Resources.ResourcesCreated, MsgBoxStyle.Information, My.Resources.Resources.General_Information, CType(0, MsgBoxResult))

    End Sub

    ''' <summary>
    ''' After the calendar dialog, properties are recomputed and the grid is redrawn, since calendar
    ''' changes can move dates.
    ''' </summary>
    Friend Sub SetCalendar_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        UndoText = My.Resources.Resources.Undo_GanttCalendar
        Gantt1.ShowCalendarListDialog()
        QDAPI.Common.AdaptAllGanttProperties(estimate)
        GanttDataGrid1.Refresh()
        UndoText = ""

    End Sub

    ''' <summary>
    ''' The save timer is stopped first so a pending timed save does not run as well. Writing
    ''' happens only once the planner is initialized and either the chart or MyModified reports a
    ''' change, and both flags are then reset. Undo history is cleared only when ClearUndo is set.
    ''' </summary>
    Friend Sub Save(ByVal ClearUndo As Boolean)
        frmestimate.SaveGanttTimer.Enabled = False
        If Initialized AndAlso (Gantt1.Modified Or MyModified) Then
            estimate.SaveGantt(True)
            Gantt1.ResetModified()
            MyModified = False
            If ClearUndo Then
                Gantt1.HistoryClear()
            End If
            AdaptRibbon()
        End If
    End Sub

#End Region

End Class
End Namespace
