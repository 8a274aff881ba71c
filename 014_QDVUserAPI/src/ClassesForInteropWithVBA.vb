' Exposes estimate sharing and directory lookups to outside callers, such as macros, by wrapping
' internal QDAPI and LorsaTro objects behind Ixdaza.UserApi interfaces. clQDVSharing takes the
' current estimate from a QDVEstimate and sends each sharing request to the estimate's sharing
' service, turning failures into API exceptions or a global error message. QDVAPIFunctions passes
' Active Directory queries to a LorsaTro ActiveDirectory instance and native-worksheet queries to
' a WorksheetManager. Its nested types and enums mirror the Ixdaza.UserApi ones, and its obsolete
' members convert values between the two sets before and after delegating.
Imports QDAPI.Common
Imports LorsaTro.Common
Imports SpreadsheetGear
Imports System.DirectoryServices.AccountManagement
Imports Ixdaza.CommonApi
Imports SpreadsheetGear.Windows.Forms
Imports Ixdaza.UserApi
Imports Ixdaza.UserApi.Attributes
Imports LorsaTro.Data
Imports MelneRia

'            +++++++++++++++++++++++++++++++++++++++++++
'            +                                         +
'            +       CLASSES USED FOR INTEROP          +
'            +                                         +
'            +++++++++++++++++++++++++++++++++++++++++++

