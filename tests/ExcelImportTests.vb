Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' Excel workbooks imported into an estimate window (037 frmEstimate) by its ribbon commands, as the program joins
''' them (EstimateWindowTests.TheProgram): the planner takes the rows of a workbook as its tasks; the WBS tab takes a
''' workbook as the customer BoQ; the overhead sheets take back their exported workbook; the nomenclatures take values
''' through the update-from-Excel dialog (the BoQ and the minutes hand the workbook to the converter program:
''' ProgramLinksTests). The program runs silent behind the licence check: its messages go to the silent stack.
''' </summary>
Public Class ExcelImportTests

    ''' <summary>A workbook of the given rows (row 0 names the columns, row 1 gives their titles, then the data).</summary>
    Friend Shared Function WriteWorkbook(rows As String()()) As String
        Dim file = Path.Combine(EstimateWindowTests.TheProgram().Folder, "import_" & Guid.NewGuid().ToString("N") & ".xlsx")
        Dim book = SpreadsheetGear.Factory.GetWorkbook()
        Dim sheet = book.Worksheets(0)
        For r = 0 To rows.Length - 1
            For c = 0 To rows(r).Length - 1
                sheet.Cells(r, c).Value = rows(r)(c)
            Next
        Next
        book.SaveAs(file, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        book.Close()
        Return file
    End Function

    ''' <summary>Runs the command; the file dialog is given the file, the other dialogs go to answer (else closed).</summary>
    Friend Shared Function Import(command As Elegant.Ui.Command, file As String, Optional answer As Func(Of Form, Boolean) = Nothing) As List(Of String)
        Dim shown As New List(Of String)
        Common.EmptySilentMessageStack()
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, Function(f) EstimateWindowTests.TypeFileName(f, file) OrElse (answer IsNot Nothing AndAlso answer(f)))
        Try
            command.Execute()
        Finally
            t.Stop()
        End Try
        Return shown
    End Function

    Private Shared Function Messages() As String()
        Return If(Common.GetSilentMessageStack(), New String() {})
    End Function

    <Fact>
    Public Sub TheRowsOfAWorkbookBecomeTasksOfThePlanner()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            EstimateModulesTests.AddWallsWithCables(w)
            ' the options turn the planner on (frmOptions calls the window's CreateGanttFeature)
            GetType(frmEstimate).GetMethod("CreateGanttFeature", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {Estimate.EGantt.ByMinutes})
            w.SelectMainView("P")
            w.Form_Activate(Nothing, Nothing)
            ' as the planner exports itself: the keys in row 0, their captions in row 1, the items from row 2
            Dim file = WriteWorkbook({
                New String() {"Text", "StartDate", "Duration"},
                New String() {"Name", "Start", "Duration"},
                New String() {"Digging", "46000", "3"},
                New String() {"Concrete", "46003", "5"}})
            Dim shown = Import(Elegant.Ui.ApplicationCommands.ImportFromExcel, file)
            Assert.Equal({"System.Windows.Forms.CommonDialog+DialogForm: Open an excel file containing planner data"}, shown)
            Dim tasks = w.MatchingEstimate.Gantt1.Tasks.Cast(Of Ixdaza.Gantt.TaskItem).ToList()
            Assert.Equal({"Digging", "Concrete"}, tasks.Select(Function(task) task.Text))
            Assert.Equal(Date.FromOADate(46003), tasks(1).StartDate)
            Assert.Equal(3.0, tasks(0).Duration.TotalDays)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' A workbook whose third item jumps two outline levels below the second: the import stops at that row with a
    ''' message and the planner is left as it was, without the items read before it.
    ''' </summary>
    <Fact>
    Public Sub AWorkbookWithAnOutlineJumpLeavesThePlannerAsItWas()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            EstimateModulesTests.AddWallsWithCables(w)
            GetType(frmEstimate).GetMethod("CreateGanttFeature", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, {Estimate.EGantt.ByMinutes})
            w.SelectMainView("P")
            w.Form_Activate(Nothing, Nothing)
            Dim file = WriteWorkbook({
                New String() {"Text", "StartDate", "Duration"},
                New String() {"Name", "Start", "Duration"},
                New String() {"Digging", "46000", "3"},
                New String() {"Walls", "46003", "5"},
                New String() {"Bricks", "46003", "2"}})
            Dim book = SpreadsheetGear.Factory.GetWorkbook(file)
            Dim sheet = book.Worksheets(0)
            sheet.Cells(4, 0).EntireRow.OutlineLevel = sheet.Cells(3, 0).EntireRow.OutlineLevel + 2
            book.Save()
            book.Close()
            Import(Elegant.Ui.ApplicationCommands.ImportFromExcel, file)
            Assert.Equal({"Invalid outline at row 4"}, Messages())
            Assert.Empty(w.MatchingEstimate.Gantt1.Tasks.Cast(Of Ixdaza.Gantt.TaskItem))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub AWorkbookImportedInTheWbsTabBecomesTheCustomerBoq()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            ' the options turn the customer BoQ on (frmOptions calls the window's CreateWBSFeature)
            GetType(frmEstimate).GetMethod("CreateWBSFeature", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(w, Nothing)
            w.SelectMainView("C")
            w.Form_Activate(Nothing, Nothing)
            Dim file = WriteWorkbook({New String() {"Item", "Description"}, New String() {"1", "Walls"}})
            Dim shown = Import(Elegant.Ui.ApplicationCommands.ImportFromExcel, file)
            Assert.Equal({"System.Windows.Forms.CommonDialog+DialogForm: Open"}, shown)
            ' the WBS tab shows the workbook, kept in the estimate
            Dim sheet = CType(EstimateModulesTests.Friendly(w, "wbViewWBS"), MelneRia.MyWorkbookView).ActiveWorkbook.Worksheets(0)
            Assert.Equal("Walls", sheet.Cells(1, 1).Text)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub TheOverheadSheetsExportedChangedAndImportedAgainComputeTheCosts()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            EstimateModulesTests.AddWallsWithCables(w)
            w.ComputeAll()
            w.SelectMainView("O")
            w.Form_Activate(Nothing, Nothing)
            ' the complete export (its native sheets locked with the program's password), then opened in Excel, which this machine has not
            Dim existing = Directory.GetFiles(Path.GetTempPath(), "XLHead_*.xls").ToList()
            Import(Elegant.Ui.ApplicationCommands.ExportToExcelComplete, "")
            Dim exported = Directory.GetFiles(Path.GetTempPath(), "XLHead_*.xls").Except(existing).Single()
            ' an overhead of 6 typed in Excel (an open cell of the locked sheet), saved as a workbook
            Dim book = SpreadsheetGear.Factory.GetWorkbook(exported)
            book.Worksheets("Summary").Cells("C17").Value = 6
            Dim changed = exported & "x"
            book.SaveAs(changed, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            book.Close()
            Dim shown = Import(Elegant.Ui.ApplicationCommands.ImportFromExcel, changed)
            Assert.Equal({"System.Windows.Forms.CommonDialog+DialogForm: Open overhead workbook"}, shown)
            Assert.Equal(New String() {}, Messages())
            Dim summary = CType(EstimateModulesTests.Friendly(w, "wbViewOverhead"), MelneRia.MyWorkbookView).ActiveWorkbook.Worksheets("Summary")
            ' the materials of the minutes, then the overhead of 6 on top of them
            Assert.Equal(66.0, summary.Cells("C19").Value)
            File.Delete(exported)
            File.Delete(changed)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    <Fact>
    Public Sub WithoutALicenceTheUpdateFromExcelLeavesTheLockedNomenclatures()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim es = w.MatchingEstimate
            Dim task = EstimateModulesTests.AddWallsWithCables(w)
            es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Reference", "CAB-1"}}, task, 1)
            w.ComputeAll()
            w.SelectMainView("N")
            w.Form_Activate(Nothing, Nothing)
            ' as the nomenclatures export themselves: the column IDs in row 0, their titles in row 1, then the rows
            Dim file = WriteWorkbook({
                New String() {"Reference", "Description", "Manufacturer"},
                New String() {"Reference", "Description", "Manufacturer"},
                New String() {"CAB-1", "Cable 3x4", "Acme"}})
            Dim listed As New List(Of String)
            ' the dialog's columns are all ticked and it is confirmed
            Import(Elegant.Ui.ApplicationCommands.UpdateFromExcel, file,
                   Function(f)
                       Dim list = f.Controls.OfType(Of CheckedListBox)().FirstOrDefault()
                       If list Is Nothing Then Return False
                       listed.AddRange(list.Items.Cast(Of String))
                       For i = 0 To list.Items.Count - 1
                           list.SetItemChecked(i, True)
                       Next
                       CType(f.AcceptButton, Button).PerformClick()
                       Return True
                   End Function)
            Assert.Equal({"Description", "Manufacturer"}, listed)
            ' the columns of the nomenclatures take entries from the Enterprise edition on: with no licence all are locked
            Assert.Contains("0 cells have been updated.", Messages())
            Dim row As New Dictionary(Of String, Object)
            es.GetRowInfo(task, 1, Estimate.GetRowInfoMode.Normal, row)
            Assert.Equal("Cable 3x2.5", row("Description"))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
