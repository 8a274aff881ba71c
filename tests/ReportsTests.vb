Imports Quick_Devis.NET

''' <summary>
''' The estimate window's reports (037 frmEstimate report tab "R", clReportsWBS) as the program joins them: the window
''' is opened by the ribbon's New command behind the licence check (EstimateModulesTests.OpenNewEstimate).
''' </summary>
Public Class ReportsTests

    ''' <summary>Lets the window's timers run (the report's sheet fills through its engine timer) until the report is ready.</summary>
    Friend Shared Sub WaitForReport(w As frmEstimate)
        Dim sw = Diagnostics.Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < 20000 AndAlso EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(w, "clReports"), "EngineVars"), "State").ToString() <> "Ready"
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>
    ''' The report's waiting bar is given no main window (see TheWbsReportIsLaidOutAndPreviewed) until
    ''' GiveTheWaitingBarItsWindow gives back the window it returns.
    ''' </summary>
    Friend Shared Function TakeTheWaitingBarsWindow() As Object
        Dim window = BarWindow.GetValue(Elegant.Ui.MainForm.MainWaitingBar)
        BarWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, Nothing)
        Return window
    End Function

    Friend Shared Sub GiveTheWaitingBarItsWindow(window As Object)
        BarWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, window)
    End Sub

    Private Shared ReadOnly BarWindow As Reflection.FieldInfo = GetType(Elegant.Ui.QDV.WaitingBar).GetField("_mainform", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

    ''' <summary>The report tab as a new user opens it: no report profile used before (the last one is kept in the user's folder).</summary>
    Friend Shared Sub OpenReportOfANewUser(w As frmEstimate)
        IO.File.Delete(EstimateWindowTests.TheProgram().Api.GetUserPath() & "LastUsedReportProfile.pfl")
        w.SelectMainView("R")
        WaitForReport(w)
    End Sub

    <Fact>
    Public Sub TheWbsReportIsLaidOutAndPreviewed()
        Dim w = EstimateModulesTests.OpenNewEstimate("reports")
        ' the waiting bar of the report's work shows no window (under mono the message loop of its window thread takes the X events
        ' a tree of the main thread waits for when it scrolls, which then waits forever): the bar is given no main window meanwhile
        Dim mainWindow = TakeTheWaitingBarsWindow()
        Try
            ' a task of the WBS, inserted from the tree as the user does
            w.Form_Activate(Nothing, Nothing)
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            Dim insert = EstimateWindowTests.AnswerDialogsSoon(New List(Of String))
            Elegant.Ui.ApplicationCommands.InsertSubTask.Execute()
            insert.Stop()
            ' its minute row: 3 cables at 10 per unit; its description typed into its row of the WBS view
            Dim task = w.MatchingEstimate.GetWBSGUIDsAndHexIndexes().Keys.Max()
            w.MatchingEstimate.InsertRowsIntoDetail(task, 1, 1)
            w.MatchingEstimate.WriteRowInfo(New Dictionary(Of String, Object) From {{"Description", "Cable 3x2.5"}, {"Quantity", 3.0}, {"MATERIAL_CostPerUnit", 10.0}}, task, 1)
            w.SelectMainView("A")
            Assert.True(Typing.TypeIntoCell(CType(EstimateModulesTests.Friendly(w, "wbViewBoQ"), SpreadsheetGear.Windows.Forms.WorkbookView), 3, 1, "Walls"))
            w.ComputeAll()
            Dim before = EstimateModulesTests.ErrorLength()
            OpenReportOfANewUser(w)
            Assert.Equal("", EstimateModulesTests.ErrorsSince(before))
            Dim report = EstimateModulesTests.Friendly(w, "clReports")
            Assert.IsType(Of clReportsWBS)(report)
            ' the report's sheet is built from its default template: header, report and total areas, the WBS's rows between them
            Dim sheet = CType(EstimateModulesTests.Friendly(report, "wbView"), MelneRia.MyWorkbookView).ActiveWorkbook.Worksheets(0)
            Dim marks = Enumerable.Range(0, 30).Select(Function(r) sheet.Cells(r, 10).Text).ToList()
            Dim first = marks.IndexOf("<START_REPORT>"), total = marks.IndexOf("<START_TOTAL_AREA>")
            Assert.True(first < total, String.Join("|", marks))
            ' the template's WBS columns (row 7 names them) show each task's item, description, quantity and cost
            Dim columnOf = Function(id As String) Enumerable.Range(26, 20).First(Function(c) sheet.Cells(7, c).Text = id)
            Dim rows = Enumerable.Range(first, total - first).Where(Function(r) sheet.Cells(r, columnOf("WBS_Item")).Text <> "").ToList()
            Assert.Equal({"1", "1.1"}, rows.Select(Function(r) sheet.Cells(r, columnOf("WBS_Item")).Text))
            Assert.Equal("Walls", sheet.Cells(rows(1), columnOf("WBS_Description")).Text)
            Assert.Equal(1.0, sheet.Cells(rows(1), columnOf("WBS_Quantity")).Value)
            Assert.Equal(30.0, sheet.Cells(rows(1), columnOf("WBS_CostTotal")).Value)
            ' the ribbon's Print preview shows the report's pages; the preview is closed once it has rendered them
            Dim shown As New List(Of String)
            Dim pages As Integer = -1, tries As Integer = 0
            Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                      Dim preview = f.Controls.Find("PrintPreviewControl", True).FirstOrDefault()
                                                                      If preview IsNot Nothing Then pages = CInt(EstimateModulesTests.Friendly(preview, "PageCount"))
                                                                      ' left open until it has rendered its pages (for 6 s at most)
                                                                      tries += 1
                                                                      Return pages = 0 AndAlso tries < 20
                                                                  End Function)
            Try
                GetType(frmEstimate).GetMethod("PrintPreview_Executed", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {Nothing, Nothing})
            Finally
                t.Stop()
            End Try
            Assert.Equal({"Quick_Devis.NET.frmPrintPreview"}, shown.Select(Function(s) s.Split(":"c)(0)).Distinct())
            Assert.True(pages >= 1, "pages " & pages & EstimateModulesTests.ErrorsSince(before))
            ' a report part whose profile names a printer of another computer (kept as it is, as a multi-report's parts keep it)
            ' is previewed on this computer's default printer
            CType(EstimateModulesTests.Friendly(report, "ReportSettings"), clReportSettings).PrinterName = "Printer of another computer"
            pages = -1 : tries = 0
            t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                 Dim preview = f.Controls.Find("PrintPreviewControl", True).FirstOrDefault()
                                                                 If preview IsNot Nothing Then pages = CInt(EstimateModulesTests.Friendly(preview, "PageCount"))
                                                                 tries += 1
                                                                 Return pages = 0 AndAlso tries < 20
                                                             End Function)
            Try
                GetType(frmEstimate).GetMethod("PrintPreview_Executed", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {Nothing, Nothing})
            Finally
                t.Stop()
            End Try
            Assert.True(pages >= 1, "pages " & pages & EstimateModulesTests.ErrorsSince(before))
        Finally
            GiveTheWaitingBarItsWindow(mainWindow)
            EstimateModulesTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>Report options given as a table (the ProfileInfo of a report asked for through the user API) with no paper size load as A4.</summary>
    <Fact>
    Public Sub ReportOptionsWithoutAPaperSizeLoadAsA4()
        Dim options As New Ixdaza.UserApi.ReportProperties()
        options.LoadFromDictionary(New Dictionary(Of String, Object) From {{"PaperSize", Nothing}, {"Landscape", True}})
        Assert.Equal(SpreadsheetGear.PaperSize.A4, options.PaperSize.Value)
        Assert.True(options.Landscape.Value)
    End Sub

End Class
