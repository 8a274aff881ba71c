''' <summary>
''' Validation result kinds: type_error 0, type_information 1, type_warning 2, type_Variable 3.
''' </summary>
Public Enum PMValidationType
    type_error = 0
    type_information = 1
    type_warning = 2
    type_Variable = 3
End Enum
