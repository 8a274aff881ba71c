Public Enum SharingUniqueFieldsSynchroMode
    ''' <summary>
    ''' Explicit values keep each member's number fixed if the lines are reordered.
    ''' </summary>
    ParentEstimate = 0
    ChildEstimate = 1
    ParentThenChildEstimate = 2
End Enum
