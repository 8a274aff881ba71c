' Lists export scopes as integers: whole database, filtered database, or selection.
Imports LorsaTro.Common
Public Enum EExportType
    EntireDB = 0
    FilteredDB = 1
    Selection = 2
End Enum
