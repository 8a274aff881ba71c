Public Enum SharingUniqueFieldsSynchroMode
    ''' <summary>
    ''' Explicit values keep each member's number fixed if the lines are reordered.
    ''' </summary>
    ParentEstimate = 0
    ChildEstimate = 1
    ParentThenChildEstimate = 2
    ' Names the user API implementation (014) uses for these values.
    DoNotSynchronize = 3
    Synchronize = 4
    Alerts = 5
End Enum
