''' <summary>
''' Gantt object of an estimate
''' </summary>
Public Interface IGantt

    ''' <summary>
    ''' AddChildToGroup, RemoveChildFromGroup and RemoveAllChildrenFromGroup name the group and the
    ''' child by unique identifier, the same strings GetChildIDsOfGroup returns.
    ''' </summary>
    Sub AddChildToGroup(parentGroupIdentifier As String, childItemIdentifier As String)
    Sub RemoveAllChildrenFromGroup(parentGroupIdentifier As String)
    ''' <summary>
    ''' ResumeLayout and SuspendLayout form a pair meant to bracket a batch of item changes.
    ''' </summary>
    Sub ResumeLayout()
    Sub SuspendLayout()
    Function EmptyGantt(postConfirmationMessage As Boolean) As Boolean

#Region "Mode Management"

    Function DisplaysAsWbs() As Boolean

#End Region


#Region "Gantt items management at diagram level"

    Function GetAllGanttItems() As List(Of IGanttItemInfo)
    Function GetEstimateRootUserPath() As String
    Function GetGanttItemFromIdentifier(uniqueIdentifier As String) As IGanttItemInfo
    ''' <summary>
    ''' RowPosition follows IGanttItemInfo.RowPosition, which is 1-based.
    ''' </summary>
    Function GetGanttItemIdentifierAtPosition(RowPosition As Integer) As String
    Function GetChildIDsOfGroup(parentGroupIdentifier As String) As List(Of String)
    Function GetSelectedGanttItems() As List(Of IGanttItemInfo)
    Sub RefreshGanttDiagram()
    ''' <summary>
    ''' The second overload omits the showConfirmationMessage flag; both return a Boolean.
    ''' </summary>
    Function RemoveGanttItem(showConfirmationMessage As Boolean, uniqueIdentifier As String) As Boolean
    Function RemoveGanttItem(uniqueIdentifier As String) As Boolean
    Sub RemoveChildFromGroup(parentGroupIdentifier As String, childItemIdentifier As String)
    Sub RenumberAllGanttTasksAccordingToCurrentDisplayOrder()
    Sub SaveGanttDiagram()

#End Region

#Region "Gantt items management at WBS level"

    Sub WriteGanttAssignationToWbs(GanttTaskUniqueID As String, WbsTask As ITask, Propagation As GanttTaskAssignationPropagationMode, Optional AdaptParentInWBS As Boolean = True)

#End Region

    ''' <summary>
    ''' Takes an item, for example one obtained from GetNewItem, and returns a String.
    ''' existingItemUniqueIdentifier is optional.
    ''' </summary>
    Function WriteItemToGanttDiagram(Item As IGanttItemInfo, Optional existingItemUniqueIdentifier As String = "") As String
    Function GetNewItem() As IGanttItemInfo

    ''' <summary>
    ''' Relates to IGanttItemInfo.HammockChildTasks, the list of tasks a hammock task spans.
    ''' </summary>
    ReadOnly Property HammockTasksAllowed As Boolean
End Interface
