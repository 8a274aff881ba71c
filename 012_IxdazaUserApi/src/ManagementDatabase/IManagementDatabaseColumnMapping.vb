' A column mapping that adds a table to show and an identifier flag.
Namespace ManagementDatabase
Public Interface IManagementDatabaseColumnMapping
    Inherits IColumnMapping

    ReadOnly Property TableToShow As IManagementDatabaseCustomTable
    ReadOnly Property IsIdentifier As Boolean

End Interface
End Namespace
