''' <summary>
''' Five estimate column views, numbered 0 to 4 in declaration order.
''' </summary>
Public Enum EstimateColumnsView
    General
    Minutes
    Nomenclatures
    Gantt
    [Wbs]
End Enum
