' Minimal implementations of the Gantt assignment interfaces, which the converter module fills
' when turning a GanttImage into API objects; the container starts with an empty, writable task
' list.
Imports Ixdaza.UserApi

Friend Class GanttTasksAssignationImpl
    Implements IGanttTasksAssignation

    Public Property Tasks As List(Of IGanttTaskAssignationImage) Implements IGanttTasksAssignation.Tasks

    Public Sub New()
        Tasks = New List(Of IGanttTaskAssignationImage)
    End Sub
End Class

Friend Class GanttTaskAssignationImageImpl
    Implements IGanttTaskAssignationImage

    Public Property Key As String Implements IGanttTaskAssignationImage.Key

    Public Property Percent As Double Implements IGanttTaskAssignationImage.Percent
    Public Property TaskID As String Implements IGanttTaskAssignationImage.TaskID
End Class
