Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The overhead sheets of an estimate window (037 clOverhead) imported from a workbook by the ribbon's Import command, as
''' the program joins it (EstimateWindowTests.TheProgram); its messages go to the silent stack (export, change and import
''' again: EstimateJobsTests, ExcelImportTests).
''' </summary>
Public Class OverheadImportTests

    ''' <summary>A workbook of user sheets only: the program's first answer is its offer to add the native sheets.</summary>
    <Fact>
    Public Sub AWorkbookWithNoOverheadSheetsIsOfferedTheNativeSheets()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            w.SelectMainView("O")
            w.Form_Activate(Nothing, Nothing)
            Dim book = ExcelImportTests.WriteWorkbook({New String() {"Item", "Cost"}, New String() {"Walls", "10"}})
            ExcelImportTests.Import(Elegant.Ui.ApplicationCommands.ImportFromExcel, book)
            Assert.Equal("Add native sheets " & vbCrLf, If(Common.GetSilentMessageStack(), {""})(0))
            File.Delete(book)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
