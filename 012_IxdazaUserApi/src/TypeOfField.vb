Public Enum TypeOfField
    ''' <summary>
    ''' Implicitly numbered 0 to 2. New members belong at the end so existing numbers stay the same.
    ''' </summary>
    TypeText
    TypeNumeric
    TypeDateTime
End Enum
