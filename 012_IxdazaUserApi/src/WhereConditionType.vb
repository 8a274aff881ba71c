''' <summary>
''' Starts at 1, so an unset zero value is not a member.
''' </summary>
Public Enum WhereConditionType
    Equal = 1
    Contains = 2
    StartsWith = 3
    EndsWith = 4
    Differs = 5
    ' Names the user API implementation (014) uses for these values.
    exactMatch = Equal
    containsMatch = Contains
    NotEqual = Differs
End Enum
