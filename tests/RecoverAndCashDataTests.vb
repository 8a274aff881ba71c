Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The recovery window of the main window (037 frmRecoverEstimate) and the cash data sheet of the overhead tab (037
''' clOverhead, 038 EstimateCalculation), run as the program joins them (EstimateWindowTests.TheProgram).
''' </summary>
Public Class RecoverAndCashDataTests

    ''' <summary>
    ''' On the program's fresh profile (nothing was ever kept beside its cache) the recovery window opens with no error and
    ''' lists the working copy of an open estimate.
    ''' </summary>
    <Fact>
    Public Sub TheRecoverWindowOpensOnAFreshProfileAndListsAnEstimateOfTheCache()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim listed As New List(Of String)
            Dim shown = EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.RecoverAnEstimate,
                                                  Function(f)
                                                      If TypeOf f Is frmRecoverEstimate Then listed.AddRange(CType(EstimateModulesTests.Friendly(f, "ListView1"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Name))
                                                      Return False
                                                  End Function)
            Assert.Equal({GetType(frmRecoverEstimate).FullName}, shown.Select(Function(s) s.Split(":"c)(0)))
            Assert.Empty(If(Common.GetSilentMessageStack(), {}))
            Assert.Contains(Path.GetFileName(w.MatchingEstimate.FullPathInCache), listed)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' The overhead tab's context menu "Insert cash data sheet" adds a cash data sheet with its month list and option box,
    ''' which the overhead window opens for editing (it links them to their cells).
    ''' </summary>
    <Fact>
    Public Sub AnInsertedCashDataSheetHasItsControlsAndIsEdited()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            w.SelectMainView("O")
            w.Form_Activate(Nothing, Nothing)
            Common.EmptySilentMessageStack()
            CType(EstimateModulesTests.Friendly(w, "InsertCashDataSheetToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            Assert.Empty(If(Common.GetSilentMessageStack(), {}))
            Dim sheet = w.MatchingEstimate.GetOverheadWorkbook().Worksheets.Cast(Of SpreadsheetGear.IWorksheet)().Single(Function(s) s.Cells("IV2").Text = "CASHDATA")
            Dim controls = sheet.Shapes.Cast(Of SpreadsheetGear.Shapes.IShape)().ToDictionary(Function(s) s.Name)
            Assert.Equal("IV5", controls("AddMonthBox").ControlFormat.LinkedCell)
            Assert.NotNull(controls("AddMonthBox").ControlFormat.List(24))
            Assert.Equal("IV6", controls("OptionCheckBox").ControlFormat.LinkedCell)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
