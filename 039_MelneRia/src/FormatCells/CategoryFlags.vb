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

    ' The names the estimate windows (part 037) use for the same tabs and sets of tabs.
    NoCategory = CategoryFlags.None
    Borders = CategoryFlags.Border
    Date_time = CategoryFlags.DateFormats
    ''' <summary>The tab of the number formats of values.</summary>
    CatValues = CategoryFlags.Number
    ''' <summary>The tab opened first for editing column formats.</summary>
    Edit = CategoryFlags.Number
    ''' <summary>The look of cells holding values, apart from their number or date format.</summary>
    Values = CategoryFlags.Alignment Or CategoryFlags.Font Or CategoryFlags.Border Or CategoryFlags.Fill
    ''' <summary>Number format and alignment (texts such as descriptions and comments).</summary>
    numberQ = CategoryFlags.Number Or CategoryFlags.Alignment
    Layout = CategoryFlags.Alignment
    ''' <summary>The look of subtotal titles, whose values are derived.</summary>
    DerivedSubTotals = CategoryFlags.Font Or CategoryFlags.Border Or CategoryFlags.Fill
    ''' <summary>Colours only: font and fill.</summary>
    cor = CategoryFlags.Font Or CategoryFlags.Fill
    ''' <summary>Every tab, the date formats included.</summary>
    Everything = CategoryFlags.All Or CategoryFlags.DateFormats
End Enum
End Namespace
