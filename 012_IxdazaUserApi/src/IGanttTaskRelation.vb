''' <summary>
''' Allowed relation with other Gantt-Items
''' </summary>
''' <remarks>
''' Slice of a Gantt-Item-Info. A Gantt-Item may be linked to other Gantt items and this class includes these relations
''' </remarks>
Public Interface IGanttTaskRelation

    ''' <summary>
    ''' Represents the identifier of the child
    ''' </summary>
    ''' <returns></returns>
    Property RelatedTaskID As String


    ''' <summary>
    ''' Represents the kind of relation between two Gantt-items
    ''' </summary>
    ''' <returns>Specialized Gantt relation between two Gantt-Items</returns>
    Property RelationType As GanttTaskRelationType


    ''' <summary>
    ''' Represents the mode of relation between two Gantt-Items
    ''' </summary>
    ''' <returns>
    ''' The mode of the relation.
    ''' </returns>
    Property RelationMode As GanttTaskRelationMode

End Interface
