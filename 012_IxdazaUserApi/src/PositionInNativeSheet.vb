''' <summary>
''' Row positions in a native sheet, grouped by tens: 1 to 3 for the core estimate, 11 to 13 for the
''' overhead area, 21 to 23 for the option area, and 30 to 38 for the other names.
''' </summary>
Public Enum PositionInNativeSheet
    TopOfCoreEstimate = 1
    BottomOfCoreEstimate = 2
    TotalOfCoreEstimate = 3
    TopOfOverheadArea = 11
    BottomOfOverheadArea = 12
    TotalOfOverheadArea = 13
    TopOfOptionArea = 21
    BottomOfOptionArea = 22
    TotalOfOptionArea = 23
    ' Names the user API implementation (014) uses for these values.
    FirstHeader = 30
    BeforeStartCoreEstimate = 31
    StartCoreEstimate = 32
    AfterStartCoreEstimate = 33
    BeforeEndOverheadTask = 34
    EndOverheadTask = 35
    AfterEndOverheadTask = 36
    BeforeEndOptionalArea = 37
    EndOptionalArea = 38
End Enum
