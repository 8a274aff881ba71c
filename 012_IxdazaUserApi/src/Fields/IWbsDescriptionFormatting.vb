' Alignment, colors, wrapping, orientation and font for the Wbs description, copied between
' instances with CopyTo. It has no merge or shrink settings.
Imports System.Drawing
Imports Ixdaza.CommonApi

Namespace Fields
Public Interface IWbsDescriptionFormatting

    Property HorizontalAlign As ColumnHalign
    Property VerticalAlign As ColumnValign
    Property ForeColor As Color
    Property BackgroundColor As Color
    Property WrapText As Boolean
    Property Orientation As Integer
    Property Font As Font

    Overloads Sub CopyTo(ByVal destFormatting As IWbsDescriptionFormatting)

End Interface
End Namespace
