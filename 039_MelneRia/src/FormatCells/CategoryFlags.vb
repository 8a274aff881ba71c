Namespace FormatCells
<Flags()> _
Public Enum CategoryFlags As Short
    None = 0
    Number = 1
    Alignment = 2
    Font = 4
    Border = 8
    Fill = 16
    Protection = 32
    DateFormats = 64

    ''' <summary>
    ''' All equals 63, the six categories from Number through Protection; DateFormats (64) is not
    ''' included.
    ''' </summary>
    All = CategoryFlags.Number Or CategoryFlags.Alignment Or CategoryFlags.Font Or CategoryFlags.Border Or CategoryFlags.Fill Or CategoryFlags.Protection
End Enum
End Namespace
