' Checks the spreadsheet layer with xUnit facts. Two facts place a MyWorkbookView on a shown form
' and pass the Undo and Redo commands to clUndoBase2. They connect a connector over the view and
' the undo object, type cells through EndEdit, then execute undo, redo and row insertion, checking
' the cells after each step. The other two facts call the clipboard text parser and the SQLite
' value reader directly on small inputs.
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
            ' Executing these same command objects below is what undoes and redoes the connector's
            ' edits.
            Dim undo As New clUndoBase2(frm, view, Nothing, ApplicationCommands.Undo, ApplicationCommands.Redo)
            Dim con As New clGuiConnector(api, Nothing, view, undo, "QDVTemp.xlsx")
            con.ConnectAll(False)
            Application.DoEvents()
            Assert.True(con.EndEdit(ws.Cells("B2"), "42"))
            con.EndEdit(ws.Cells("B3"), "=B2*2")
            ' B2 holds 42, so =B2*2 evaluates to 84.
            Assert.Equal(84.0, CDbl(ws.Cells("B3").Value))
            ApplicationCommands.Undo.Execute()
            ' Undo takes back only the last edit, the formula in B3, and redo brings it back.
            Assert.Null(ws.Cells("B3").Value)
            ApplicationCommands.Redo.Execute()
            Assert.Equal(84.0, CDbl(ws.Cells("B3").Value))

            ws.Cells("A2").Select()
            ' The new row before row 2 moves 42 to B3 and the formula to B4, which still yields
            ' 84.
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
            ' Same edit and insert as the first fact, but with the merged-cells connector; undo
            ' must also leave B3 empty.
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
        ' The lines are "a<tab>b" and "c". The trailing CRLF adds no row, and the wider first line
        ' sets two columns.
        Dim data As New DataObject(DataFormats.Text, "a" & vbTab & "b" & vbCrLf & "c" & vbCrLf)
        Dim clip = MyWbkViewUtility.EvaluateClipBoardText(data)
        Assert.Equal(2, clip.NbRows)
        Assert.Equal(2, clip.NbCols)
        Assert.Equal("b", clip.Values(0, 1))
        Assert.Equal("c", clip.Values(1, 0))
        ' The cell missing from the shorter line reads as an empty string, not Nothing.
        Assert.Equal("", clip.Values(1, 1))
    End Sub

    <Fact>
    Public Sub TreeTableValuesReadFromSQLiteKeepTheFirstRow()
        ' A fresh GUID name gives each run its own SQLite file.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "tree_" & Guid.NewGuid().ToString("N") & ".s3db")
        Dim cm As New LorsaTro.Data.ConnectionManager(LorsaTro.Data.EProvider.SQLite, file)
        cm.ExecuteNonQuery("CREATE TABLE TreeTable (FamilyValue TEXT, FamilyText TEXT, RowID INTEGER, TreeID INTEGER)")
        cm.ExecuteNonQuery("INSERT INTO TreeTable VALUES ('A', 'a', 1, 5), ('B', 'b', 2, 5), ('C', 'c', 3, 5)")
        Dim source As New DatasourceStructure With {.TableName = "TreeTable", .Columns = "FamilyValue, FamilyText, RowID", .PrimaryKey = "RowID", .SortedColumnName = "FamilyValue", .RowCountLimit = -1}
        Dim values As Object(,) = Nothing
        Dim primaryKeyIdx, sortedColumnIdx, rowCount As Integer
        ' Two statements go in one command: the count fills rowCount, and the ordered select fills
        ' values, indexed by row then column.
        Utility.GetValues(cm, source, "SELECT COUNT(*) FROM TreeTable WHERE TreeID = 5;SELECT FamilyValue, FamilyText, RowID FROM TreeTable WHERE TreeID = 5 ORDER BY FamilyValue", "ASC", values, primaryKeyIdx, sortedColumnIdx, rowCount)
        Assert.Equal(3, rowCount)
        ' The first column reads A, B, C, so the first fetched row is kept.
        Assert.Equal(New Object() {"A", "B", "C"}, {values(0, 0), values(1, 0), values(2, 0)})
    End Sub

End Class
