Public Enum SheetKind
    ''' <summary>
    ''' Native is 0, the value an unset SheetKind holds.
    ''' </summary>
    Native = 0
    UserDefined = 1
    Free = 2
End Enum
