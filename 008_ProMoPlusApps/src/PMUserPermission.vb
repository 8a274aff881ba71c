''' <summary>
''' Bit flags for user rights; All combines the four single bits into 15.
''' </summary>
<Flags>
Public Enum PMUserPermission
    None = 0
    OtherUsers = 1
    Projects = 2
    Filter = 4
    Balance = 8
    All = OtherUsers Or Balance Or Projects Or Filter
End Enum
