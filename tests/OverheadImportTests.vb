Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The overhead sheets of an estimate window (037 clOverhead) imported from a workbook by the ribbon's Import command, as
''' the program joins it (EstimateWindowTests.TheProgram); its messages go to the silent stack (export, change and import
''' again: EstimateJobsTests, ExcelImportTests).
''' </summary>
Public Class OverheadImportTests

    ''' <summary>
    ''' A workbook of user sheets only: the program offers to add the native sheets; Yes (the offer's default answer) adds
    ''' the installed ones (overhead.xls beside the program) before the user's sheet, and the import is accepted.
    ''' </summary>
    <Fact>
    Public Sub AWorkbookWithNoOverheadSheetsIsOfferedTheNativeSheets()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            w.SelectMainView("O")
            w.Form_Activate(Nothing, Nothing)
            Dim book = ExcelImportTests.WriteWorkbook({New String() {"Item", "Cost"}, New String() {"Walls", "10"}})
            ExcelImportTests.Import(Elegant.Ui.ApplicationCommands.ImportFromExcel, book)
            Assert.Equal({"Add native sheets " & vbCrLf}, Common.GetSilentMessageStack())
            Dim sheets = w.MatchingEstimate.GetOverheadWorkbook().Worksheets.Cast(Of SpreadsheetGear.IWorksheet)()
            Assert.Contains(sheets, Function(s) s.Cells("IV2").Text = "SUMMARY")
            Assert.All(sheets.Where(Function(s) s.Cells("IV3").Text = "TEMPLATE"), Sub(s) Assert.Equal(SpreadsheetGear.SheetVisibility.Hidden, s.Visible))
            Assert.Equal("Item", sheets.Last().Cells("A1").Text)
            File.Delete(book)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
