''' <summary>
''' Control kinds coded 0 to 7, with BUILT first and TREEVIEW last.
''' </summary>
Public Enum PMControlType
    BUILT = 0
    TEXTBOX = 1
    COMBOLIST = 2
    CALENDAR = 3
    MULTIPLELIST = 4
    CHECKBOX = 5
    CHECKEDLISTBOX = 6
    TREEVIEW = 7
End Enum
