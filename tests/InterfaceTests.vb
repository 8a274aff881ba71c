Imports System.IO
Imports QDAPI

''' <summary>
''' The outside programs: the automation interface (026 QDVInterface) and the overhead extractor (002 QDVExtractData)
''' that runs on it. No licence runs, so each checked call first shows the no-licence notice (it closes itself after
''' 15 seconds; the tests close it as a user would) and the job goes on behind it.
''' </summary>
Public Class InterfaceTests

    ''' <summary>An estimate with one task "Walls" (its hex index: task), made with the program's API.</summary>
    Friend Shared Function NewEstimateFile(Optional ByRef task As String = "") As String
        Dim folder As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Dim file = Path.Combine(folder, "walls.qdv")
        api.CreateEstimate(file, True)
        Dim es = api.OpenEstimate(file, 1, True)
        task = es.CreateNewSubTask(Estimate.RootTaskIndex)
        Dim info As New Estimate.TaskInfo
        es.GetTaskInfo(task, info)
        info.Description = "Walls" : info.Quantity = 5 : info.Unit = "m2"
        es.WriteTaskInfo(info, task)
        es.SaveEstimate(file, True)
        es.CloseEstimate()
        Return file
    End Function

    <Fact>
    Public Sub AnEstimateOpensThroughTheInterfaceAndGivesItsWbs()
        Dim task As String = ""
        Dim file = NewEstimateFile(task)
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim usage = Common.UsageOfAPI
        Try
            Dim qdvInterface As New InterfaceQDV.InterfaceQDV.QDVInterface()
            qdvInterface.Initialize(True)
            Assert.Equal(1, qdvInterface.IsInitialized)
            Dim errors As String = ""
            Dim es = qdvInterface.GetEstimate(file, errors, True)
            Assert.Equal("", errors)
            Dim wbs = es.GetDataForWBS(es.GetMappingForWBS(errors), errors, InterfaceQDV.InterfaceQDV.QDVInterface.LocationOfTotals.TotalsBelowChapters)
            Assert.Equal("", errors)
            ' the root chapter, the task, the chapter's total
            Dim rows = wbs.Rows.Cast(Of DataRow)().ToList()
            Assert.Equal({Estimate.RootTaskIndex, task, ""}, rows.Select(Function(r) If(IsDBNull(r("WBS_HexIndex")), "", CStr(r("WBS_HexIndex")))))
            Assert.Equal(1.0, rows(1)("WBS_IsATask"))
            ' the task as NewEstimateFile wrote it through WriteTaskInfo
            Assert.Equal({"1.1", "Walls", "m2", "5"}, {"WBS_Item", "WBS_Description", "WBS_Unit", "WBS_Quantity"}.Select(Function(c) rows(1)(c).ToString()))
            Assert.Equal("", es.CloseEstimate())
            ' the report of the closed estimate no longer answers the ribbon's report commands (a snapshot: "not supported")
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ReportSnapshot)
            Assert.Empty(If(Common.GetSilentMessageStack(), {}))
        Finally
            t.Stop()
            ' the interface starts the API as an outside program; the other tests run as the program
            Common.UsageOfAPI = usage
        End Try
    End Sub

    ''' <summary>
    ''' The job of 002 QDVExtractData (ExtractOverheadWorkbook): every overhead sheet kept, written to an xlsx. Run in process, as
    ''' the program's no-licence notices then close at once; the exe itself waits 15 seconds on each.
    ''' </summary>
    <Fact>
    Public Sub TheOverheadSheetsOfAnEstimateAreExtractedToAnXlsx()
        Dim file = NewEstimateFile()
        Dim target = Path.ChangeExtension(file, ".overhead.xlsx")
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Dim usage = Common.UsageOfAPI
        Try
            Dim qdvInterface As New InterfaceQDV.InterfaceQDV.QDVInterface()
            qdvInterface.Initialize(True, "YOUR-LICENSE-KEY")
            Dim errors As String = ""
            Dim es = qdvInterface.GetEstimate(file, errors, True)
            Dim sheets = es.GetOverheadSheetInformation(errors, 0)
            Assert.Equal("", errors)
            Assert.Equal("", es.ExtractOverhead(target, CType(0, InterfaceQDV.InterfaceQDV.QDVInterface.XLFormat), 0, sheets))
            Assert.Equal("", es.CloseEstimate())
            Assert.Contains("QDVUserAPI.NoLicense: No licence", shown)
        Finally
            t.Stop()
            ' the interface starts the API as an outside program; the other tests run as the program
            Common.UsageOfAPI = usage
        End Try

        Dim folder As String = Nothing
        Dim opened = QdapiTests.NewApi(folder).OpenEstimate(file, 1, True)
        Dim sheetNames = opened.GetOverheadWorkbook().Worksheets.Cast(Of SpreadsheetGear.IWorksheet).Select(Function(w) w.Name).ToList()
        opened.CloseEstimate()
        Assert.Equal(sheetNames, SpreadsheetGear.Factory.GetWorkbook(target).Worksheets.Cast(Of SpreadsheetGear.IWorksheet).Select(Function(w) w.Name))
    End Sub

End Class
