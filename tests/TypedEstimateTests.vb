Imports QDAPI
Imports Quick_Devis.NET

''' <summary>An estimate made from the ribbon and by typing only, as a new user makes it.</summary>
Public Class TypedEstimateTests

    ''' <summary>
    ''' Tasks 1.1 and 1.2 from the ribbon; in the minutes, the blank row of each typed (description, quantity, material cost
    ''' per unit), then the forced price of Tile typed; Compute all: Brick is sold at its cost (factor 1), not forced; Tile
    ''' takes its forced price.
    ''' </summary>
    <Fact>
    Public Sub TypedRowsAreSoldAtTheirComputedPrice()
        Dim w = EstimateWindowTests.NewEstimateInFront()
        Try
            w.TreeView1.SelectedNode = w.TreeView1.Nodes(0)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertSubTask)
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.InsertTask)
            w.SelectMainView("M")
            Dim es = w.MatchingEstimate
            Dim column = Function(field As String) es.GetColumnDefinitionMap(Estimate.View.Minute)(field).PositionOfField
            ' the minutes show both tasks: 1.1 (its header row 2, blank row 3, total row 4), then 1.2 (rows 5, 6)
            For Each typed In {({"3", "Brick", "25", "12.5"}), ({"6", "Tile", "4", "3"})}
                Assert.True(TypeIntoCell(w.wbViewMinutes, CInt(typed(0)), column("Description"), typed(1)))
                Assert.True(TypeIntoCell(w.wbViewMinutes, CInt(typed(0)), column("Quantity"), typed(2)))
                Assert.True(TypeIntoCell(w.wbViewMinutes, CInt(typed(0)), column("MATERIAL_CostPerUnit"), typed(3)))
            Next
            ' the user forces the price of Tile: its forced price column shown (the minutes' Insert column), 5 typed
            Dim t = EstimateWindowTests.AnswerDialogsSoon(New List(Of String), Function(f)
                                                                                  If TypeOf f IsNot MelneRia.frmInsertColumns Then Return False
                                                                                  CType(EstimateModulesTests.Friendly(f, "ListView1"), ListView).Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "Forced selling price per unit").Checked = True
                                                                                  CType(EstimateModulesTests.Friendly(f, "btnOK"), Button).PerformClick()
                                                                                  Return True
                                                                              End Function)
            CType(EstimateModulesTests.Friendly(w, "InsertColumnToolStripMenuItem"), ToolStripMenuItem).PerformClick()
            t.Stop()
            Assert.True(TypeIntoCell(w.wbViewMinutes, 6, column("ForcedSellingPricePerUnit"), "5"))
            EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.ComputeAll)
            Dim rows = w.TreeView1.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n)
                                                                                 Dim row As New Dictionary(Of String, Object)
                                                                                 es.GetRowInfo(Strings.Left(CStr(n.Tag), 24), 1, Estimate.GetRowInfoMode.Normal, row)
                                                                                 Return row
                                                                             End Function).ToList()
            Assert.Equal({"Brick", "Tile"}, rows.Select(Function(r) CStr(r("Description"))))
            Assert.Equal({0, 1}, rows.Select(Function(r) CInt(r("TakeForcedSellingPrice"))))
            Assert.Equal({312.5, 20.0}, rows.Select(Function(r) CDbl(r("LineSellingTotalPrice"))))
            Assert.Equal(332.5, CDbl(es.GetGlobalVariables()("SYS_TotalSellingPrice").Value))
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
