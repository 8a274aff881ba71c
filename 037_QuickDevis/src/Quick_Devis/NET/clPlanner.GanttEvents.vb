' Handles the planner's Gantt chart events and exports Gantt items to a worksheet. The Before
' handlers check that the user owns the items, ask for confirmation before a delete and set the
' undo label, and the After handlers stamp the owner, clear the undo label and recompute hammock
' task dates. Every handler except the focus handlers returns at once when _CalledFromMacros is
' set. FillValue writes one field per call and, on column 0, records each item's row and a
' provisional outline level in the shared dictionaries. FillOutLine must run after all rows are
' written to resolve the levels still at 0.
#Region "Imports"

Imports LorsaTro.Data
Imports System.Data.SQLite
Imports System.Text.RegularExpressions
Imports Quick_Devis.NET.QD
Imports Elegant.Ui

#End Region

Namespace Quick_Devis.NET
Partial Public Class clPlanner

#Region "Variables"

#End Region

#Region "Private"

    ''' <summary>
    ''' Resolves the outline levels that FillValue left at 0, because the parent's level was not
    ''' known when the child was written, and then applies the levels to the worksheet rows. Each
    ''' item that still has 0 gets its parent's level plus 1 once the parent has a level above 0.
    ''' </summary>
    Private Sub FillOutLine(levels As Dictionary(Of KS.Gantt.GanttItem, Integer), rows As Dictionary(Of KS.Gantt.GanttItem, Integer), wsheet As SpreadsheetGear.IWorksheet)
        'Recursivity -> continue while someone is equal to 0 ...
        Dim ReloopAgain As Boolean = True

        ' Full passes repeat because resolving one item can unblock its children. If a grandchild
        ' is visited before its parent in a pass, it waits for the next pass: parent 1, child 0 to
        ' 2, then grandchild 0 to 3.
        Do While ReloopAgain
            ReloopAgain = False
            For Each item As KS.Gantt.GanttItem In rows.Keys
                If levels(item) = 0 Then
                    If levels(item.ParentItem) = 0 Then
                        ReloopAgain = True
                        Continue For
                    Else
                        levels(item) = levels(item.ParentItem) + 1
                    End If
                End If
            Next
        Loop

        For Each item As KS.Gantt.GanttItem In rows.Keys
            ' Levels deeper than 8 are written as 8, so items nested past that depth all show at
            ' level 8 in the sheet.
            wsheet.Cells(rows(item), 0).EntireRow.OutlineLevel = Math.Min(8, levels(item))
        Next
    End Sub

    ''' <summary>
    ''' Writes the field named by key for one Gantt item into the cell, and leaves the cell
    ''' untouched for keys it does not handle. When col is 0 it also records the item's row and
    ''' initial level for FillOutLine, so each item must be written at column 0 exactly once,
    ''' because Dictionary.Add throws on a duplicate key.
    ''' </summary>
    Private Sub FillValue(wsheet As SpreadsheetGear.IWorksheet, row As Integer, col As Integer, key As String, item As KS.Gantt.GanttItem, levels As Dictionary(Of KS.Gantt.GanttItem, Integer), rows As Dictionary(Of KS.Gantt.GanttItem, Integer))
        Select Case key
            Case "Text"
                wsheet.Cells(row, col).Value = item.Text
            Case "MyASAP"
                wsheet.Cells(row, col).Value = item.GetProperty(key)
            Case "StartDate"
                ' Dates are written as OLE Automation numbers, so the cell holds a numeric date
                ' serial and not text.
                wsheet.Cells(row, col).Value = item.StartDate.ToOADate
            Case "EndDate"
                ' Milestones leave the end date cell empty: Exit Select skips the write.
                If TypeOf (item) Is KS.Gantt.TaskItem Then
                    If DirectCast(item, KS.Gantt.TaskItem).IsMilestone Then Exit Select
                End If
                wsheet.Cells(row, col).Value = item.EndDate.ToOADate
            Case "Duration"
                If TypeOf (item) Is KS.Gantt.TaskItem Then
                    If DirectCast(item, KS.Gantt.TaskItem).IsMilestone Then Exit Select
                End If

                Dim sDuration As String = ""

                ' Elapsed-day durations are shown in total hours. For example, 1 day 3 h 15 min
                ' gives "27h 15m", and 20 minutes alone gives " 20m", which is trimmed to "20m". A
                ' zero duration gives an empty cell.
                If TypeOf (item) Is KS.Gantt.TaskItem AndAlso DirectCast(item, KS.Gantt.TaskItem).DurationType = KS.Gantt.TaskItem.DurationTypes.ElapsedDay Then
                    If item.Duration.Days > 0 OrElse item.Duration.Hours > 0 Then
                        sDuration = ((item.Duration.Days * 24) + item.Duration.Hours) & "h"
                    End If
                    If item.Duration.Minutes > 0 Then sDuration &= " " & item.Duration.Minutes & "m"
                Else
                    ' Other durations always show the days, even when there are none. For example,
                    ' 2 days 0 h 30 min gives "2d 30m", and a zero duration gives "0d".
                    sDuration = item.Duration.Days & "d"
                    If item.Duration.Hours > 0 Then sDuration &= " " & item.Duration.Hours & "h"
                    If item.Duration.Minutes > 0 Then sDuration &= " " & item.Duration.Minutes & "m"
                End If
                wsheet.Cells(row, col).Value = sDuration.Trim
            Case "PercentDone"
                ' Only tasks carry a percentage, so other item types leave this cell empty.
                If TypeOf (item) Is KS.Gantt.TaskItem Then
                    wsheet.Cells(row, col).Value = DirectCast(item, KS.Gantt.TaskItem).PercentDone
                End If
            Case "Owner"
                wsheet.Cells(row, col).Value = item.GetProperty(key)
            Case "Key"
                wsheet.Cells(row, col).Value = item.Key
            Case "MyDuration"
                wsheet.Cells(row, col).Value = item.GetProperty(key)
            Case "TaskType"
                ' The stored task type is compared with the resource strings in the current UI
                ' culture. A match is replaced by the invariant-culture string, so the export does
                ' not depend on the UI language. Unmatched values are written unchanged.
                Dim tasktype As String = CStr(item.GetProperty(key))
                Select Case tasktype
                    Case My.Resources.Resources.Fixed_Duration
                        tasktype = My.Resources.Resources.ResourceManager.GetString("Fixed_Duration", System.Globalization.CultureInfo.InvariantCulture)
                    Case My.Resources.Resources.Fixed_Units
                        tasktype = My.Resources.Resources.ResourceManager.GetString("Fixed_Units", System.Globalization.CultureInfo.InvariantCulture)
                    Case My.Resources.Resources.Fixed_Work
                        tasktype = My.Resources.Resources.ResourceManager.GetString("Fixed_Work", System.Globalization.CultureInfo.InvariantCulture)
                    Case My.Resources.Resources.Static_Task
                        tasktype = My.Resources.Resources.ResourceManager.GetString("Static_Task", System.Globalization.CultureInfo.InvariantCulture)
                    Case My.Resources.Resources.Hammock_Task
                        tasktype = My.Resources.Resources.ResourceManager.GetString("Hammock_Task", System.Globalization.CultureInfo.InvariantCulture)
                End Select
                wsheet.Cells(row, col).Value = tasktype
            Case "Milestone"
                wsheet.Cells(row, col).Value = item.GetProperty(key)
        End Select

        ' Top-level items start at level 1. A child whose parent is already recorded with a
        ' positive level gets that level plus 1. Any other child gets 0, which FillOutLine
        ' resolves later.
        If col = 0 Then
            rows.Add(item, row)
            If item.ParentItemKey = "" OrElse item.ParentItem Is Nothing Then
                levels.Add(item, 1)
            Else
                If levels.ContainsKey(item.ParentItem) AndAlso levels(item.ParentItem) > 0 Then
                    levels.Add(item, levels(item.ParentItem) + 1)
                Else
                    levels.Add(item, 0)
                End If
            End If
        End If
    End Sub

    'We need to block the undo when changes are made by macros

#End Region

#Region "Gantt events"
    Private Sub Gantt1_BeforeAdd(sender As Object, e As KS.Gantt.GanttCancelEventArgs)
        ' Changes made by macros get no undo label.
        If _CalledFromMacros Then Exit Sub
        'Need to set the undo text BEFORE, the aftersetProperty, because the recording of undo methods start there !
        If Not _CalledFromMacros Then UndoText = My.Resources.Resources.Undo_GanttItemsAdd
    End Sub

    ''' <summary>
    ''' Apart from the macro guard this handler does nothing and never cancels the rearrangement.
    ''' </summary>
    Private Sub Gantt1_BeforeAutoArrangeRows(sender As Object, e As KS.Gantt.GanttCancelEventArgs)
        If _CalledFromMacros Then Exit Sub
    End Sub

    Private Sub Gantt1_BeforeAutoMoveItems(sender As Object, e As KS.Gantt.GanttCancelEventArgs)
        If _CalledFromMacros Then Exit Sub
    End Sub

    ''' <summary>
    ''' Checks ownership, then counts how many selected tasks have rows in DataMinutesGantt and asks
    ''' a matching confirmation question. Refusing at any step sets e.Cancel, which aborts the whole
    ''' delete.
    ''' </summary>
    Private Sub Gantt1_BeforeDelete(sender As Object, e As KS.Gantt.GanttCancelEventArgs)

        If _CalledFromMacros Then Exit Sub

        ' In transparency mode each selected item's Owner must start with the current UserPath.
        ' The first item that fails, including one with no Owner, shows a warning and cancels the
        ' operation for the whole selection.
        If estimate.Transparency AndAlso estimate.UserPath <> "" Then
            For Each Item As KS.Gantt.GanttItem In Gantt1.SelectedItems
                Dim Owner As String = CType(Item.GetProperty("Owner"), String)
                If Owner Is Nothing OrElse Not Owner.StartsWith(estimate.UserPath) Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.NotAllowedForNotOwnedItems, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    e.Cancel = True
                    Exit Sub
                End If
            Next
        End If

        ' Builds a quoted SQL list of the selected task keys, doubling single quotes so each key
        ' stays one literal. For example, keys A and B'C give 'A','B''C' once the trailing comma
        ' is trimmed.
        Dim sKeyList As String = ""
        Dim cpt As Integer = 0
        For Each gi As KS.Gantt.GanttItem In Gantt1.SelectedItems
            If gi.ItemType = KS.Gantt.GanttItemType.Task Then
                sKeyList &= "'" & gi.Key.Replace("'", "''") & "',"
                cpt += 1
            End If
        Next
        sKeyList = sKeyList.TrimEnd(","c)

        Dim cnt As Integer = 0
        ' When no tasks are selected the query is skipped and cnt stays 0, so an empty IN () is
        ' never sent.
        If cpt > 0 Then
            ' DISTINCT makes a task that is referenced several times count once, so cnt is the
            ' number of selected tasks that have assignments.
            Using cmd As New SQLiteCommand("Select distinct KeyInGantt from DataMinutesGantt Where KeyInGantt IN (" & sKeyList & ")", estimate.EstimateConnection)
                Using adapter As New SQLiteDataAdapter(cmd)
                    Dim MyTable As New DataTable
                    adapter.Fill(MyTable)
                    cnt = MyTable.Rows.Count
                End Using
            End Using
        End If

        ' The message shows the total number of selected items, groups and links included, while
        ' cnt counts only the assigned tasks. Any answer other than Yes cancels the delete.
        Select Case cnt
            Case 0
                Dim sMsg As String
                If Gantt1.SelectedItems.Count = 1 Then
                    sMsg = My.Resources.Resources.Gantt_DoYouWantToDelete
                Else
                    sMsg = String.Format(My.Resources.Resources.Gantt_DoYouWantToDeleteX, Gantt1.SelectedItems.Count.ToString)
                End If
                If MdlCommonQDV.MsgBox(sMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                    e.Cancel = True
                    Exit Sub
                End If
            Case 1
                If MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.Gantt_SelectionContains1AssignedTask, vbCrLf, Gantt1.SelectedItems.Count.ToString), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                    e.Cancel = True
                    Exit Sub
                End If
            Case Else
                If MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.Gantt_SelectionContainsxAssignedTasks, vbCrLf, Gantt1.SelectedItems.Count.ToString, cnt), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) <> MsgBoxResult.Yes Then
                    e.Cancel = True
                    Exit Sub
                End If
        End Select

        ' The undo label is set only once the user has confirmed, so a cancelled delete leaves the
        ' label as it was.
        If Not _CalledFromMacros Then UndoText = My.Resources.Resources.Undo_GanttItemsDelete
    End Sub

    ''' <summary>
    ''' Moving uses the same ownership rule as deleting: one item not owned by the user cancels the
    ''' move of the whole selection.
    ''' </summary>
    Private Sub Gantt1_BeforeMovingItems(sender As Object, e As KS.Gantt.GanttCancelEventArgs)

        If _CalledFromMacros Then Exit Sub

        If estimate.Transparency AndAlso estimate.UserPath <> "" Then
            For Each Item As KS.Gantt.GanttItem In Gantt1.SelectedItems
                Dim Owner As String = CType(Item.GetProperty("Owner"), String)
                If Owner Is Nothing OrElse Not Owner.StartsWith(estimate.UserPath) Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.NotAllowedForNotOwnedItems, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    e.Cancel = True
                    Exit Sub
                End If
            Next
        End If
        If Not _CalledFromMacros Then UndoText = My.Resources.Resources.Undo_GanttItemsMoved
    End Sub

    ''' <summary>
    ''' Only the item being added to the group is checked, not the selection, and no undo label is
    ''' set here.
    ''' </summary>
    Private Sub Gantt_BeforeAddItem2Group(sender As Object, e As KS.Gantt.GanttItemTargetCancelEventArgs)
        If _CalledFromMacros Then Exit Sub
        If estimate.Transparency AndAlso estimate.UserPath <> "" Then
            Dim Owner As String = CType(e.Item.GetProperty("Owner"), String)
            If Owner Is Nothing OrElse Not Owner.StartsWith(estimate.UserPath) Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.NotAllowedForNotOwnedItems, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same ownership check as adding to a group, applied to the item being taken out of it.
    ''' </summary>
    Private Sub Gantt_BeforeRemoveItemFromGroup(sender As Object, e As KS.Gantt.GanttItemTargetCancelEventArgs)
        If _CalledFromMacros Then Exit Sub
        If estimate.Transparency AndAlso estimate.UserPath <> "" Then
            Dim Owner As String = CType(e.Item.GetProperty("Owner"), String)
            If Owner Is Nothing OrElse Not Owner.StartsWith(estimate.UserPath) Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.NotAllowedForNotOwnedItems, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resizing uses the same ownership rule, and the undo label is set only if every selected item
    ''' passes.
    ''' </summary>
    Private Sub Gantt1_BeforeResizingItems(sender As Object, e As KS.Gantt.GanttCancelEventArgs)

        If _CalledFromMacros Then Exit Sub

        If estimate.Transparency AndAlso estimate.UserPath <> "" Then
            For Each Item As KS.Gantt.GanttItem In Gantt1.SelectedItems
                Dim Owner As String = CType(Item.GetProperty("Owner"), String)
                If Owner Is Nothing OrElse Not Owner.StartsWith(estimate.UserPath) Then
                    'We won't be able to do a resize/change the item's dates whereas the item doesn't belong to the transparency
                    MdlCommonQDV.MsgBox(My.Resources.Resources.NotAllowedForNotOwnedItems, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    e.Cancel = True
                    Exit Sub
                End If
            Next
        End If
        If Not _CalledFromMacros Then UndoText = My.Resources.Resources.Undo_GanttItemsResized
    End Sub

    Private Sub Gantt1_AfterAdd(sender As Object, e As KS.Gantt.GanttItemEventArgs)

        If _CalledFromMacros Then Exit Sub

        'We need to set the Owner after the add... Otherwise this property is deleted/reinitialized by the gantt
        'Calling properly gantt.add or gantt.addnewemptytask always add a user property (empty string) to each existing items.
        If e.Item.ItemType <> KS.Gantt.GanttItemType.Link Then
            e.Item.SetProperty("Owner", estimate.UserPath)
        End If

        If e.Item.ItemType = KS.Gantt.GanttItemType.Task Then
            ' Tasks are passed to QDAPI.Common.GanttToProperties, new links get Priority "1", and
            ' other item types receive only the Owner set above.
            QDAPI.Common.GanttToProperties(DirectCast(e.Item, KS.Gantt.TaskItem))
        ElseIf e.Item.ItemType = KS.Gantt.GanttItemType.Link Then
            e.Item.SetProperty("Priority", "1")
        End If

        ' Clears the label set in BeforeAdd once the add is finished, so later changes are not
        ' recorded under it.
        UndoText = ""
    End Sub

    Private Sub Gantt1_AfterAutoArrangeRows(sender As Object, e As EventArgs)
        If _CalledFromMacros Then Exit Sub
    End Sub

    Private Sub Gantt1_AfterAutoMoveItems(sender As Object, e As EventArgs)
        If _CalledFromMacros Then Exit Sub
        ' Automatic moves can shift the tasks a hammock is bound to, so the hammock dates are
        ' recomputed afterwards.
        ProperlySetHammockTasks()
    End Sub

    ''' <summary>
    ''' Each task whose IsHammock property is "x" is stretched from the earliest start to the latest
    ''' end of the tasks and groups listed in its TasksWhichHammockIsBoundTo property. Dependencies
    ''' from those tasks to the hammock are removed, and the chart is recalculated once at the end
    ''' if any hammock changed.
    ''' </summary>
    Private Sub ProperlySetHammockTasks()

        ' BlockAutoArrangeEvent is true only while RecalculateTasks runs below, so a call made
        ' during that recalculation returns at once instead of recursing.
        If BlockAutoArrangeEvent Then Exit Sub
        If Not AllowHammockTasks Then Exit Sub

        Dim GanttWasModified As Boolean = False

        For Each task As KS.Gantt.TaskItem In Gantt1.Tasks
            Dim oIsHammock As Object = task.GetProperty("IsHammock")
            Dim TaskArray() As String = Nothing
            If Not IsNothing(oIsHammock) AndAlso CStr(oIsHammock) = "x" Then
                'In Gantt we have task which are hammock task
                '... We have only to build the array of task which are the hammock task a hammock is bound to
                'If a task of an hammock task is also hammock task... then we'll have a problem :/
                'So we have to recursively explore the hammock tasks...to find all real dependencies tasks

                'First : let's make sure that this task really is an hammock task
                QDAPI.Common.SetTaksAsHammock(task)

                Dim otasksBound As Object = task.GetProperty("TasksWhichHammockIsBoundTo")
                ' The bound list is separated by "|". For example, "T1|T2|" splits into T1, T2 and
                ' an empty entry, and the empty entry is skipped below.
                If Not IsNothing(otasksBound) Then TaskArray = Split(CStr(otasksBound), "|")

                ' These are sentinel values. If no bound item is found they stay unchanged, and
                ' the check before the update rejects them.
                Dim dMinStartDate As Date = CDate("2099.01.01")
                Dim dMaxEndDate As Date = CDate("1900.01.01")

                If Not IsNothing(TaskArray) Then
                    For i As Integer = 0 To UBound(TaskArray, 1)
                        If TaskArray(i) <> "" Then
                            ' Each key is looked up first among the tasks, then among the groups.
                            ' A key found in neither is ignored.
                            If Gantt1.Tasks.ContainsKey(TaskArray(i)) Then
                                Dim otask As KS.Gantt.TaskItem = Gantt1.Tasks.Item(TaskArray(i))
                                ' A hammock listed in its own bound list does not affect its
                                ' dates.
                                If otask Is task Then Continue For
                                'Populate start date if needed
                                If otask.StartDate < dMinStartDate Then dMinStartDate = otask.StartDate
                                'Populate end date if needed
                                If otask.EndDate > dMaxEndDate Then dMaxEndDate = otask.EndDate
                                'And now must we remove the dependeny between the calling hammock item, and me task we're actually processing.
                                If otask.Dependencies.Count > 0 Then
                                    ' Only the first dependency pointing at the hammock is
                                    ' removed. Exit For also stops the loop from indexing past the
                                    ' end of the shortened collection.
                                    For j As Integer = 0 To otask.Dependencies.Count - 1
                                        If otask.Dependencies.Item(j).TaskKey = task.Key Then
                                            otask.Dependencies.Remove(otask.Dependencies.Item(j))
                                            Exit For
                                        End If
                                    Next
                                End If
                            ElseIf Gantt1.Groups.ContainsKey(TaskArray(i)) Then
                                Dim ogroup As KS.Gantt.GroupItem = Gantt1.Groups.Item(TaskArray(i))
                                'We will have to update dates of items bound to the group
                                'And recursively computes dates for tasks bound to the group
                                GetBoundDatesForGroup(ogroup, dMinStartDate, dMaxEndDate, task)
                            End If
                        End If
                    Next
                End If

                ' The dates are updated only if at least one bound date was found, the end is not
                ' before the start, and something actually changes. For example, bound tasks
                ' running 3–5 March and 4–9 March give the hammock 3–9 March.
                If dMinStartDate < CDate("2099.01.01") AndAlso dMaxEndDate > CDate("1900.01.01") AndAlso dMaxEndDate >= dMinStartDate AndAlso ((task.StartDate <> dMinStartDate) Or (task.EndDate <> dMaxEndDate)) Then
                    task.StartDate = dMinStartDate
                    task.EndDate = dMaxEndDate
                    GanttWasModified = True
                End If
            End If
        Next

        ' A single recalculation covers every hammock changed in the loop.
        If GanttWasModified Then
            BlockAutoArrangeEvent = True
            Gantt1.RecalculateTasks()
            BlockAutoArrangeEvent = False
        End If

    End Sub

    ''' <summary>
    ''' Widens StartDate and EndDate, passed ByRef so the caller sees the result, with every task
    ''' found under the group at any depth. It skips the calling hammock and removes each task's
    ''' first dependency on it. Items that are neither tasks nor groups are ignored.
    ''' </summary>
    Private Sub GetBoundDatesForGroup(ByRef Group As KS.Gantt.GroupItem, ByRef StartDate As Date, ByRef EndDate As Date, ByRef CallingHammockItem As KS.Gantt.TaskItem)
        For Each gi As KS.Gantt.GanttItem In Group.ChildItems
            If gi.ItemType = KS.Gantt.GanttItemType.Task Then
                If gi IsNot CallingHammockItem Then
                    'Populate start date if needed
                    If gi.StartDate < StartDate Then StartDate = gi.StartDate
                    'Populate end date if needed
                    If gi.EndDate > EndDate Then EndDate = gi.EndDate
                    'And now must we remove the dependency between the calling hammock item, and me task we're actually processing.
                    With DirectCast(gi, KS.Gantt.TaskItem)
                        If .Dependencies.Count > 0 Then
                            For i As Integer = 0 To .Dependencies.Count - 1
                                If .Dependencies.Item(i).TaskKey = CallingHammockItem.Key Then
                                    .Dependencies.Remove(.Dependencies.Item(i))
                                    Exit For
                                End If
                            Next
                        End If
                    End With
                End If
            ElseIf gi.ItemType = KS.Gantt.GanttItemType.Group Then
                ' Nested groups are walked with the same range and hammock, so the range grows
                ' across the whole subtree.
                GetBoundDatesForGroup(DirectCast(gi, KS.Gantt.GroupItem), StartDate, EndDate, CallingHammockItem)
            End If
        Next
    End Sub

    Private Sub Gantt1_AfterDelete(sender As Object)
        If _CalledFromMacros Then Exit Sub
        ' Clears the label set in BeforeDelete once the delete has completed.
        UndoText = ""
    End Sub

    Private Sub Gantt_GotFocus(sender As Object, e As EventArgs)
        ' The main form's copy/paste shortcuts are removed while the Gantt has focus and added
        ' back in Gantt_LostFocus, so these two handlers must stay paired.
        estimate.MyAPI.Mainform.RemoveCopyPasteShortcuts(False)
    End Sub

    Private Sub Gantt_LostFocus(sender As Object, e As EventArgs)
        estimate.MyAPI.Mainform.AddCopyPasteShortcuts()
    End Sub

#End Region

End Class
End Namespace
