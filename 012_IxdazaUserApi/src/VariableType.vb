Public Enum VariableType
    ''' <summary>
    ''' Implicitly 0 to 2. New members belong at the end so existing numbers stay the same.
    ''' </summary>
    TypeString
    TypeNumeric
    TypeDate
End Enum
