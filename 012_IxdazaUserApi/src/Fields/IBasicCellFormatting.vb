' Alignment, color, wrapping, shrinking, merging, orientation, font and script settings for a cell
' area, using System.Drawing and SpreadsheetGear types.
Imports System.Drawing
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IBasicCellFormatting

    Property HorizontalAlign As ColumnHalign
    Property VerticalAlign As ColumnValign
    Property ForeColor As Color
    Property WrapText As Boolean
    Property ShrinkToFit As Boolean
    Property MergeCells As Boolean
    Property Orientation As Integer
    Property Font As Font
    Property UnderlineStyle As SpreadsheetGear.UnderlineStyle
    Property Superscript As Boolean
    Property Subscript As Boolean

    ''' <summary>
    ''' Copies these settings onto destFormatting.
    ''' </summary>
    Sub CopyTo(ByVal destFormatting As IBasicCellFormatting)

End Interface
End Namespace
