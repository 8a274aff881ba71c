' Handles the planner grid and chart events and provides helpers that the estimate form calls to
' create, group, select, edit and remove Gantt items by key. Grid edits pass through a chain of
' handlers. BeforeEdit may refuse items the user does not own, and UpdatingItem rejects owner text
' that is not in the list. ItemUpdated then moves owner changes between groups and tasks,
' reapplies task properties and lays out the chart again. The location code from
' frmestimate.WhereAmI decides which view gets refreshed and whether a row change saves and opens
' the selected task. Most handlers end with AdaptRibbon so the ribbon follows the selection, and
' one command exports the chart as XML to an external planner application found through the
' Windows registry.
Imports System.IO
Imports System.Data.SQLite
Imports Ixdaza.Gantt
Imports Elegant.Ui
Imports Microsoft.Win32
Imports MelneRia


Namespace Quick_Devis.NET
Partial Public Class clPlanner


    ''' <summary>
    ''' Makes a planner view visible before redoing. If the location code is not P1, PRC, PR or PSK,
    ''' a P2 location switches the planner view and any other location selects the planner tab.
    ''' After Gantt1.Redo the location is read again, because the switch may have changed it. The
    ''' matching view is then refreshed: P1 forces Normal mode, PRC forces Classic mode, PR reloads
    ''' resources and PSK reloads skills.
    ''' </summary>
    Private Sub Redo(posInfo As clUndoBase2.PositionInfo)
        Dim ct As String = frmestimate.WhereAmI(False, False)
        If ct <> "P1" AndAlso ct <> "PRC" AndAlso ct <> "PR" AndAlso ct <> "PSK" Then
            If ct = "P2" Then
                frmestimate.SwitchPlannerView(frmestimate.TabRightPlanner)
            Else
                frmestimate.PlannerTab = frmestimate.TabRightPlanner
                frmestimate.TabControl1.SelectedIndex = frmestimate.Tabs("P")
            End If
        End If
        Gantt1.Redo()
        ct = frmestimate.WhereAmI(False, False)
        If ct = "P1" Then
            Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.Normal
        ElseIf ct = "PRC" Then
            Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.Classic
        ElseIf ct = "PR" Then
            FillResources(Nothing)
        ElseIf ct = "PSK" Then
            FillSkills()
        End If
        AdaptRibbon()
    End Sub

    Private Sub Gantt1_SelectionChanged(sender As Object)
        AdaptRibbon()
    End Sub



    ''' <summary>
    ''' Cancels the edit when the call is not from macros, transparency is on, a user path is set,
    ''' and the item's Owner does not start with that path. A missing Owner counts as not owned. For
    ''' example, with a user path of "A/B", an owner of "A/B/C" may be edited but "A/C" may not.
    ''' </summary>
    Private Sub GanttDataGrid1_BeforeEdit(sender As Object, e As KS.Gantt.GanttItemCancelEventArgs)
        If Not _CalledFromMacros AndAlso estimate.Transparency AndAlso estimate.UserPath <> "" Then
            Dim sOwner As String = CStr(e.Item.GetProperty("Owner"))
            If sOwner Is Nothing OrElse Not sOwner.StartsWith(estimate.UserPath) Then
                MsgBox(My.Resources.Resources.NotAllowedForNotOwnedItems, vbExclamation, My.Resources.Resources.General_Warning)
                e.Cancel = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Takes the form's copy and paste shortcuts away while a cell is in edit mode and restores
    ''' them when editing ends, so those keys reach the cell editor.
    ''' </summary>
    Private Sub GanttDataGrid1_IsEditingChanged(sender As Object, e As EventArgs)
        If GanttDataGrid1.IsEditing Then
            Mainform.RemoveCopyPasteShortcuts(True)
        Else
            Mainform.AddCopyPasteShortcuts()
        End If
    End Sub

    ''' <summary>
    ''' For the Owner column the edit control is a combo box. The typed text must equal the text of
    ''' one list entry, or the update is cancelled with a warning, so free text never becomes an
    ''' owner.
    ''' </summary>
    Private Sub GanttDataGrid1_UpdatingItem(sender As Object, e As KS.Gantt.GanttItemCancelEventArgs)
        If GanttDataGrid1.EditDataColumn.Key = "Owner" Then
            Dim combo As System.Windows.Forms.ComboBox = GanttDataGrid1.EditControl
            Dim ok As Boolean = False
            For Each vl As KS.Gantt.ValueListItem In combo.Items
                If vl.Text = combo.Text Then
                    ok = True
                    Exit For
                End If
            Next
            If ok = False Then
                MsgBox(My.Resources.Resources.Minutes_Msg_EnteredTextNotValid, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                e.Cancel = True
            End If
        End If
    End Sub


    Private Sub GanttDataGrid1_ItemUpdated(sender As Object, ByVal e As GanttItemEventArgs)
        AdaptRibbon()

        ' A new owner on a group is copied to the tasks whose ParentGroup is that group, and an
        ' empty owner leaves them unchanged. A new owner on a child item makes the parent group's
        ' owner be recomputed from its subtasks.
        If GanttDataGrid1.EditDataColumn.Key = "Owner" Then ' Added 10.12.2014
            If e.Item.ItemType = GanttItemType.Group Then
                Dim sOwner As String = CStr(e.Item.GetProperty("Owner"))
                If Not String.IsNullOrEmpty(sOwner) Then
                    Dim tasks = Gantt1.Tasks.Where(Function(t) t.ParentGroup Is e.Item)
                    For Each task In tasks
                        task.SetProperty("Owner", sOwner)
                    Next
                End If
            ElseIf e.Item.ParentItem IsNot Nothing Then
                AdjustGroupOwnerAccordingToSubtasks(e.Item.ParentItem)
            End If
        End If

        ' In the P2 location the row-change handler runs directly, so the edited task is saved and
        ' its view is reopened.
        If frmestimate.WhereAmI(False, False) = "P2" Then GanttDataGrid1_SelectedRowIndexChanged(Nothing, Nothing)

        If e.Item.ItemType = GanttItemType.Task Then
            Dim ganttTaskItem As TaskItem = e.Item

            ' In Classic mode a non-header item is swapped for the task with the same key in
            ' Gantt1.Tasks, so GanttFromProperties writes into the object held in the task
            ' collection.
            If Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.Classic AndAlso Not ganttTaskItem.IsResourceHeaderItem Then
                ganttTaskItem = Gantt1.Tasks.FindItemByKey(ganttTaskItem.Key)
            End If

            QDAPI.Common.GanttFromProperties(e.Item, ganttTaskItem, estimate)

            ' Rows are rearranged and items moved only after the new properties have been applied.
            Gantt1.AutoArrangeRows()
            Gantt1.AutoMoveItems()

            ' Switching from Classic to Normal and back makes the Classic layout rebuild from the
            ' updated tasks.
            If Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.Classic Then
                Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.Normal
                Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.Classic
            End If
        End If
    End Sub

    ''' <summary>
    ''' In the P2 location each row change first saves with Save(False) and then opens the view of
    ''' the newly selected task. A group row yields an empty key, so nothing is opened. If the
    ''' summary form is open, it is adapted for a Gantt task.
    ''' </summary>
    Private Sub GanttDataGrid1_SelectedRowIndexChanged(sender As Object, e As EventArgs)
        If frmestimate.WhereAmI(False, False) = "P2" Then
            Save(False)
            Dim ik As String = GetCurrentKey()
            If ik <> "" Then frmestimate.clGantt.Openview(ik, True)
        End If
        AdaptRibbon()
        If frmestimate.frmSum IsNot Nothing Then frmestimate.frmSum.Adapt(frmSummary.type.GanttTask)
    End Sub

    ''' <summary>
    ''' True limits zooming in to days, and False limits it to months.
    ''' </summary>
    Friend Sub SetZoomToGranularity(Granularity As Boolean)
        If Granularity Then
            Me.Gantt1.MaxZoomLevel = KS.Gantt.Gantt.ZoomLevels.Days
        Else
            Me.Gantt1.MaxZoomLevel = KS.Gantt.Gantt.ZoomLevels.Months
        End If
        AdaptRibbon()
    End Sub

    Friend Sub MSProject_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        MsgBox("Not supported so far!", MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' Export takes one of two paths. If the planner executable is found, the chart is serialized
    ''' to a temp file and opened in that program. Otherwise the user is asked whether to save the
    ''' XML manually (Yes), open the download page (No) or stop (Cancel).
    ''' </summary>
    Friend Sub GanttXML_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim bIsProjectPlanner2015 As Integer = 0
        Dim RegItem As String = ""

        If bIsProjectPlanner2015 Then
            RegItem = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\ProjectPlanner2015.exe"
        Else
            RegItem = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\ProjectPlanner.exe"
        End If

        Dim RetValue As Object = Nothing
        Dim ProjectPlannerPath As String = ""

        ' Man kann nicht davon ausgehen, dass QDV als Admin gestartet wurde und per LocalMachine auf die Registry zugegriffen werden kann
        Try
            ' The App Paths key's default value holds the executable path. Any exception leaves
            ' RetValue as Nothing, so the lookup falls through to CurrentUser.
            Dim OurKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegItem, False)
            If OurKey IsNot Nothing Then
                RetValue = OurKey.GetValue("")
                ' Immer schließen sollte nämlich eigentlich sogar im Fehlerfall (deswegen CF) aufgerufen werden:
                OurKey.Close()
            End If
        Catch
        End Try

        If Not IsNothing(RetValue) Then
            ProjectPlannerPath = RetValue.ToString
        End If

        ' Guckt im CurrentUser nach, falls noch nichts gefunden wurde:
        If ProjectPlannerPath = "" Then
            Try
                ' The same key is read under CurrentUser only when LocalMachine gave no path.
                Dim OurKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegItem, False)
                If OurKey IsNot Nothing Then
                    RetValue = OurKey.GetValue("")
                    ' Immer schließen sollte nämlich eigentlich sogar im Fehlerfall (deswegen CF) aufgerufen werden:
                    OurKey.Close()
                End If
            Catch
            End Try

            If Not IsNothing(RetValue) Then
                ProjectPlannerPath = RetValue.ToString
            End If
        End If

        Dim ProjectPlannerInstalled As Boolean = False
        If ProjectPlannerPath <> "" Then
            Try
                ' A path counts only if the file exists there, and an error during the check is
                ' treated as not installed.
                If File.Exists(ProjectPlannerPath) Then ProjectPlannerInstalled = True
            Catch
            End Try
        End If

        If Not ProjectPlannerInstalled Then
            Const sDownloadURL As String = "http://www.kroll-software.de/download/index_e.asp"
            Dim Result As MsgBoxResult = MsgBox(String.Format(My.Resources.Resources.ProjectPlannerNotInstalled, vbNewLine), _
                                                vbQuestion + vbYesNoCancel, My.Resources.Resources.ExportToProjectPlanner, MsgBoxResult.Yes)
            ' Yes is the default button. Cancel ends without exporting, and so does Yes followed
            ' by a cancelled dialog.
            If Result = MsgBoxResult.No Then
                System.Diagnostics.Process.Start(sDownloadURL)
                Exit Sub
            ElseIf Result = MsgBoxResult.Yes Then
                Dim SaveFile As String = ""
                Dim objSaveFileDialog As New System.Windows.Forms.SaveFileDialog
                With objSaveFileDialog
                    .Title = My.Resources.Resources.ExportKSXML
                    .Filter = My.Resources.Resources.KSFiles
                    .CheckPathExists = True
                    .CheckFileExists = False
                    .FilterIndex = 1
                    .DefaultExt = "xml"
                    .FileName = ""
                    Dim ret As System.Windows.Forms.DialogResult = .ShowDialog(Me.frmestimate)
                    If ret <> System.Windows.Forms.DialogResult.OK Then
                        .Dispose()
                        Exit Sub
                    End If
                    SaveFile = .FileName
                    .Dispose()
                End With

                ' Repaints the form after the dialog closes and before serialization starts.
                Me.frmestimate.Update()

                Try
                    Gantt1.SerializeData(SaveFile)
                    MsgBox(SaveFile & " " & My.Resources.Resources.WasCreatedSuccessfully, vbInformation Or vbOKOnly, My.Resources.Resources.ExportSuccessfull)
                Catch ex As Exception
                    MsgBox(My.Resources.Resources.Cannot_Create_File & " " & SaveFile, vbExclamation)
                End Try

            End If
            Exit Sub
        End If

        ' The temp file gets the ppp extension and the QDVtemp_ prefix. If serialization fails,
        ' the method stops before any process is started.
        Dim SaveDataPath As String = estimate.MyAPI.GetQdvTempFileName("ppp", "QDVtemp_", False)
        Try
            Gantt1.SerializeData(SaveDataPath)
        Catch ex As Exception
            MsgBox(My.Resources.Resources.Cannot_Create_File & " " & SaveDataPath, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        ' The planner starts maximized and the method does not wait for it, so the temp file is
        ' left for that program to open.
        Dim p As New Process()
        ' wichtig ist, dass im Pfad keine Leerzeichen sind, daher in Anführungszeichen einschließen
        p.StartInfo = New ProcessStartInfo() With {
        .FileName = ProjectPlannerPath,
        .Arguments = """" & SaveDataPath & """",
        .WindowStyle = ProcessWindowStyle.Maximized
    }
        p.Start()
    End Sub

    ''' <summary>
    ''' Returns the key of the selected grid row only when the row maps to a task. No selection, a
    ''' missing item or a group row all return an empty string, which SelectedRowIndexChanged treats
    ''' as nothing to open.
    ''' </summary>
    Friend Function GetCurrentKey() As String
        If GanttDataGrid1.SelectedRowIndex >= 0 Then
            Dim CurrentGanttTaskItem As GanttItem = Gantt1.ItemByRowIndex(GanttDataGrid1.SelectedRowIndex)
            If CurrentGanttTaskItem IsNot Nothing AndAlso CurrentGanttTaskItem.ItemType = GanttItemType.Task Then
                Return CurrentGanttTaskItem.Key
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Uses the same lookup as GetCurrentKey but returns the task's Text, so the result is the
    ''' displayed text rather than the key.
    ''' </summary>
    Friend Function GetCurrentTaskId() As String
        If GanttDataGrid1.SelectedRowIndex >= 0 Then
            Dim CurrentGanttTaskItem As GanttItem = Gantt1.ItemByRowIndex(GanttDataGrid1.SelectedRowIndex)
            If CurrentGanttTaskItem IsNot Nothing AndAlso CurrentGanttTaskItem.ItemType = GanttItemType.Task Then
                Return CurrentGanttTaskItem.Text
            End If
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Any undo or redo marks the planner as modified and starts or restarts the autosave timer.
    ''' </summary>
    Private Sub Gantt1_UndoRedoCalled(sender As Object, ByVal e As EventArgs)
        MyModified = True
        StartOrRestartTimerToSave()
    End Sub


    ''' <summary>
    ''' A new task starts now and ends ten days later. RowIndex comes from Tag when Tag is numeric
    ''' and otherwise from the chart row. Unlike CreateNewGroup, this method does not select the new
    ''' item.
    ''' </summary>
    Friend Function CreateNewTask(ByVal TextInGantt As String) As QDAPI.Estimate.GanttInfo
        Dim t As TaskItem = Gantt1.AddTask(Now, Now.AddDays(10), TextInGantt)
        Dim GanttInfo As QDAPI.Estimate.GanttInfo = New QDAPI.Estimate.GanttInfo()
        GanttInfo.KeyInGantt = t.Key
        GanttInfo.TextInGantt = t.Text
        GanttInfo.StartDate = t.StartDate
        GanttInfo.EndDate = t.EndDate
        GanttInfo.Duration = t.Duration.TotalDays
        GanttInfo.RowIndex = If(IsNumeric(t.Tag), CInt(t.Tag), t.RowIndex)
        GanttInfo.IsGroup = False
        Return GanttInfo
    End Function

    ''' <summary>
    ''' Fills the same fields as CreateNewTask with IsGroup set to True, and also selects the new
    ''' group.
    ''' </summary>
    Friend Function CreateNewGroup(ByVal TextInGantt As String) As QDAPI.Estimate.GanttInfo
        Dim g As GroupItem = Gantt1.AddGroup(TextInGantt)
        SelectTask(g.Key)
        Dim GanttInfo As QDAPI.Estimate.GanttInfo = New QDAPI.Estimate.GanttInfo()
        GanttInfo.KeyInGantt = g.Key
        GanttInfo.TextInGantt = g.Text
        GanttInfo.StartDate = g.StartDate
        GanttInfo.EndDate = g.EndDate
        GanttInfo.Duration = g.Duration.TotalDays
        GanttInfo.RowIndex = If(IsNumeric(g.Tag), CInt(g.Tag), g.RowIndex)
        GanttInfo.IsGroup = True
        Return GanttInfo
    End Function

    ''' <summary>
    ''' Nothing happens unless Group is a known group key. Item is looked up as a task first, then
    ''' as a group, and an unknown Item is ignored.
    ''' </summary>
    Friend Sub AddItemToGroup(ByVal Item As String, ByVal Group As String)
        If Gantt1.Groups.ContainsKey(Group) Then
            If Gantt1.Tasks.ContainsKey(Item) Then
                Gantt1.AddItem2Group(Gantt1.Groups(Group), Gantt1.Tasks(Item))
            Else
                If Gantt1.Groups.ContainsKey(Item) Then
                    Gantt1.AddItem2Group(Gantt1.Groups(Group), Gantt1.Groups(Item))
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Removes a task or group by key and saves with Save(True). An unknown key removes nothing and
    ''' skips the save.
    ''' </summary>
    Friend Sub RemoveTask(ByVal KeyInGantt As Object)
        If Gantt1.Tasks.ContainsKey(KeyInGantt) Then
            Dim myTask As TaskItem = Gantt1.Tasks.Item(KeyInGantt)
            Gantt1.Tasks.Remove(myTask)
            Save(True)
        ElseIf Gantt1.Groups.ContainsKey(KeyInGantt) Then
            Dim myGroup As GroupItem = Gantt1.Groups.Item(KeyInGantt)
            Gantt1.Groups.Remove(myGroup)
            Save(True)
        End If
    End Sub


    ''' <summary>
    ''' Selects the item in both grid and chart the same way SelectTask does, opens it with EditItem
    ''' and then saves. An unknown key does nothing.
    ''' </summary>
    Friend Sub EditTask(ByVal KeyInGantt As String)
        If Gantt1.Tasks.ContainsKey(KeyInGantt) Then
            Dim myTask As TaskItem = Gantt1.Tasks(KeyInGantt)
            Gantt1.SelectNone()
            GanttDataGrid1.SelectItem(myTask)
            GanttDataGrid1.SelectedRowIndex = myTask.RowIndex
            Gantt1.SelectGanttItem(myTask)
            EditItem()
            Save(True)
        ElseIf Gantt1.Groups.ContainsKey(KeyInGantt) Then
            Dim myGroup As GroupItem = Gantt1.Groups(KeyInGantt)
            Gantt1.SelectNone()
            GanttDataGrid1.SelectItem(myGroup)
            GanttDataGrid1.SelectedRowIndex = myGroup.RowIndex
            Gantt1.SelectGanttItem(myGroup)
            EditItem()
            Save(True)
        End If
    End Sub

    ''' <summary>
    ''' Clears the chart selection first so only one item ends up selected. A key that matches
    ''' neither a task nor a group leaves nothing selected and sets the grid row to -1.
    ''' </summary>
    Friend Sub SelectTask(ByVal KeyInGantt As String)
        If Gantt1.Tasks.ContainsKey(KeyInGantt) Then
            Dim myTask As TaskItem = Gantt1.Tasks(KeyInGantt)
            Gantt1.SelectNone()
            GanttDataGrid1.SelectItem(myTask)
            GanttDataGrid1.SelectedRowIndex = myTask.RowIndex
            Gantt1.SelectGanttItem(myTask)
        ElseIf Gantt1.Groups.ContainsKey(KeyInGantt) Then
            Dim myGroup As GroupItem = Gantt1.Groups(KeyInGantt)
            Gantt1.SelectNone()
            GanttDataGrid1.SelectItem(myGroup)
            GanttDataGrid1.SelectedRowIndex = myGroup.RowIndex
            Gantt1.SelectGanttItem(myGroup)
        Else
            Gantt1.SelectNone()
            GanttDataGrid1.SelectItem(-1)
            GanttDataGrid1.SelectedRowIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' When the Gantt is kept in the WBS, the selected tree node's Tag yields the item index. That
    ''' index is looked up in BoQ for the current progress statement to get the Gantt key. With no
    ''' node selected the method returns without changing the selection. When the Gantt is not in
    ''' the WBS, SelectTask receives an empty key.
    ''' </summary>
    Friend Sub SelectCurrentTask()
        If estimate.GanttInWBS Then
            If frmestimate.TreeView1.SelectedNode Is Nothing Then Exit Sub
            ' Left returns the whole Tag when it is shorter than 24 characters.
            Dim HexIndex As String = Left(CStr(frmestimate.TreeView1.SelectedNode.Tag), 24)
            Dim ItemKey As String = ""

            Dim cmd As New SQLiteCommand("Select BoQKeyInGantt From BoQ Where ProgressStatementItBelongs = @ProgressStatement AND BoQHexindex = @HexIndex", estimate.EstimateConnection)
            cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
            cmd.Parameters.AddWithValue("@HexIndex", HexIndex)
            Dim co As Object = cmd.ExecuteScalar
            cmd.Dispose()

            ' A missing row or a NULL key leaves ItemKey empty, and that empty key goes to
            ' SelectTask.
            If Not co Is Nothing AndAlso Not IsDBNull(co) Then
                ItemKey = co.ToString
            End If

            SelectTask(ItemKey)

        Else
            SelectTask("")
        End If
    End Sub

End Class
End Namespace
