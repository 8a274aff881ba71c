Public Enum TypeOfField
    ''' <summary>
    ''' Implicitly numbered 0 to 2. New members belong at the end so existing numbers stay the same.
    ''' </summary>
    TypeText
    TypeNumeric
    TypeDateTime
    ' Names the user API implementation (014) uses for these values.
    TypeString = TypeText
    TypeNumber = TypeNumeric
    TypeDate = TypeDateTime
    Text = TypeText
    Numeric = TypeNumeric
    Real = TypeNumeric
    [Boolean] = 3
    Unknown = 4
    ' Management database columns (014 ManagementDatabaseTableColumn): a number column, and a column computed by a formula.
    NumericValue = TypeNumeric
    Formula = 5
    ' Names the outside interface (026) uses for these values.
    NumericType = TypeNumeric
    DateTimeType = TypeDateTime
End Enum
