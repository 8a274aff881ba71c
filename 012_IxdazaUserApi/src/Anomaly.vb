''' <summary>
''' One anomaly of an estimate: the task (its hexadecimal ID), the row of the task's minute and the
''' text shown to the user. Read from IEstimate.Anomalies, or built by a macro and handed to
''' IEstimate.DisplayAnomalies.
''' </summary>
Public Class Anomaly

    Public Sub New(taskHexID As String, row As Integer, text As String)
        _TaskHexID = taskHexID
        _Row = row
        _Text = text
    End Sub

    Private _TaskHexID As String
    Public ReadOnly Property TaskHexID As String
        Get
            Return _TaskHexID
        End Get
    End Property

    Private _Row As Integer
    Public ReadOnly Property Row As Integer
        Get
            Return _Row
        End Get
    End Property

    Private _Text As String
    Public ReadOnly Property Text As String
        Get
            Return _Text
        End Get
    End Property

End Class
