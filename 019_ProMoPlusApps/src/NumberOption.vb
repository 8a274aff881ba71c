''' <summary>
''' Number placement options, implicitly numbered 0 through 4 in declaration order.
''' </summary>
Public Enum NumberOption
  Number_Absolute
  Number_RelativeToPrefix
  Number_RelativeToNext1
  Number_RelativeToNext2
  Number_RelativeToSuffix
End Enum
