''' <summary>
''' Places a number absolutely (0) or relative to the prefix, either next part, or the suffix.
''' </summary>
Public Enum NumberOption
    Number_Absolute = 0
    Number_RelativeToPrefix
    Number_RelativeToNext1
    Number_RelativeToNext2
    Number_RelativeToSuffix
End Enum
