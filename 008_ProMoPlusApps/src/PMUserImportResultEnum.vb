''' <summary>
''' Outcome codes of a user import, from Inserted (0) to NTUserNotFound (3).
''' </summary>
Public Enum PMUserImportResultEnum
    Inserted = 0
    Updated = 1
    Deleted = 2
    NTUserNotFound = 3
End Enum
