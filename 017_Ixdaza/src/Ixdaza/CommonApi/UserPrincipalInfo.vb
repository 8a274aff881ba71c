' Carries descriptive data about one user account (names, account identifiers, contact details and
' an enabled state) as settable properties with no behaviour.
Namespace Ixdaza.CommonApi
    Public Class UserPrincipalInfo

        Public Property Description As String
        Public Property DisplayName As String
        Public ReadOnly Property DistinguishedName As String
        Public Property Name As String
        Public Property SamAccountName As String
        Public Property UserPrincipalName As String
        ''' <summary>
        ''' Nullable: Nothing when the enabled state is unknown, else True or False.
        ''' </summary>
        Public Property Enabled As Boolean?

        Public Property EmailAddress As String
        Public Property EmployeeId As String
        Public Property GivenName As String
        Public Property MiddleName As String
        Public Property Surname As String
        Public Property VoiceTelephoneNumber As String
    End Class
End Namespace
