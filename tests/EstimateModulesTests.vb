Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The estimate window's modules (037 frmEstimate: BoQ, overhead sheets, nomenclatures, planner, reports, Excel)
''' run as the program joins them: the window is opened by the New command of the estimate handler behind the
''' licence check (EstimateWindowTests.TheProgram), then driven by its own view switch and ribbon commands.
''' </summary>
Public Class EstimateModulesTests

    ''' <summary>A new estimate opened by the ribbon's New command, in its frmEstimate window.</summary>
    Friend Shared Function OpenNewEstimate(name As String) As frmEstimate
        Dim p = EstimateWindowTests.TheProgram()
        Dim shown As New List(Of String)
        Dim file = Path.Combine(p.Folder, name & ".qdv")
        Dim before = MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().ToList()
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f) EstimateWindowTests.TypeFileName(f, file))
        Elegant.Ui.ApplicationCommands.NewEstimate.Execute()
        t.Stop()
        Return MelneRia.MDIChildHandler.GetChilds.OfType(Of frmEstimate)().Except(before).Single()
    End Function

    ''' <summary>
    ''' Closes the window as the user does, answering the save question with No. The window is deactivated first, as the
    ''' main window does with the child it leaves (the main window is not shown behind the licence check), so that it
    ''' gives the ribbon's commands back.
    ''' </summary>
    Friend Shared Sub CloseWindow(w As frmEstimate)
        GetType(Form).GetMethod("OnDeactivate", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {EventArgs.Empty})
        Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String))
        ' as the program closes a window (an unshown form's Close would dispose it without its closing)
        w.CloseAndRelease()
        t.Stop()
    End Sub

    ''' <summary>Reads a field or property the window keeps for itself.</summary>
    Friend Shared Function Friendly(o As Object, name As String) As Object
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly
        Dim t = o.GetType()
        While t IsNot Nothing
            Dim f = t.GetField(name, flags)
            If f IsNot Nothing Then Return f.GetValue(o)
            Dim pr = t.GetProperty(name, flags)
            If pr IsNot Nothing Then Return pr.GetValue(o)
            t = t.BaseType
        End While
        Throw New MissingMemberException(o.GetType().Name, name)
    End Function

    ''' <summary>The errors the program logged from the given length of its error file on.</summary>
    Friend Shared Function ErrorsSince(length As Long) As String
        If Not File.Exists(Common.ErrorFileName) Then Return ""
        Dim all = File.ReadAllText(Common.ErrorFileName)
        Return If(all.Length > length, all.Substring(CInt(length)), "")
    End Function

    Friend Shared Function ErrorLength() As Long
        Return If(File.Exists(Common.ErrorFileName), File.ReadAllText(Common.ErrorFileName).Length, 0)
    End Function

    ''' <summary>A task "Walls" (quantity 2) of the window's estimate with one minute row: 3 cables at 10 per unit.</summary>
    Friend Shared Function AddWallsWithCables(w As frmEstimate) As String
        Dim es = w.MatchingEstimate
        Dim task = es.CreateNewSubTask(Estimate.RootTaskIndex)
        Dim info As New Estimate.TaskInfo
        es.GetTaskInfo(task, info)
        info.Description = "Walls" : info.Quantity = 2 : info.Unit = "m2"
        es.WriteTaskInfo(info, task)
        es.InsertRowsIntoDetail(task, 1, 1)
        es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 3x2.5"}, {"Quantity", 3.0}, {"MATERIAL_CostPerUnit", 10.0}}, task, 1)
        Return task
    End Function

    <Fact>
    Public Sub ComputingTheEstimateGivesTotalsFromTheMinutes()
        Dim w = OpenNewEstimate("compute")
        Try
            Dim task = AddWallsWithCables(w)
            Dim before = ErrorLength()
            w.ComputeAll()
            Assert.Equal("", ErrorsSince(before))
            Dim info As New Estimate.TaskInfo
            w.MatchingEstimate.GetTaskInfo(task, info)
            ' one wall: 3 cables at 10; two walls
            Assert.Equal(30.0, info.PricePerUnit)
            Assert.Equal(60.0, info.TotalPrice)
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheOverheadSheetsComputeTheCostsOfTheEstimate()
        Dim w = OpenNewEstimate("overhead")
        Try
            AddWallsWithCables(w)
            w.ComputeAll()
            Dim before = ErrorLength()
            w.SelectMainView("O")
            Assert.Equal(QDAPI.Common.QDVView.Chargeout, w.GetView())
            Dim summary As SpreadsheetGear.IWorksheet = CType(Friendly(w, "wbViewOverhead"), MelneRia.MyWorkbookView).ActiveWorkbook.Worksheets("Summary")
            ' the materials of the minutes, then an overhead of 6 on top of them
            Assert.Equal(60.0, summary.Cells("C12").Value)
            summary.Cells("C17").Value = 6
            Assert.Equal(66.0, summary.Cells("C19").Value)
            Assert.Equal("", ErrorsSince(before))
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheNomenclaturesSumTheArticlesOfTheEstimate()
        Dim w = OpenNewEstimate("nomenclatures")
        Try
            AddWallsWithCables(w)
            w.ComputeAll()
            Dim before = ErrorLength()
            w.SelectMainView("N")
            Assert.Equal(QDAPI.Common.QDVView.Nomenclature, w.GetView())
            Assert.Equal("", ErrorsSince(before))
            Dim sheet As SpreadsheetGear.IWorksheet = CType(Friendly(w, "wbViewNomen"), MelneRia.MyWorkbookView).ActiveWorkbook.Worksheets(0)
            Dim columnOf = Function(title As String) Enumerable.Range(0, 40).First(Function(c) sheet.Cells(1, c).Text = title)
            Dim cable = Enumerable.Range(2, 20).First(Function(r) sheet.Cells(r, columnOf("Description")).Text = "Cable 3x2.5")
            ' 3 cables in each of the two walls
            Assert.Equal(6.0, sheet.Cells(cable, columnOf("Quantity")).Value)
            Assert.Equal(60.0, sheet.Cells(cable, columnOf("Total cost")).Value)
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ThePlannerAddsATaskToTheEstimatesSchedule()
        Dim w = OpenNewEstimate("planner")
        Try
            AddWallsWithCables(w)
            ' the options turn the planner on (frmOptions calls the window's CreateGanttFeature)
            GetType(frmEstimate).GetMethod("CreateGanttFeature", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {Estimate.EGantt.ByMinutes})
            Dim before = ErrorLength()
            w.SelectMainView("P")
            Assert.Equal(QDAPI.Common.QDVView.ChargeoutIndexation, w.GetView())
            w.Form_Activate(Nothing, Nothing)
            Dim shown As New List(Of String)
            Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                      If f.AcceptButton Is Nothing Then Return False
                                                                      CType(f.AcceptButton, Button).PerformClick()
                                                                      Return True
                                                                  End Function)
            ' the new task spans the chart's start + 10 days, which an empty chart takes from the clock (a month ago, hour
            ' included, FixDateSpan): a fixed Monday at midnight instead, set while item layout is suspended so FixDateSpan keeps it
            w.MatchingEstimate.Gantt1.SuspendItemLayout() : w.MatchingEstimate.Gantt1.StartDate = New Date(2026, 11, 9) : w.MatchingEstimate.Gantt1.ResumeItemLayout()
            Elegant.Ui.ApplicationCommands.InsertTaskInGantt.Execute()
            t.Stop()
            Assert.Equal("", ErrorsSince(before))
            Assert.Equal({"Ixdaza.Gantt.Dialogs.TaskEditDialog: Task"}, shown)
            Dim task = Assert.Single(w.MatchingEstimate.Gantt1.Tasks.Cast(Of Ixdaza.Gantt.TaskItem))
            Assert.Equal(10.0, (task.EndDate - task.StartDate).TotalDays)
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheNomenclaturesAreExportedToAnExcelWorkbook()
        Dim w = OpenNewEstimate("export")
        Try
            AddWallsWithCables(w)
            w.ComputeAll()
            w.SelectMainView("N")
            ' one cell selected: the whole list is exported
            w.SelectCell("", 4, 1)
            w.Form_Activate(Nothing, Nothing)
            Dim existing = Directory.GetFiles(Path.GetTempPath(), "QDVtemp_*.xlsx").ToList()
            Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String))
            ' the workbook is then opened in its program (Excel), which this machine has not: that step fails apart
            Elegant.Ui.ApplicationCommands.ExportToExcel.Execute()
            t.Stop()
            Dim exported = Directory.GetFiles(Path.GetTempPath(), "QDVtemp_*.xlsx").Except(existing).Single()
            Dim sheet = SpreadsheetGear.Factory.GetWorkbook(exported).Worksheets(0)
            ' row 0 names the fields, row 2 gives their titles
            Dim columnOf = Function(id As String) Enumerable.Range(0, 20).First(Function(c) sheet.Cells(0, c).Text = id)
            Dim cable = Enumerable.Range(3, 10).First(Function(r) sheet.Cells(r, columnOf("Description")).Text = "Cable 3x2.5")
            Assert.Equal(6.0, sheet.Cells(cable, columnOf("Quantity")).Value)
            Assert.Equal(60.0, sheet.Cells(cable, columnOf("TotalCost")).Value)
            File.Delete(exported)
        Finally
            CloseWindow(w)
        End Try
    End Sub

    ' The rules the jobs rest on.

    <Fact>
    Public Sub TheNomenclaturesGroupTheRowsOfAManufacturerAndSumThem()
        Dim w = OpenNewEstimate("grouped")
        Try
            Dim task = AddWallsWithCables(w)
            Dim es = w.MatchingEstimate
            es.InsertRowsIntoDetail(task, 2, 1)
            es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Socket"}, {"Quantity", 2.0}, {"MATERIAL_CostPerUnit", 5.0}, {"Manufacturer", "Acme"}}, task, 2)
            es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Manufacturer", "Acme"}}, task, 1)
            w.ComputeAll()
            ' a new estimate lists its nomenclatures grouped by manufacturer: a header, one line per article, the total
            w.SelectMainView("N")
            Dim sheet As SpreadsheetGear.IWorksheet = CType(Friendly(w, "wbViewNomen"), MelneRia.MyWorkbookView).ActiveWorkbook.Worksheets(0)
            Dim columnOf = Function(title As String) Enumerable.Range(0, 40).First(Function(c) sheet.Cells(1, c).Text = title)
            Dim group = Enumerable.Range(2, 20).Single(Function(r) sheet.Cells(r, columnOf("Description")).Text = "Acme")
            Assert.Equal({"Cable 3x2.5", "Socket"}, {sheet.Cells(group + 1, columnOf("Description")).Text, sheet.Cells(group + 2, columnOf("Description")).Text})
            ' 3 cables and 2 sockets in each of the two walls: 6 x 10 + 4 x 5
            Assert.Equal(10.0, sheet.Cells(group + 3, columnOf("Quantity")).Value)
            Assert.Equal(80.0, sheet.Cells(group + 3, columnOf("Total cost")).Value)
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ThePlannerTabFollowsThePlannerOption()
        Dim w = OpenNewEstimate("planneroption")
        Try
            Dim tabs = Function() CType(Friendly(w, "Tabs"), Dictionary(Of String, Integer))
            Assert.False(tabs().ContainsKey("P"))
            GetType(frmEstimate).GetMethod("CreateGanttFeature", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {Estimate.EGantt.ByWBS})
            Assert.True(tabs().ContainsKey("P"))
            ' "no planner" in the options
            GetType(frmEstimate).GetMethod("RemoveGanttFeature", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, Nothing)
            Assert.False(tabs().ContainsKey("P"))
            Assert.Equal(Estimate.EGantt.Nogantt, w.MatchingEstimate.GanttFeature)
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ANewEstimateGetsItsWbsWorkbookFromTheWindow()
        Dim folder As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Dim file = Path.Combine(folder, "bare.qdv")
        api.CreateEstimate(file, True)
        Dim es = api.OpenEstimate(file, 1, True)
        Assert.Null(es.GetWBSWorkbook())
        es.CloseEstimate()

        ' the window builds it from its template and fills in the root of the WBS
        Dim w = OpenNewEstimate("wbsworkbook")
        Try
            Dim condensed = w.MatchingEstimate.GetWBSWorkbook().Worksheets(0)
            Assert.Equal(Estimate.RootTaskIndex, condensed.Cells(2, 220).Text)
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub ANewEstimateKeepsTheColumnZSeededInItsExpandedSheet()
        Dim w = OpenNewEstimate("columnz")
        Try
            ' the window seeds Z1:Z12 of the expanded sheet with 1 to 12, each kept
            Dim expanded = w.MatchingEstimate.GetWBSWorkbook().Worksheets(1)
            Assert.Equal(Enumerable.Range(1, 12).Select(Function(i) CStr(i)), Enumerable.Range(0, 12).Select(Function(r) expanded.Cells(r, 25).Text))
        Finally
            CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheBoqShowsTheWbsWithItsFieldColumns()
        Dim before = ErrorLength()
        Dim w = OpenNewEstimate("boqcolumns")
        Try
            w.SelectMainView("A")
            Assert.Equal("", ErrorsSince(before))
            Dim expanded As SpreadsheetGear.IWorksheet = CType(Friendly(w, "wbViewBoQ"), MelneRia.MyWorkbookView).ActiveWorkbook.Worksheets(1)
            ' the native fields of the WBS, each the image of its condensed column (0 = item, 1 = description...)
            Assert.Equal({"Item", "Description", "Unit", "Quantity", "Cost per unit", "Total cost"}, Enumerable.Range(26, 6).Select(Function(c) expanded.Cells(10, c).Text))
            Assert.Equal("Condensed", expanded.Cells(0, 27).Text)
            Assert.Equal(27, Friendly(Friendly(w, "clBoq"), "ColumnDesc"))
            Assert.Equal(29, Friendly(Friendly(w, "clBoq"), "ColumnQty"))
        Finally
            CloseWindow(w)
        End Try
    End Sub

End Class
