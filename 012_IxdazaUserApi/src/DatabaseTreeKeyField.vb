''' <summary>
''' Values are implicit. Reference is 0 and so is also the value of any unset variable.
''' </summary>
Public Enum DatabaseTreeKeyField
    Reference
    Family
    UserField
    Manufacturer
    ' Names the user API implementation (014) uses for these values.
    Text = 4
    StartWith = 5
    Mask = 6
    Value = 7
End Enum
