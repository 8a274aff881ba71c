Public Enum PositionInNativeSheet
    TopOfCoreEstimate = 1
    BottomOfCoreEstimate = 2
    TotalOfCoreEstimate = 3
    ''' <summary>
    ''' Each area uses its own block of ten, with top, bottom and total ending in 1, 2 and 3.
    ''' </summary>
    TopOfOverheadArea = 11
    BottomOfOverheadArea = 12
    TotalOfOverheadArea = 13
    TopOfOptionArea = 21
    BottomOfOptionArea = 22
    TotalOfOptionArea = 23
End Enum
