Public Enum SheetKind
    ''' <summary>
    ''' Native is 0, the value an unset SheetKind holds.
    ''' </summary>
    Native = 0
    UserDefined = 1
    Free = 2
    ' Names the user API implementation (014) uses for these values.
    Custom = UserDefined
    BuiltFromScratch = Free
End Enum
