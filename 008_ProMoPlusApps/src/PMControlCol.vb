''' <summary>
''' Selects a control collection: main-table controls (0) or multi-list controls (1).
''' </summary>
Public Enum PMControlCol
    PMProjectMainTableControls = 0
    PMProjectMultiListControls = 1
End Enum
