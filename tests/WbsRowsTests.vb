Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The rows of the WBS view (037 clBoq: the condensed sheet and the expanded one its formulas read) as a new user fills
''' them: tasks made with the tree's menu, values typed into the task rows and the minutes, the ribbon's Compute all
''' and Reindex.
''' </summary>
Public Class WbsRowsTests

    ''' <summary>A new estimate in front with tasks 1.1 and 1.2 made by the tree's menu (New sub task, New task); its WBS sheets.</summary>
    Private Shared Function TwoTasks(ByRef w As frmEstimate) As SpreadsheetGear.IWorkbook
        w = EstimateWindowTests.NewEstimateInFront()
        w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
        CType(EstimateModulesTests.Friendly(w, "NewSubTaskToolStripMenuItem"), ToolStripMenuItem).PerformClick()
        CType(EstimateModulesTests.Friendly(w, "NewTaskToolStripMenuItem"), ToolStripMenuItem).PerformClick()
        w.SelectMainView("A")
        Return w.MatchingEstimate.GetWBSWorkbook()
    End Function

    Private Shared Function View(w As frmEstimate) As SpreadsheetGear.Windows.Forms.WorkbookView
        Return CType(EstimateModulesTests.Friendly(w, "wbViewBoQ"), SpreadsheetGear.Windows.Forms.WorkbookView)
    End Function

    <Fact>
    Public Sub ATypedEstimateComputesWithoutAQuestion()
        Dim w As frmEstimate = Nothing
        Try
            Dim wbs = TwoTasks(w)
            ' quantity 10 typed into the row of 1.1; 25 bricks at 12.5 typed into its minute
            Assert.True(Typing.TypeIntoCell(View(w), 3, 3, "10"))
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0).Nodes(0)
            w.SelectMainView("M")
            Dim map = w.MatchingEstimate.GetColumnDefinitionMap(Estimate.View.Minute)
            Assert.True(Typing.TypeIntoCell(w.wbViewMinutes, 3, map("Description").PositionOfField, "Brick"))
            Assert.True(Typing.TypeIntoCell(w.wbViewMinutes, 3, map("Quantity").PositionOfField, "25"))
            Assert.True(Typing.TypeIntoCell(w.wbViewMinutes, 3, map("MATERIAL_CostPerUnit").PositionOfField, "12.5"))
            Dim shown = EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            ' no "costs do not match" question; the WBS total is 10 x 25 x 12.5
            Assert.Equal(New String() {}, shown.Concat(If(Common.GetSilentMessageStack(), {})))
            Assert.Equal(3125.0, wbs.Worksheets(0).Cells(2, 5).Value)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AReindexedWbsKeepsNoRowOfBefore()
        Dim w As frmEstimate = Nothing
        ' the waiting bar of the work shows no window (under mono its window thread takes the X events the tree waits for when it scrolls)
        Dim barWindow = GetType(Elegant.Ui.QDV.WaitingBar).GetField("_mainform", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim mainWindow = barWindow.GetValue(Elegant.Ui.MainForm.MainWaitingBar)
        barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, Nothing)
        Try
            Dim condensed = TwoTasks(w).Worksheets(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ReindexEstimate)
            ' the root and its two tasks (column 220: their index), nothing below them
            Assert.Equal({"001000000000000000000000", "001001000000000000000000", "001002000000000000000000", ""},
                         Enumerable.Range(2, 4).Select(Function(r) condensed.Cells(r, 220).Text))
        Finally
            barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, mainWindow)
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ADescriptionTypedAfterTheQuantityReachesTheTaskRow()
        Dim w As frmEstimate = Nothing
        Try
            Dim wbs = TwoTasks(w)
            Assert.True(Typing.TypeIntoCell(View(w), 3, 3, "10"))
            Assert.True(Typing.TypeIntoCell(View(w), 3, 1, "Walls"))
            ' the expanded row of 1.1 (column 226 of its condensed row) holds the description its condensed row reads
            Dim expandedRow = CInt(wbs.Worksheets(0).Cells(3, 226).Value) - 1
            Assert.Equal("Walls", wbs.Worksheets(1).Cells(expandedRow, 27).Text)
            ' and the row of the view shows it at once
            Assert.Equal("Walls", wbs.Worksheets(0).Cells(3, 1).Text)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ASubTaskInsertedAboveAnotherLeavesTheRowsOfTheTasksTheirIndexAndItem()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            ' the ribbon's Insert sub-task twice on the root: the second task goes above the first
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            w.SelectMainView("A")
            Dim sheet = w.MatchingEstimate.GetWBSWorkbook().Worksheets(0)
            ' each row of a task (below the root's) shows the item of its node in the tree and holds its index
            Dim nodes = w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).ToList()
            Assert.Equal(nodes.Select(Function(n) n.Text), {3, 4}.Select(Function(r) sheet.Cells(r, 0).Text.Trim()))
            Assert.Equal(nodes.Select(Function(n) Left(CStr(n.Tag), 24)), {3, 4}.Select(Function(r) sheet.Cells(r, 220).Text))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
