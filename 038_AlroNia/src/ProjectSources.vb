''' <summary>
''' Where the project an estimate is linked to is managed: the number kept by
''' Estimate.StoreProjectInfo / GetProjectInfo (-1 = no linked project). InitializeMgmtBridge
''' picks the management bridge from it.
''' </summary>
Public Enum ProjectSources
    ''' <summary>A management database file (DatabaseManagement).</summary>
    SQLite_Database = 0
    ''' <summary>The ProMo project management (ProMoManagement).</summary>
    ProMo = 1
End Enum
