' Gantt settings: what drives the planner, whether durations count full working days or hours,
' duration modes, hard or soft links, end and start link pairings, and how an assignment
' propagates across branches.
#Region "Gantt State Management"

Public Enum GanttMode
    NoGantt
    GanttControlledOnlyByMinutes
    GanttControlledByMinutesAndDatabaseOfEstimate
    GanttControlledByWBS
    GanttControlledByWBSWithPriorityToMinutes
End Enum

Public Enum GanttTaskDurationType
    IsFullWorkingDays
    IsWorkingHours
End Enum

Public Enum GanttTaskDurationMode
    IsStatic
    IsFixedDuration
    ' Names the user API implementation (014) uses for the other planner duration modes.
    IsFixedUnits
    IsFixedWork
    IsHammock
End Enum

Public Enum GanttTaskRelationMode
    Hard
    Soft
End Enum

Public Enum GanttTaskRelationType
    EndStart
    StartEnd
    EndEnd
    StartStart
End Enum

Public Enum GanttTaskAssignationPropagationMode
    BranchOnly
    BranchAndSubBranches
    BranchAndSubBranchesAndMinutes
End Enum
#End Region
