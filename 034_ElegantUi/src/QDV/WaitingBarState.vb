' Mutable snapshot of one nested process; WaitingBar overwrites ProcessValue with the live
' progress when a newer process starts above it.
Namespace QDV
Friend Class WaitingBarState
    Public ProcessName As String
    Public ProcessValue As Integer
    Public ProcessMaxValue As Integer
    Public ProcessAutoProgress As Boolean
    Public Sub New(ByVal name As String, ByVal value As Integer, ByVal max As Integer, ByVal autoProgress As Boolean)
        ProcessName = name
        ProcessValue = value
        ProcessMaxValue = max
        ProcessAutoProgress = autoProgress
    End Sub
End Class
End Namespace
