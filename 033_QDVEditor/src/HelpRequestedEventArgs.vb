''' <summary>
''' Event data that carries the F1 help keyword, set once in the constructor and then exposed
''' read-only.
''' </summary>
Friend Class HelpRequestedEventArgs
    Inherits EventArgs
    Private _F1Keyword As String
    Public ReadOnly Property F1Keyword As String
        Get
            Return _F1Keyword
        End Get
    End Property
    Public Sub New(f1Keyword As String)
        _F1Keyword = f1Keyword
    End Sub
End Class
