Public Enum TaskKind
    ''' <summary>
    ''' Implicitly numbered 0 to 3, so inserting a member renumbers those after it.
    ''' </summary>
    Root
    Branch
    Task
    Invalid
    ' Names the user API implementation (014) uses for these values.
    Minute = Task
    Deleted = Invalid
    Article = 4
End Enum
