Imports QDAPI
Imports Quick_Devis.NET

''' <summary>The VAT rows of the BoQ (037 clBoq) and of the WBS report (clReportsWBS) as a new user shows them.</summary>
Public Class VatRowsTests

    ''' <summary>The three rows at the estimate's 21 % of the tasks 1.1 to 1.3 that <see cref="TypeThreeTasks"/> types.</summary>
    Private Shared ReadOnly Expected As String() = {"Total excluding VAT: 49,114.00", "VAT rate 21 %: 10,313.94", "Total including VAT: 59,427.94"}

    ''' <summary>Tasks 1.1 to 1.3 from the ribbon, their minutes typed (4,680 + 6,784 + 37,650); the BoQ in front.</summary>
    Private Shared Sub TypeThreeTasks(w As frmEstimate)
        w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
        EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
        EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertTask)
        EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertTask)
        w.SelectMainView("M")
        Dim map = w.MatchingEstimate.GetColumnDefinitionMap(Estimate.View.Minute)
        ' the blank minute rows of 1.1, 1.2 and 1.3: quantity and material cost per unit
        For Each typed In {({3, 36, 130}), ({6, 53, 128}), ({9, 251, 150})}
            Assert.True(TypeIntoCell(w.wbViewMinutes, typed(0), map("Quantity").PositionOfField, CStr(typed(1))))
            Assert.True(TypeIntoCell(w.wbViewMinutes, typed(0), map("MATERIAL_CostPerUnit").PositionOfField, CStr(typed(2))))
        Next
        w.SelectMainView("B")
    End Sub

    ''' <summary>The shown rows of the three from the total row on (columns named in row namesRow): "label: price".</summary>
    Private Shared Function VatRows(sheet As SpreadsheetGear.IWorksheet, namesRow As Integer, description As String, price As String) As IEnumerable(Of String)
        Dim column = Function(name As String) Enumerable.Range(26, 20).First(Function(c) sheet.Cells(namesRow, c).Text = name)
        Dim total = Enumerable.Range(12, 30).First(Function(r) sheet.Cells(r, column(description)).Text.StartsWith("Total excluding"))
        Return Enumerable.Range(total, 3).Where(Function(r) Not sheet.Cells(r, 0).EntireRow.Hidden).Select(Function(r) sheet.Cells(r, column(description)).Text & ": " & sheet.Cells(r, column(price)).Text).ToList()
    End Function

    ''' <summary>The report's sheet of the estimate's window.</summary>
    Private Shared Function ReportSheet(w As frmEstimate) As SpreadsheetGear.IWorksheet
        Return CType(EstimateModulesTests.Friendly(EstimateModulesTests.Friendly(w, "clReports"), "wbView"), MelneRia.MyWorkbookView).ActiveWorkbook.Worksheets(0)
    End Function

    ''' <summary>
    ''' The three tasks; on the BoQ the ribbon's VAT toggle, Compute all; then the report: the BoQ and the report show the
    ''' total excluding VAT, the VAT at the estimate's 21 % and the total including it, each under its own label.
    ''' </summary>
    <Fact>
    Public Sub TheVatToggleShowsTheTaxAndTheTotalIncludingItInTheBoqAndTheReport()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        ' the waiting bar of the report's work shows no window (under mono its window thread takes the X events the tree waits for)
        Dim mainWindow = ReportsTests.TakeTheWaitingBarsWindow()
        Try
            TypeThreeTasks(w)
            CType(EstimateModulesTests.Friendly(EstimateWindowTests.TheProgram().MainWindow, "ToggleButtonVAT"), Elegant.Ui.ToggleButton).PerformClick()
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            ' the three rows from the total row on, in the BoQ's sheet (columns named in row 10) and the report's (row 7)
            Assert.Equal(Expected, VatRows(w.MatchingEstimate.GetWBSWorkbook().Worksheets(1), 10, "Description", "Total selling price"))
            ' the report of a new user (no report used before) follows the estimate's VAT
            ReportsTests.OpenReportOfANewUser(w)
            Assert.Equal(Expected, VatRows(ReportSheet(w), 7, "WBS_Description", "WBS_SellingPriceBeforeCoeffTotal"))
        Finally
            ReportsTests.GiveTheWaitingBarItsWindow(mainWindow)
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' The three tasks computed without VAT; the report of a new user, filled without the VAT rows: the report's ribbon
    ''' toggle "VAT rows" shows the three rows with the tax, clicked again it hides them (with the grand total row, which
    ''' the VAT rows turned off).
    ''' </summary>
    <Fact>
    Public Sub TheReportsVatRowsToggleShowsTheTaxOnAReportFilledWithoutIt()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Dim mainWindow = ReportsTests.TakeTheWaitingBarsWindow()
        Try
            TypeThreeTasks(w)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            ReportsTests.OpenReportOfANewUser(w)
            Dim toggle = CType(EstimateModulesTests.Friendly(EstimateWindowTests.TheProgram().MainWindow, "ToggleButton18"), Elegant.Ui.ToggleButton)
            Assert.False(toggle.Pressed)
            toggle.PerformClick()
            Assert.Equal(Expected, VatRows(ReportSheet(w), 7, "WBS_Description", "WBS_SellingPriceBeforeCoeffTotal"))
            toggle.PerformClick()
            Assert.Empty(VatRows(ReportSheet(w), 7, "WBS_Description", "WBS_SellingPriceBeforeCoeffTotal"))
        Finally
            ReportsTests.GiveTheWaitingBarItsWindow(mainWindow)
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
