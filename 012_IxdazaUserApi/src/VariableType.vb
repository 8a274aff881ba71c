Public Enum VariableType
    ''' <summary>
    ''' Implicitly 0 to 2. New members belong at the end so existing numbers stay the same.
    ''' </summary>
    TypeString
    TypeNumeric
    TypeDate
    ' Names the user API implementation (014) uses for these values.
    CommentZone = TypeString
    ValueZone = TypeNumeric
    DateZone = TypeDate
End Enum
