Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class clNomen

#Region "Update from Excel"
    ''' <summary>
    ''' The columns of the nomenclatures a workbook exported from them can update: their IDs by
    ''' the shown names (the reference, which identifies the rows, is not one of them).
    ''' </summary>
    Friend Function GetColumnsForUpdateFromExcel() As Dictionary(Of String, String)
        Dim Result As New Dictionary(Of String, String)
        If VarInfoOnPosition Is Nothing OrElse VarColsNomen Is Nothing Then Return Result
        For Each Position As Integer In VarInfoOnPosition.Keys
            ' Only the columns shown in the sheet (the system columns start at 1000).
            If Position >= 1000 Then Continue For
            Dim ColumnID As String = VarInfoOnPosition(Position).ColumnID
            If ColumnID Is Nothing OrElse ColumnID = "Reference" OrElse Not VarColsNomen.ContainsKey(ColumnID) Then Continue For
            If Not Result.ContainsKey(ColumnID) Then Result.Add(ColumnID, VarColsNomen(ColumnID).ShownNameNoSlash("", False, False))
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Writes the values of a workbook exported from the nomenclatures into the rows with the same
    ''' reference: each value that differs from the cell is entered as the user would enter it
    ''' (EndEdit: checks, undo step, the rows of the minutes behind the row). Locked cells are left.
    ''' Returns the number of cells updated.
    ''' </summary>
    ''' <param name="Values">By reference, the values of the columns (by column ID).</param>
    Friend Function UpdateFromExcel(Values As Dictionary(Of String, Dictionary(Of String, String))) As Integer
        Dim Updated As Integer = 0
        If ColReference < 0 OrElse Values Is Nothing OrElse Values.Count = 0 Then Return 0
        Dim PositionOfColumn As New Dictionary(Of String, Integer)
        For Each Position As Integer In VarInfoOnPosition.Keys
            If Position < 1000 AndAlso Not PositionOfColumn.ContainsKey(VarInfoOnPosition(Position).ColumnID) Then
                PositionOfColumn.Add(VarInfoOnPosition(Position).ColumnID, Position)
            End If
        Next
        For Each Reference As KeyValuePair(Of String, Dictionary(Of String, String)) In Values
            For Each Field As KeyValuePair(Of String, String) In Reference.Value
                If Not PositionOfColumn.ContainsKey(Field.Key) Then Continue For
                Dim Column As Integer = PositionOfColumn(Field.Key)
                ' The rows are looked up again for every value: an entry can repaint the sheet.
                For Each Row As Integer In RowsOfReference(Reference.Key)
                    Dim Cell As IRange = wsheet.Cells(Row, Column)
                    If Cell.Locked Then Continue For
                    If Cell.Text = Field.Value Then Continue For
                    Cell.Select()
                    Dim Text As String = Field.Value
                    If EndEdit(Text) Then
                        Me.frmEstimate.UnprotectBOQ()
                        Try
                            wsheet.Cells(Row, Column).Value = Text
                        Finally
                            Me.frmEstimate.ProtectBOQ()
                        End Try
                        Updated += 1
                    End If
                Next
            Next
        Next
        Return Updated
    End Function

    ''' <summary>The rows of the articles (grouped or expanded) having that reference.</summary>
    Private Function RowsOfReference(Reference As String) As List(Of Integer)
        Dim Rows As New List(Of Integer)
        Dim LastUsedRow As Integer = wsheet.UsedRange.Row + wsheet.UsedRange.RowCount - 1
        For Row As Integer = 2 To LastUsedRow
            If Cells(Row, 1003) Is Nothing Then Continue For
            Dim Kind As Integer = CInt(Cells(Row, 1003).Number)
            If Kind <> RowType.GroupRow AndAlso Kind <> RowType.ExpandedRow Then Continue For
            If Cells(Row, ColReference) Is Nothing Then Continue For
            If String.Equals(Cells(Row, ColReference).Text, Reference, StringComparison.OrdinalIgnoreCase) Then Rows.Add(Row)
        Next
        Return Rows
    End Function
#End Region

End Class
End Namespace
