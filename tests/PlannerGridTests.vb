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

    ''' <summary>Runs a ribbon command, its dialogs answered by answer.</summary>
    Private Shared Function Click(command As Elegant.Ui.Command, answer As Func(Of Form, Boolean)) As List(Of String)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, answer)
        Try
            command.Execute()
        Finally
            t.Stop()
        End Try
        Return shown
    End Function

    <Fact>
    Public Sub AGroupInsertedFromTheRibbonJoinsThePlanner()
        Dim w = PlannerWindow(Estimate.EGantt.ByMinutes)
        Try
            Dim before = EstimateModulesTests.ErrorLength()
            Dim shown = Click(Elegant.Ui.ApplicationCommands.InsertGroupInGantt, Function(f)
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

End Class
