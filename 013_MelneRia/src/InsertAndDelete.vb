' Keeps merged areas intact across row or column insertion and deletion.
' GetMergedCellsInfoAndUnmerge is called before the sheet operation. It scans the column or row at
' the selection edge, records each merged area that crosses it, and unmerges that area. Its
' MergedRangeCoordinates result, together with the count of rows or columns added, is then passed
' to RestoreMergedCells. That method re-merges each recorded area, stretched or shrunk along the
' axis chosen by ForColumns.
Imports SpreadsheetGear

Friend Module InsertAndDelete

  Public Enum ColsRowsCells
    InsertCells
    InsertRows
    InsertColumns
  End Enum

  ''' <summary>
  ''' Row and Column are the zero-based top-left of a merge area. WordWrap keeps its wrap setting so
  ''' it can be reapplied after re-merging.
  ''' </summary>
  Friend Structure MergeCellsInfo
    Dim Row As Integer
    Dim Column As Integer
    Dim RowCount As Integer
    Dim ColumnCount As Integer
    Dim WordWrap As Boolean
    Dim SelectionOnEdge As Boolean
  End Structure

  Friend Class MergedRangeCoordinates
    Friend ForColumns As Boolean = False
    Friend TableOfRanges As New List(Of MergeCellsInfo)
  End Class

  'In order to preserve the Merged Cells when using SheetView Insert, Delete or Paste methods.
  Friend Function GetMergedCellsInfoAndUnmerge(TheSheet As IWorksheet, Selection As IRange, InsertDeleteWhat As ColsRowsCells, Delete As Boolean) As MergedRangeCoordinates
    ' Only the column and row cases fill this object; InsertCells returns Nothing instead.
    Dim MergeRangeCoordinates As New MergedRangeCoordinates()
    Dim MI As MergeCellsInfo

    If InsertDeleteWhat = ColsRowsCells.InsertColumns Then
      ' On insert the column to the left of the selection is inspected, so column 0 has nothing to
      ' check. On delete the selected column itself is inspected.
      If Selection.Column > If(Not Delete, 0, -1) Then
        ' The first row of an area to hit unmerges it, so its later rows no longer report
        ' MergeCells and each area is recorded once.
        For R As Integer = 0 To TheSheet.UsedRange.Row + TheSheet.UsedRange.RowCount - 1
          Dim CellRange As IRange = TheSheet.Cells(R, Selection.Column + If(Delete, 0, -1))
          If CellRange.MergeCells Then
            MI = New MergeCellsInfo()
            MI.Row = CellRange.MergeArea.Row
            MI.Column = CellRange.MergeArea.Column
            MI.RowCount = CellRange.MergeArea.RowCount
            MI.ColumnCount = CellRange.MergeArea.ColumnCount
            MI.WordWrap = CellRange.MergeArea.WrapText
            MI.SelectionOnEdge = False
            If Not Delete Then
              ' The insertion falls just past the area's last column. For example, an area at
              ' column 2 with ColumnCount 2 and an insert at column 4 is left alone.
              If Selection.Column = MI.Column + MI.ColumnCount Then MI.SelectionOnEdge = True
            End If

            ' A single-column area cannot span the insertion point, so it is not recorded.
            If MI.SelectionOnEdge = False AndAlso MI.ColumnCount > 1 Then
              MergeRangeCoordinates.TableOfRanges.Add(MI)
              ' Wrap is cleared before unmerging. The saved MI.WordWrap is reapplied in
              ' RestoreMergedCells.
              If CellRange.MergeArea.WrapText Then
                CellRange.MergeArea.WrapText = False
              End If
              If CellRange.MergeArea.CellCount > 1 Then
                CellRange.MergeArea.UnMerge()
              End If
            End If
          End If
        Next
      End If
      MergeRangeCoordinates.ForColumns = True

    ElseIf InsertDeleteWhat = ColsRowsCells.InsertRows Then
      If Selection.Row > If(Not Delete, 0, -1) Then
        For C As Integer = 0 To TheSheet.UsedRange.Column + TheSheet.UsedRange.ColumnCount - 1
          Dim CellRange As IRange = TheSheet.Cells(Selection.Row + If(Delete, 0, -1), C)
          If CellRange.MergeCells Then
            MI = New MergeCellsInfo()
            MI.Row = CellRange.MergeArea.Row
            MI.Column = CellRange.MergeArea.Column
            MI.RowCount = CellRange.MergeArea.RowCount
            MI.ColumnCount = CellRange.MergeArea.ColumnCount
            MI.WordWrap = CellRange.MergeArea.WrapText
            MI.SelectionOnEdge = False
            If Not Delete Then
              If Selection.Row = MI.Row + MI.RowCount Then MI.SelectionOnEdge = True
            End If
            If MI.SelectionOnEdge = False AndAlso MI.RowCount > 1 Then
              MergeRangeCoordinates.TableOfRanges.Add(MI)
              If CellRange.MergeArea.CellCount > 1 Then
                CellRange.MergeArea.UnMerge()
              End If
            End If
          End If
        Next
      End If
      MergeRangeCoordinates.ForColumns = False

    Else : Return Nothing

    End If

    Return MergeRangeCoordinates
  End Function

  Friend Sub RestoreMergedCells(TheSheet As IWorksheet, MergeCoordinates As MergedRangeCoordinates, NumberOfInsertedRowsOrColumns As Integer)
    ' With nothing recorded, the sheet is left unchanged.
    If MergeCoordinates.TableOfRanges.Count = 0 Then Exit Sub

    Dim NumberToAdd As Integer = 0
    For Each MC As MergeCellsInfo In MergeCoordinates.TableOfRanges
      If MergeCoordinates.ForColumns Then
        NumberToAdd = 0
        If MC.SelectionOnEdge Then
          If NumberOfInsertedRowsOrColumns <> 0 Then
            ' NumberToAdd becomes the new last column. For an area at column 2 with ColumnCount 3
            ' and 2 columns added, 2+3+1 gives 6, so columns 2..6 are merged. With -1 it gives 3.
            NumberToAdd += MC.Column + MC.ColumnCount + (NumberOfInsertedRowsOrColumns - 2)
          Else
            NumberToAdd += MC.Column + MC.ColumnCount + (NumberOfInsertedRowsOrColumns - 1)
          End If
        Else
          NumberToAdd += MC.Column + MC.ColumnCount + (NumberOfInsertedRowsOrColumns - 1)
        End If

        Dim R1 As Integer = MC.Row
        Dim C1 As Integer = MC.Column
        Dim R2 As Integer = MC.Row + MC.RowCount - 1
        Dim C2 As Integer = NumberToAdd

        ' Skips areas that would end before they start, as when more columns are removed than the
        ' area spanned.
        If (R2 < R1) OrElse (C2 < C1) Then Continue For
        Dim TheRange As IRange = TheSheet.Range(R1, C1, R2, C2)

        If TheRange.CellCount > 1 Then
          Try
            ' Any exception from Merge is ignored, so the remaining entries are still processed.
            TheRange.Merge()  'The Cell Value is lost
          Catch ex As System.Exception
          End Try
        End If
        ' Reapplies the wrap setting captured before the unmerge.
        TheRange.WrapText = MC.WordWrap
      Else
        NumberToAdd = 0
        If MC.SelectionOnEdge Then
          If NumberOfInsertedRowsOrColumns <> 0 Then
            NumberToAdd += MC.Row + MC.RowCount + (NumberOfInsertedRowsOrColumns - 2)
          Else
            NumberToAdd += MC.Row + MC.RowCount + (NumberOfInsertedRowsOrColumns - 1)
          End If
        Else
          NumberToAdd += MC.Row + MC.RowCount + (NumberOfInsertedRowsOrColumns - 1)
        End If

        Dim R1 As Integer = MC.Row
        Dim C1 As Integer = MC.Column
        ' Same arithmetic on rows: an area at row 5 with RowCount 2 and 1 row added ends at 5+2+0
        ' = 7.
        Dim R2 As Integer = NumberToAdd
        Dim C2 As Integer = MC.Column + MC.ColumnCount - 1

        If (R2 < R1) OrElse (C2 < C1) Then Continue For
        Dim TheRange As IRange = TheSheet.Range(R1, C1, R2, C2)

        If TheRange.CellCount > 1 Then
          Try
            TheRange.Merge()  'The Cell Value is lost
          Catch ex As System.Exception
          End Try
        End If
      End If
    Next
  End Sub

End Module
