''' <summary>
''' Bit flags for project and workbook rights; All equals 15, with every bit set.
''' </summary>
<Flags>
Public Enum PMWorkbookPermission
    None = 0
    ViewProject = 1
    ViewExcelEditor = 2
    UpdateProject = 4
    UpdateWorkbook = 8
    All = ViewProject Or ViewExcelEditor Or UpdateProject Or UpdateWorkbook
End Enum
