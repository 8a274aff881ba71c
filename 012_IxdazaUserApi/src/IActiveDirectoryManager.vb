' Declares the contract for reading directory users and groups, converting between account names
' and SID strings, and testing group membership. Results come back as AccountManagement
' principals, string lists or a string-to-string dictionary. DomainSettings is the only input that
' picks a PrincipalContext explicitly.
Imports Ixdaza.CommonApi
Imports System.ComponentModel
Imports System.DirectoryServices.AccountManagement

#Region " Active Directory "

''' <summary>
''' Reads users and groups from the directory through the AccountManagement types. UserPrincipal,
''' GroupPrincipal and PrincipalContext, returned by several members, implement IDisposable.
''' </summary>
Public Interface IActiveDirectoryManager

    ''' <summary>
    ''' An AccountManagement ContextType value: Machine, Domain or ApplicationDirectory.
    ''' </summary>
    ReadOnly Property ContextType As ContextType

    ReadOnly Property CurrentUserNTName As String

    ReadOnly Property IsDomainAccessible As Boolean

    ''' <summary>
    ''' Hidden and obsolete. GetNTUser returns the directory's own UserPrincipal in place of this
    ''' info type.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)>
    <Obsolete("Use GetNTUser method instead.")>
    Function GetUserPrincipalInfo(samAccountName As String) As Ixdaza.CommonApi.UserPrincipalInfo

    Function FindNTUser(name As String) As UserPrincipal

    Function GetAccountNameFromSid(sid As String) As String

    ''' <summary>
    ''' This overload takes no flag; the other overload adds the Boolean offline-list choice.
    ''' </summary>
    Function GetCurrentUserNTGroups() As List(Of String)

    Function GetCurrentUserNTGroups(useOfflineListIfNeeded As Boolean) As List(Of String)

    ''' <summary>
    ''' The filter defaults to Nothing, so callers may omit it; unlike the List overloads, this
    ''' returns a Dictionary(Of String, String).
    ''' </summary>
    Function GetCurrentUserNTGroupsFiltered(Optional filter As List(Of String) = Nothing) As Dictionary(Of String, String)

    Function GetCurrentUserSid() As String

    Function GetNTGroup(samAccountName As String) As GroupPrincipal

    Function GetNTGroupFromSid(SID As String) As GroupPrincipal

    Function GetNTGroups() As List(Of String)

    Function GetNTGroupUsers(groupNames As List(Of String)) As List(Of UserPrincipal)

    Function GetNTUser(samAccountName As String) As UserPrincipal

    Function GetNTUserFromSid(sid As String) As UserPrincipal

    Function GetPrincipalContext(domainSettings As DomainSettings) As PrincipalContext

    Function GetSidFromLogin(login As String, userTypeIsNTGroup As Boolean) As String

    Function GetUserNTGroups(samAccountName As String) As List(Of String)

    ''' <summary>
    ''' Unlike the argument-free IsDomainAccessible property, this accepts explicit settings, which
    ''' default to Nothing.
    ''' </summary>
    Function CheckIsDomainAccessible(Optional domainSettings As DomainSettings = Nothing) As Boolean

    ''' <summary>
    ''' Takes an already resolved UserPrincipal and one group, whereas IsUserMemberOfNTGroups takes
    ''' an account name string and a list of group names.
    ''' </summary>
    Function IsUserMemberOfNTGroup(groupName As String, userPrincipal As UserPrincipal) As Boolean

    Function IsUserMemberOfNTGroups(samAccountName As String, NTGroupNames As List(Of String)) As Boolean

End Interface

#End Region
