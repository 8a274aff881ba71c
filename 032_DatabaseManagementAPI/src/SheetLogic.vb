''' <summary>
''' Whether the cells of a column can be edited in the management sheets; stored as the
''' column's EntryAllowed (Column.ReadWrite): 0 only administrators may change the value,
''' 1 everybody may.
''' </summary>
Public Enum SheetLogic
    LockedIfNotAdmin = 0
    Writable = 1
End Enum
