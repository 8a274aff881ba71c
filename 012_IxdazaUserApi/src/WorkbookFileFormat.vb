Public Enum WorkbookFileFormat
    ''' <summary>
    ''' Excel8 is 0, the value an unset variable of this type holds.
    ''' </summary>
    Excel8 = 0
    OpenXML = 1
End Enum
