Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' Ribbon commands of the estimate window run as a user runs them: the colour markers on the nomenclatures, a file
''' dialog whose filter is a resource of the program, the paste of a task after a cut.
''' </summary>
Public Class EstimateCommandsTests

    <Fact>
    Public Sub AColourMarkerClickedOnTheNomenclaturesMarksTheMinuteRow()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            Dim task = EstimateModulesTests.AddWallsWithCables(w)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            w.SelectMainView("N")
            Dim sheet = CType(EstimateModulesTests.Friendly(w, "wbViewNomen"), MelneRia.MyWorkbookView).ActiveWorkbook.Worksheets(0)
            Dim description = Enumerable.Range(0, 40).First(Function(c) sheet.Cells(1, c).Text = "Description")
            sheet.Cells(Enumerable.Range(2, 20).First(Function(r) sheet.Cells(r, description).Text = "Cable 3x2.5"), description).Select()
            Dim before = EstimateModulesTests.ErrorLength()
            ' the ribbon's yellow marker
            CType(EstimateModulesTests.Friendly(EstimateWindowTests.TheProgram().MainWindow, "ButtonYellowMarker"), Elegant.Ui.Button).PerformClick()
            Assert.Equal("", EstimateModulesTests.ErrorsSince(before))
            Dim row As New Dictionary(Of String, Object)
            w.MatchingEstimate.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row)
            Assert.Equal(CDbl(Estimate.ColorMarking.Yellow), CDbl(row("LineColor")))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ExportToTruePlanningWritesTheFileNamedInItsDialog()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            w.SelectMainView("A")
            ' the save dialog shows with its filter; the user names the file
            Dim file = Path.Combine(EstimateWindowTests.TheProgram().Folder, "tp_" & Guid.NewGuid().ToString("N") & ".tpqdv")
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ExportToTruePlanning, Function(f) EstimateWindowTests.TypeFileName(f, file))
            Assert.True(IO.File.Exists(file))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ATaskCopiedAndPastedAfterACutHasItsOwnIndexInItsRow()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            ' 1.1, then a sub-task of the root (above it), which is cut: its index is free again
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.CutTaskOrBranch)
            ' 1.1 copied and pasted beside itself
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0).Nodes(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.CopyTaskOrBranch)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.PasteTaskOrBranchSameLevel)
            w.SelectMainView("A")
            Dim sheet = w.MatchingEstimate.GetWBSWorkbook().Worksheets(0)
            ' each row of a task shows the item of its node in the tree and holds its index
            Dim nodes = w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).ToList()
            Assert.Equal({"1.1", "1.2"}, nodes.Select(Function(n) n.Text))
            Assert.Equal(nodes.Select(Function(n) n.Text), {3, 4}.Select(Function(r) sheet.Cells(r, 0).Text.Trim()))
            Assert.Equal(nodes.Select(Function(n) Left(CStr(n.Tag), 24)), {3, 4}.Select(Function(r) sheet.Cells(r, 220).Text))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