<Obsolete("Use Qdv.UserApi.ISharing instead.")>
Public Class clQDVSharing
    Implements Ixdaza.UserApi.ISharing, ILegacyQDVSharing

    ''' <summary>
    ''' Captured once in the constructor and used by every member. The sharing operations reach the
    ''' sharing service through its _InterfaceFrmEstimate.Sharing each time they are called, so that
    ''' service is looked up per call and not cached.
    ''' </summary>
    Dim underlyingEstimate As QDAPI.Estimate

    ''' <summary>
    ''' Reads CurrentEstimate at construction time only, so a later change of the calling
    ''' QDVEstimate's current estimate does not reach this instance.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IEstimate.Sharing instead.")>
    Public Sub New(ByRef CallingQDVEstimate As QDVEstimate)
        underlyingEstimate = CallingQDVEstimate.CurrentEstimate
    End Sub

    ''' <summary>
    ''' Maps the API filter to the internal selection, asks the estimate for its user records, and
    ''' copies five fields of each record into a new UserInformation. If the filter is not
    ''' recognised, it falls back to all levels. On any exception, it records an error message and
    ''' returns Nothing instead of throwing, so callers must check for Nothing.
    ''' </summary>
    Private Function GetFullInformationForAllUsers(WhichInformation As Ixdaza.UserApi.UserInformationFilter) As List(Of Ixdaza.UserApi.UserInformation) Implements Ixdaza.UserApi.ISharing.GetFullInformationForAllUsers
        Dim NewWhichInfo As QDAPI.Estimate.UserInfoSelection
        Select Case WhichInformation
            Case Ixdaza.UserApi.UserInformationFilter.AllLevels
                NewWhichInfo = QDAPI.Estimate.UserInfoSelection.AllLevels
            Case Ixdaza.UserApi.UserInformationFilter.CurrentAndAllChildLevels
                NewWhichInfo = QDAPI.Estimate.UserInfoSelection.CurrentAndAllChildLevels
            Case Ixdaza.UserApi.UserInformationFilter.CurrentAndParentLevels
                NewWhichInfo = QDAPI.Estimate.UserInfoSelection.CurrentAndParentLevels
            Case Ixdaza.UserApi.UserInformationFilter.CurrentLevelOnly
                NewWhichInfo = QDAPI.Estimate.UserInfoSelection.CurrentLevelOnly
            ' Any value outside the four named filters, for example an integer cast to the enum,
            ' is treated as AllLevels rather than rejected.
            Case Else
                NewWhichInfo = QDAPI.Estimate.UserInfoSelection.AllLevels
        End Select

        Try
            Dim AllInfo = underlyingEstimate.GetUserInfo(NewWhichInfo)

            Dim listOfUsers = New List(Of Ixdaza.UserApi.UserInformation)
            ' Builds a new list of the same length and order as the internal result. An empty
            ' internal result gives an empty list, not Nothing.
            For Each FullUser In AllInfo
                Dim UserForAPI = New Ixdaza.UserApi.UserInformation()
                UserForAPI.UserName = FullUser.UserName
                UserForAPI.SavingPath = FullUser.UserPath
                UserForAPI.LastMergedAt = FullUser.LastMerged
                UserForAPI.LastSharedAt = FullUser.LastShared
                UserForAPI.IsProtectedByDefault = FullUser.IsProtected
                listOfUsers.Add(UserForAPI)
            Next

            Return listOfUsers
        Catch ex As Exception
            ' The resource text and the exception message are joined with two line breaks, so the
            ' user sees the generic explanation first and the technical detail after a blank line.
            SetGlobalErrorMessageIfEmpty("GetFullInformationForAllUsers", My.Resources.CannotGetUserInfo & vbCrLf & vbCrLf &
                                            ex.Message, -1)

            ' Nothing here means failure. The legacy overload below passes it through unchanged.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates one child estimate for a single owner by wrapping the owner in a one-item list for
    ''' the batch API and looking only at the first result. A missing sharing service raises
    ''' InvalidOperationException before anything else runs.
    ''' </summary>
    Public Sub CreateChildEstimate(owner As String, sharingOptions As Ixdaza.CommonApi.Sharing.TaskSharingOptions, plannerOptions As Ixdaza.CommonApi.Sharing.PlannerSharingOptions, outputFolder As String) Implements Ixdaza.UserApi.ISharing.CreateChildEstimate
        Dim sharing As QDAPI.Sharing.IEstimateSharing = underlyingEstimate._InterfaceFrmEstimate.Sharing
        If (sharing Is Nothing) Then
            Throw New InvalidOperationException("Cannot use the sharing functionality currently.")
        End If

        Try
            Dim owners As New List(Of String) From {owner}
            ' FirstOrDefault yields Nothing when the batch returns no results. That case is
            ' treated as success because the check below needs a non-null result before it throws.
            Dim result As QDAPI.Sharing.CreateChildEstimateResult = sharing.CreateChildEstimates(owners, sharingOptions, plannerOptions, outputFolder, True).FirstOrDefault()

            ' An error ID other than _NONE becomes an IxdazaApiException carrying the result's
            ' message and ID, so the caller sees the batch failure as an exception.
            If (result IsNot Nothing AndAlso result.ErrorID <> Ixdaza.UserApi.ErrorIDs._NONE) Then
                Throw New Ixdaza.UserApi.IxdazaApiException(result.Message, result.ErrorID)
            End If
        Finally
            ' Runs on success, on the exception thrown above, and on any exception from the
            ' sharing call, so silent messages queued during the operation are always cleared
            ' before control returns.
            QDAPI.Common.EmptySilentMessageStack()
        End Try
    End Sub

    ''' <summary>
    ''' Imports a child estimate file into this estimate after converting the synchronisation mode
    ''' to the internal enum. The sharing call fills mustCancel and errorMessage through its
    ''' by-reference parameters.
    ''' </summary>
    Public Sub ImportSharedEstimate(childEstimateFile As String, syncMode As Ixdaza.UserApi.SharingUniqueFieldsSynchroMode, importOptions As Ixdaza.CommonApi.Sharing.ChildEstimateImportOptions) Implements Ixdaza.UserApi.ISharing.ImportSharedEstimate
        Dim sharing As QDAPI.Sharing.IEstimateSharing = underlyingEstimate._InterfaceFrmEstimate.Sharing
        If (sharing Is Nothing) Then
            Throw New InvalidOperationException("Cannot use the sharing functionality currently.")
        End If

        Try
            Dim mustCancel As Boolean = False
            Dim errorMessage As String = Nothing

            ' Each of the three API modes has exactly one internal counterpart: DoNotSynchronize
            ' goes to NoSynchro, Synchronize to Synchro, and Alerts to SynchroWithAlerts.
            Dim syncModeConverted As QDAPI.Estimate.ESynchroMode
            Select Case syncMode
                Case Ixdaza.UserApi.SharingUniqueFieldsSynchroMode.DoNotSynchronize
                    syncModeConverted = QDAPI.Estimate.ESynchroMode.NoSynchro
                Case Ixdaza.UserApi.SharingUniqueFieldsSynchroMode.Synchronize
                    syncModeConverted = QDAPI.Estimate.ESynchroMode.Synchro
                Case Ixdaza.UserApi.SharingUniqueFieldsSynchroMode.Alerts
                    syncModeConverted = QDAPI.Estimate.ESynchroMode.SynchroWithAlerts
            End Select

            ' Nothing and True are passed positionally, so check the IEstimateSharing signature
            ' before reordering or adding arguments.
            sharing.ImportSharedEstimate(childEstimateFile, syncModeConverted, importOptions, Nothing, True, mustCancel, errorMessage)
        Finally
            QDAPI.Common.EmptySilentMessageStack()
        End Try
    End Sub

    ''' <summary>
    ''' Writes a file destined for the parent estimate from the underlying estimate. The called
    ''' method's name marks it as the variant that reports problems through exceptions, which reach
    ''' the caller after the Finally block has run.
    ''' </summary>
    Public Sub CreateFileForParentEstimate(parentFileName As String) Implements Ixdaza.UserApi.ISharing.CreateFileForParentEstimate
        Dim sharing As QDAPI.Sharing.IEstimateSharing = underlyingEstimate._InterfaceFrmEstimate.Sharing
        If (sharing Is Nothing) Then
            Throw New InvalidOperationException("Cannot use the sharing functionality currently.")
        End If

        Try
            sharing.CreateFileForParentWithExceptions(underlyingEstimate, parentFileName, False, True)
        Finally
            ' Same clean-up as in the other sharing operations; it runs whether or not the file
            ' was written.
            QDAPI.Common.EmptySilentMessageStack()
        End Try
    End Sub


    ''' <summary>
    ''' Field-for-field copy of Ixdaza.UserApi.UserInformation, kept so the legacy
    ''' GetFullInformationForAllUsers can return its own type. ConvertToLegacyApi fills it.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.UserInformation instead.")>
    Public Structure UserInformation
        Public UserName As String
        Public SavingPath As String
        Public LastMergedAt As Date
        Public LastSharedAt As Date
        Public IsProtectedByDefault As Boolean
    End Structure

    ''' <summary>
    ''' Member names match the UserInformationFilter members handled above, which lets the legacy
    ''' overload convert by name. Renaming a member here would break that mapping.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.UserInformationFilter instead.")>
    Public Enum WhichUserInformation
        AllLevels = 0
        CurrentLevelOnly = 1
        CurrentAndParentLevels = 2
        CurrentAndAllChildLevels = 3
    End Enum

    ''' <summary>
    ''' Converts the legacy filter, calls the interface overload (chosen by its parameter type), and
    ''' converts each returned entry into the nested structure, keeping the order.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.ISharing.GetFullInformationForAllUsers instead.")>
    Public Function GetFullInformationForAllUsers(WhichInformation As WhichUserInformation) As List(Of UserInformation) Implements ILegacyQDVSharing.GetFullInformationForAllUsers
        Dim UserApiResult As List(Of Ixdaza.UserApi.UserInformation) = GetFullInformationForAllUsers(Converter.ConvertEnumByName(Of Ixdaza.UserApi.UserInformationFilter)(WhichInformation))
        ' Passes the failure signal from the interface overload through unchanged, so an error
        ' message has already been recorded when Nothing comes back.
        If UserApiResult Is Nothing Then Return Nothing

        Dim ConvertedResult As New List(Of UserInformation)
        For Each UserInfo In UserApiResult
            ConvertedResult.Add(ConvertToLegacyApi(UserInfo))
        Next
        Return ConvertedResult
    End Function

    ''' <summary>
    ''' Copies all five fields one to one. Because UserInformation is a structure, the result is an
    ''' independent value.
    ''' </summary>
    Private Shared Function ConvertToLegacyApi(sourceData As Ixdaza.UserApi.UserInformation) As UserInformation
        Return New UserInformation With {
            .LastMergedAt = sourceData.LastMergedAt,
            .LastSharedAt = sourceData.LastSharedAt,
            .SavingPath = sourceData.SavingPath,
            .UserName = sourceData.UserName,
            .IsProtectedByDefault = sourceData.IsProtectedByDefault
        }
    End Function

