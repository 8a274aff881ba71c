' The estimates table: each estimate GUID can have several versions, which are listed per GUID,
' read by GUID and version number, and extended with PushNewVersion. Estimates are created and
' deleted by GUID.
Imports System.Collections.Generic

Namespace ManagementDatabase
Public Interface IManagementDatabaseEstimateTable
    Inherits IManagementDatabaseTable

    ReadOnly Property Estimates As IEnumerable(Of IManagementDatabaseEstimate)

    ' estimates helpers
    Function GetAllEstimateGuids() As IEnumerable(Of String)

    Function GetEstimateVersions(ByVal estimateGuid As String) As IEnumerable(Of IManagementDatabaseEstimate)
    Function PushNewVersion(ByVal estimateGuid As String) As IManagementDatabaseEstimate

    Function CreateNewEstimate() As IManagementDatabaseEstimate
    Sub DeleteEstimate(ByVal estimateGuid As String)

    Function GetEstimate(ByVal estimateGuid As String, ByVal version As Integer) As IManagementDatabaseEstimate

End Interface
End Namespace
