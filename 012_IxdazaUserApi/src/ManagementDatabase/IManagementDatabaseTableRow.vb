' A table row keyed by GUID and parent row GUID, with a dirty flag, field access by column name,
' Save and a display string.
Namespace ManagementDatabase
Public Interface IManagementDatabaseTableRow

    ReadOnly Property Table As IManagementDatabaseTable
    ReadOnly Property Guid As String
    ReadOnly Property ParentRowGuid As String
    ReadOnly Property IsDirty As Boolean

    Sub Save()

    Function GetFieldValue(ByVal columnName As String) As Object

    Sub SetFieldValue(ByVal columnName As String, ByVal newValue As Object)

    Function ToDisplayString() As String

End Interface
End Namespace
