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
    ''' which the overhead window opens for editing (it links them to their cells). Clicked, each fills the sheet (one more
    ''' month chosen gives it one more month); Compute all then shows no error box and the sheet keeps its labels and months
    ''' (the second month column is the month after the first).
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
            ' the window is not shown (its layout stays minimal): its view is given a window's size
            Dim view = CType(EstimateModulesTests.Friendly(w, "wbViewOverhead"), SpreadsheetGear.Windows.Forms.WorkbookView)
            view.Parent.Size = New Drawing.Size(1200, 800)
            ClickControl(view, controls("AddMonthBox"))
            Dim lastMonth = sheet.Cells("I2").Value
            ClickControl(view, controls("AddMonthBox"))
            ClickControl(view, controls("OptionCheckBox"))
            Assert.Equal({4, 1}, {controls("AddMonthBox").ControlFormat.ListIndex, controls("OptionCheckBox").ControlFormat.Value})
            Dim shown = EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            Assert.Equal(New String() {}, shown.Concat(If(Common.GetSilentMessageStack(), {})))
            Dim secondMonth = DateTime.FromOADate(sheet.Cells("S7").Value).AddMonths(1)
            Assert.Equal({"Cash flow data", CStr(lastMonth + 1), secondMonth.Month & "/" & secondMonth.ToString("yy")}, {sheet.Cells("B3").Text, sheet.Cells("I2").Text, sheet.Cells("T10").Text})
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>A click near the left edge of a form control of the view (the option box covers the end of the month list).</summary>
    Private Shared Sub ClickControl(view As SpreadsheetGear.Windows.Forms.WorkbookView, control As SpreadsheetGear.Shapes.IShape)
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim p = CType(view.GetType().GetMethod("PointsToPixels", flags).Invoke(view, {control.Left + 5, control.Top + control.Height / 2}), Drawing.PointF)
        GetType(Control).GetMethod("OnMouseDown", flags).Invoke(view, {New MouseEventArgs(MouseButtons.Left, 1, CInt(p.X), CInt(p.Y), 0)})
    End Sub

End Class
