''' <summary>
''' Three-state values of the Integer fields of FormatCellsData (WrapText, MergeCells, FontBold...):
''' -3 leaves the format as it is, any other value is read as a Boolean.
''' </summary>
Public Enum TriStateEx
    Tri_Yes = -1
End Enum