End Class

''' <summary>
''' Passes each IActiveDirectoryManager member to a LorsaTro ActiveDirectory instance or to its
''' shared methods, and legacy worksheet calls to a WorksheetManager. For most directory lookups,
''' DomainNotAccessibleException is turned into a QdvApiException with the cannot-access-domain
''' error ID. The nested types and enums are obsolete mirrors of Ixdaza.UserApi types.
''' </summary>
<Obsolete("Removed.")>
Public Class QDVAPIFunctions
    Implements Ixdaza.UserApi.IActiveDirectoryManager

    Implements ILegacyQDVAPIFunctions

    ''' <summary>
    ''' Supplies the domain settings for GetUserPrincipalInfo and for building directoryService.
    ''' Both constructors set it.
    ''' </summary>
    Private MyAPI As QDAPI.Common

    ''' <summary>
    ''' Created only by the Friend constructor, and only when the API usage is not WebDispatcher.
    ''' Every instance member that calls it relies on one of those two conditions having been met.
    ''' </summary>
    Private directoryService As ActiveDirectory

    ''' <summary>
    ''' Created inline for every instance, whichever constructor runs. The legacy worksheet methods
    ''' pass their work to it.
    ''' </summary>
    Private worksheetMgr As New WorksheetManager

    ''' <summary>
    ''' Builds the directory service from an alternate temp path and the API's domain settings. The
    ''' WebDispatcher check means that in dispatcher mode only the shared directory methods of this
    ''' class have an object to work with.
    ''' </summary>
    Friend Sub New(MyAPI As QDAPI.Common)
        Me.MyAPI = MyAPI
        If QDAPI.Common.UsageOfAPI <> QDAPI.Common.Usage.WebDispatcher Then
            directoryService = New LorsaTro.Common.ActiveDirectory(LorsaTro.Common.CommonUtility.GetAlternateTempPath(), True, MyAPI.CommonSettings.DomainSettings)
        End If
    End Sub

    ''' <summary>
    ''' The three properties read straight through to directoryService, with no exception
    ''' translation.
    ''' </summary>
    Public ReadOnly Property ContextType As ContextType Implements IActiveDirectoryManager.ContextType
        Get
            Return directoryService.ContextType
        End Get
    End Property

    Public ReadOnly Property CurrentUserNTName As String Implements IActiveDirectoryManager.CurrentUserNTName
        Get
            Return directoryService.CurrentUserNTName
        End Get
    End Property

    Public ReadOnly Property IsDomainAccessible As Boolean Implements IActiveDirectoryManager.IsDomainAccessible
        Get
            Return directoryService.IsDomainAccessible
        End Get
    End Property


    ''' <summary>
    ''' Hidden from IntelliSense and marked obsolete. It uses clActiveDirectory with the stored
    ''' domain settings rather than directoryService, so it does not depend on which constructor
    ''' ran.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), Obsolete("Use GetNTUser method instead.")>
    Public Function GetUserPrincipalInfo(samAccountName As String) As UserPrincipalInfo Implements ILegacyQDVAPIFunctions.GetUserPrincipalInfo
        Return clActiveDirectory.GetUserPrincipalInfo(MyAPI.CommonSettings.DomainSettings, samAccountName)
    End Function

    ''' <summary>
    ''' Private implementation of the interface member. It calls the public method so both routes
    ''' behave the same.
    ''' </summary>
    Private Function GetUserPrincipalInfoImplementedForInterface(samAccountName As String) As UserPrincipalInfo Implements IActiveDirectoryManager.GetUserPrincipalInfo
        Return GetUserPrincipalInfo(samAccountName)
    End Function

    Public Function FindNTUser(name As String) As UserPrincipal Implements IActiveDirectoryManager.FindNTUser
        Return directoryService.FindNTUser(name)
    End Function

    ''' <summary>
    ''' Calls a shared ActiveDirectory method, so it works even when directoryService was never
    ''' created.
    ''' </summary>
    Public Function GetAccountNameFromSid(sid As String) As String Implements IActiveDirectoryManager.GetAccountNameFromSid
        Return ActiveDirectory.GetAccountNameFromSID(sid)
    End Function

    ''' <summary>
    ''' Only DomainNotAccessibleException is translated, with the original kept as the inner
    ''' exception. Any other exception from the directory service propagates as is.
    ''' </summary>
    Public Function GetCurrentUserNTGroups() As List(Of String) Implements IActiveDirectoryManager.GetCurrentUserNTGroups
        Try
            Return directoryService.GetCurrentUserNTGroups()
        Catch ex As DomainNotAccessibleException
            Throw New QdvApiException("Domain is not accessible.", ErrorIDs._ACTIVE_DIRECTORY_CANNOT_ACCESS_DOMAIN, ex)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the parameterless overload, this one does not translate DomainNotAccessibleException,
    ''' so callers see the LorsaTro exception type directly.
    ''' </summary>
    Public Function GetCurrentUserNTGroups(useOfflineListIfNeeded As Boolean) As List(Of String) Implements IActiveDirectoryManager.GetCurrentUserNTGroups
        Return directoryService.GetCurrentUserNTGroups(useOfflineListIfNeeded)
    End Function

    ''' <summary>
    ''' Passes the optional filter, which may be Nothing, straight to GetCurrentUserNTGroups2. The
    ''' dictionary comes back as that method builds it.
    ''' </summary>
    Public Function GetCurrentUserNTGroupsFiltered(Optional filter As List(Of String) = Nothing) As Dictionary(Of String, String) Implements IActiveDirectoryManager.GetCurrentUserNTGroupsFiltered
        Return directoryService.GetCurrentUserNTGroups2(filter)
    End Function

    Public Function GetCurrentUserSid() As String Implements IActiveDirectoryManager.GetCurrentUserSid
        Return directoryService.GetCurrentUserSID()
    End Function

    Public Function GetNTGroup(samAccountName As String) As GroupPrincipal Implements IActiveDirectoryManager.GetNTGroup
        Try
            Return directoryService.GetNTGroup(samAccountName)
        Catch ex As DomainNotAccessibleException
            Throw New QdvApiException("Domain is not accessible.", ErrorIDs._ACTIVE_DIRECTORY_CANNOT_ACCESS_DOMAIN, ex)
        End Try
    End Function

    Public Function GetNTGroupFromSid(SID As String) As GroupPrincipal Implements IActiveDirectoryManager.GetNTGroupFromSid
        Try
            Return directoryService.GetNTGroupFromSID(SID)
        Catch ex As DomainNotAccessibleException
            Throw New QdvApiException("Domain is not accessible.", ErrorIDs._ACTIVE_DIRECTORY_CANNOT_ACCESS_DOMAIN, ex)
        End Try
    End Function

    Public Function GetNTGroups() As List(Of String) Implements IActiveDirectoryManager.GetNTGroups
        Try
            Return directoryService.GetNTGroups()
        Catch ex As DomainNotAccessibleException
            Throw New QdvApiException("Domain is not accessible.", ErrorIDs._ACTIVE_DIRECTORY_CANNOT_ACCESS_DOMAIN, ex)
        End Try
    End Function

    Public Function GetNTGroupUsers(groupNames As List(Of String)) As List(Of UserPrincipal) Implements IActiveDirectoryManager.GetNTGroupUsers
        Try
            Return directoryService.GetNTGroupUsers(groupNames.ToArray, False)
        Catch ex As DomainNotAccessibleException
            Throw New QdvApiException("Domain is not accessible.", ErrorIDs._ACTIVE_DIRECTORY_CANNOT_ACCESS_DOMAIN, ex)
        End Try
    End Function

    Public Function GetNTUser(samAccountName As String) As UserPrincipal Implements IActiveDirectoryManager.GetNTUser
        Try
            Return directoryService.GetNTUser(samAccountName)
        Catch ex As DomainNotAccessibleException
            Throw New QdvApiException("Domain is not accessible.", ErrorIDs._ACTIVE_DIRECTORY_CANNOT_ACCESS_DOMAIN, ex)
        End Try
    End Function

    Public Function GetNTUserFromSid(sid As String) As UserPrincipal Implements IActiveDirectoryManager.GetNTUserFromSid
        Try
            Return directoryService.GetNTUserFromSID(sid)
        Catch ex As DomainNotAccessibleException
            Throw New QdvApiException("Domain is not accessible.", ErrorIDs._ACTIVE_DIRECTORY_CANNOT_ACCESS_DOMAIN, ex)
        End Try
    End Function

    ''' <summary>
    ''' Works without directoryService. A Nothing argument is passed on as Nothing so the shared
    ''' method applies its own default. Otherwise the settings are converted, with their text fields
    ''' encrypted, before use.
    ''' </summary>
    Public Function GetPrincipalContext(domainSettings As Ixdaza.CommonApi.DomainSettings) As System.DirectoryServices.AccountManagement.PrincipalContext Implements IActiveDirectoryManager.GetPrincipalContext
        Dim modifiedDomainSettings As LorsaTro.Common.DomainSettings = Nothing
        If Not domainSettings Is Nothing Then
            modifiedDomainSettings = ConvertToInternal(domainSettings)
        End If
        Return ActiveDirectory.GetPrincipalContext(modifiedDomainSettings)
    End Function

    Public Function GetSidFromLogin(login As String, userTypeIsNTGroup As Boolean) As String Implements IActiveDirectoryManager.GetSidFromLogin
        ' The Boolean is turned into the integer type code the directory service expects: 2 when
        ' the login names an NT group, otherwise 0.
        Dim ntType As Integer = 0
        If userTypeIsNTGroup Then
            ntType = 2
        End If
        Return directoryService.GetSIDFromLogin(login, ntType)
    End Function

    Public Function GetUserNTGroups(samAccountName As String) As List(Of String) Implements IActiveDirectoryManager.GetUserNTGroups
        Try
            Return directoryService.GetUserNTGroups(samAccountName)
        Catch ex As DomainNotAccessibleException
            Throw New QdvApiException("Domain is not accessible.", ErrorIDs._ACTIVE_DIRECTORY_CANNOT_ACCESS_DOMAIN, ex)
        End Try
    End Function

    ''' <summary>
    ''' Same null-or-convert pattern as GetPrincipalContext. It calls a shared method, so it needs
    ''' no directoryService instance.
    ''' </summary>
    Public Function CheckIsDomainAccessible(Optional domainSettings As Ixdaza.CommonApi.DomainSettings = Nothing) As Boolean Implements IActiveDirectoryManager.CheckIsDomainAccessible
        Dim modifiedDomainSettings As LorsaTro.Common.DomainSettings = Nothing
        If Not domainSettings Is Nothing Then
            modifiedDomainSettings = ConvertToInternal(domainSettings)
        End If
        Return ActiveDirectory.CheckIsDomainAccessible(modifiedDomainSettings)
    End Function

    Public Function IsUserMemberOfNTGroup(groupName As String, userPrincipal As System.DirectoryServices.AccountManagement.UserPrincipal) As Boolean Implements IActiveDirectoryManager.IsUserMemberOfNTGroup
        Return directoryService.IsUserMemberOfGroup(groupName, userPrincipal)
    End Function

    ''' <summary>
    ''' Converts the group list to an array. A Nothing list would fail at ToArray before the
    ''' directory service is reached, and the same holds for GetNTGroupUsers.
    ''' </summary>
    Public Function IsUserMemberOfNTGroups(samAccountName As String, NTGroupNames As List(Of String)) As Boolean Implements IActiveDirectoryManager.IsUserMemberOfNTGroups
        Return directoryService.IsUserMemberOfNTGroupsByGroupName(samAccountName, NTGroupNames.ToArray)
    End Function

    ''' <summary>
    ''' Builds the internal settings object. The five text values are encrypted with
    ''' Crypto.EncryptData, while ContextType, DefaultSettings and Version are copied as they are.
    ''' ContextOptions is encrypted as its ToString form, which for an enum is the member name or
    ''' names.
    ''' </summary>
    Private Shared Function ConvertToInternal(userApiDomainSettings As Ixdaza.CommonApi.DomainSettings) As LorsaTro.Common.DomainSettings
        Return New LorsaTro.Common.DomainSettings With {
            .ContainerName = LorsaTro.Common.Crypto.EncryptData(ToStr(userApiDomainSettings.ContainerName)),
            .ContextOptions = LorsaTro.Common.Crypto.EncryptData(userApiDomainSettings.ContextOptions.ToString()),
            .ContextType = userApiDomainSettings.ContextType,
            .DefaultSettings = userApiDomainSettings.DefaultSettings,
            .DomainName = LorsaTro.Common.Crypto.EncryptData(ToStr(userApiDomainSettings.DomainName)),
            .Password = LorsaTro.Common.Crypto.EncryptData(ToStr(userApiDomainSettings.Password)),
            .UserName = LorsaTro.Common.Crypto.EncryptData(ToStr(userApiDomainSettings.UserName)),
            .Version = userApiDomainSettings.Version
        }
    End Function

    ''' <summary>
    ''' Turns Nothing into an empty string so that EncryptData always receives a string. Any other
    ''' object gives its ToString result.
    ''' </summary>
    Private Shared Function ToStr(obj As Object) As String
        If obj Is Nothing Then
            Return ""
        Else
            Return obj.ToString()
        End If
    End Function

    ''' <summary>
    ''' Unlike the Friend constructor, it sets only MyAPI, from the single shared API instance.
    ''' directoryService stays Nothing, so members that call it need an instance built the other
    ''' way.
    ''' </summary>
    Public Sub New()
        MyAPI = QDAPI.Common.SingleAPI()
    End Sub

    ''' <summary>
    ''' Holds one named variable of numeric, text or date type, together with its type, permissions
    ''' and edit flag. Each public setter marks the object as changed when the new value differs.
    ''' </summary>
    <Obsolete("")>
    Public Class GlobalVariable

        ''' <summary>
        ''' Set to True by any setter that receives a different value. No setter here resets it to
        ''' False.
        ''' </summary>
        Friend HasBeenChanged As Boolean
        Friend TheVariableName As String
        Friend TheVariableText As String
        Friend TheVariableNumber As Double
        Friend TheVariableDate As Date
        Friend TheVariableType As TypeOfVar
        Friend TheVariablePermissions As Permissions
        ''' <summary>
        ''' Exposed only through the read-only EditAllowed property, so it can be changed only from
        ''' inside the assembly.
        ''' </summary>
        Friend TheEditAllowed As CanEdit

        Public Enum CanEdit
            Can_Edit
            Cannot_Edit
        End Enum

        Public Property VariableName As String
            Get
                Return TheVariableName
            End Get
            Set(ByVal value As String)
                ' VB string comparison treats Nothing and an empty string as equal, so setting ""
                ' when the name is Nothing leaves HasBeenChanged as it is, while setting "A" when
                ' it is "B" sets it.
                If value <> TheVariableName Then HasBeenChanged = True
                TheVariableName = value
            End Set
        End Property

        Public Property VariableText As String
            Get
                Return TheVariableText
            End Get
            Set(ByVal value As String)
                If value <> TheVariableText Then HasBeenChanged = True
                TheVariableText = value
            End Set
        End Property

        Public Property VariableNumber As Double
            Get
                Return TheVariableNumber
            End Get
            Set(ByVal value As Double)
                If value <> TheVariableNumber Then HasBeenChanged = True
                TheVariableNumber = value
            End Set
        End Property

        Public Property VariableDate As Date
            Get
                Return TheVariableDate
            End Get
            Set(ByVal value As Date)
                If value <> TheVariableDate Then HasBeenChanged = True
                TheVariableDate = value
            End Set
        End Property

        Public Enum TypeOfVar
            IsNumeric
            IsText
            IsDate
        End Enum

        Public Enum Permissions
            IsReadOnly
            IsWriteOnly
            IsReadWrite
        End Enum

        Public Property VariableType As TypeOfVar
            Get
                Return TheVariableType
            End Get
            Set(ByVal value As TypeOfVar)
                If value <> TheVariableType Then HasBeenChanged = True
                TheVariableType = value
            End Set
        End Property

        Public Property VariablePermissions As Permissions
            Get
                Return TheVariablePermissions
            End Get
            Set(ByVal value As Permissions)
                If value <> TheVariablePermissions Then HasBeenChanged = True
                TheVariablePermissions = value
            End Set
        End Property

        ''' <summary>
        ''' No setter is provided; the value comes only from the Friend field TheEditAllowed.
        ''' </summary>
        Public ReadOnly Property EditAllowed As CanEdit
            Get
                Return TheEditAllowed
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Container for task assignments, each holding a task ID, a key and a percentage. The
    ''' percentage is stored without any range check.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IGanttTasksAssignation instead.")>
    Public Class GanttTasksAssignation

        Public Class GanttTaskAssignationImage
            Private _TaskID As String
            Private _Key As String
            Private _Percent As Double

            Public Property TaskID As String
                Get
                    Return _TaskID
                End Get
                Set(ByVal value As String)
                    _TaskID = value
                End Set
            End Property

            Public Property Key As String
                Get
                    Return _Key
                End Get
                Set(ByVal value As String)
                    _Key = value
                End Set
            End Property

            Public Property Percent As Double
                Get
                    Return _Percent
                End Get
                Set(ByVal value As Double)
                    _Percent = value
                End Set
            End Property
        End Class

        ''' <summary>
        ''' Initialised with an empty list, so a new instance always starts with a non-null Tasks
        ''' collection.
        ''' </summary>
        Public Property Tasks As New List(Of GanttTaskAssignationImage)
    End Class

    ''' <summary>
    ''' Describes one column: its display name, mnemonic, type, position in the expanded sheet and
    ''' category. Code in the assembly fills it through the Friend fields, and outside callers read
    ''' it through the IColumnMapping members.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.IColumnMapping instead.")>
    Public Class Mapping
        Implements IColumnMapping

        ''' <summary>
        ''' Public and writable. IncludedForReading reads and writes this same field, so a change
        ''' made through either route shows through the other.
        ''' </summary>
        Public MustReadField As Boolean = False

#Region "Private data members for PUBLIC properties"
        Friend PrivateFieldDisplayedName As String = ""
        Friend PrivateFieldMnemonic As String = ""
        Friend PrivateFieldType As Ixdaza.UserApi.TypeOfField = Ixdaza.UserApi.TypeOfField.TypeText
        Friend ColPosInExpanded As Integer = 0
        Friend _Category As Ixdaza.UserApi.ColumnCategory = Ixdaza.UserApi.ColumnCategory.None
#End Region

        ''' <summary>
        ''' Private interface implementation. IColumnMapping callers reach MustReadField only
        ''' through this property.
        ''' </summary>
        Private Property IncludedForReading As Boolean Implements IColumnMapping.IncludedForReading
            Get
                Return MustReadField
            End Get
            Set(ByVal value As Boolean)
                MustReadField = value
            End Set
        End Property

        Public ReadOnly Property DisplayName As String Implements IColumnMapping.DisplayName
            Get
                Return PrivateFieldDisplayedName
            End Get
        End Property

        Public ReadOnly Property Mnemonic As String Implements IColumnMapping.Mnemonic
            Get
                Return PrivateFieldMnemonic
            End Get
        End Property

        Public ReadOnly Property FieldType As TypeOfField
            Get
                ' Public callers get the nested obsolete TypeOfField, converted with
                ' Converter.ConvertEnumByName. IColumnMapping callers get the stored API value
                ' without conversion.
                Return Converter.ConvertEnumByName(Of TypeOfField)(PrivateFieldType)
            End Get
        End Property

        ''' <summary>
        ''' Private interface implementation that returns the stored Ixdaza.UserApi type directly,
        ''' without going through the nested enum.
        ''' </summary>
        Private ReadOnly Property FieldTypeImplementedForInterface As Ixdaza.UserApi.TypeOfField Implements IColumnMapping.FieldType
            Get
                Return PrivateFieldType
            End Get
        End Property

        Public ReadOnly Property PositionInExpanded As Integer Implements IColumnMapping.PositionInExpanded
            Get
                Return ColPosInExpanded
            End Get
        End Property

        Private ReadOnly Property Category As Ixdaza.UserApi.ColumnCategory Implements IColumnMapping.Category
            Get
                Return _Category
            End Get
        End Property
    End Class

    <Obsolete("Use Qdv.UserApi.TypeOfField instead.")>
    Public Enum TypeOfField

        TypeText = 0
        TypeNumeric = 1
        TypeDateTime = 2

    End Enum

    <Obsolete("Use Qdv.UserApi.ColumnHeading instead.")>
    Public Structure WBSHeadings
        Public DisplayedName As String
        Public ParentName As String
        Public ColumnIdentifierNumber As Integer
    End Structure

    ''' <summary>
    ''' Values are not in declaration order: Currencies is 16, placed after Summary, while 2 to 15
    ''' follow. Code that loops over numeric ranges should not assume a contiguous block from 1 to
    ''' 16.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.NativeSheetType instead.")>
    Enum NativeSheetType
        Summary = 1
        Currencies = 16
        Material_Set_Of_Field = 2
        Workforce_Set_Of_Field = 3
        Material_Time_Frame = 4
        Workforce_Time_Frame = 5
        Families = 6
        Planner = 7
        CashData = 8
        Manufacturers = 9
        Suppliers = 10
        User_Defined_Fields = 11
        Custom_Columns = 12
        List_Box = 13
        Names = 14
        Wbs = 15
    End Enum

    ''' <summary>
    ''' The tens digit groups the area (0 core, 1 overhead, 2 option) and the units digit the
    ''' position (1 top, 2 bottom, 3 total). For example, 12 is BottomOfOverheadArea.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.PositionInNativeSheet instead.")>
    Enum PositionsInNativeSheets
        TopOfCoreEstimate = 1
        BottomOfCoreEstimate = 2
        TotalOfCoreEstimate = 3
        TopOfOverheadArea = 11
        BottomOfOverheadArea = 12
        TotalOfOverheadArea = 13
        TopOfOptionArea = 21
        BottomOfOptionArea = 22
        TotalOfOptionArea = 23
    End Enum


    ''' <summary>
    ''' Converts the legacy sheet type to the API enum and passes the call to the worksheet manager.
    ''' FieldID defaults to an empty string when it is not supplied.
    ''' </summary>
    <Obsolete("Instead, use Qdv.UserApi.IWorksheetManager.GetNativeWorksheet." & vbCrLf & "    The IWorksheetManager can be obtained from the QdvManager class via property. The full code is:" & vbCrLf & "    context.QdvManager.WorksheetManager.GetNativeWorksheet()")>
    Public Function GetNativeWorksheet(ByVal OverheadWorkbook As IWorkbook, ByVal TypeOfSheet As NativeSheetType, Optional ByVal FieldID As String = "") As IWorksheet Implements ILegacyQDVAPIFunctions.GetNativeWorksheet
        Return worksheetMgr.GetNativeWorksheet(OverheadWorkbook, Converter.ConvertEnumByName(Of Ixdaza.UserApi.NativeSheetType)(TypeOfSheet), FieldID)
    End Function

    <Obsolete("Instead, use Qdv.UserApi.IWorksheetManager.GetRowPositionsInNativeSheet." & vbCrLf & "    The IWorksheetManager can be obtained from the QdvManager class via property. The full code is:" & vbCrLf & "    context.QdvManager.WorksheetManager.GetRowPositionsInNativeSheet()")>
    Public Function GetRowPositionsInNativeSheet(ByVal Sheet As IWorksheet) As Dictionary(Of PositionsInNativeSheets, Integer) Implements ILegacyQDVAPIFunctions.GetRowPositionsInNativeSheet
        ' A Nothing result from the worksheet manager is passed through unchanged. Otherwise each
        ' key is converted and its row number copied.
        Dim interopResult As Dictionary(Of Ixdaza.UserApi.PositionInNativeSheet, Integer) = worksheetMgr.GetRowPositionsInNativeSheet(Sheet)
        If interopResult Is Nothing Then Return Nothing

        Dim convertedResult As New Dictionary(Of PositionsInNativeSheets, Integer)
        For Each item In interopResult
            ' Dictionary.Add throws if two API keys convert to the same legacy key, so each API
            ' position needs its own legacy member.
            convertedResult.Add(Converter.ConvertEnumByName(Of PositionsInNativeSheets)(item.Key), item.Value)
        Next

        Return convertedResult
    End Function

    <Obsolete("Use Qdv.UserApi.CalculationMode instead.")>
    Public Enum CalculationMode
        OverheadOnly = 0
        OverheadAndFactors = 1
        FixedFactors = 2
        CalculatedFactors = 3
    End Enum

    <Obsolete("Use Qdv.UserApi.IEstimateVersion.GetCalculationMode instead.")>
    Public Function GetCalculationMode(ByVal Estimate As QDVEstimate) As CalculationMode
        ' The estimate is cast to IEstimate to reach CurrentVersion. An estimate that does not
        ' implement that interface makes CType throw InvalidCastException.
        Return Converter.ConvertEnumByName(Of CalculationMode)(CType(Estimate, Ixdaza.UserApi.IEstimate).CurrentVersion.GetCalculationMode())
    End Function


    <Obsolete("Use Qdv.UserApi.ForceSellingPricesKind instead.")>
    Public Enum MustForceWhat
        WBSPrices
        WBSIncidence
        MinutesPrices
        MinutePricesWithGroups
    End Enum

    <Obsolete("Use Qdv.UserApi.RestoreWhatOnCalculationChange instead.")>
    Public Enum RestoreWhatOnCalculationChange
        OverwriteOldFactors
        RestoreOldFactors
        RestoreOldFormulas
    End Enum

    <Obsolete("Use Qdv.UserApi.NomenclatureColorMarking instead.")>
    Public Enum NomenclatureColorMarking
        AllColors
        Yellow
        Green
        Blue
        Pink
        Orange
        Purple
        Red
    End Enum

    ''' <summary>
    ''' Values 1 to 4 are the quantity-restricted variants of values 5 to 8, in the same order. For
    ''' example, 1 is ArticlesWithCost plus a quantity requirement, and 5 is ArticlesWithCost alone.
    ''' </summary>
    <Obsolete("Use Qdv.UserApi.NomenclatureFilterType instead.")>
    Public Enum NomenclatureFilterIDs
        ArticlesWithCostAndQuantity = 1
        ArticlesFromDatabasesWithQuantity = 2
        AllRowsWithValuesAndQuantities = 3
        AllRowsWithQuantity = 4

        ArticlesWithCost = 5
        ArticlesFromDatabases = 6
        AllRowsWithValues = 7
        AllRows = 8
    End Enum

    <Obsolete("Use Qdv.UserApi.NomenclatureMode instead.")>
    Public Enum NomenclatureModeIds
        TotalsOnly = 1
        UngroupedRows = 2
        GroupedRows = 3
    End Enum

    <Obsolete("Removed")>
    Public Enum LocationOfTotals
        TotalsOnTop = 0
        TotalsBelowChapters = 1
    End Enum

    <Obsolete("Use Qdv.UserApi.WbsTitleRowPosition instead.")>
    Enum WBSTitleRow
        TitleRowOnTop = 0
        TitleRowAtBottom = 1
    End Enum

    ''' <summary>
    ''' WrongFormat is -1, outside the 0 and 1 used by xls and xlsx, so it cannot be mistaken for a
    ''' valid format value.
    ''' </summary>
    <Obsolete("")>
    Public Enum ExportFormat
        xls
        xlsx
        WrongFormat = -1
    End Enum

End Class
