Imports Elegant.Ui
Imports MelneRia
Imports SpreadsheetGear

Public Class MelneRiaTests

    <Fact>
    Public Sub TheSpreadsheetViewEditsCellsAndRowsWithUndoAndRedo()
        Dim folder As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Using frm As New Form With {.Width = 900, .Height = 600}
            Dim view As New MyWorkbookView With {.Dock = DockStyle.Fill}
            frm.Controls.Add(view)
            frm.Show()
            Dim ws = Factory.GetWorkbook().Worksheets(0)
            view.ActiveWorkbook = ws.Workbook
            Dim undo As New clUndoBase2(frm, view, Nothing, ApplicationCommands.Undo, ApplicationCommands.Redo)
            Dim con As New clGuiConnector(api, Nothing, view, undo, "QDVTemp.xlsx")
            con.ConnectAll(False)
            Application.DoEvents()
            Assert.True(con.EndEdit(ws.Cells("B2"), "42"))
            con.EndEdit(ws.Cells("B3"), "=B2*2")
            Assert.Equal(84.0, CDbl(ws.Cells("B3").Value))
            ApplicationCommands.Undo.Execute()
            Assert.Null(ws.Cells("B3").Value)
            ApplicationCommands.Redo.Execute()
            Assert.Equal(84.0, CDbl(ws.Cells("B3").Value))

            ws.Cells("A2").Select()
            ApplicationCommands.InsertRowBefore.Execute()
            Assert.Equal("42", CStr(ws.Cells("B3").Value))
            Assert.Equal(84.0, CDbl(ws.Cells("B4").Value))
            ApplicationCommands.Undo.Execute()
            Assert.Equal("42", CStr(ws.Cells("B2").Value))
            con.DisConnectAll()
        End Using
    End Sub

    <Fact>
    Public Sub RowsInsertedOnASheetWithMergedCellsAreUndone()
        Dim folder As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Using frm As New Form With {.Width = 900, .Height = 600}
            Dim view As New MyWorkbookView With {.Dock = DockStyle.Fill}
            frm.Controls.Add(view)
            frm.Show()
            Dim ws = Factory.GetWorkbook().Worksheets(0)
            view.ActiveWorkbook = ws.Workbook
            Dim undo As New clUndoBase2(frm, view, Nothing, ApplicationCommands.Undo, ApplicationCommands.Redo)
            Dim con As New clGuiConnectorMergedCells(api, Nothing, view, undo, "QDVTemp.xlsx")
            con.ConnectAll(False)
            Application.DoEvents()
            Assert.True(con.EndEdit(ws.Cells("B2"), "42"))
            ws.Cells("A2").Select()
            ApplicationCommands.InsertRowBefore.Execute()
            Assert.Equal("42", CStr(ws.Cells("B3").Value))
            ApplicationCommands.Undo.Execute()
            Assert.Equal("42", CStr(ws.Cells("B2").Value))
            Assert.Null(ws.Cells("B3").Value)
            con.DisConnectAll()
        End Using
    End Sub

    <Fact>
    Public Sub ClipboardTextWithAShorterRowGivesEmptyCells()
        Dim data As New DataObject(DataFormats.Text, "a" & vbTab & "b" & vbCrLf & "c" & vbCrLf)
        Dim clip = MyWbkViewUtility.EvaluateClipBoardText(data)
        Assert.Equal(2, clip.NbRows)
        Assert.Equal(2, clip.NbCols)
        Assert.Equal("b", clip.Values(0, 1))
        Assert.Equal("c", clip.Values(1, 0))
        Assert.Equal("", clip.Values(1, 1))
    End Sub

End Class
