' Tests a WinForms Gantt control hosted in a shown form. The tests cover scheduling linked tasks
' over working days, dragging and resizing bars with undo and redo, adding a milestone, searching
' in a resource plan, deselecting a resource, reading back serialized data, and critical-path
' earliest starts. Every test builds its chart through ShownGantt, so the control has a handle and
' a size before bar bounds are read. Mouse input goes through Mouse, which calls the control's
' mouse handlers by reflection. All dates are offsets from one fixed Monday, which keeps the
' weekend in a known place.
Imports System.Drawing
Imports System.Reflection
Imports Ixdaza.Gantt

Public Class GanttTests

    ''' <summary>
    ''' 4 March 2024 falls on a Monday, so offsets of 0 to 4 days stay within the working week and 5
    ''' or 6 land on the weekend.
    ''' </summary>
    Private Shared ReadOnly Monday As New Date(2024, 3, 4)

    Private Shared Sub Mouse(g As Gantt, name As String, x As Integer, y As Integer)
        ' Finds the overload of the named handler that takes exactly one MouseEventArgs and calls
        ' it with the left button, one click and no wheel delta. If no such method exists,
        ' GetMethod returns Nothing and the Invoke call throws.
        g.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, {GetType(MouseEventArgs)}, Nothing).
            Invoke(g, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    Private Shared Function ShownGantt(f As Form) As Gantt
        Dim g As New Gantt With {.Dock = DockStyle.Fill}
        ' Client size is set before the control is added so that Dock Fill gives it a known 1000
        ' by 500 area.
        f.ClientSize = New Size(1000, 500)
        f.Controls.Add(g)
        f.Show()
        ' Pumping pending messages lets the shown form finish creating and laying out the control
        ' before the test reads positions.
        Application.DoEvents()
        Return g
    End Function

    <Fact>
    Public Sub AutoArrangeSchedulesLinkedTasksOnWorkingDays()
        Using f As New Form
            Dim g = ShownGantt(f)
            Dim design = g.AddTask(Monday, Monday.AddDays(2), "Design")
            Dim build = g.AddTask(Monday, Monday.AddDays(3), "Build")
            Dim test = g.AddTask(Monday, Monday.AddDays(1), "Test")
            build.AddDependence(design)
            test.AddDependence(build)
            Dim phase = g.AddGroup("Phase")
            phase.AddChild(design)
            phase.AddChild(build)
            design.AddResource(g.AddResource("Alice", "Engineer", 50))
            ' Build waits for Design, which ends Wednesday 6 March. Test waits for Build, whose
            ' three days run into the weekend, so Test starts Monday 11 March rather than Saturday
            ' 9. The group then spans from its first child's start to its last child's end.
            g.AutoMoveItems()
            Assert.Equal(New Date(2024, 3, 6), build.StartDate)
            Assert.Equal(New Date(2024, 3, 11), test.StartDate) ' the weekend is skipped
            Assert.Equal(design.StartDate, phase.StartDate)
            Assert.Equal(build.EndDate, phase.EndDate)
        End Using
    End Sub

    <Fact>
    Public Sub MovingAndResizingABarChangesItsDatesWithUndoAndRedo()
        Using f As New Form
            Dim g = ShownGantt(f)
            Dim first = g.AddTask(Monday, Monday.AddDays(1), "First")
            Dim second = g.AddTask(Monday, Monday.AddDays(1), "Second")
            second.AddDependence(first)
            g.AutoMoveItems()
            g.ZoomToFit()
            g.Refresh()
            Dim oldStart = first.StartDate, oldEnd = first.EndDate
            ' One day's width plus a pixel, so the drag always crosses at least one day boundary.
            Dim dx = CInt(g.PixelsPerDay) + 1
            Dim p As New Point(first.Bounds.Left + first.Bounds.Width \ 2, first.Bounds.Top + first.Bounds.Height \ 2)
            g.SelectGanttItem(first)
            Mouse(g, "OnMouseDown", p.X, p.Y)
            ' A small first move comes before the full one, as in a real drag, rather than jumping
            ' straight to the target.
            Mouse(g, "OnMouseMove", p.X + 5, p.Y)
            Mouse(g, "OnMouseMove", p.X + dx, p.Y)
            Mouse(g, "OnMouseUp", p.X + dx, p.Y)
            Assert.True(first.StartDate > oldStart)
            ' The dependency must keep Second starting no earlier than First's new end.
            Assert.True(second.StartDate >= first.EndDate)
            Dim movedStart = first.StartDate
            g.Undo()
            ' The task is fetched by key, so the assertions hold whether or not Undo puts back the
            ' same object.
            Assert.Equal(oldStart, g.Tasks.FindItemByKey(first.Key).StartDate)
            Assert.Equal(oldEnd, g.Tasks.FindItemByKey(first.Key).EndDate)
            g.Redo()
            Assert.Equal(movedStart, g.Tasks.FindItemByKey(first.Key).StartDate)

            Dim task = g.Tasks.FindItemByKey(second.Key)
            g.SelectNone()
            g.SelectGanttItem(task)
            g.Refresh()
            Dim oldTaskEnd = task.EndDate
            ' The press lands on the bar's right edge, so dragging by two days' width resizes the
            ' bar and moves only its end.
            Dim q As New Point(task.Bounds.Right, task.Bounds.Top + task.Bounds.Height \ 2)
            Mouse(g, "OnMouseDown", q.X, q.Y)
            Mouse(g, "OnMouseMove", q.X + dx * 2, q.Y)
            Mouse(g, "OnMouseUp", q.X + dx * 2, q.Y)
            Assert.True(task.EndDate > oldTaskEnd)
        End Using
    End Sub

    <Fact>
    Public Sub AMilestoneAddedByAClickIsReportedOnceAsAMilestone()
        Using f As New Form
            Dim g = ShownGantt(f)
            g.AddTask(Monday, Monday.AddDays(1), "Design")
            g.ZoomToFit()
            g.Refresh()
            Dim added As New List(Of Boolean)
            ' Records IsMilestone for each AfterAdd event. Comparing with a one-element list
            ' checks both that exactly one item was added and that it is a milestone.
            AddHandler g.AfterAdd, Sub(s, e) added.Add(CType(e.Item, TaskItem).IsMilestone)
            ' what a Shift double-click in the empty chart does
            g.GetType().GetMethod("AddTask", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(Integer), GetType(Integer), GetType(Boolean)}, Nothing).
                Invoke(g, {200, g.BarAreaTop + 60, True})
            Assert.Equal({True}, added)
        End Using
    End Sub

    <Fact>
    Public Sub ASearchInAResourcePlanGoesRoundToTasksBeforeTheSelectedOne()
        Using f As New Form
            Dim g = ShownGantt(f)
            g.DiagramType = Gantt.DiagramTypes.ResourcePlan
            g.AddResource("R0")
            Dim tasks As New List(Of TaskItem)
            For Each name In {"Alpha", "Beta", "Gamma"}
                Dim t = g.AddTask(Monday, Monday.AddDays(1), name)
                ' The & operator binds looser than +, so the names are R1, R2 and R3. With R0
                ' added first, there are four resources.
                t.AddResource(g.AddResource("R" & tasks.Count + 1))
                tasks.Add(t)
            Next
            g.AutoArrangeRows()
            g.Refresh()
            ' Beta is both selected and recorded as the last selected item, so the search starts
            ' after it. Alpha lies before Beta, so finding Alpha shows that the search wraps
            ' round.
            g.SelectGanttItem(tasks(1))
            g.LastSelectedItem = tasks(1)
            g.SearchSettings.SearchString = "Alpha"
            Dim shown As New List(Of String)
            ' The timer records the text of any dialog it answers. Stopping it in Finally keeps it
            ' from closing windows after the search.
            Dim timer = EstimateWindowTests.AnswerDialogsSoon(shown)
            Try
                g.Search()
            Finally
                timer.Stop()
            End Try
            Assert.Empty(shown) ' no "not found" message
            Assert.True(tasks(0).Selected)
        End Using
    End Sub

    <Fact>
    Public Sub AResourceCanBeDeselectedInTheResourcesView()
        Using f As New Form
            Dim g = ShownGantt(f)
            Dim alice = g.AddResource("Alice", "Engineer", 50)
            g.AddTask(Monday, Monday.AddDays(1), "Design").AddResource(alice)
            g.ViewMode = Gantt.ViewModes.Resources
            g.SelectGanttItem(alice)
            ' Passing False deselects the item that the previous line selected.
            g.SelectGanttItem(alice, False)
            Assert.DoesNotContain(g.ResourceBars.Cast(Of TaskItem), Function(b) b.Selected)
        End Using
    End Sub

    <Fact>
    Public Sub ASavedChartReadsBackAndAFileOfOtherTypesIsRefused()
        Using f As New Form
            Dim g = ShownGantt(f)
            Dim design = g.AddTask(Monday, Monday.AddDays(2), "Design")
            design.AddResource(g.AddResource("Alice", "Engineer", 50))
            design.SetProperty("Owner", "Bob")
            ' An icon bitmap and a bold font are added so the saved data also carries images and
            ' fonts.
            design.Icons.Add(New Bitmap(4, 4))
            design.FormatStyle.ForegroundStyle.Font = New Font("Arial", 9, FontStyle.Bold)
            Dim file = IO.Path.GetTempFileName()
            Try
                g.SerializeData(file)
                ' Reading the file back into the same control replaces its items, so the task is
                ' found again by key.
                g.DeSerializeData(file)
                Assert.Equal("Bob", g.Tasks.FindItemByKey(design.Key).GetProperty("Owner"))
                Using s As New IO.FileStream(file, IO.FileMode.Create)
                    ' Overwrites the file with a well-formed binary stream holding an ArrayList.
                    ' DeSerializeData must refuse it with SerializationException rather than load
                    ' it.
                    Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(s, New ArrayList)
                End Using
                Assert.Throws(Of Runtime.Serialization.SerializationException)(Sub() g.DeSerializeData(file))
            Finally
                ' The temporary file is deleted even when an assertion fails.
                IO.File.Delete(file)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TheEarliestStartFollowsTheStartOrTheEndOfThePredecessorByTheRelation()
        Using f As New Form
            Dim g = ShownGantt(f)
            ' With this flag on, AutoMoveItems also fills in the critical-path fields such as
            ' cpm_ES.
            g.LayoutLogic.CalcCPMParams = True
            Dim design = g.AddTask(Monday, Monday.AddDays(2), "Design")
            Dim sameStart = g.AddTask(Monday, Monday.AddDays(1), "Same start")
            Dim sameEnd = g.AddTask(Monday, Monday.AddDays(1), "Same end")
            sameStart.AddDependence(design, 0, TaskRelationTypes.StartStart)
            sameEnd.AddDependence(design, 0, TaskRelationTypes.EndEnd)
            g.AutoMoveItems()
            Assert.Equal(design.StartDate, sameStart.cpm_ES)
            ' With EndEnd and zero lag, the task must finish when Design finishes, so its earliest
            ' start is Design's end minus the task's own base duration.
            Assert.Equal(design.EndDate - sameEnd.BaseDuration, sameEnd.cpm_ES)
        End Using
    End Sub

End Class
