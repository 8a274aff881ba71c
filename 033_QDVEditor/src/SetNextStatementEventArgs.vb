''' <summary>
''' Event data pairing an original line number with a target line number.
''' </summary>
Friend Class SetNextStatementEventArgs
    Inherits EventArgs

    Public Property OriginalLine As Integer

    Public Property TargetLine As Integer

End Class
