Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' Jobs of the estimate window (037 frmEstimate) run from the program's start (EstimateWindowTests.TheProgram): the BoQ
''' exported to Excel, the search of the minutes, the missing prices, the hidden columns of the BoQ, the overhead sheets
''' imported again.
''' </summary>
Public Class EstimateJobsTests

    ''' <summary>Runs a ribbon command as a click does; the modal dialogs shown on the way are noted and closed.</summary>
    Private Shared Function Click(command As Elegant.Ui.Command, Optional answer As Func(Of Form, Boolean) = Nothing) As List(Of String)
        Dim shown As New List(Of String)
        Common.EmptySilentMessageStack()
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown, answer)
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
            Click(Elegant.Ui.ApplicationCommands.ExportToExcel)
            Dim exported = Directory.GetFiles(Path.GetTempPath(), "QDVtemp_*.xlsx").Except(existing).Single()
            ' the condensed BoQ as the view shows it (the description read from the expanded sheet kept as its value)
            Assert.Equal(shown, texts(SpreadsheetGear.Factory.GetWorkbook(exported).Worksheets(0), Enumerable.Range(0, visible.Count)))
            Assert.Equal(sheets, boq.Worksheets.Count)
            File.Delete(exported)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
