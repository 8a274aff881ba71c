' A dialog edits a free estimate column in a SpreadsheetGear worksheet. The constructor reads the
' column's saved settings back from cells below the sheet's last row and fills the controls.
' WriteValues writes the controls into the same cells, so both must agree on lastrow + 3 for the
' total-mode text, lastrow + 9 for the permission id, and row 11 + nbOfRows for the default value.
' OK writes an existing column, while the checkbox handler keeps the radio buttons and default
' text consistent.
Namespace Quick_Devis.NET
Public Class frmEnterFreeColumn
    ''' <summary>
    ''' Column being edited; when Nothing, WriteValues changes nothing.
    ''' </summary>
    Private Cell As SpreadsheetGear.IRange
    Dim estimate As QDAPI.Estimate

    Public Sub New(estimate As QDAPI.Estimate, ActiveCell As SpreadsheetGear.IRange)
        InitializeComponent()
        Me.estimate = estimate
        Cell = ActiveCell
        If ActiveCell IsNot Nothing Then
            Dim nbOfRows = estimate.GetNbOfRows(ActiveCell.Worksheet)
            ' The text at lastrow + 3 is the marker WriteValues stores, so any other text,
            ' NoFormula included, means no total, and the default is read as a formula from row 11
            ' + nbOfRows.
            Dim lastrow = QDAPI.Estimate.GetLastRow(ActiveCell.Worksheet)
            '
            Select Case ActiveCell.Worksheet.Cells(lastrow + 3, ActiveCell.Column).Text
                Case "NothingInTotal"
                    chkHasFormula.Checked = True
                    rbNothing.Checked = True
                Case "SumInTotal"
                    chkHasFormula.Checked = True
                    rbSum.Checked = True
                Case "FormulaInTotal"
                    chkHasFormula.Checked = True
                    rbFormula.Checked = True
                Case Else
                    chkHasFormula.Checked = False
                    rbNothing.Checked = True
                    txtDefault.Text = ActiveCell.Worksheet.Cells(11 + nbOfRows, ActiveCell.Column).Formula
            End Select
            txtPermissionId.Text = ActiveCell.Worksheet.Cells(lastrow + 9, ActiveCell.Column).Text
            '
            'Since revalidation of these options should be managed in the assembly,
            'We disable the editing possibility for column's kind after the first creation
            '
            chkHasFormula.Enabled = False
            rbNothing.Enabled = False
            rbFormula.Enabled = False
            rbSum.Enabled = False
        Else
            ' Without a cell the warning is hidden and the kind controls stay editable.
            lblWarning.Visible = False
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        WriteValues(Cell, False)
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub


    ''' <summary>
    ''' Unprotects the sheet with an empty password and protects it again at the end. NewColumn True
    ''' fills rows 11 to 11 + nbOfRows with the default and blanks, greys and locks header rows;
    ''' False rewrites only the default row 11 + nbOfRows.
    ''' </summary>
    Public Sub WriteValues(ByVal Cell As SpreadsheetGear.IRange, ByVal NewColumn As Boolean)
        'Sanity check
        If Cell Is Nothing Then Exit Sub
        '
        Dim workSheet As SpreadsheetGear.IWorksheet = Cell.Worksheet
        Dim column As Integer = Cell.Column
        '
        workSheet.Unprotect("")
        '
        'WE CLEAR EVERYTHING THAT COULD BE PROBLEMATIC ...
        workSheet.Cells(7, column).Value = "" 'ArticleId
        workSheet.Cells(2, column).Clear()
        workSheet.Cells(4, column).ClearContents()
        '
        'We define the column as free
        '
        estimate.SetColumnKind(workSheet, column, QDAPI.Estimate.SortOfColumn.INVALID_COLUMN)
        '
        Dim nbOfRows As Integer = estimate.GetNbOfRows(workSheet)
        Dim radical As String
        If NewColumn Then
            workSheet.Cells(0, column).EntireColumn.NumberFormat = "General"
            workSheet.Cells(11, column, 11 + nbOfRows, column).Value = txtDefault.Text
            ' The loop stops at 10 + nbOfRows, so the default row written above is kept, and it
            ' never goes past index 2510.
            For i As Integer = 11 To Math.Min(10 + nbOfRows, 2510)
                If estimate.RowIsAHeaderRow(workSheet, i) Then
                    workSheet.Range(i, column).ClearContents()
                    workSheet.Range(i, column).Interior.ColorIndex = -2
                    workSheet.Range(i, column).Locked = True
                End If
            Next
        Else
            workSheet.Cells(11 + nbOfRows, column).Value = txtDefault.Text
        End If
        '
        Dim lastrow = QDAPI.Estimate.GetLastRow(Cell.Worksheet)
        If chkHasFormula.Checked Then
            If rbFormula.Checked Then
                radical = "FormulaInTotal"
            ElseIf rbSum.Checked Then
                radical = "SumInTotal"
                Dim Letter = QDAPI.Common.GetColumnAsLetters(Cell.Column)
                Dim FirstRowOfColumn = 11
                Dim LastRowOfColumn = FirstRowOfColumn + nbOfRows
                ' Cells indices are zero-based, and adding 1 gives A1 row numbers. With nbOfRows =
                ' 20: index 32 gets SUM of rows 12 to 32, index 55 SUM of 35 to 55, index 78 SUM
                ' of 58 to 78, one block every nbOfRows + 3 rows.
                workSheet.Cells(LastRowOfColumn + 1, Cell.Column).Formula = String.Format("=SUM({0}{1}:{0}{2})", Letter, FirstRowOfColumn + 1.ToString, LastRowOfColumn + 1.ToString)
                FirstRowOfColumn += nbOfRows + 3
                LastRowOfColumn += nbOfRows + 3
                workSheet.Cells(LastRowOfColumn + 1, Cell.Column).Formula = String.Format("=SUM({0}{1}:{0}{2})", Letter, FirstRowOfColumn + 1.ToString, LastRowOfColumn + 1.ToString)
                FirstRowOfColumn += nbOfRows + 3
                LastRowOfColumn += nbOfRows + 3
                workSheet.Cells(LastRowOfColumn + 1, Cell.Column).Formula = String.Format("=SUM({0}{1}:{0}{2})", Letter, FirstRowOfColumn + 1.ToString, LastRowOfColumn + 1.ToString)
            Else
                radical = "NothingInTotal"
            End If
            ' In every formula mode the cell at lastrow + 1 is emptied.
            workSheet.Cells(lastrow + 1, Cell.Column).ClearContents()
        Else
            radical = "NoFormula"
        End If
        ' The constructor reads this marker to restore the radio buttons.
        Cell.Worksheet.Cells(lastrow + 3, Cell.Column).Value = radical
        Cell.Worksheet.Cells(lastrow + 9, Cell.Column).Value = txtPermissionId.Text
        '
        workSheet.Protect("")
    End Sub

    Private Sub chkHasFormula_CheckedChanged(sender As Object, e As EventArgs) Handles chkHasFormula.CheckedChanged
        If chkHasFormula.Checked Then
            rbNothing.Enabled = False
            rbFormula.Enabled = True
            rbSum.Enabled = True
            ' Nothing is not offered while a formula is on, so Sum becomes the choice.
            If rbNothing.Checked Then rbSum.Checked = True
            txtDefault.Text = ""
            txtDefault.Enabled = False
        Else
            ' Without a formula the mode falls back to Nothing and the default value is editable
            ' again.
            rbNothing.Checked = True
            rbNothing.Enabled = False
            rbFormula.Enabled = False
            rbSum.Enabled = False
            txtDefault.Enabled = True
        End If
    End Sub
End Class
End Namespace
