''' <summary>
''' Declares the contract for working with versioned project records in a management database.
''' Initialize takes the database setting and either stored-user or explicit login credentials, and
''' CloseConnection ends the connection. Between those calls, records are addressed by project Guid
''' and integer version: field values can be read (all fields or a named subset) and written, a file
''' can be linked or unlinked, and a version range can be purged.
''' </summary>
Public Interface IManagementBridge

    Sub Initialize(databaseManagement As String, useUserStoredCredentials As Boolean, login As String, psw As String)
    Function GetProjectColumns(projectTableLinkColumnID As String) As Dictionary(Of String, QDAPI.ColumnDefiner)
    Sub UpdateProject(values As Dictionary(Of String, Object), projectID As Guid, projectVersion As Integer)
    Function GetProjectVersions(projectID As Guid) As List(Of Integer)
    Overloads Function GetProjectData(projectID As Guid, projectVersion As Integer) As Dictionary(Of String, Object)
    Overloads Function GetProjectData(projectID As Guid, projectVersion As Integer, fields As List(Of String)) As Dictionary(Of String, Object)
    Sub CloseConnection()
    Sub AssignProject(projectID As Guid, fileName As String)
    Sub UnAssignProject(projectID As Guid)
    Sub PurgeProjectHistory(projectID As Guid, minVersionToDelete As Integer, maxVersionToDelete As Integer)

    ReadOnly Property IsProMoPlus As Boolean

End Interface
