''' <summary>
''' Represents a cell in Wbs that works as a gantt-assignation cell group
''' </summary>
''' <remarks>
''' This group shows that this cell (in fact the parent task) is assigned to some other tasks in the Gantt.
''' </remarks>
Public Interface IGanttTaskAssignationImage


    ''' <summary>
    ''' Represents the identifier of the Gantt-Item
    ''' </summary>
    ''' <returns>A string containing the task ID of Gantt-item</returns>

    Property TaskID As String


    ''' <summary>
    ''' Represents the key string of the image showing the Gant-assignation level of this cell
    ''' </summary>
    ''' <returns>A string containing the key string of the image, that corresponds to an assignation-level</returns>
    ''' <remarks>
    ''' The image is stored in the set database with a key such as "GA_50_MID_BLUE_FIRST"
    ''' </remarks>
    Property Key As String


    ''' <summary>
    ''' Represents the percentage of the assigned gantt-item(s) in the cell row.
    ''' </summary>
    ''' <returns>A numeric value containing the level percentage</returns>
    ''' <remarks>
    ''' If 100% then all the quantity of the assigned tasks are included in this row. 
    ''' If the green task represented by this image has no other parent than this one, it will no more be assigned
    ''' The quantity of this row should be equal to the quantity of the green task.
    ''' If less than 100% then less decrease the original quantity of the task
    ''' When more than one to decrease, that means that the original quantity is assigned to more than one gantt-item
    ''' </remarks>
    Property Percent As Double

End Interface
