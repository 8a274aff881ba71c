''' <summary>
''' Values 4 to 6 are the _OVH forms of 1 to 3.
''' </summary>
Public Enum NomenclatureMode
    TotalsOnly = 1
    UngroupedRows = 2
    GroupedRows = 3
    TotalsOnly_OVH = 4
    UngroupedRows_OVH = 5
    GroupedRows_OVH = 6
End Enum
