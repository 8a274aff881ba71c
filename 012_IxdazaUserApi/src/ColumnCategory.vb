''' <summary>
''' Values are implicit, so an unset variable holds FreeField rather than Unknown. Inserting a
''' member renumbers every member after it.
''' </summary>
Public Enum ColumnCategory
    FreeField
    NativeField
    MaterialSetOfFields
    WorkforceSetOfFields
    PlannerSetOfFields
    Unknown
End Enum
