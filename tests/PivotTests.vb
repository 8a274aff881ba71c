' Builds two saved estimates through the API, pivots their rows by family across both files and
' reads the pivot's totals back from an exported workbook. MakeEstimate must save and close each
' estimate before GetDataFromEstimates reads them by path. The template is synchronized with the
' first estimate only, and its fields are chosen after that.
Imports System.IO

Public Class PivotTests

    Private Shared Function MakeEstimate(api As QDAPI.Common, folder As String, name As String, rows As Object(,)) As String
        Dim file = Path.Combine(folder, name & ".qdv")
        api.CreateEstimate(file, True)
        Dim es = api.OpenEstimate(file, 2, True)
        Dim task = es.CreateNewSubTask(QDAPI.Estimate.RootTaskIndex)
        Dim n = es.GetTaskMaxLineNumber(task)
        If n < rows.GetLength(0) Then es.InsertRowsIntoDetail(task, n, rows.GetLength(0) - n)
        For i = 0 To rows.GetLength(0) - 1
            es.WriteRowInfo(New Dictionary(Of String, Object) From {{"Family", rows(i, 0)}, {"Quantity", rows(i, 1)}, {"MATERIAL_CostPerUnit", rows(i, 2)}}, task, i + 1)
        Next
        es.ComputeBoQ(True, True, True)
        es.SaveEstimate()
        es.CloseEstimate()
        Return file
    End Function

    <Fact>
    Public Sub APivotSumsTheMinutesOfSeveralEstimates()
        Dim folder As String = Nothing
        Dim api = QdapiTests.NewApi(folder)
        Dim first = MakeEstimate(api, folder, "a", New Object(,) {{"Walls", 3.0, 10.0}, {"Roof", 1.0, 5.0}})
        Dim second = MakeEstimate(api, folder, "b", New Object(,) {{"Walls", 2.0, 4.0}, {"Floor", 4.0, 2.5}})
        Dim template As New QDAPI.PivotTemplate
        Dim es = api.OpenEstimate(first, True, "")
        template.SynchronizeWithEstimate(es, False)
        es.CloseEstimate()
        For Each field In template.SelectedFields.Values
            ' On a single-line If, the colon keeps both assignments under the condition.
            If field.IsSum Then field.Sum = True : field.Selected = True
            If field.FieldName = "Family" Then field.Selected = True
        Next
        Dim data = api.GetDataFromEstimates(New List(Of String) From {first, second}, template, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Using pivot As New IxbeTec.frmPivotGrid(data, "", False, api, "", "", template)
            Dim grid = CType(pivot.GetType().GetProperty("Grid", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(pivot), DevExpress.XtraPivotGrid.PivotGridControl)
            Dim xlsx = Path.Combine(folder, "pivot.xlsx")
            grid.ExportToXlsx(xlsx, New DevExpress.XtraPrinting.XlsxExportOptionsEx())
            Dim ws = SpreadsheetGear.Factory.GetWorkbook(xlsx, Globalization.CultureInfo.InvariantCulture).Worksheets(0)
            Dim sums As New Dictionary(Of String, String)
            ' Column A's text keys the map, so a repeated label keeps the last row's value.
            For r = 0 To ws.UsedRange.RowCount - 1
                sums(ws.Cells(r, 0).Text) = ws.Cells(r, 1).Text
            Next
            ' Walls is 3 × 10 from a plus 2 × 4 from b, which is 38; Floor is 4 × 2.5, which is
            ' 10.
            Assert.Equal(38.0, CDbl(sums("Walls")))
            Assert.Equal(10.0, CDbl(sums("Floor")))
        End Using
    End Sub

End Class
