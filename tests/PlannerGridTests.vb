Imports System.Reflection
Imports Ixdaza.Gantt
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The planner of the estimate window (037 clPlanner over the Gantt component 010) as the user works it: the planner
''' switched on as the options dialog does (the window's CreateGanttFeature), its ribbon commands, its grid typed into.
''' </summary>
Public Class PlannerGridTests

    ''' <summary>A new estimate with the task "Walls", its planner switched on in the mode given and shown in front.</summary>
    Private Shared Function PlannerWindow(mode As Estimate.EGantt) As frmEstimate
        Dim w = EstimateModulesTests.OpenNewEstimate("planner_" & Guid.NewGuid().ToString("N"))
        EstimateModulesTests.AddWallsWithCables(w)
        GetType(frmEstimate).GetMethod("CreateGanttFeature", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(w, {mode})
        w.SelectMainView("P")
        w.Form_Activate(Nothing, Nothing)
        Return w
    End Function

    ''' <summary>
    ''' The planner by WBS plans the WBS items by their links to its tasks (BoQKeyInGantt): the WBS, its reports and the
    ''' planner follow GanttInWBS. A task is made from an item by the WBS menu item "Gantt task" (frmGantt), which the
    ''' window hides below the Small edition: refused here, with no licence.
    ''' </summary>
    <Fact>
    Public Sub ThePlannerByWbsLinksTheWbsItemsThroughAMenuOfALicensedEdition()
        Dim w = PlannerWindow(Estimate.EGantt.ByWBS)
        Try
            Assert.True(w.MatchingEstimate.GanttInWBS)
            Assert.False(CType(EstimateModulesTests.Friendly(w, "GanttTaskToolStripMenuItem"), ToolStripItem).Available)
            GetType(frmEstimate).GetMethod("RemoveGanttFeature", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(w, Nothing)
            Assert.False(w.MatchingEstimate.GanttInWBS)
        Finally
            EstimateModulesTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>The user API reads the planner's mode by the numbers the estimate keeps it under (014 GetGanttMode): the planner by WBS is controlled by the WBS.</summary>
    <Fact>
    Public Sub TheUserApiReadsThePlannerByWbsAsControlledByTheWbs()
        Dim w = PlannerWindow(Estimate.EGantt.ByWBS)
        Try
            Dim api = CType(EstimateModulesTests.Friendly(w, "EstimateInUserAPIFormat"), Ixdaza.UserApi.IEstimate)
            Assert.Equal(Ixdaza.UserApi.GanttMode.GanttControlledByWBS, api.GetGanttMode())
        Finally
            EstimateModulesTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>Types into a cell of the planner grid as a user does: a double click on the cell, the text, Enter.</summary>
    Private Shared Sub TypeIntoGrid(grid As GanttDataGrid, row As Integer, column As String, text As String)
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim cell = CType(GetType(GanttDataGrid).GetMethod("CellBounds", flags).Invoke(grid, {row, grid.TaskColumns(column)}), Drawing.Rectangle)
        GetType(GanttDataGrid).GetMethod("OnMouseDoubleClick", flags).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 2, cell.X + 2, cell.Y + 2, 0)})
        Dim editor = Assert.IsAssignableFrom(Of TextBox)(grid.EditControl)
        editor.Text = text
        GetType(Control).GetMethod("OnKeyDown", flags).Invoke(editor, {New KeyEventArgs(Keys.Enter)})
        Assert.False(grid.IsEditing)
    End Sub

    ''' <summary>
    ''' Two tasks inserted from the ribbon (both "as soon as possible"): a duration and then a start typed into the second
    ''' one's cells both stay (the start is kept as the task's earliest start, the duration moves the end).
    ''' </summary>
    <Fact>
    Public Sub ADurationAndAStartDateTypedIntoThePlannerGridAreKept()
        Dim w = PlannerWindow(Estimate.EGantt.ByMinutes)
        Try
            For i = 1 To 2
                EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertTaskInGantt, Function(f)
                                                                          If f.AcceptButton Is Nothing Then Return False
                                                                          CType(f.AcceptButton, Button).PerformClick()
                                                                          Return True
                                                                      End Function)
            Next
            Dim tasks = w.MatchingEstimate.Gantt1.Tasks.Cast(Of TaskItem).OrderBy(Function(x) x.RowIndex).ToList()
            Assert.Equal(2, tasks.Count)
            Dim task = tasks(1)
            ' the next Monday after the first task's start
            Dim start = tasks(0).StartDate.Date.AddDays(8 - CInt(tasks(0).StartDate.DayOfWeek))
            Dim grid = CType(EstimateModulesTests.Friendly(w, "GanttDataGrid1"), GanttDataGrid)
            Dim shown As New List(Of String)
            Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
            TypeIntoGrid(grid, task.RowIndex, "Duration", "8")
            TypeIntoGrid(grid, task.RowIndex, "StartDate", start.ToString("d"))
            t.Stop()
            Assert.Empty(shown)
            Assert.Equal(start, task.StartDate.Date)
            Assert.Equal(8.0, task.DurationDays)
        Finally
            EstimateModulesTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AGroupInsertedFromTheRibbonJoinsThePlanner()
        Dim w = PlannerWindow(Estimate.EGantt.ByMinutes)
        Try
            Dim before = EstimateModulesTests.ErrorLength()
            Dim shown = EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertGroupInGantt, Function(f)
                                                                                    Dim dialog = TryCast(f, Dialogs.GroupEditDialog)
                                                                                    If dialog Is Nothing Then Return False
                                                                                    dialog.txtTitle.Text = "Phase 1"
                                                                                    dialog.cmdOK.PerformClick()
                                                                                    Return True
                                                                                End Function)
            Assert.Single(shown)
            Assert.Equal("", EstimateModulesTests.ErrorsSince(before))
            Dim group = Assert.Single(w.MatchingEstimate.Gantt1.Groups.Cast(Of GroupItem))
            Assert.Equal("Phase 1", group.Text)
        Finally
            EstimateModulesTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' Three groups inserted from the ribbon, each put in the one before it, and a task put in the last: with that task
    ''' selected in the grid (its row counts the groups above it, the planner's list of tasks does not), a task inserted
    ''' from the ribbon joins the planner in the same group.
    ''' </summary>
    <Fact>
    Public Sub ATaskInsertedBesideATaskUnderGroupsJoinsItsGroup()
        Dim w = PlannerWindow(Estimate.EGantt.ByMinutes)
        Try
            For Each title In {"Phase 1", "Phase 2", "Phase 3"}
                EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertGroupInGantt, Function(f)
                                                                                       Dim dialog = TryCast(f, Dialogs.GroupEditDialog)
                                                                                       If dialog Is Nothing Then Return False
                                                                                       dialog.txtTitle.Text = title
                                                                                       dialog.cmdOK.PerformClick()
                                                                                       Return True
                                                                                   End Function)
            Next
            Dim accept = Function(f As Form)
                             If f.AcceptButton Is Nothing Then Return False
                             CType(f.AcceptButton, Button).PerformClick()
                             Return True
                         End Function
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertTaskInGantt, accept)
            Dim gantt = w.MatchingEstimate.Gantt1
            Dim groups = gantt.Groups.Cast(Of GroupItem).OrderBy(Function(g) g.Text).ToList()
            Dim task = gantt.Tasks.Cast(Of TaskItem).Single()
            groups(0).AddChild(groups(1))
            groups(1).AddChild(groups(2))
            groups(2).AddChild(task)
            gantt.AutoArrangeRows()
            Dim grid = CType(EstimateModulesTests.Friendly(w, "GanttDataGrid1"), GanttDataGrid)
            grid.SelectItem(task)
            grid.SelectedRowIndex = task.RowIndex
            gantt.SelectGanttItem(task)
            Dim before = EstimateModulesTests.ErrorLength()
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertTaskInGantt, accept)
            Assert.Equal("", EstimateModulesTests.ErrorsSince(before))
            Assert.Equal(2, gantt.Tasks.Count)
            Assert.All(gantt.Tasks.Cast(Of TaskItem), Sub(t) Assert.Same(groups(2), t.ParentItem))
        Finally
            EstimateModulesTests.CloseWindow(w)
        End Try
    End Sub

End Class
