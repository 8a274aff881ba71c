''' <summary>
''' The cells read from the clipboard: NbRows by NbCols texts (formulas or values) and their
''' comments, indexed (row, column) from 0.
''' </summary>
Public Class ClipBoardData
    Public NbRows As Integer
    Public NbCols As Integer
    Public Values As String(,)
    Public Comments As String(,)
End Class
