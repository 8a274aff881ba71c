''' <summary>
''' Bit flags for list rights; All combines the six single bits into 63.
''' </summary>
<Flags>
Public Enum PMListPermission
    None = 0
    OrganizeStructure = 1
    Create = 2
    Update = 4
    Remove = 8
    AssignCategory = 16
    Export = 32
    All = OrganizeStructure Or Create Or Update Or Remove Or AssignCategory Or Export
End Enum
