''' <summary>
''' Values typed into the estimate window's spreadsheet views as a user types them (Typing.TypeIntoCell): the inputs of
''' the overhead sheets.
''' </summary>
Public Class SheetEditingTests

    ''' <summary>On the Material sheet of the overhead the user types an average rebate of 10% for the cables of the minutes.</summary>
    <Fact>
    Public Sub ARebateTypedOnTheMaterialSheetLowersTheCost()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Dim shown As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(shown)
        Try
            EstimateModulesTests.AddWallsWithCables(w)
            w.ComputeAll()
            w.SelectMainView("O")
            Dim view = CType(EstimateModulesTests.Friendly(w, "wbViewOverhead"), MelneRia.MyWorkbookView)
            Dim material = view.ActiveWorkbook.Worksheets("Material")
            material.Select()
            Assert.True(TypeIntoCell(view, 11, 3, "0.1"))
            ' 3 cables at 10 for two walls, less 10%
            Assert.Equal(54.0, material.Cells("E12").Value)
            ' the cost after rebate is the sheet's own
            Assert.False(TypeIntoCell(view, 11, 4, "1"))
        Finally
            t.Stop()
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' The cost of a Material item (F12) is computed: the formula bar is off while it is selected, and on again on the
    ''' heading of the sheet (B3) selected next.
    ''' </summary>
    <Fact>
    Public Sub TheFormulaBarIsOnAgainOnTheHeadingAfterTheCostOfAMaterialItem()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim view = OverheadView(w)
            Dim bar = CType(EstimateModulesTests.Friendly(w, "FormulaBar2"), Control)
            Dim material = view.ActiveWorkbook.Worksheets("Material")
            material.Select()
            material.Cells("F12").Select()
            Assert.False(bar.Enabled)
            material.Cells("B3").Select()
            Assert.True(bar.Enabled)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' On the Workforce sheet of a new estimate, a new item is counted in the unit of the list, hours; in half days it
    ''' takes 3.5 hours per unit. A double click on the unit of the list (I3, "Hour") lists the nine units, and "Day"
    ''' chosen gives the item's time per unit in days.
    ''' </summary>
    <Fact>
    Public Sub ADoubleClickOnTheUnitOfTheListChangesItAndTheTimesPerUnit()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim view = OverheadView(w)
            Dim workforce = view.ActiveWorkbook.Worksheets("Workforce")
            workforce.Select()
            Assert.True(TypeIntoCell(view, 11, 0, "Masons"))
            Assert.Equal("Hour", workforce.Cells("C12").Text)
            Assert.True(TypeIntoCell(view, 11, 2, "Half day"))
            Assert.Equal(3.5, workforce.Cells("D12").Value)
            Dim units = PickFromTheList(view, workforce.Cells("I3"), "Day")
            Assert.Equal({"Second", "Hundredth of an hour", "Minute", "Hour", "Day", "Week", "Month", "Year", "Half day"}, units)
            Assert.Equal({"Day", "0.5"}, {workforce.Cells("I3").Text, CStr(workforce.Cells("D12").Value)})
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' In edit mode the first item of the Workforce sheet (hours) is counted in minutes and given 2 as its time per unit;
    ''' Compute all leaves the edit, and its time per unit is again that of a minute in hours.
    ''' </summary>
    <Fact>
    Public Sub LeavingTheEditGivesTheFirstItemInMinutesTheTimeOfAMinute()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim view = OverheadView(w)
            Dim workforce = view.ActiveWorkbook.Worksheets("Workforce")
            workforce.Select()
            CType(EstimateModulesTests.Friendly(w, "StartEditEndEditToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            Assert.True(TypeIntoCell(view, 11, 0, "Masons"))
            Assert.True(TypeIntoCell(view, 11, 2, "Minute"))
            Assert.True(TypeIntoCell(view, 11, 3, "2"))
            w.ComputeAll()
            Assert.Equal(1 / 60, CDbl(workforce.Cells("D12").Value), 9)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>
    ''' On the Currencies sheet a dollar typed at 0.9 (in euros, the currency of the estimate); a double click on the currency
    ''' of the estimate (F3) lists the sheet's currencies, and with the dollar chosen its rate is 1.
    ''' </summary>
    <Fact>
    Public Sub ADoubleClickOnTheCurrencyOfTheEstimateChangesItAndTheRates()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim view = OverheadView(w)
            Dim currencies = view.ActiveWorkbook.Worksheets("Currencies")
            currencies.Select()
            Assert.True(TypeIntoCell(view, 11, 0, "USD"))
            Assert.True(TypeIntoCell(view, 11, 2, "0.9"))
            Assert.Equal({"USD"}, PickFromTheList(view, currencies.Cells("F3"), "USD"))
            Assert.Equal({"USD", "1"}, {currencies.Cells("F3").Text, currencies.Cells("C12").Text})
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

    ''' <summary>The overhead tab of the window, its view given a window's size (the window is not shown).</summary>
    Private Shared Function OverheadView(w As Quick_Devis.NET.frmEstimate) As MelneRia.MyWorkbookView
        w.SelectMainView("O")
        w.Form_Activate(Nothing, Nothing)
        Dim view = CType(EstimateModulesTests.Friendly(w, "wbViewOverhead"), MelneRia.MyWorkbookView)
        view.Parent.Size = New Drawing.Size(1200, 800)
        Return view
    End Function

    ''' <summary>A user's double click on a cell (a click that selects it, then the second); the entry given is chosen in the list it opens, whose entries are returned.</summary>
    Private Shared Function PickFromTheList(view As SpreadsheetGear.Windows.Forms.WorkbookView, cell As SpreadsheetGear.IRange, entry As String) As List(Of String)
        Dim entries As New List(Of String)
        Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String),
                                                      Function(f)
                                                          Dim list = f.Controls.OfType(Of ListBox)().Single()
                                                          entries.AddRange(list.Items.Cast(Of String)())
                                                          list.SelectedItem = entry
                                                          f.AcceptButton.PerformClick()
                                                          Return True
                                                      End Function)
        Try
            Dim x, y As Integer
            view.RangeToLocation(cell, x, y)
            Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
            For Each clicks In {1, 2}
                For Each handler In {"OnMouseDown", "OnMouseUp"}
                    GetType(Control).GetMethod(handler, flags).Invoke(view, {New MouseEventArgs(MouseButtons.Left, clicks, x + 3, y + 3, 0)})
                Next
            Next
        Finally
            t.Stop()
        End Try
        Return entries
    End Function

End Class
