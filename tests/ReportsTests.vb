Imports Quick_Devis.NET

''' <summary>
''' The estimate window's reports (037 frmEstimate report tab "R", clReportsWBS) as the program joins them: the window
''' is opened by the ribbon's New command behind the licence check (EstimateModulesTests.OpenNewEstimate).
''' </summary>
Public Class ReportsTests

    ''' <summary>Lets the window's timers run (the report's sheet fills through its engine timer) until the report is idle.</summary>
    Private Shared Sub WaitForReport(w As frmEstimate)
        Dim sw = Diagnostics.Stopwatch.StartNew()
        While sw.ElapsedMilliseconds < 20000 AndAlso EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(w, "clReports"), "EngineVars"), "State").ToString() <> "Idle"
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    <Fact>
    Public Sub TheWbsReportIsLaidOutAndPreviewed()
        Dim w = EstimateModulesTests.OpenNewEstimate("reports")
        ' the waiting bar of the report's work shows no window (under mono the message loop of its window thread takes the X events
        ' a tree of the main thread waits for when it scrolls, which then waits forever): the bar is given no main window meanwhile
        Dim barWindow = GetType(Elegant.Ui.QDV.WaitingBar).GetField("_mainform", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim mainWindow = barWindow.GetValue(Elegant.Ui.MainForm.MainWaitingBar)
        barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, Nothing)
        Try
            w.ComputeAll()
            w.SelectMainView("R")
            WaitForReport(w)
            Dim report = EstimateModulesTests.Friendly(w, "clReports")
            Assert.IsType(Of clReportsWBS)(report)
            ' the report's sheet is built from its default template: header, report and total areas
            Dim sheet = CType(EstimateModulesTests.Friendly(report, "wbView"), MelneRia.MyWorkbookView).ActiveWorkbook.Worksheets(0)
            Dim marks = Enumerable.Range(0, 30).Select(Function(r) sheet.Cells(r, 10).Text).ToList()
            Assert.True(marks.IndexOf("<START_REPORT>") < marks.IndexOf("<START_TOTAL_AREA>"), String.Join("|", marks))
            ' the ribbon's Print preview shows the report's pages; the preview is closed once it has rendered them
            Dim shown As New List(Of String)
            Dim pages As Integer = -1
            Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                      Dim preview = f.Controls.Find("PrintPreviewControl", True).FirstOrDefault()
                                                                      If preview IsNot Nothing Then pages = CInt(EstimateModulesTests.Friendly(preview, "PageCount"))
                                                                      Return False
                                                                  End Function)
            Try
                GetType(frmEstimate).GetMethod("PrintPreview_Executed", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {Nothing, Nothing})
            Finally
                t.Stop()
            End Try
            Assert.Equal({"Quick_Devis.NET.frmPrintPreview"}, shown.Select(Function(s) s.Split(":"c)(0)))
            Assert.True(pages >= 1, "pages " & pages)
        Finally
            barWindow.SetValue(Elegant.Ui.MainForm.MainWaitingBar, mainWindow)
            EstimateModulesTests.CloseWindow(w)
        End Try
    End Sub

End Class
