' Adds a number format and a background fill of color, pattern color and pattern style to the
' basic cell formatting.
Imports System.Drawing
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface ICellFormatting
    Inherits IBasicCellFormatting

    Property NumberFormat As String

    Property BackgroundColor As Color
    Property PatternColor As Color
    Property PatternStyle As SpreadsheetGear.Pattern

    Overloads Sub CopyTo(ByVal destFormatting As ICellFormatting)

End Interface
End Namespace
