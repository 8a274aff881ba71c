''' <summary>
''' Values are implicit. Reference is 0 and so is also the value of any unset variable.
''' </summary>
Public Enum DatabaseTreeKeyField
    Reference
    Family
    UserField
    Manufacturer
End Enum
