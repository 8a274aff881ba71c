''' <summary>
''' Represents a Gantt-Item and provides a way to get or to set information. 
''' The properties are a slice-duplicata of the ganttarray. When changing a property here, 
''' this new property is immediately transferred to the ganttarray and conversely when any modification is 
''' applied to the ganttarray, this property is changed accordingly
''' </summary>
''' <remarks>
''' This class is used when setting, getting, creating Gantt-items of a gantt-diagram
''' </remarks>
Public Interface IGanttItemInfo



    ''' <summary>
    ''' Represents the information to display this item in two gantts (Main gantt of the estimate and the "assign subtasks dialog window"
    ''' </summary>
    ''' <returns>
    ''' The information to display this itemf in two gantts (Main gantt of the estimate and the "assign subtasks dialog window".
    ''' </returns>
    Property RowOrderForWbsOrientedDiagram() As Double


    ''' <summary>
    ''' Represents the unique identifier of this Gantt-Item
    ''' </summary>
    ''' <returns>The unique identifier of the Gantt-Item</returns>
    Property UniqueIdentifier As String


    ''' <summary>
    ''' Represents the description of this gantt-item
    ''' </summary>
    ''' <returns>The text of the gantt-item</returns>
    Property DescriptionText As String


    ''' <summary>
    ''' Represents the start date of this gantt item
    ''' </summary>
    ''' <value>A DateTime object</value>
    ''' <returns>A DateTime object</returns>
    Property StartDate As Date


    ''' <summary>
    ''' Represents the end date of this gantt item
    ''' </summary>
    ''' <value>A DateTime object</value>
    ''' <returns>A DateTime object</returns>
    Property EndDate As Date

    ''' <summary>
    ''' Represents the duration (in days) between the start and end date of this gantt item
    ''' </summary>
    ''' <returns>Number of days</returns>
    Property DurationInDays As Double


    ''' <summary>
    ''' Represents the ASAP (As Soon As Possible) status of this Gantt item
    ''' </summary>
    ''' <returns>TRUE if the ASAP status is active, FALSE otherwise</returns>
    Property ASAP As Boolean


    ''' <summary>
    ''' Represents the milestone status of this Gantt-item
    ''' </summary>
    ''' <returns>TRUE if the task is a milestone, FALSE othetwise</returns>
    Property IsMilestone As Boolean


    ''' <summary>
    ''' Represents the row position of this gantt-item (one based). 
    ''' </summary>
    ''' <returns>The row position of this gantt-item in the diagram, starting from 1</returns>
    ReadOnly Property RowPosition As Integer


    ''' <summary>
    ''' Represents the flag specifying whether the current task is a group (i.e.: contains other tasks)
    ''' </summary>
    ''' <returns>The flag specifying the existence (TRUE) or the not-existence (FALSE) of subtasks</returns>
    Property IsGroup As Boolean


    ''' <summary>
    ''' Represents the unique identifier of the parent of this gantt-item
    ''' </summary>
    ''' <returns>The unique identifier of the parent item</returns>
    ReadOnly Property ParentIdentifier As String


    ''' <summary>
    ''' Represents the duration mode of this Gantt-Item. It affects the gantt diagram that recomputes the end date
    ''' when the duration is modified and vice-versa
    ''' </summary>
    ''' <returns>The duration mode of this Gantt-Item</returns>
    Property DurationMode As GanttTaskDurationMode


    ''' <summary>
    ''' Represents the duration type allowed for this Gantt-item
    ''' </summary>
    ''' <returns>A GanttTaskDurationType object</returns>
    Property DurationType As GanttTaskDurationType


    ''' <summary>
    ''' Represents the relations this gantt-item may have with other gantt items
    ''' </summary>
    ''' <returns>A list of relations of the items</returns>
    Property TaskRelations As List(Of IGanttTaskRelation)

    ''' <summary>
    ''' The interface summary says property changes are carried to the gantt array, and that
    ''' applies to this property as to the others.
    ''' </summary>
    Property Owner As String

    ''' <summary>
    ''' Adds a relation between the gantt-item and another gantt-item with a specified relation type 
    ''' and a specified relation mode (type and mode as in Microsoft.Project software)
    ''' </summary>
    ''' <param name="relatedTaskID">The unique identifier of the other item related to the Gantt-item</param>
    ''' <param name="relationType">The kind of relation between this gantt-item and the other</param>
    ''' <param name="relationMode">The mode of that relation</param>
    ''' <returns>An object containing all relation parameters</returns>
    Function AddTaskRelation(relatedTaskID As String, relationType As GanttTaskRelationType, relationMode As GanttTaskRelationMode) As IGanttTaskRelation
    ''' <summary>
    ''' Same as the overload above, the successor starting delayDays days after the relation allows.
    ''' </summary>
    Function AddTaskRelation(relatedTaskID As String, relationType As GanttTaskRelationType, relationMode As GanttTaskRelationMode, delayDays As Double) As IGanttTaskRelation
    ''' <summary>
    ''' The IDs of the tasks a hammock task spans (empty for another task).
    ''' </summary>
    ReadOnly Property HammockChildTasks As IEnumerable(Of String)
    Sub AddHammockChildTask(childTaskID As String)
    Sub RemoveAllHammockChildTasks()
End Interface
