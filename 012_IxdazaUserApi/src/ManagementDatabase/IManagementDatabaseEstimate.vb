' One estimate row with a read-only version number and letter, dates, number, title, prices,
' currency and path. It shadows the row's field access and display string with members of the same
' signatures.
Imports System

Namespace ManagementDatabase
Public Interface IManagementDatabaseEstimate
    Inherits IManagementDatabaseTableRow

    ReadOnly Property Version As Integer
    ReadOnly Property VersionLetter As String

    Property BoundDateTime As DateTime
    Property PostponedDateTime As DateTime

    Property EstimateNumber As String
    Property Title As String
    Property Price As Double
    Property EstimatedPrice As Double
    Property Currency As String

    Property FullPath As String

    Shadows Function GetFieldValue(ByVal columnName As String) As Object

    Shadows Sub SetFieldValue(ByVal columnName As String, ByVal newValue As Object)

    Shadows Function ToDisplayString() As String

End Interface
End Namespace
