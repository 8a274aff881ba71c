''' <summary>
''' TypeString is 0, the value of an unset variable.
''' </summary>
Public Enum GlobalVariableType
    TypeString
    TypeNumeric
    TypeDate
    ' Names the outside interface (026) uses for these values.
    Text = TypeString
    Numeric = TypeNumeric
    [Date] = TypeDate
End Enum

''' <summary>
''' The members are bracketed because ReadOnly and WriteOnly are Visual Basic keywords.
''' </summary>
Public Enum GlobalVariableAccess
    [ReadOnly]
    [WriteOnly]
    ReadWrite
End Enum
