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

End Class
