''' <summary>
''' Five zoom choices. ActualSize is first, so it is the default zero value.
''' </summary>
Friend Enum ZoomMode
    ActualSize
    FullPage
    PageWidth
    TwoPages
    Custom
End Enum
