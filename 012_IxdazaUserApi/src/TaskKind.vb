Public Enum TaskKind
    ''' <summary>
    ''' Implicitly numbered 0 to 3, so inserting a member renumbers those after it.
    ''' </summary>
    Root
    Branch
    Task
    Invalid
End Enum
