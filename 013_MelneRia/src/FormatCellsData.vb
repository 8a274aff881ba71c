' Holds one set of cell-format values, from number format and alignment through font, nine border
' entries, fill pattern and protection flags. Enum and integer fields start at -3 rather than at
' the type's default, Orientation starts at -100, strings start empty and colours start as a
' default Color.
Imports SpreadsheetGear
Imports Drawing = SpreadsheetGear.Drawing

Public Class FormatCellsData
  Public Numberformat As String = ""
  Public HorizontalAlignment As HAlign = CType(-3, HAlign)
  Public VerticalAlignment As VAlign = CType(-3, VAlign)
  Public WrapText As Integer = -3
  Public ShrinkToFit As Integer = -3
  Public MergeCells As Integer = -3
  ''' <summary>
  ''' Orientation starts at -100, unlike the -3 used for the other integer fields.
  ''' </summary>
  Public Orientation As Integer = -100
  Public FontName As String = ""
  Public FontSize As Double = -3
  Public FontBold As Integer = -3
  Public FontItalic As Integer = -3
  Public FontStrikeThrough As Integer = -3
  Public FontUnderline As UnderlineStyle = CType(-3, UnderlineStyle)
  Public FontColor As Drawing.Color = New Drawing.Color()
  Public ColorIndex As Integer = -3
  Public Superscript As Integer = -3
  Public Subscript As Integer = -3
  ''' <summary>
  ''' The bound 8 gives nine elements, indices 0 through 8.
  ''' </summary>
  Public BorderInfo(8) As BorderInfoStruc

  Public PatternStyle As Pattern = CType(-3, Pattern)
  Public PatternColor As Drawing.Color = New Drawing.Color()
  Public PatternColorIndex As Integer = -3

  Public BackColor As Drawing.Color = New Drawing.Color()
  Public BackColorIndex As Integer = -3
  Public Locked As Integer = -3
  Public FormulaHidden As Integer = -3

  Public Sub New()
    ' Structure array elements start zeroed, so the loop sets every one of the nine border entries
    ' to the same -3 values and default colour the scalar fields use.
    For I As Integer = 0 To UBound(BorderInfo)
      BorderInfo(I).BordersIndex = CType(-3, BordersIndex)
      BorderInfo(I).LineStyle = CType(-3, LineStyle)
      BorderInfo(I).LineColor = New Drawing.Color()
      BorderInfo(I).LineWeight = CType(-3, BorderWeight)
    Next
  End Sub

  Public Structure BorderInfoStruc
    Dim BordersIndex As BordersIndex
    Dim LineStyle As LineStyle
    Dim LineColor As Drawing.Color
    Dim LineWeight As BorderWeight
  End Structure

End Class
