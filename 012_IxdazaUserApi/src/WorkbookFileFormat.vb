Public Enum WorkbookFileFormat
    ''' <summary>
    ''' Excel8 is 0, the value an unset variable of this type holds.
    ''' </summary>
    Excel8 = 0
    OpenXML = 1
    ' Names the user API implementation (014) uses for these values.
    Xls = Excel8
    Xlsx = OpenXML
    ExcelOOXML_XLSX = OpenXML
    ' Names the outside interface (026) uses for these values.
    Biff8 = Excel8
End Enum
