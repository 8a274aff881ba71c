Namespace QDV

    ''' <summary>
    ''' Something that shows a one-line progress status while long work runs (the main window
    ''' shows it in its status bar).
    ''' </summary>
    Public Interface IProgressStatus
        WriteOnly Property ProgressStatus As String
    End Interface

End Namespace
