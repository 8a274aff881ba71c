' Command that merges the wrapped range one row at a time, so each selected row gets its own block
' spanning all the selected columns. Each row's span is handed to CommonUtility.SafeMergeRange.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing.Color

Public Class MyCenterAcrossCommand
    Inherits MyCommandRange

    Public Sub New(ByVal range As IRange)
        MyBase.New(range)
    End Sub

#Region "Spreadsheetgear Command"

    Public Overrides ReadOnly Property UndoText As String
        Get
            Return My.Resources.Undo_CenterAcross
        End Get
    End Property

    Protected Overrides ReadOnly Property UndoFlags As Commands.CommandRangeUndoFlags
        Get
            ' Recalc and Values plus the raw flag value 8, the same set the merge, unmerge and
            ' format-cells commands use.
            Return Commands.CommandRangeUndoFlags.Recalc Or Commands.CommandRangeUndoFlags.Values Or CType(8, Commands.CommandRangeUndoFlags)
        End Get
    End Property

    Protected Overrides Function Execute() As Boolean

        ' Rows are absolute sheet indexes. Example: a range at row 4, column 2, 3 rows by 5
        ' columns passes rows 4, 5 and 6, each spanning columns 2 to 6.
        For row = rng.Row To rng.Row + rng.RowCount - 1
            LorsaTro.Common.CommonUtility.SafeMergeRange(rng.Worksheet.Cells(row, rng.Column, row, rng.Column + rng.ColumnCount - 1))
        Next

        Return True
    End Function

#End Region
End Class
