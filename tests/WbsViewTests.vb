Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The estimate window's WBS view (037 clBoq, tab "A": the condensed and expanded sheets) as a user works in it: tasks
''' made with the ribbon's commands, values typed into their rows, a task copied and pasted, the estimate saved; and the
''' WBS an outside program reads through 026.
''' </summary>
Public Class WbsViewTests

    ''' <summary>A new estimate in front with one task made by the ribbon's Insert sub-task; its hex index.</summary>
    Private Shared Function NewEstimateWithATask(ByRef w As frmEstimate) As String
        w = EstimateWindowTests.NewEstimateInFront()
        w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
        EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
        Return Strings.Left(CStr(w.TreeView1.SelectedNode.Tag), 24)
    End Function

    <Fact>
    Public Sub ADescriptionQuantityAndUnitAreTypedIntoATaskRow()
        Dim w As frmEstimate = Nothing
        Dim task = NewEstimateWithATask(w)
        Try
            w.SelectMainView("A")
            Dim view = CType(EstimateModulesTests.Friendly(w, "wbViewBoQ"), SpreadsheetGear.Windows.Forms.WorkbookView)
            ' the task's row of the condensed sheet, below the root's: description, unit, quantity
            Assert.True(Typing.TypeIntoCell(view, 3, 1, "Walls"))
            Assert.True(Typing.TypeIntoCell(view, 3, 2, "m2"))
            Assert.True(Typing.TypeIntoCell(view, 3, 3, "2"))
            Dim info As New Estimate.TaskInfo
            w.MatchingEstimate.GetTaskInfo(task, info)
            Assert.Equal("m2", info.Unit)
            Assert.Equal(2.0, info.Quantity)
            ' the window keeps a description in the task's memo (the image of its rows)
            Assert.Equal("Walls", BlobManager.GetBoqTaskImage(info.DataMemo).BoQTaskBuffer(0).Description)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub BothSheetsOfTheWbsAreProtectedAgainAfterTyping()
        Dim w As frmEstimate = Nothing
        NewEstimateWithATask(w)
        Try
            w.SelectMainView("A")
            Dim view = CType(EstimateModulesTests.Friendly(w, "wbViewBoQ"), SpreadsheetGear.Windows.Forms.WorkbookView)
            Assert.True(Typing.TypeIntoCell(view, 3, 1, "Walls"))
            ' the edit unprotects the condensed and expanded sheets, and protects both again when done
            Assert.True(view.ActiveWorkbook.Worksheets(0).ProtectContents)
            Assert.True(view.ActiveWorkbook.Worksheets(1).ProtectContents)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ATaskCopiedAndPastedBringsItsMinutes()
        Dim w As frmEstimate = Nothing
        Dim task = NewEstimateWithATask(w)
        Try
            Dim es = w.MatchingEstimate
            es.InsertRowsIntoDetail(task, 1, 1)
            es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 3x2.5"}, {"Quantity", 3.0}, {"MATERIAL_CostPerUnit", 10.0}}, task, 1)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.CopyTaskOrBranch)
            ' pasted under the root, above the task (which keeps its number), as a task of a free number
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.PasteTaskOrBranch)
            Assert.Equal({"1.2", "1.1"}, w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            w.ComputeAll()
            Dim root As New Estimate.TaskInfo
            es.GetTaskInfo(Estimate.RootTaskIndex, root)
            ' 3 cables at 10 in each of the two tasks
            Assert.Equal(60.0, root.TotalPrice)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AfterSaveClosingAsksNothing()
        Dim p = EstimateWindowTests.TheProgram()
        Dim w As frmEstimate = Nothing
        NewEstimateWithATask(w)
        Dim saved = IO.Path.Combine(p.Folder, "saved_" & Guid.NewGuid().ToString("N") & ".qdv")
        EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.Save, Function(f) EstimateWindowTests.TypeFileName(f, saved))
        Assert.True(IO.File.Exists(saved))
        ' the program's questions are kept silent here: the close's "Record changes?" would be on the silent stack
        Common.EmptySilentMessageStack()
        EstimateWindowTests.CloseWindow(w)
        Assert.Null(Common.GetSilentMessageStack())
    End Sub

    <Fact>
    Public Sub ATestEstimateIsCreatedAsItsDialogAsks()
        Dim w As frmEstimate = Nothing
        NewEstimateWithATask(w)
        Dim filled = False
        ' the waiting bar of the work shows no window (under mono its window thread takes the X events the tree waits for when it scrolls)
        Dim barWindow = GetType(Elegant.Ui.QDV.WaitingBar).GetField("_mainform", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim mainWindow = barWindow.GetValue(Elegant.Ui.MainForm.MainWaitingBar)
        barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, Nothing)
        Try
            ' the dialog of the ribbon's Create test estimate: 2 tasks of 2 sub-tasks, 2 minute rows each, 2 material and 2 workforce
            ' sets, one list field of 2 entries; one of each other thing; OK
            Dim inputs As New Dictionary(Of String, String) From {{"txtTask1", "2"}, {"txtTask2", "2"}, {"txtTask3", "0"}, {"txtTask4", "0"}, {"txtTask5", "0"}, {"txtMinutes", "2"},
                {"txtMaterialSets", "2"}, {"txtWorkforceSets", "2"}, {"txtNrLists", "1"}, {"txtListKinds", "2"}}
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.CreateTestEstimate,
                Function(f)
                    If TypeOf f IsNot frmCreateTestEstimate OrElse filled Then Return False
                    filled = True
                    For Each box In {"txtTask1", "txtTask2", "txtTask3", "txtTask4", "txtTask5", "txtMinutes", "txtMaterialSets", "txtWorkforceSets", "txtNrLists", "txtExtendedFields",
                                     "txtMaterialKinds", "txtWorkforceKinds", "txtListKinds", "txtFamilies", "txtManufacturers", "txtSuplliers", "txtUserDefined"}
                        CType(EstimateModulesTests.Friendly(f, box), TextBox).Text = If(inputs.ContainsKey(box), inputs(box), "1")
                    Next
                    CType(EstimateModulesTests.Friendly(f, "btnOK"), Button).PerformClick()
                    Return True
                End Function)
            Dim root = w.TreeView1.Nodes(0)
            Assert.Equal({"1", "2"}, root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Assert.Equal({"2.1", "2.2"}, root.Nodes(1).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            ' the last sub-task's two minute rows, the second with the list's second entry; the list's sheet in the overhead (its blank first item, then the entries)
            Dim es = w.MatchingEstimate
            Dim row As New Dictionary(Of String, Object)
            Assert.True(es.GetRowInfo("001002002".PadRight(24, "0"c), 2, Estimate.GetRowInfoMode.Normal, row))
            Assert.False(es.GetRowInfo("001002002".PadRight(24, "0"c), 3, Estimate.GetRowInfoMode.Normal, New Dictionary(Of String, Object)))
            Assert.Equal("LST002", CStr(row("LIST001")))
            Assert.Equal({"", "LST001", "LST002"}, es.GetListBoxKinds("LIST001"))
        Finally
            barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, mainWindow)
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' The dialog run a second time over the test estimate it made: the tasks it made before go, even the parent ones,
    ''' so the second run gives the same tree again, with no error.
    ''' </summary>
    <Fact>
    Public Sub ATestEstimateIsCreatedAgainOverTheOneBefore()
        Dim w As frmEstimate = Nothing
        NewEstimateWithATask(w)
        Dim barWindow = GetType(Elegant.Ui.QDV.WaitingBar).GetField("_mainform", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim mainWindow = barWindow.GetValue(Elegant.Ui.MainForm.MainWaitingBar)
        barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, Nothing)
        Try
            ' 2 tasks of 1 sub-task each, one of each other thing; OK, twice
            Dim inputs As New Dictionary(Of String, String) From {{"txtTask1", "2"}, {"txtTask3", "0"}, {"txtTask4", "0"}, {"txtTask5", "0"}, {"txtNrLists", "0"}}
            For run = 1 To 2
                Dim filled = False
                Dim errors = EstimateModulesTests.ErrorLength()
                EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.CreateTestEstimate,
                    Function(f)
                        If TypeOf f IsNot frmCreateTestEstimate OrElse filled Then Return False
                        filled = True
                        For Each box In {"txtTask1", "txtTask2", "txtTask3", "txtTask4", "txtTask5", "txtMinutes", "txtMaterialSets", "txtWorkforceSets", "txtNrLists", "txtExtendedFields",
                                         "txtMaterialKinds", "txtWorkforceKinds", "txtListKinds", "txtFamilies", "txtManufacturers", "txtSuplliers", "txtUserDefined"}
                            CType(EstimateModulesTests.Friendly(f, box), TextBox).Text = If(inputs.ContainsKey(box), inputs(box), "1")
                        Next
                        CType(EstimateModulesTests.Friendly(f, "btnOK"), Button).PerformClick()
                        Return True
                    End Function)
                Assert.Equal("", EstimateModulesTests.ErrorsSince(errors))
                Dim root = w.TreeView1.Nodes(0)
                Assert.Equal({"1", "2"}, root.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
                Assert.Equal({"2.1"}, root.Nodes(1).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
            Next
        Finally
            barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, mainWindow)
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' The column menu of the WBS tab (the condensed sheet) offers no column move, whose moves work on the BoQ tab's
    ''' (expanded) columns: the Quantity column selected there keeps its values; on the BoQ tab it moves right.
    ''' </summary>
    <Fact>
    Public Sub AColumnMovesOnTheBoQTabAndIsNotOfferedOnTheWbsTab()
        Dim w As frmEstimate = Nothing
        NewEstimateWithATask(w)
        ' the main window's ribbon gives the commands their state in each view (RibbonStateTests)
        Dim main = EstimateWindowTests.TheProgram().MainWindow
        MainWindowJobsTests.ShowMainWindow(main)
        Try
            w.SelectMainView("A")
            Dim view = CType(EstimateModulesTests.Friendly(w, "wbViewBoQ"), SpreadsheetGear.Windows.Forms.WorkbookView)
            Assert.True(Typing.TypeIntoCell(view, 3, 3, "30"))
            Dim right = CType(EstimateModulesTests.Friendly(w, "MoveColumnsRightToolStripMenuItem"), ToolStripMenuItem)
            view.ActiveWorksheet.Cells(3, 3).EntireColumn.Select()
            Assert.Equal({False, False}, {right.Enabled, CType(EstimateModulesTests.Friendly(w, "MoveColumnsLeftToolStripMenuItem"), ToolStripMenuItem).Enabled})
            right.PerformClick()
            Assert.Equal("30", view.ActiveWorksheet.Cells(3, 3).Text)
            w.SelectMainView("B")
            Dim expanded = view.ActiveWorksheet
            Dim quantity = Enumerable.Range(26, 40).First(Function(c) expanded.Cells(10, c).Text = "Quantity")
            expanded.Cells(10, quantity).EntireColumn.Select()
            Assert.True(right.Enabled)
            right.PerformClick()
            Assert.Equal("Quantity", expanded.Cells(10, quantity + 1).Text)
        Finally
            MainWindowJobsTests.HideMainWindow(main)
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
