Public Enum NomenclatureColorMarking
    ''' <summary>
    ''' AllColors is 0, the value an unset variable of this type holds.
    ''' </summary>
    AllColors = 0
    Yellow = 1
    Green = 2
    Blue = 3
    Pink = 4
    Orange = 5
    Purple = 6
    Red = 7
    ' Names the user API implementation (014) uses for these values.
    [None] = AllColors
    Knowledge = Yellow
    Volume = Green
    TestCondition = Blue
    Completion = Pink
    Management = Orange
    OptionalOption = Purple
    MandatoryOption = Red
End Enum
