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
End Enum
