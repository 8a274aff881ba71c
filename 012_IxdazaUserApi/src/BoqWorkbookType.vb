''' <summary>
''' Values start at 3, so an unset variable, which holds 0, matches no member.
''' </summary>
Public Enum BoqWorkbookType
    BoQWorkbook = 3
    OriginalBoQWorkbook = 4
    OriginalBoQWorkbookWithFormulas = 5
End Enum
