''' <summary>
''' Variable info bound to one task fixed at construction; the other fields stay settable.
''' </summary>
Public Class WbsVariableInfo
    Public Property Name As String

    Public Property Type As VariableType

    Public ReadOnly Property Task As ITask

    Public Property Value As Object


    Public Sub New(task As ITask)
        Me.Task = task
    End Sub

End Class
