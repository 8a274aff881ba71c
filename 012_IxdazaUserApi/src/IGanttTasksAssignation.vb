''' <summary>
''' Represents information about tasks assignd to this one. 
''' </summary>
''' <remarks>
''' Assignation means either that the task could be scheduled after some other tasks (preceded or parent of this one)
''' or the task is a child of a group task.
''' </remarks>
Public Interface IGanttTasksAssignation
    ''' <summary>
    ''' IMinute.GetMultipleTaskInGanttAssignation returns this object for a given row.
    ''' </summary>
    Property Tasks As List(Of IGanttTaskAssignationImage)
End Interface
