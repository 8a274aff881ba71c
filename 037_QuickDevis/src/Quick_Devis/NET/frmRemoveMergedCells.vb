' Walks the worksheets at indices 0 to 3 of the workbook at index 2, looking in one column for
' merged areas that reach in from the left or, when not inserting, span several columns. Load
' selects the first match. Each button then unmerges or skips it, and the scan resumes from the
' stored sheetidx and row. MyClose restores the selection saved in the constructor.
Imports LorsaTro.Common

Namespace Quick_Devis.NET
Public Class frmRemoveMergedCells
    Private wbview As MelneRia.MyWorkbookView
    Dim Column As Integer
    ''' <summary>
    ''' sheetidx and row are the loop variables in SelectNextCell, so each call resumes where the
    ''' last one stopped.
    ''' </summary>
    Dim sheetidx As Integer = 0
    Dim row As Integer = 0
    Dim YesToAll As Boolean = False
    Dim StoredRange As SpreadsheetGear.IRange = Nothing
    Dim Insert As Boolean

    Public Sub New(wbview As MelneRia.MyWorkbookView, Column As Integer, Insert As Boolean)
        Me.wbview = wbview
        Me.Column = Column
        Me.Insert = Insert
        StoredRange = wbview.RangeSelection
        InitializeComponent()
    End Sub

    Private Sub btnYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        UnMerge()
        If Not SelectNextCell() Then MyClose()
    End Sub

    Private Sub btnNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
        ' Moves row past every row of the selected merged area, so the next scan starts below it.
        row = wbview.RangeSelection.Row + wbview.RangeSelection.RowCount
        If Not SelectNextCell() Then MyClose()
    End Sub

    Private Sub btnYesAll_Click(sender As Object, e As EventArgs) Handles btnYesAll.Click
        UnMerge()
        YesToAll = True
        ' With YesToAll set, SelectNextCell unmerges every remaining match instead of returning,
        ' and then the form closes.
        SelectNextCell()
        MyClose()
    End Sub

    Private Sub btnNoAll_Click(sender As Object, e As EventArgs) Handles btnNoAll.Click
        MyClose()
    End Sub

    Private Sub frmRemoveMergedCells_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not SelectNextCell() Then MyClose()
    End Sub


    Private Function SelectNextCell() As Boolean
        For sheetidx = sheetidx To 3
            Dim ws As SpreadsheetGear.IWorksheet = wbview.ActiveWorkbookSet.Workbooks(2).Sheets(sheetidx)
            For row = row To ws.UsedRange.Row + ws.UsedRange.RowCount - 1
                ' Example: with Column 3, a merge area starting at column 2 always matches. One
                ' starting at column 3 matches only when Insert is False and it spans more than
                ' one column.
                If ((ws.Cells(row, Column).MergeArea.Column < Column) Or (Not Insert And ws.Cells(row, Column).MergeArea.ColumnCount > 1)) Then
                    wbview.ActiveWorkbook = wbview.ActiveWorkbookSet.Workbooks(2)
                    wbview.ActiveTabIndex = sheetidx
                    wbview.Update()
                    wbview.RangeSelection = ws.Cells(row, Column).MergeArea
                    wbview.Update()
                    If YesToAll Then
                        UnMerge()
                    Else
                        Return True
                    End If


                End If
            Next
            ' Resets row so the next sheet is scanned from row 0.
            row = 0

        Next
        Return False

    End Function

    Private Sub UnMerge()
        CommonUtility.SafeUnMergeRange(wbview.RangeSelection)
        wbview.RangeSelection.HorizontalAlignment = SpreadsheetGear.HAlign.Left

    End Sub

    Private Sub MyClose()
        wbview.ActiveWorkbook = StoredRange.Worksheet.Workbook
        wbview.ActiveWorksheet = StoredRange.Worksheet
        wbview.RangeSelection = StoredRange
        wbview.Update()
        Close()
    End Sub
End Class
End Namespace
