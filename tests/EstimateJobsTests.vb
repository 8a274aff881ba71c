Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' Jobs of the estimate window (037 frmEstimate) run from the program's start (EstimateWindowTests.TheProgram): the BoQ
''' exported to Excel, the search of the minutes, the missing prices, the hidden columns of the BoQ, the overhead sheets
''' imported again.
''' </summary>
Public Class EstimateJobsTests

    Private Shared Function Messages() As String()
        Return If(Common.GetSilentMessageStack(), New String() {})
    End Function

    <Fact>
    Public Sub TheBoqIsExportedToAnExcelWorkbook()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            EstimateModulesTests.AddWallsWithCables(w)
            w.ComputeAll()
            w.SelectMainView("A")
            w.Form_Activate(Nothing, Nothing)
            Dim boq = CType(EstimateModulesTests.Friendly(w, "wbViewBoQ"), MelneRia.MyWorkbookView).ActiveWorkbook
            Dim sheets = boq.Worksheets.Count
            Dim texts = Function(sheet As SpreadsheetGear.IWorksheet, columns As IEnumerable(Of Integer)) Enumerable.Range(0, 5).Select(Function(r) String.Join("|", columns.Select(Function(c) sheet.Cells(r, c).Text))).ToList()
            ' the export keeps the visible columns of the condensed sheet
            Dim visible = Enumerable.Range(0, 28).Where(Function(c) Not boq.Worksheets(0).Cells(0, c).EntireColumn.Hidden).ToList()
            Dim shown = texts(boq.Worksheets(0), visible)
            Dim existing = Directory.GetFiles(Path.GetTempPath(), "QDVtemp_*.xlsx").ToList()
            ' the workbook is then opened in its program (Excel), which this machine has not: that step fails apart
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ExportToExcel)
            Dim exported = Directory.GetFiles(Path.GetTempPath(), "QDVtemp_*.xlsx").Except(existing).Single()
            ' the condensed BoQ as the view shows it (the description read from the expanded sheet kept as its value)
            Assert.Equal(shown, texts(SpreadsheetGear.Factory.GetWorkbook(exported).Worksheets(0), Enumerable.Range(0, visible.Count)))
            Assert.Equal(sheets, boq.Worksheets.Count)
            File.Delete(exported)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>Three tasks made with the ribbon, each with one minute row "Cable 3x2.5"; the minutes of the first one shown.</summary>
    Private Shared Function ThreeTasksWithCables(w As frmEstimate) As List(Of String)
        w.Form_Activate(Nothing, Nothing)
        w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
        EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
        EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertTask)
        EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertTask)
        Dim tasks = w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) Strings.Left(CStr(n.Tag), 24)).ToList()
        For Each task In tasks
            w.MatchingEstimate.InsertRowsIntoDetail(task, 1, 1)
            w.MatchingEstimate.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 3x2.5"}, {"Quantity", 3.0}}, task, 1)
        Next
        w.TreeView1.SelectedNode = w.TreeView1.Nodes(0).Nodes(0)
        w.SelectMainView("M")
        Return tasks
    End Function

    <Fact>
    Public Sub FindGoesFromTaskToTaskInTheMinutes()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim tasks = ThreeTasksWithCables(w)
            ' the window has shown itself (its display timer, a second after it loaded, sets up the current tab)
            Dim shownTimer = CType(EstimateModulesTests.Friendly(w, "DisplayFormTimer"), Timer)
            Dim until = Date.Now.AddSeconds(10)
            While shownTimer.Enabled AndAlso Date.Now < until
                Application.DoEvents()
            End While
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.Find)
            Dim search = CType(EstimateModulesTests.Friendly(w, "MinutesSearch"), Form)
            Dim before = EstimateModulesTests.ErrorLength()
            Dim found As New List(Of String)
            Try
                CType(EstimateModulesTests.Friendly(search, "cmbText"), ComboBox).Text = "Cable"
                ' in the whole estimate
                CType(EstimateModulesTests.Friendly(search, "chkInEstimate"), RadioButton).Checked = True
                For i = 1 To 4
                    CType(EstimateModulesTests.Friendly(search, "btnSearch"), Button).PerformClick()
                    Application.DoEvents()
                    found.Add(CStr(EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(w, "clMinutes"), "ActualTaskIndex")))
                Next
            Finally
                search.Close()
            End Try
            Assert.Equal("", EstimateModulesTests.ErrorsSince(before))
            ' the cable of each task in turn, then the first one again
            Assert.Equal(tasks.Concat({tasks(0)}), found)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ARowInAnUnknownCurrencyIsListedAsAMissingPrice()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim task = EstimateModulesTests.AddWallsWithCables(w)
            w.MatchingEstimate.InsertRowsIntoDetail(task, 1, 1)
            w.MatchingEstimate.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 5x6"}, {"MATERIAL_Currency", "XYZ"}}, task, 2)
            w.Form_Activate(Nothing, Nothing)
            w.SelectMainView("M")
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            ' the list window in place of a message naming the currency
            Assert.Equal(New String() {}, Messages())
            Dim list = CType(EstimateModulesTests.Friendly(w, "frmMissingList"), Form)
            Assert.NotNull(list)
            Dim listView = CType(EstimateModulesTests.Friendly(list, "ListView1"), ListView)
            Assert.DoesNotContain("", listView.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Text))
            ' the field, the currency, the row and its line in the task
            Dim item = Assert.Single(listView.Items.Cast(Of ListViewItem))
            Assert.Equal({"MATERIAL_Currency", "'XYZ'", "2", task}, {item.SubItems(1).Text, item.SubItems(2).Text, item.SubItems(4).Text, item.SubItems(5).Text})
            ' Reach selects that row in the minutes
            item.Selected = True
            CType(EstimateModulesTests.Friendly(list, "btnReach"), Button).PerformClick()
            Assert.Equal(New String() {}, Messages())
            Dim minutes = CType(EstimateModulesTests.Friendly(w, "wbViewMinutes"), MelneRia.MyWorkbookView)
            Assert.Contains("Cable 5x6", Enumerable.Range(0, 30).Select(Function(c) minutes.ActiveWorksheet.Cells(minutes.ActiveCell.Row, c).Text))
            list.Close()
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>A missing currency written with a slash ("X/Y"), chosen in the list's filter: its row is still listed.</summary>
    <Fact>
    Public Sub AMissingCurrencyWithASlashIsListedByItsFilter()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim task = EstimateModulesTests.AddWallsWithCables(w)
            w.MatchingEstimate.InsertRowsIntoDetail(task, 1, 1)
            w.MatchingEstimate.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 5x6"}, {"MATERIAL_Currency", "X/Y"}}, task, 2)
            w.Form_Activate(Nothing, Nothing)
            w.SelectMainView("M")
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            Dim list = CType(EstimateModulesTests.Friendly(w, "frmMissingList"), Form)
            Assert.NotNull(list)
            Dim filter = CType(EstimateModulesTests.Friendly(list, "cmbFilter"), ComboBox)
            Assert.Equal("MATERIAL_Currency/'X/Y'", CStr(filter.Items(1)))
            filter.SelectedIndex = 1
            Dim listView = CType(EstimateModulesTests.Friendly(list, "ListView1"), ListView)
            Dim item = Assert.Single(listView.Items.Cast(Of ListViewItem))
            Assert.Equal("'X/Y'", item.SubItems(2).Text)
            list.Close()
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheUnhideColumnsListOfTheBoqNamesItsColumns()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            w.SelectMainView("A")
            w.Form_Activate(Nothing, Nothing)
            Dim listed As New List(Of String)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.UnhideColumns,
                  Function(f)
                      If TypeOf f Is frmUnhideColumns Then listed.AddRange(CType(EstimateModulesTests.Friendly(f, "ListView1"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                      Return False
                  End Function)
            Console.WriteLine(String.Join(" | ", listed))
            Assert.NotEmpty(listed)
            Assert.DoesNotContain("", listed)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' The ribbon's reset of the profile "Sales" drops the column formatting kept for it ("Sales_1") and keeps that of
    ''' the profile "Salesman".
    ''' </summary>
    <Fact>
    Public Sub ResettingAProfileKeepsTheColumnsOfAnotherProfile()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            ' the columns of the estimate kept for both profiles
            Using cmd As New System.Data.SQLite.SQLiteCommand("", w.MatchingEstimate.EstimateConnection)
                For Each user In {"Sales_1", "Salesman"}
                    cmd.CommandText = "Insert Into MincolsFormatting (ColumnID, User, ViewedWhere) Select ColumnID, '" & user & "', ViewedWhere From MincolsFormatting Where User = ''"
                    cmd.ExecuteNonQuery()
                Next
                cmd.CommandText = "Select Count(*) From MincolsFormatting Where User = 'Salesman'"
                Dim kept = CInt(cmd.ExecuteScalar())
                Assert.True(kept > 0)
                ' the user works under the profile "Sales" and resets it (the question is answered Yes)
                CType(EstimateModulesTests.Friendly(w, "clUserProfile"), UserProfile).ProfileID = "Sales"
                EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ResetProfile)
                Assert.Equal(kept, CInt(cmd.ExecuteScalar()))
                cmd.CommandText = "Select Count(*) From MincolsFormatting Where User = 'Sales_1'"
                Assert.Equal(0, CInt(cmd.ExecuteScalar()))
            End Using
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' A note written beside the expanded BoQ, right of its last column (as a macro writes into the WBS workbook); Unhide
    ''' columns on the expanded tab: the note's column is no BoQ column out of place, it stays with its note.
    ''' </summary>
    <Fact>
    Public Sub UnhidingColumnsOfTheExpandedBoqKeepsANoteBesideIt()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            ' the BoQ tab (its expanded sheet) reached from the WBS tab, as a user clicks them
            w.SelectMainView("A")
            w.SelectMainView("B")
            Dim expanded = w.MatchingEstimate.GetWBSWorkbook().Worksheets(1)
            Dim column = CInt(EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(w, "clBoq"), "MaxCol")) + 2
            expanded.Cells(13, column).Value = "See the site plan"
            Dim shown = EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.UnhideColumns)
            Console.WriteLine(String.Join(" | ", shown.Concat(Messages())))
            Assert.Equal("See the site plan", expanded.Cells(13, column).Text)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' Three tasks with two minute rows each, computed, saved and opened again, the planner and the WBS tab switched on as the
    ''' options dialog does; the overhead sheets exported, given an overhead of 6 in Excel and imported again, then computed;
    ''' saved and opened again with no message (the imported sheets open with the program's password).
    ''' </summary>
    <Fact>
    Public Sub TheOverheadSheetsOfAReopenedEstimateAreImportedAgainWithoutAnError()
        Dim saved = Path.Combine(EstimateWindowTests.TheProgram().Folder, "overhead_" & Guid.NewGuid().ToString("N") & ".qdv")
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            For Each task In ThreeTasksWithCables(w)
                w.MatchingEstimate.WriteRowInfo(New Dictionary(Of String, Object) From {{"MATERIAL_CostPerUnit", 10.0}}, task, 1)
                w.MatchingEstimate.InsertRowsIntoDetail(task, 2, 1)
                w.MatchingEstimate.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Box"}, {"Quantity", 2.0}, {"MATERIAL_CostPerUnit", 5.0}}, task, 2)
            Next
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.Save, Function(f) EstimateWindowTests.TypeFileName(f, saved))
            EstimateWindowTests.CloseWindow(w)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.Open, Function(f) EstimateWindowTests.TypeFileName(f, saved))
            w = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().Single(Function(x) Not x.IsDisposed AndAlso x.MatchingEstimate.FullPathOnDisk = saved)
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            GetType(frmEstimate).GetMethod("CreateGanttFeature", flags).Invoke(w, {Estimate.EGantt.ByWBS})
            GetType(frmEstimate).GetMethod("CreateWBSFeature", flags).Invoke(w, Nothing)
            ' the WBS shows the totals computed before it was saved: cost (F3) and selling price (I3) of 3 x (3 x 10 + 2 x 5)
            Dim wbs = w.MatchingEstimate.GetWBSWorkbook().Worksheets(0)
            Assert.Equal({120.0, 120.0}, {wbs.Cells(2, 5).Value, wbs.Cells(2, 8).Value})
            w.SelectMainView("O")
            w.Form_Activate(Nothing, Nothing)
            Dim existing = Directory.GetFiles(Path.GetTempPath(), "XLHead_*.xls").ToList()
            ExcelImportTests.Import(Elegant.Ui.ApplicationCommands.ExportToExcelComplete, "")
            Dim exported = Directory.GetFiles(Path.GetTempPath(), "XLHead_*.xls").Except(existing).Single()
            Dim book = SpreadsheetGear.Factory.GetWorkbook(exported)
            book.Worksheets("Summary").Cells("C17").Value = 6
            book.SaveAs(exported & "x", SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            book.Close()
            ExcelImportTests.Import(Elegant.Ui.ApplicationCommands.ImportFromExcel, exported & "x")
            Dim shown = Messages()
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            Assert.Equal(New String() {}, shown.Concat(Messages()))
            ' the overhead reaches the WBS cost; the selling price stays that of the summary (F19)
            Assert.Equal({126.0, 120.0}, {Math.Round(CDbl(wbs.Cells(2, 5).Value), 2), Math.Round(CDbl(wbs.Cells(2, 8).Value), 2)})
            ' saved (under a new name: the program's folder is a temporary one, so Save asks for it) and opened again; the
            ' window shows itself (its display timer sets up the overhead view, which opens the sheets with the program's password)
            saved = saved.Replace(".qdv", "_2.qdv")
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.Save, Function(f) EstimateWindowTests.TypeFileName(f, saved))
            EstimateWindowTests.CloseWindow(w)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.Open, Function(f) EstimateWindowTests.TypeFileName(f, saved))
            w = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().Single(Function(x) Not x.IsDisposed AndAlso x.MatchingEstimate.FullPathOnDisk = saved)
            Dim shownTimer = CType(EstimateModulesTests.Friendly(w, "DisplayFormTimer"), Timer)
            Dim until = Date.Now.AddSeconds(10)
            While shownTimer.Enabled AndAlso Date.Now < until
                Application.DoEvents()
            End While
            Assert.Equal(New String() {}, Messages())
            File.Delete(exported)
            File.Delete(exported & "x")
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>An overhead of 6 typed on the SUMMARY sheet is charged onto the WBS: its total cost is the summary's total (C19).</summary>
    <Fact>
    Public Sub AnOverheadTypedOnTheSummaryReachesTheWbsTotals()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            For Each task In ThreeTasksWithCables(w)
                w.MatchingEstimate.WriteRowInfo(New Dictionary(Of String, Object) From {{"MATERIAL_CostPerUnit", 10.0}}, task, 1)
            Next
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            w.SelectMainView("O")
            Dim view = CType(EstimateModulesTests.Friendly(w, "wbViewOverhead"), MelneRia.MyWorkbookView)
            view.ActiveWorksheet = view.ActiveWorkbook.Worksheets("Summary")
            Assert.True(Typing.TypeIntoCell(view, 16, 2, "6"))
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            ' no "costs do not match" question
            Assert.Equal(New String() {}, Messages())
            Dim wbs = w.MatchingEstimate.GetWBSWorkbook().Worksheets(0)
            ' the materials of the minutes (3 x 3 x 10) and the overhead; the selling price stays 90
            Assert.Equal({96.0, 90.0}, {Math.Round(CDbl(wbs.Cells(2, 5).Value), 2), Math.Round(CDbl(wbs.Cells(2, 8).Value), 2)})
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
