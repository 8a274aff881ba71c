''' <summary>
''' Picks one of three BoQ workbooks by the values 3, 4 or 5. Every alias below equals one of these,
''' two aliases per value.
''' </summary>
Public Enum BoqWorkbookType
    BoQWorkbook = 3
    OriginalBoQWorkbook = 4
    OriginalBoQWorkbookWithFormulas = 5
    ' Names the user API implementation (014) uses for these values.
    SimplifiedContentWithoutFormulas = BoQWorkbook
    CalculatedWithComments = BoQWorkbook
    OriginalContent = OriginalBoQWorkbook
    MergedOriginalComments = OriginalBoQWorkbook
    OriginalContentWithFormulas = OriginalBoQWorkbookWithFormulas
    MergedOriginalFormulas = OriginalBoQWorkbookWithFormulas
End Enum
