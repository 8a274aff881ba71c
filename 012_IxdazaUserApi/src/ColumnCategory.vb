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
    ' Names the user API implementation (014) uses for these values.
    ForBuilt_in = NativeField
    System = NativeField
    ForUserValues = FreeField
    Custom = FreeField
    BoQ = MaterialSetOfFields
    BuildingBlock = WorkforceSetOfFields
    Timeframe = PlannerSetOfFields
    [None] = Unknown
    Wbs = 6
End Enum
