''' <summary>
''' Holds one shared directory helper that each public function creates lazily from the domain
''' settings given on the first call; later calls reuse it and ignore their own settings argument
''' until Dispose releases it and clears the field, after which the next call builds a fresh one.
''' The helper is created with an alternate temporary path. GetUserPrincipalInfo looks up an account
''' by SAM name, returns Nothing when none is found, and otherwise copies its identity and contact
''' fields into a UserPrincipalInfo before the Using block disposes the principal.
''' </summary>
Public Class clActiveDirectory

    Private Shared AD As LorsaTro.Common.ActiveDirectory = Nothing

    Public Shared Function GetCurrentUserNTGroups(ByVal domainSettings As LorsaTro.Common.DomainSettings) As List(Of String)
        If AD Is Nothing Then AD = GetActiveDir(domainSettings)
        Return AD.GetCurrentUserNTGroups(True)
    End Function

    Public Shared Function GetNTGroups(ByVal domainSettings As LorsaTro.Common.DomainSettings) As List(Of String)
        If AD Is Nothing Then AD = GetActiveDir(domainSettings)
        Return AD.GetNTGroups()
    End Function

    Public Shared Function GetUserPrincipalInfo(ByVal domainSettings As LorsaTro.Common.DomainSettings, ByVal samAccountName As String) As Ixdaza.CommonApi.UserPrincipalInfo
        If AD Is Nothing Then AD = GetActiveDir(domainSettings)
        Using usrPrincipal As DirectoryServices.AccountManagement.UserPrincipal = AD.GetNTUser(samAccountName)
            If usrPrincipal Is Nothing Then Return Nothing
            Return New Ixdaza.CommonApi.UserPrincipalInfo With {
                .Description = usrPrincipal.Description,
                .DisplayName = usrPrincipal.DisplayName,
                .EmailAddress = usrPrincipal.EmailAddress,
                .EmployeeId = usrPrincipal.EmployeeId,
                .Enabled = usrPrincipal.Enabled,
                .GivenName = usrPrincipal.GivenName,
                .MiddleName = usrPrincipal.MiddleName,
                .Name = usrPrincipal.Name,
                .SamAccountName = usrPrincipal.SamAccountName,
                .Surname = usrPrincipal.Surname,
                .UserPrincipalName = usrPrincipal.UserPrincipalName,
                .VoiceTelephoneNumber = usrPrincipal.VoiceTelephoneNumber
            }
        End Using
    End Function
    Public Shared Sub Dispose()
        If AD IsNot Nothing Then AD.Dispose()
        AD = Nothing
    End Sub

    Private Shared Function GetActiveDir(ByVal domainSettings As LorsaTro.Common.DomainSettings) As LorsaTro.Common.ActiveDirectory
        Return New LorsaTro.Common.ActiveDirectory(LorsaTro.Common.CommonUtility.GetAlternateTempPath(), True, domainSettings)
    End Function

End Class
