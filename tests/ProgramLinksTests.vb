Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' What the program hands on to others, run from behind the licence check on the program of
''' EstimateWindowTests.TheProgram(): the management database an estimate is linked to, a web-services database, the converter program; the
''' Excel add-in's commands on the Excel stand-in (as AddInTests loads it).
''' </summary>
Public Class ProgramLinksTests

    <Fact>
    Public Sub UpdateManagementDatabaseReadsTheLinkedProject()
        Dim p = EstimateWindowTests.TheProgram()
        Dim projectGuid As String = Nothing
        Dim management = ManagementTests.NewManagementDatabase(p.Folder, projectGuid)
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            w.MatchingEstimate.StoreProjectInfo(0, management, projectGuid)
            w.MatchingEstimate.StoreProjectSettings(True, True, False, False)
            w.Form_Activate(Nothing, Nothing)
            Dim shown As New List(Of String)
            Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
            Try
                Elegant.Ui.ApplicationCommands.UpdateManagementDatabase.Execute()
            Finally
                t.Stop()
            End Try
            Dim budget = w.MatchingEstimate.GlobalVars.Rows.Find("MGT_budget")
            Assert.NotNull(budget)
            Assert.Equal(1234.5, CDbl(budget("DoubleValue")))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AWebServicesDatabaseConnectsThroughTheProviderBesideTheProgram()
        ' OK tests the connection through the provider (003) the program's config registers, found beside the program (037 brings it)
        Using server As New LorsaTroServerApi.ApiServer(Path.Combine(EstimateWindowTests.TheProgram().Folder, "api"))
            server.Start()
            Dim dialog As New MelneRia.AddConnectWebServices(Common.RemoteDatabaseServiceProviderName, Nothing, EstimateWindowTests.TheProgram().Api) With {.ServerName = server.Address, .DatabaseName = "Articles"}
            Dim clicked = False, shown As New List(Of String)
            Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f)
                                                                      If f IsNot dialog OrElse clicked Then Return False
                                                                      clicked = True
                                                                      CType(f.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                                                      Return True
                                                                  End Function)
            Try
                Assert.Equal(DialogResult.OK, dialog.ShowDialog())
            Finally
                t.Stop()
            End Try
            ' no message on the way (a failed test shows one, and the dialog stays open)
            Assert.Equal({"MelneRia.AddConnectWebServices: " & dialog.Text}, shown)
        End Using
    End Sub

    ''' <summary>The arguments of the processes running the given program (from /proc: mono runs an .exe as "mono file.exe args").</summary>
    Private Shared Function RunningProgramArguments(exe As String) As Dictionary(Of Integer, String())
        Dim result As New Dictionary(Of Integer, String())
        For Each folder In Directory.GetDirectories("/proc")
            Dim id As Integer
            If Not Integer.TryParse(Path.GetFileName(folder), id) Then Continue For
            Try
                Dim words = File.ReadAllText(Path.Combine(folder, "cmdline")).Split(ChrW(0))
                Dim i = Array.FindIndex(words, Function(word) Path.GetFileName(word) = exe)
                If i >= 0 Then result(id) = words.Skip(i + 1).Take(words.Length - i - 2).ToArray()
            Catch ex As IOException
            End Try
        Next
        Return result
    End Function

    <Fact>
    Public Sub ImportingIntoTheMinutesHandsTheWorkbookToTheConverter()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            EstimateModulesTests.AddWallsWithCables(w)
            w.SelectMainView("M")
            w.Form_Activate(Nothing, Nothing)
            Dim workbook = ExcelImportTests.WriteWorkbook({New String() {"Description", "Quantity"}, New String() {"Socket", "2"}})
            Dim before = RunningProgramArguments("LorsaTroConverter.exe")
            ExcelImportTests.Import(Elegant.Ui.ApplicationCommands.ImportFromExcel, workbook)
            ' started: its process runs the converter once mono has exec'd it
            Dim started As List(Of KeyValuePair(Of Integer, String())) = Nothing, waited = Stopwatch.StartNew()
            Do
                started = RunningProgramArguments("LorsaTroConverter.exe").Where(Function(c) Not before.ContainsKey(c.Key)).ToList()
            Loop While started.Count = 0 AndAlso waited.Elapsed.TotalSeconds < 10
            Dim converter = Process.GetProcessById(Assert.Single(started).Key)
            Try
                Dim arguments = started(0).Value
                Assert.Equal({"ImportToMinutes", w.MatchingEstimate.FullPathOnDisk, workbook}, arguments.Take(3))
                ' the snapshot of the estimate it is handed: the BoQ's root and its task
                Dim dto = CType(New Xml.Serialization.XmlSerializer(GetType(EstimateDTO)).Deserialize(New StringReader(File.ReadAllText(arguments(3)))), EstimateDTO)
                Assert.Equal({"", "Walls"}, dto.Tasks.Select(Function(task) task.Description))
                ' it shows what it was handed until the user closes it
                Assert.False(converter.WaitForExit(2000))
            Finally
                If Not converter.HasExited Then converter.Kill()
            End Try
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub IncreaseDepthRaisesTheLevelOfTheSelectedRow()
        Dim excel As Excel.Application = Nothing
        Dim ribbon = AddInTests.LoadedRibbon(excel)
        Dim book = excel.Workbooks.Add()
        CType(AddInTests.RibbonControl(ribbon, "btnPRICING"), RibbonButton).PerformClick()
        Dim sheet As Excel.Worksheet = book.Worksheets(1)
        sheet.Range("C5").Value = 1
        ' "Define target > manually": the selected rows become a target zone (level in the third column), confirmed
        sheet.Range("B3:E12").Select()
        Dim menu = CType(AddInTests.RibbonControl(ribbon, "mnuTARGETDEFINE"), RibbonMenu)
        menu.PerformItemsLoading()
        Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f)
                                                                              f.DialogResult = DialogResult.OK
                                                                              Return True
                                                                          End Function)
        Try
            CType(menu.Items(2), RibbonButton).PerformClick()
        Finally
            t.Stop()
        End Try
        sheet.Range("C5").Select()
        CType(AddInTests.RibbonControl(ribbon, "btnDEPTHINCREASE"), RibbonButton).PerformClick()
        Assert.Equal(2.0, CDbl(sheet.Range("C5").Value))
    End Sub

End Class
