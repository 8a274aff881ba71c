''' <summary>
''' Pairs a task with a quantity, both fixed at construction.
''' </summary>
Public Class ScenarioTaskItem
    Public ReadOnly Property Task As ITask

    Public ReadOnly Property Quantity As Double

    Public Sub New(task As ITask, quantity As Double)
        Me.Task = task
        Me.Quantity = quantity
    End Sub

End Class
