' Holds the context of one named application instance: where its admin and per-user folders live,
' its settings files, its database connection, its workbook template and what the current user may
' do. The constructor needs the admin folder to exist; it creates any missing subfolders and loads
' both settings files. Init reads the database settings table through PMGlobal.MasterConMgr, so a
' connection must be built first with CreatePMAppConnection or InitializePMDescriptor. LogOn by
' default compares the database version loaded by Init, so Init normally comes first. Shared state
' runs through PMGlobal.MasterConMgr, PMGlobal.PMDesc and the shared _wbkMP, which InitProMoPlus
' sets and from which every template zip password is derived.
Imports System.ComponentModel
Imports System.DirectoryServices.AccountManagement
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Transactions
Imports System.Windows.Forms
Imports NLog
Imports ProMoPlus.Common
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports System.Data.Common

Public Class PMApplication
    ''' <summary>
    ''' One logger for the whole class; it times blocks through TimeReport and records the errors
    ''' and settings values noted below.
    ''' </summary>
    Private Shared classLogger As Logger = NLog.LogManager.GetCurrentClassLogger()
    ''' <summary>
    ''' Stays Nothing until the first failed validation arrives. Nothing and an empty list both mean
    ''' that nothing has failed.
    ''' </summary>
    Public NotPassedValidationsList As List(Of String)

    ''' <summary>
    ''' Collects the message instead of rethrowing, so that many template checks can run and then be
    ''' reported together by CheckValidations.
    ''' </summary>
    Public Sub AddNotPassedValidation(ex As PMValidationException)
        If NotPassedValidationsList Is Nothing Then
            NotPassedValidationsList = New List(Of String)()
        End If
        NotPassedValidationsList.Add(ex.Message)
    End Sub

    ''' <summary>
    ''' Throws one summary exception when at least one message has been collected. The list is never
    ''' cleared here, so each later call throws again.
    ''' </summary>
    Public Sub CheckValidations()
        If NotPassedValidationsList IsNot Nothing AndAlso NotPassedValidationsList.Count > 0 Then
            Throw New PMValidationException(My.Resources.FailedTemplateValidations)
        End If
    End Sub

#Region "Member Variables"

    Public AD As ActiveDirectory
    ''' <summary>
    ''' Built by Init from the password setting read in LoadSettings. Close uses its
    ''' ProjectDirectory to clean working folders, and SetEEP updates its EEP.
    ''' </summary>
    Public UCC As UCC

    ''' <summary>
    ''' Built by Init once the settings are loaded.
    ''' </summary>
    Public PMNumber As PMNumber
    ''' <summary>
    ''' Folder name placed under the roaming ApplicationData folder by GetRootApplicationDataDir.
    ''' </summary>
    Private Const ApplicationDataDir As String = "ProMoPlus"
    Public Const MainTableName As String = "projects"
    ''' <summary>
    ''' These four constants double as setting names matched in LoadSettings. Each must equal the
    ''' upper-cased variablename stored in the settings table.
    ''' </summary>
    Public Const DOC_ALLOWED_EXTENSIONS As String = "DOC_ALLOWED_EXTENSIONS"
    Public Const DOC_DISALLOWED_EXTENSIONS As String = "DOC_DISALLOWED_EXTENSIONS"
    Public Const DOC_MAX_ZIP_FILESIZE As String = "DOC_MAX_ZIP_FILESIZE"
    Public Const DOCSORLINKS As String = "DOCSORLINKS"

    ''' <summary>
    ''' Set from the STATUSMODIFY row by casting its numeric value to ModifyNumberOption; it stays
    ''' Ask (0) when that row is absent.
    ''' </summary>
    Public GLB_StatusModify As ModifyNumberOption
    Public GLB_LinksOrDocuments As Integer = 0
    ''' <summary>
    ''' LoadSettings gives it a default before reading the table. It splits on ';' only, so entries
    ''' keep their spaces: "xls* ; doc*" yields "xls* " and " doc*".
    ''' </summary>
    Public GLB_DOC_ALLOWED_EXTENSIONS() As String
    ''' <summary>
    ''' LoadSettings sets a default of 10 and then replaces it with the DOC_MAX_ZIP_FILESIZE row
    ''' when that row exists.
    ''' </summary>
    Public GLB_DOC_MAX_ZIP_FILESIZE As Integer

    Private _PMappName As String = "default"
    Private _conMgr As ConnectionManager
    Private _userSettings As PMUserSettings
    ''' <summary>
    ''' Admin-level settings read from PMAppSettings.xml in the admin folder. CreatePMAppConnection
    ''' builds the connection from these, not from the user settings.
    ''' </summary>
    Private _appSettings As PMUserSettings
    Private _currentUser As PMUser = New PMUser
    Private _pmDesc As PMDescriptor
    ''' <summary>
    ''' Assembled from OIDC_* rows in LoadSettings and consumed by OidcLogin.
    ''' </summary>
    Private _oidcClientOptions As IdentityModel.OidcClient.OidcClientOptions
    Private _UCCEnabled As Boolean
    Private _UCCpsw As String
    ''' <summary>
    ''' Shared across instances. It is set once through MWP by InitProMoPlus and is the source of
    ''' the zip password for the published .dat files.
    ''' </summary>
    Private Shared _wbkMP As String
    Private _useUTCtimes As Boolean
    Private _changeTrackingEnabled As Boolean
    Private _QDVFunctionsEnabled As Boolean = True
    ''' <summary>
    ''' Value of the PROMOPLUS_VERSION row. It stays 0 until Init has run, and CheckPMversion
    ''' compares against it.
    ''' </summary>
    Private _PMdbVersion As Double
    Private _isInitialized As Boolean
    Private _isOidcEnabled As Boolean
    Private _PMusers As List(Of PMUser)
    ''' <summary>
    ''' Paths of temporary copies of the published workbooks. The properties below regenerate a copy
    ''' whenever the cached file no longer exists.
    ''' </summary>
    Private _excelTemplateFileName As String
    Private _masterCalcWbkFileName As String
    Private _masterInputWbkFileName As String
    Private _projectCreationDateEnabled As Boolean
    Private _PMEstWfEnabled As Boolean
    Private _domainEnabled As Boolean
    ''' <summary>
    ''' Caches a tree id to its full path, filled lazily by GetTreeItemFullPath and emptied by
    ''' InvalidateTreeItems, which Close calls.
    ''' </summary>
    Private _treeItems As New Dictionary(Of String, String)
    ''' <summary>
    ''' Top-level user groups labelled Added Users and Removed Users. They stay Nothing when
    ''' LoadSettings does not find them.
    ''' </summary>
    Private _addedUsersPMGroup As PMGroup
    Private _removedUsersPMGroup As PMGroup
    Private _oidc As LorsaTro.Oidc.Oidc
    ''' <summary>
    ''' Claim type passed to the OIDC helper when OidcLogin builds it.
    ''' </summary>
    Private _oidcAppLoginClaimType As String

#End Region

#Region "Properties"

    Public Property PMappName As String
        Get
            Return _PMappName
        End Get
        Set(ByVal value As String)
            _PMappName = value
        End Set
    End Property

    Public ReadOnly Property IsInitialized As Boolean
        Get
            Return _isInitialized
        End Get
    End Property

    Public ReadOnly Property IsDomainEnabled As Boolean
        Get
            Return _domainEnabled
        End Get
    End Property

    Public ReadOnly Property PMDescriptor As PMDescriptor
        Get
            Return _pmDesc
        End Get
    End Property

    Public ReadOnly Property ConMgr As ConnectionManager
        Get
            Return _conMgr
        End Get
    End Property

    Public ReadOnly Property UserSettings As PMUserSettings
        Get
            Return _userSettings
        End Get
    End Property

    Public ReadOnly Property AppSettings As PMUserSettings
        Get
            Return _appSettings
        End Get
    End Property

    Public ReadOnly Property CurrentUser As PMUser
        Get
            Return _currentUser
        End Get
    End Property

    ''' <summary>
    ''' Yields a temporary copy of the template, not the editable TEMPLATE.xlsx. It is extracted
    ''' from TEMPLATE.dat or copied from TEMPLATE.xlsx by GetTemplateFileName, is cached, and is
    ''' recreated if that temp file has been deleted. The result is Nothing when neither source file
    ''' exists.
    ''' </summary>
    Public ReadOnly Property TemplateFileName As String
        Get
            If _excelTemplateFileName Is Nothing OrElse Not File.Exists(_excelTemplateFileName) Then
                _excelTemplateFileName = GetTemplateFileName(0)
            End If
            Return _excelTemplateFileName
        End Get
    End Property

    Public ReadOnly Property TemplateDatFileName As String
        Get
            ' The encrypted zip that PublishTemplatesExtended produces, as opposed to
            ' UserTemplateFileName, which is the editable workbook.
            Return GetPMappDirectory() + "\TEMPLATE.dat"
        End Get
    End Property

    Public ReadOnly Property Provider As EProvider
        Get
            ' The configuration stores the provider as a number; it is cast to EProvider here and
            ' again in CreatePMAppConnection.
            Return CType(Me.AppSettings.ConnectionConfig.DatabaseType, EProvider)
        End Get
    End Property

    Public ReadOnly Property UCCEnabled As Boolean
        Get
            Return _UCCEnabled
        End Get
    End Property

    Public ReadOnly Property UseUTCTimes As Boolean
        Get
            Return _useUTCtimes
        End Get
    End Property

    Public ReadOnly Property QDVFunctionsEnabled As Boolean
        Get
            Return _QDVFunctionsEnabled
        End Get
    End Property

    Public ReadOnly Property ProjectCreationDateEnabled As Boolean
        Get
            Return _projectCreationDateEnabled
        End Get
    End Property

    Public ReadOnly Property PMEstimateWorkflowEnabled As Boolean
        Get
            Return _PMEstWfEnabled
        End Get
    End Property

    Public ReadOnly Property AddedUsersPMGroup As PMGroup
        Get
            Return _addedUsersPMGroup
        End Get
    End Property

    Public ReadOnly Property RemovedUsersPMGroup As PMGroup
        Get
            Return _removedUsersPMGroup
        End Get
    End Property

    Public ReadOnly Property IsOidcEnabled As Boolean
        Get
            Return _isOidcEnabled
        End Get
    End Property

    Public ReadOnly Property Oidc As LorsaTro.Oidc.Oidc
        Get
            Return _oidc
        End Get
    End Property

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The admin folder must already exist, otherwise PMApplicationNotExistsException is thrown. On
    ''' the first run, when PMAppSettings.xml is absent, the user settings are written out as the
    ''' admin settings. The file is then always read back, so _appSettings becomes a separate object
    ''' from _userSettings and passes through the same normalisation.
    ''' </summary>
    Public Sub New(PMappName As String, Optional domainEnabled As Boolean = True)
        Using New TimeReport("New", classLogger)
            If Not PMappExists(PMappName) Then
                Throw New PMApplicationNotExistsException(PMappName)
            End If

            _PMappName = PMappName
            _domainEnabled = domainEnabled

            Dim adminDir As String = GetPMappDirectory()
            Dim userDir As String = GetPMappUserDirectory()
            ' Ensures both folders, with their Reports and Filters subfolders, exist before any
            ' settings file is read or written.
            CreatePMApp(PMappName)

            _userSettings = LoadUserSettings()
            If Not File.Exists(Path.Combine(adminDir, "PMAppSettings.xml")) Then
                ' Points the admin settings at the user settings object only so that
                ' SaveAppSettings serialises them to the admin folder.
                _appSettings = _userSettings
                SaveAppSettings()
            End If
            _appSettings = LoadAppSettings()
        End Using
    End Sub

#End Region

    Public Function GetPMappDirectory() As String
        Return GetPMappDirectory(_PMappName)
    End Function

    Public Function GetPMappUserDirectory() As String
        Return GetPMappUserDirectory(_PMappName)
    End Function

    Public Function GetPMappFiltersDirectory() As String
        Return Path.Combine(GetPMappUserDirectory(_PMappName), "Filters")
    End Function

    Public Function GetPMappReportsDirectory() As String
        Return Path.Combine(GetPMappUserDirectory(_PMappName), "Reports")
    End Function

    ''' <summary>
    ''' Close runs first, releasing the previous descriptor workbook, temp files, connections and
    ''' directory object. The new descriptor is published to PMGlobal.PMDesc before InitializePM, so
    ''' the global already points at it during initialisation. The connection is rebuilt last
    ''' because Close has just closed it.
    ''' </summary>
    Public Sub InitializePMDescriptor(lightInitialization As Boolean)
        Using New TimeReport("InitializePM", classLogger)
            Close()
            _pmDesc = New PMDescriptor(Me)
            PMGlobal.PMDesc = _pmDesc
            _pmDesc.InitializePM(lightInitialization)

            ' CreatePMAppConnection already stores its result in PMGlobal.MasterConMgr; assigning
            ' it here sets the same value again.
            PMGlobal.MasterConMgr = CreatePMAppConnection()
        End Using
    End Sub

    ''' <summary>
    ''' Migrates remote settings on load. When a remote database is named and either
    ''' Remote_Replicate is False or the name is plainly "eucc", the address, database and login of
    ''' both the connection and licensing configs are encrypted and Remote_Replicate is set. Later
    ''' loads then skip the step, except that the plain value "eucc" triggers it even when the flag
    ''' is already set. The password is not touched here.
    ''' </summary>
    Private Function LoadUserSettings() As PMUserSettings
        Dim userSettingsData = PMUserSettingsLoader.Deserialize(GetPMappUserDirectory() & "\PMUserSettings.xml")
        If userSettingsData.ConnectionConfig.Remote_Database IsNot Nothing AndAlso
            (Not userSettingsData.ConnectionConfig.Remote_Replicate OrElse userSettingsData.ConnectionConfig.Remote_Database.ToLower() = "eucc") Then
            With userSettingsData.ConnectionConfig
                .Remote_Address = Crypto.EncryptData(.Remote_Address)
                .Remote_Database = Crypto.EncryptData(.Remote_Database)
                .Remote_Login = Crypto.EncryptData(.Remote_Login)
            End With
            With userSettingsData.LicensingConfig
                .Remote_Address = Crypto.EncryptData(.Remote_Address)
                .Remote_Database = Crypto.EncryptData(.Remote_Database)
                .Remote_Login = Crypto.EncryptData(.Remote_Login)
            End With
            userSettingsData.ConnectionConfig.Remote_Replicate = True
        End If
        ' A Version of 0 means the value was never set: DefaultSettings True maps to 1, otherwise
        ' to 2.
        If userSettingsData.DomainSettings.Version = 0 Then
            userSettingsData.DomainSettings.Version = CByte(If(userSettingsData.DomainSettings.DefaultSettings, 1, 2))
        End If
        Return userSettingsData
    End Function

    Public Sub SaveUserSettings()
        PMUserSettingsLoader.Serialize(Me.UserSettings, GetPMappUserDirectory() & "\PMUserSettings.xml")
    End Sub

    ''' <summary>
    ''' Applies the same migration and version defaulting as LoadUserSettings, to the admin file
    ''' instead of the user file.
    ''' </summary>
    Private Function LoadAppSettings() As PMUserSettings
        Dim pmAppSettings = PMUserSettingsLoader.Deserialize(GetPMappDirectory() & "\PMAppSettings.xml")
        If pmAppSettings.ConnectionConfig.Remote_Database IsNot Nothing AndAlso
            (Not pmAppSettings.ConnectionConfig.Remote_Replicate OrElse pmAppSettings.ConnectionConfig.Remote_Database.ToLower() = "eucc") Then
            With pmAppSettings.ConnectionConfig
                .Remote_Address = Crypto.EncryptData(.Remote_Address)
                .Remote_Database = Crypto.EncryptData(.Remote_Database)
                .Remote_Login = Crypto.EncryptData(.Remote_Login)
            End With
            With pmAppSettings.LicensingConfig
                .Remote_Address = Crypto.EncryptData(.Remote_Address)
                .Remote_Database = Crypto.EncryptData(.Remote_Database)
                .Remote_Login = Crypto.EncryptData(.Remote_Login)
            End With
            pmAppSettings.ConnectionConfig.Remote_Replicate = True
        End If
        If pmAppSettings.DomainSettings.Version = 0 Then
            pmAppSettings.DomainSettings.Version = CByte(If(pmAppSettings.DomainSettings.DefaultSettings, 1, 2))
        End If
        Return pmAppSettings
    End Function

    Public Sub SaveAppSettings()
        PMUserSettingsLoader.Serialize(Me.AppSettings, Me.GetPMappDirectory() & "\PMAppSettings.xml")
    End Sub

    ''' <summary>
    ''' The version check runs before any user lookup, so a mismatched database fails early. The
    ''' current user is always replaced. Application users are checked by login and password; the
    ''' other types are loaded by SID, which is taken from the login argument. FullScreenDetail can
    ''' only be switched off here, never on: it survives only if the user holds the Projects
    ''' permission.
    ''' </summary>
    Public Sub LogOn(login As String, password As String, userType As PMUserType, Optional checkVersion As Boolean = True)
        If (checkVersion) Then
            CheckPMversion()
        End If

        _currentUser = New PMUser

        If userType = PMUserType.Application Then
            _currentUser.LoadUserByLogin(login, password, userType, True)
        Else
            _currentUser.LoadUserBySID(login, userType)
        End If

        _userSettings.FullScreenDetail = UserSettings.FullScreenDetail AndAlso _currentUser.HasUserPermission(PMUserPermission.Projects)
    End Sub

    ''' <summary>
    ''' OIDC variant of LogOn, with the same version check and the same FullScreenDetail rule; the
    ''' user is resolved from the login result and login.
    ''' </summary>
    Public Sub LogOn(oidcLoginResult As LorsaTro.Oidc.OidcLoginResult, login As String, Optional checkVersion As Boolean = True)
        If (checkVersion) Then
            CheckPMversion()
        End If

        _currentUser = New PMUser

        _currentUser.LoadUserByLogin(oidcLoginResult, login, True)

        _userSettings.FullScreenDetail = UserSettings.FullScreenDetail AndAlso _currentUser.HasUserPermission(PMUserPermission.Projects)
    End Sub

    ''' <summary>
    ''' Drops the user and the cached user list. The OIDC logout runs only on request, and only when
    ''' the last login result says authenticated; the null-conditional chain yields Nothing when no
    ''' OIDC login happened, which the If treats as False.
    ''' </summary>
    Public Sub Logout(logoutOidc As Boolean)
        _currentUser = New PMUser
        _PMusers = Nothing
        If logoutOidc AndAlso _oidc?.LoginResult?.IsAuthenticated Then
            _oidc.Logout()
        End If
    End Sub

    ''' <summary>
    ''' Grants access to admins, to holders of the explicit list permission, and to anyone when the
    ''' source is the xlreports table.
    ''' </summary>
    Public Function ListPermissionGranted(source As String, listPerm As PMListPermission) As Boolean
        Return CurrentUser.IsAdmin OrElse CurrentUser.HasListPermission(source, listPerm) OrElse source = ListTableEnum.xlreports.ToString()
    End Function

    ''' <summary>
    ''' Non-admins fall back to their list permission when the project level lies in their own
    ''' subtree (a prefix match through Like), when they have all-branch access, or when UCC is
    ''' enabled. Otherwise an exact branch entry for that level must hold every bit of listPerm.
    ''' Example: user level "0001" and project "00010003" match "0001*". For project "0002", a
    ''' branch entry with TreeID "0002" and Settings 6 grants a permission of value 2, because 6 And
    ''' 2 = 2.
    ''' </summary>
    Public Function ProjectPermissionGranted(source As String, listPerm As PMListPermission, projectLevelID As String) As Boolean
        If CurrentUser.IsAdmin Then
            Return True
        Else
            If projectLevelID Like CurrentUser.UserLevelID & "*" OrElse
               CurrentUser.HasAllBranchAccess OrElse UCCEnabled Then
                Return ListPermissionGranted(source, listPerm)
            Else
                Dim level = (From b In CurrentUser.BranchAccessList
                             Where b.TreeID = projectLevelID
                             Select b).FirstOrDefault()
                If level IsNot Nothing Then
                    Return (level.Settings And listPerm) = listPerm
                Else
                    Return False
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Trace for user level "00010002" with parent "0001": "000100020005" is a sublevel and needs
    ''' only the list permission; "00010003" and "00010002" itself both match the parent prefix and
    ''' differ from it, so they also need OtherUsers; "0002" is refused. The Added Users and Removed
    ''' Users groups always need OtherUsers as well.
    ''' </summary>
    Public Function UserPermissionGranted(source As String, listPerm As PMListPermission, levelID As String) As Boolean
        If CurrentUser.IsAdmin Then
            Return True
        Else
            If IsAddedUsersPMGroup(levelID) OrElse IsRemovedUsersPMGroup(levelID) Then
                Return ListPermissionGranted(source, listPerm) AndAlso CurrentUser.HasUserPermission(PMUserPermission.OtherUsers)
            ElseIf levelID Like CurrentUser.UserLevelID & "*" AndAlso
                   levelID <> CurrentUser.UserLevelID Then ' sub level
                Return ListPermissionGranted(source, listPerm)
            ElseIf levelID Like CurrentUser.ParentLevelID & "*" AndAlso
                   levelID <> CurrentUser.ParentLevelID Then ' one level higher
                Return ListPermissionGranted(source, listPerm) AndAlso CurrentUser.HasUserPermission(PMUserPermission.OtherUsers)
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Branch-unit check used when UCC is enabled. Without all-branch access, the global
    ''' descriptor's current project must be loaded. For UpdateProject, the user must also be
    ''' project admin, meaning a member of the lead BU set in LoadProject. Access is granted by the
    ''' first branch of the user whose BUID is among the project's BU branches and which holds the
    ''' permission for this user.
    ''' </summary>
    Public Function BUPermissionGranted(wbkPerm As PMWorkbookPermission) As Boolean
        If CurrentUser.HasAllBranchAccess Then
            Return True
        Else
            If Not PMDesc.CurrentProject.IsLoaded Then
                Return False
            End If
            If Not wbkPerm = PMWorkbookPermission.UpdateProject OrElse CurrentUser.HasAllBranchAccess OrElse PMDesc.CurrentProject.CurrentUserIsProjectAdmin Then
                For Each b In CurrentUser.BranchAccessList
                    If PMDesc.CurrentProject.BUBranches.ContainsKey(b.BUID) AndAlso b.HasListPermission(CurrentUser.ID, wbkPerm) Then
                        Return True
                    End If
                Next
                Return False
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Reading needs only authentication and a project level inside the user's AccessLevelID
    ''' subtree (a prefix match).
    ''' </summary>
    Public Function CanReadProject(projectLevelID As String) As Boolean
        Return CurrentUser.IsAuthenticated AndAlso
               projectLevelID Like CurrentUser.AccessLevelID & "*"
    End Function

    Public Function CanAddProject(projectLevelID As String) As Boolean
        Return CurrentUser.IsAuthenticated AndAlso
               ProjectPermissionGranted(MainTableName, PMListPermission.Create, projectLevelID)
    End Function

    ''' <summary>
    ''' Under UCC, updating also needs the BU-level UpdateProject right, which depends on a loaded
    ''' current project.
    ''' </summary>
    Public Function CanUpdateProject(projectLevelID As String) As Boolean
        Return CurrentUser.IsAuthenticated AndAlso
               ProjectPermissionGranted(MainTableName, PMListPermission.Update, projectLevelID) AndAlso
               (Not UCCEnabled OrElse BUPermissionGranted(PMWorkbookPermission.UpdateProject))
    End Function

    ''' <summary>
    ''' Needs the Remove list permission and, under UCC, the same BU-level UpdateProject right that
    ''' updates need.
    ''' </summary>
    Public Function CanDeleteProject(projectLevelID As String) As Boolean
        Return ProjectPermissionGranted(MainTableName, PMListPermission.Remove, projectLevelID) AndAlso
               (Not UCCEnabled OrElse BUPermissionGranted(PMWorkbookPermission.UpdateProject))
    End Function

    ''' <summary>
    ''' Closes both the global connection and this instance's connection before replacing them. The
    ''' stored address, database, login and password are decrypted here, so the settings must hold
    ''' encrypted values and Crypto must be initialised. With Windows authentication the login is
    ''' passed as an empty string.
    ''' </summary>
    Public Function CreatePMAppConnection() As ConnectionManager
        If PMGlobal.MasterConMgr IsNot Nothing Then
            PMGlobal.MasterConMgr.CloseConnection(True)
        End If
        If _conMgr IsNot Nothing Then
            _conMgr.CloseConnection(True)
        End If

        With Me.AppSettings.ConnectionConfig
            _conMgr = New ConnectionManager(
                CType(.DatabaseType, EProvider),
                Crypto.DecryptData(.Remote_Address),
                Crypto.DecryptData(.Remote_Database),
                If(.WindowsAuthentication, "", Crypto.DecryptData(.Remote_Login)),
                Crypto.DecryptData(.Remote_Password),
                .WindowsAuthentication)
        End With
        PMGlobal.MasterConMgr = _conMgr
        Return _conMgr
    End Function

    ''' <summary>
    ''' Opens the temporary template copy and logs the version and environment details. It then
    ''' normalises control declarations, rebuilds the control names and, while the admin connection
    ''' config is still the default, imports the connection, licensing and domain settings embedded
    ''' in the workbook. Finally it rebuilds the directory object. The caller owns the returned
    ''' workbook.
    ''' </summary>
    Public Function OpenTemplate() As IWorkbook
        Dim wbkTemplate As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(TemplateFileName, CultureInfo.CurrentCulture)

        ProMoPlus.Common.CommonUtility.WriteToLog(String.Format("*** Name: {0}, Version: {1}, Template version: {2}, Company template version: {3}",
                                               PMappName, VersionComplete, ProMoPlus.Common.CommonUtility.GetPMTemplateVersion(wbkTemplate), GetCompanyPMVersion()))
        ProMoPlus.Common.CommonUtility.WriteToLog(String.Format("*** Server name: {0}, user name: {1}, CLR version: {2}, Culture: {3}, UI Culture: {4}",
                                               Environment.MachineName,
                                               Environment.UserName,
                                               Environment.Version,
                                               CultureInfo.CurrentCulture.ToString(),
                                               CultureInfo.CurrentUICulture.ToString()))

        ' Appending "" turns a Nothing text into an empty string, so ToLower cannot fail on an
        ' empty cell.
        If (wbkTemplate.Worksheets("internal_tables").Range("C17").Text & "").ToLower() = "date" Then
            wbkTemplate.Worksheets("internal_tables").Range("E17").Value = Nothing
        End If

        UpdateControlDeclarations(wbkTemplate.Worksheets(ProMoPlus.Apps.PMDescriptor.ViewModeE.projects.ToString))
        UpdateControlDeclarations(wbkTemplate.Worksheets(ProMoPlus.Apps.PMDescriptor.ViewModeE.filters.ToString))

        ' The defined name PM_ADDCONTROLVALUEEXCELNAMES, which defaults to False, decides whether
        ' control cells get named _VALUE/_OLDVALUE/_ISCHANGED names or plain addresses.
        AddControlNames(wbkTemplate, CBool(ProMoPlus.Common.CommonUtility.GetWorkbookDefinedName(wbkTemplate, "PM_ADDCONTROLVALUEEXCELNAMES", False)))

        With AppSettings
            ' Only a default connection config is overwritten from the template; settings that
            ' were already configured win over the workbook.
            If .ConnectionConfig_IsDefault Then
                ProMoPlus.Common.CommonUtility.LoadConfig(.ConnectionConfig, wbkTemplate)
                ProMoPlus.Common.CommonUtility.LoadConfig(.LicensingConfig, wbkTemplate)
                DomainSettingsExcelTemplate.LoadDomainSettings(.DomainSettings, wbkTemplate)
            End If
        End With

        InitActiveDirectory(AppSettings.DomainSettings)

        Return wbkTemplate
    End Function

    ''' <summary>
    ''' Builds a project from a projects row. The casts on id, number, lastqdvpath, lastchgdate,
    ''' projectid, projectver and isactive expect those columns to be present. Under UCC it resolves
    ''' the lead BU and loads the project's BU branches together with each user branch's permissions
    ''' for this project; BUPermissionGranted relies on exactly these. IsLoaded is set last, because
    ''' BUPermissionGranted returns False until it is True.
    ''' </summary>
    Public Function LoadProject(dr As DataRow) As PMProject
        Dim project As New PMProject
        With project
            .id = CInt(dr.Item("id"))
            .number = CStr(dr.Item("number"))
            .lastqdvpath = CStr(dr.Item("lastqdvpath"))
            .lastchgdate = CDate(dr.Item("lastchgdate"))
            .projectid = CType(dr.Item("projectid"), Guid)
            .projectver = CInt(dr.Item("projectver"))
            .isactive = CBool(dr.Item("isactive"))
            .LeadBUID = 0
            .LeadBUCode = ""
            .CurrentUserIsProjectAdmin = False
            If UCCEnabled Then
                ' The lead BU is read from a descriptor control. An empty control leaves LeadBUID
                ' at 0 and CurrentUserIsProjectAdmin False.
                Dim lead = _pmDesc.GetPMControldByName(_pmDesc.GetUCCLeadBuControlName)
                If lead IsNot Nothing AndAlso Not lead.IsEmpty Then
                    Dim bu = New ProMoPlus_API.BUOrganisation
                    UCC.FillBUOrganization(MasterConMgr, bu, CInt(lead.Code), -1)
                    ' Only a BUID above 0 counts as a lead BU found. Membership of that BU makes
                    ' the current user project admin for the UpdateProject check.
                    If bu.BUID > 0 Then
                        .LeadBUID = bu.BUID
                        .LeadBUCode = bu.TerrangaCode
                        .CurrentUserIsProjectAdmin = CurrentUser.IsMemberOfBU(.LeadBUID)
                    End If
                End If
                .LoadBUBranches(_conMgr)
                For Each branch In CurrentUser.BranchAccessList
                    branch.LoadListPermissions(.id, CurrentUser.ID)
                Next
            End If

            ' The presence of this column marks the estimate-workflow schema, the same test
            ' LoadSettings uses for _PMEstWfEnabled. A DBNull parent becomes the empty Guid.
            If dr.Table.Columns.Contains("ewf_parent_projectid") Then
                .IsLocked = CBool(dr.Item("ewf_islocked"))
                .IsOpenedOnce = CBool(dr.Item("ewf_iscalculated"))
                .MergeDate = CDate(dr.Item("ewf_mergedate"))
                .OwnerGroupName = dr.Item("groupname").ToString()
                .ParentID = If(Not IsDBNull(dr.Item("ewf_parent_projectid")), CType(dr.Item("ewf_parent_projectid"), Guid), New Guid)
            End If

            If dr.Table.Columns.Contains("ewf_issued_for") Then
                .IssuedFor = dr.Item("ewf_issued_for").ToString()
                .IssuedForGroup = CBool(dr.Item("ewf_issued_for_group"))
            End If

            .IsLoaded = True
        End With
        Return project
    End Function

    ''' <summary>
    ''' Disposes any previous directory object before building a new one. A Version of 0 is changed
    ''' to 1 on the caller's settings object itself, not on a copy.
    ''' </summary>
    Public Sub InitActiveDirectory(domainSettings As DomainSettings)
        Using New TimeReport("InitActiveDirectory", classLogger)
            If AD IsNot Nothing Then
                AD.Dispose()
            End If

            If domainSettings.Version = 0 Then domainSettings.Version = 1
            AD = New ActiveDirectory("", _domainEnabled, domainSettings)
        End Using
    End Sub

    ''' <summary>
    ''' Keeps the current editable template under a name with a yyMMdd_HHmmss suffix, copies the new
    ''' file over it, and then runs UpgradeTemplate on the result.
    ''' </summary>
    Public Sub ChangeTemplate(newTemplateFileName As String)
        Dim userTemplate As String = UserTemplateFileName
        'backup
        If File.Exists(userTemplate) Then File.Copy(userTemplate, userTemplate & String.Format(".{0}", DateTime.Now.ToString("yyMMdd_HHmmss")), True)
        File.Copy(newTemplateFileName, userTemplate, True)
        UpgradeTemplate()
    End Sub

    ''' <summary>
    ''' Builds "&lt;root&gt;\PMapp" plus the name. For "Sales" this gives "&lt;root&gt;\PMappSales",
    ''' where the root is the master profile folder when one is configured.
    ''' </summary>
    Public Shared Function GetPMappDirectory(appName As String) As String
        Return GetRootApplicationDataDir(False) & "\PMapp" + appName
    End Function

    ''' <summary>
    ''' The user folder always sits under the roaming profile, regardless of any master profile
    ''' setting.
    ''' </summary>
    Public Shared Function GetPMappUserDirectory(appName As String) As String
        Return GetRootApplicationDataDir(True) & "\PMapp" + appName
    End Function

    ''' <summary>
    ''' Without a master profile, both roots resolve to ApplicationData\ProMoPlus, so the admin and
    ''' user folders are the same path and PMAppSettings.xml sits next to PMUserSettings.xml.
    ''' </summary>
    Public Shared Function GetRootApplicationDataDir(userProfile As Boolean) As String
        Dim PMglbSettings As PMGlobalSettings = If(userProfile, Nothing, GetPMGlobalSettings())

        If userProfile OrElse Not PMglbSettings.UseMasterProfile Then
            Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & ApplicationDataDir
        Else
            Return PMglbSettings.MasterProfileDirectory
        End If
    End Function

    Public Shared Sub CreatePMApp(appName As String)
        ProMoPlus.Common.CommonUtility.WriteToLog("->CreatePMApp " & appName)
        Dim installDir As String = GetInstallationDirectory()
        CreatePMApp(appName, GetPMappDirectory(appName) & "\", installDir)
        CreatePMApp(appName, GetPMappUserDirectory(appName) & "\", installDir)
        ProMoPlus.Common.CommonUtility.WriteToLog("<-CreatePMApp")
    End Sub

    ''' <summary>
    ''' dirName must end with a backslash, because the subfolder names are simply appended. Filters
    ''' is seeded from the installation's Customize\PMapp&lt;name&gt;\Filters folder only when the
    ''' target does not exist yet, so existing filters are never overwritten.
    ''' </summary>
    Private Shared Sub CreatePMApp(appName As String, dirName As String, installDir As String)
        If Not Directory.Exists(dirName) Then Directory.CreateDirectory(dirName)
        If Not Directory.Exists(dirName & "Reports") Then Directory.CreateDirectory(dirName & "Reports")
        If Not Directory.Exists(dirName & "Filters") Then
            If Directory.Exists(installDir & "\Customize\PMapp" & appName & "\Filters") Then
                My.Computer.FileSystem.CopyDirectory(installDir & "\Customize\PMapp" & appName & "\Filters", dirName & "Filters")
            Else
                Directory.CreateDirectory(dirName & "Filters")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes only the admin folder, recursively. Empty and Nothing names both throw.
    ''' </summary>
    Public Shared Sub DeletePMapp(appName As String)
        If String.IsNullOrEmpty(appName) Then
            Throw New ArgumentNullException
        End If
        Directory.Delete(GetPMappDirectory(appName), True)
    End Sub

    ''' <summary>
    ''' Existence is judged only by the admin folder; the user folder is created on demand.
    ''' </summary>
    Public Shared Function PMappExists(appName As String) As Boolean
        Return Directory.Exists(GetPMappDirectory(appName))
    End Function

    ''' <summary>
    ''' Uses the running assembly's folder when it contains ProMoPlus.exe. Otherwise a path
    ''' containing \projectsmonitor3\ (tested in lower case) has its
    ''' "ProjectsMonitor3\ProMoPlusStart" segment replaced with "ProMo+ 4". Replace itself is
    ''' case-sensitive, so it only acts on exactly that casing.
    ''' </summary>
    Public Shared Function GetInstallationDirectory() As String
        Dim dir As String = My.Application.Info.DirectoryPath
        If Not File.Exists(dir & "\ProMoPlus.exe") Then
            If dir.ToLower() Like "*\projectsmonitor3\*" Then
                dir = dir.Replace("ProjectsMonitor3\ProMoPlusStart", "ProMo+ 4")
            End If
        End If

        Return dir
    End Function

    ''' <summary>
    ''' Must run before anything that encrypts, decrypts or publishes templates, because it
    ''' initialises Crypto and sets the shared workbook key through MWP. A Default application is
    ''' created in whichever root folder had to be created.
    ''' </summary>
    Public Shared Sub InitProMoPlus(mp As String, wbkPassword As String)
        Using New TimeReport("InitProMoPlus", classLogger)
            Dim rootPMA = GetRootApplicationDataDir(False) & "\"
            Dim rootPMUA = GetRootApplicationDataDir(True) & "\"
            If Not Directory.Exists(rootPMA) Then
                Directory.CreateDirectory(rootPMA)
                CreatePMApp("Default")
            End If
            If Not Directory.Exists(rootPMUA) Then
                Directory.CreateDirectory(rootPMUA)
                CreatePMApp("Default")
            End If
            MWP = wbkPassword
            Crypto.Init(mp)
        End Using
    End Sub

    ''' <summary>
    ''' Removes the source file only when both the source and the destination exist.
    ''' </summary>
    Private Shared Sub deleteSourceFileIfDestFileExists(sourceFile As String, destFile As String)
        If File.Exists(sourceFile) AndAlso File.Exists(destFile) Then
            File.Delete(sourceFile)
        End If
    End Sub

    ''' <summary>
    ''' RenameDirectory takes a bare folder name, not a path, hence "PMapp" plus the new name. Only
    ''' the admin folder is renamed.
    ''' </summary>
    Public Shared Sub RenamePMapp(oldPMname As String, newPMappName As String)
        If PMappExists(newPMappName) Then
            Throw New PMApplicationAlreadyExistsException()
        End If

        FileIO.FileSystem.RenameDirectory(GetPMappDirectory(oldPMname), "PMapp" & newPMappName)
    End Sub

    ''' <summary>
    ''' Lists admin folders matching pmapp* and strips the first five characters, so "PMappSales"
    ''' yields "Sales".
    ''' </summary>
    Public Shared Function GetPMApplicationList() As List(Of String)
        Dim PMapps As New List(Of String)()
        For Each pma In New DirectoryInfo(GetRootApplicationDataDir(False)).GetDirectories("pmapp*")
            PMapps.Add(pma.Name.Substring(5))
        Next

        Return PMapps
    End Function

    Public Shared Sub StartPMapp(PMappName As String, parameters As String)
        Dim localInstallDir As String = GetInstallationDirectory()
        ' The executable receives \PMapp="name" followed by the caller's parameters, unchanged.
        Process.Start(localInstallDir & "\ProMoPlus.exe", "\PMapp=""" & PMappName & """ " & parameters)
    End Sub

    Public Shared Function CurrentUserIsInRole(roleName As String) As Boolean
        Dim windowsPrincipal As New WindowsPrincipal(WindowsIdentity.GetCurrent())
        Return windowsPrincipal.IsInRole(roleName)
    End Function

    ''' <summary>
    ''' Compares the SID string against the groups of the current Windows identity; it is True when
    ''' any one of them matches exactly.
    ''' </summary>
    Public Shared Function IsCurrentUserInGroup(groupSID As String) As Boolean
        Dim grp = (From sc In ActiveDirectory.CurrentWindowsIdentity.Groups
                   Where sc.Value = groupSID
                   Select sc).FirstOrDefault()
        Return grp IsNot Nothing
    End Function

    ''' <summary>
    ''' A valid template is an existing workbook with the General Settings, tables, Projects and
    ''' Filters sheets. The workbook is closed in Finally, even when the check throws.
    ''' </summary>
    Public Shared Sub CheckIsPMTemplate(fileName As String)
        Dim wbk As SpreadsheetGear.IWorkbook = Nothing
        Try
            If Not File.Exists(fileName) Then
                Throw New PMInvalidTemplateException(fileName)
            Else
                wbk = SpreadsheetGear.Factory.GetWorkbook(fileName, CultureInfo.CurrentCulture)
                If (wbk Is Nothing OrElse wbk.Worksheets("General Settings") Is Nothing OrElse
                    wbk.Worksheets("tables") Is Nothing OrElse wbk.Worksheets("Projects") Is Nothing OrElse wbk.Worksheets("Filters") Is Nothing) Then
                    Throw New PMInvalidTemplateException(fileName)
                End If
            End If
        Finally
            ProMoPlus.Common.CommonUtility.SafeCloseWorkbook(wbk)
        End Try
    End Sub

    ''' <summary>
    ''' Builds "major.minor" and parses it with the invariant culture, so major 4 and minor 5 give
    ''' 4.5, which must equal the database value exactly. Note that "4.10" parses to 4.1, the same
    ''' as "4.1".
    ''' </summary>
    Public Sub CheckPMversion()
        Dim pmVersion As Double = Convert.ToDouble(PMApplication.CurrentPMVersion, CultureInfo.InvariantCulture)
        If _PMdbVersion <> pmVersion Then
            Throw New PMApplicationInvalidVersionException(pmVersion, _PMdbVersion)
        End If
    End Sub

    ''' <summary>
    ''' With Windows authentication, the encrypted marker "_USE_WIN_AUTH_" is passed in the password
    ''' position; otherwise the stored, still encrypted Remote_Login is passed.
    ''' </summary>
    Public Function CreateSQLFile() As String
        With AppSettings.ConnectionConfig
            Dim Password As String = If(.WindowsAuthentication, Crypto.EncryptData("_USE_WIN_AUTH_"), .Remote_Login)
            Return CreatePMDatabase.CreateSQLScript(Me, .Remote_Database, Password, My.Settings.DSP,
                                                    CType(.DatabaseType, EProvider))
        End With
    End Function

    ''' <summary>
    ''' Works on the editable TEMPLATE.xlsx. Any version below 4 is treated as 3, and the loop walks
    ''' version by version up to 4. Version 2 therefore runs cases 3 and 4, version 4 runs only the
    ''' empty case 4, and 5 runs nothing. The workbook is saved only when a case changed it and is
    ''' always closed in Finally.
    ''' </summary>
    Public Sub UpgradeTemplate()
        Dim wbkTemplate As IWorkbook = Nothing
        Dim templateUpgraded As Boolean
        Dim templateVersion As Double
        Try
        wbkTemplate = SpreadsheetGear.Factory.GetWorkbook(UserTemplateFileName, CultureInfo.CurrentCulture)

        templateVersion = ProMoPlus.Common.CommonUtility.GetPMTemplateVersion(wbkTemplate)
        If templateVersion < 4 Then
            templateVersion = 3
        End If
        For i As Double = templateVersion To 4
            Select Case i
                Case 3
                    ' The already open workbook and no client are passed, so RepairTemplate
                    ' neither saves nor closes it and never offers the menu sheet.
                    RepairTemplate(wbkTemplate, Nothing)
                    Dim wsControls As IWorksheet = wbkTemplate.Worksheets("Controls")
                    With wsControls.Range("B1")
                        Try
                            ' Failures while unmerging are ignored, so the column is still cleared
                            ' and hidden.
                            LorsaTro.Common.CommonUtility.SafeUnMergeRange(.EntireColumn.EntireMergeArea)
                        Catch
                        End Try
                        .EntireColumn.ClearContents()
                        .Formula = "For future use"
                        .EntireColumn.Hidden = True
                    End With
                    With wbkTemplate.Worksheets("tables")
                        .Range("K2").Formula = "Field format (Numbers: US number format (#,##0.00), Dates: ShortDate/LongDate)"
                        Dim maxRowIdx As Integer = ProMoPlus.Common.CommonUtility.RangeLastRow(.UsedRange)
                        ' Walks the data rows from zero-based row 3 and fills the format column
                        ' (index 10, K) from the type in column index 2. For example, "float" gets
                        ' "#,##0.00" and "date" gets "ShortDate".
                        For rowIdx = 3 To maxRowIdx
                            Select Case (.Range(rowIdx, 2).Formula & "").ToLower()
                                Case "date"
                                    .Range(rowIdx, 10).Formula = "ShortDate"
                                Case "float"
                                    .Range(rowIdx, 10).Formula = "#,##0.00"
                                Case "integer"
                                    .Range(rowIdx, 10).Formula = "##0"
                                Case "boolean"
                                    .Range(rowIdx, 10).Value = True
                                Case "text", "varchar"
                                    .Range(rowIdx, 10).Formula = "@"
                                Case Else
                                    .Range(rowIdx, 10).Formula = ""
                            End Select
                        Next
                    End With
                    With wbkTemplate.Worksheets("Projects")
                        ' Inserting at cell 0,0 shifts every cell of Projects, Filters and Balance
                        ' one row down and one column right.
                        .Range(0, 0).EntireRow.Insert()
                        .Range(0, 0).EntireColumn.Insert()
                    End With
                    With wbkTemplate.Worksheets("Filters")
                        .Range(0, 0).EntireRow.Insert()
                        .Range(0, 0).EntireColumn.Insert()
                    End With
                    With wbkTemplate.Worksheets("Balance")
                        .Range(0, 0).EntireRow.Insert()
                        .Range(0, 0).EntireColumn.Insert()
                    End With
                    ' Stamping version 4 keeps later runs from repeating case 3.
                    ProMoPlus.Common.CommonUtility.SetWorkbookDefinedName(wbkTemplate, "TEMPLATE_VERSION", 4)
                    templateUpgraded = True
                Case 4
            End Select
        Next
        If templateUpgraded Then
            wbkTemplate.Save()
        End If
        Finally
            ProMoPlus.Common.CommonUtility.SafeCloseWorkbook(wbkTemplate)
        End Try
    End Sub

    ''' <summary>
    ''' Brings a template up to the current layout. Almost every step checks before inserting, so a
    ''' second run adds nothing new: setting rows, hidden PM names, header texts, internal columns,
    ''' language headers, quick-find conditions and control names. When no workbook is given it
    ''' opens the editable template itself and saves and closes it at the end; otherwise the caller
    ''' keeps ownership.
    ''' </summary>
    Public Sub RepairTemplate(templateWbk As IWorkbook, repairTemplateClient As IRepairTemplateClient)
        Dim closeWbk As Boolean = (templateWbk Is Nothing)
        If closeWbk Then
            templateWbk = SpreadsheetGear.Factory.GetWorkbook(UserTemplateFileName, CultureInfo.CurrentCulture)
        End If

        Dim generalSettingsSht = templateWbk.Worksheets("General Settings")
        generalSettingsSht.Range("C3").HorizontalAlignment = HAlign.Left
        generalSettingsSht.Range("A3").Formula = "Template version"
        ' Points the TEMPLATE_VERSION name at C3, which UpgradeTemplate writes through
        ' SetWorkbookDefinedName.
        ProMoPlus.Common.CommonUtility.AddWorkbookName(templateWbk, "TEMPLATE_VERSION", "='General Settings'!$C$3")

        ' idx is passed ByRef and each InsertNewSetting moves it down one row, so these settings
        ' occupy consecutive rows starting at A17. A later setting in the list lands directly
        ' below an earlier one.
        Dim idx As Integer = 16
        InsertNewSetting(generalSettingsSht, "Full Path to Template", "A", idx, "BridgeFullPathToTemplate", "",
                         "Receives the full path to the template, addressed with a formula which selects the template from various criterias being in the Excel file for example")
        MyClass.InsertNewSetting(generalSettingsSht, "Path to Estimate to be created", "A", idx, "BridgePathToEstimate", "",
                                 "Receives the full path to the estimate to be created with a formula also or fixed")
        MyClass.InsertNewSetting(generalSettingsSht, "Automatically create folder when needed", "A", idx, "BridgeAutoCreateFolder", False)
        MyClass.InsertNewSetting(generalSettingsSht, "File Name of Estimate to be created", "A", idx, "BridgeFileNameOfEstimate", "")
        MyClass.InsertNewSetting(generalSettingsSht, "NT group pattern", "A", idx, "NTGroupPattern", "")

        ' The second block starts at row 54 and continues through the domain settings block, whose
        ' helper returns the next free row.
        idx = 53
        MyClass.InsertNewSetting(generalSettingsSht, "Change tracking for PMPService enabled", "A", idx, "PM_CHANGE_TRACKING_ENABLED", False)
        MyClass.InsertNewSetting(generalSettingsSht, "Excel_Editor enabled", "A", idx, "PM_UCC_ENABLED", False)
        MyClass.InsertNewSetting(generalSettingsSht, "Use UTC times", "A", idx, "PM_USE_UTC_TIMES", False)
        MyClass.InsertNewSetting(generalSettingsSht, "Excel_Editor psw", "A", idx, "PM_UCC_PSW", "")
        MyClass.InsertNewSetting(generalSettingsSht, "Enable QDV functions", "A", idx, "PM_QDV_FUNCTIONS_ENABLED", True)
        MyClass.InsertNewSetting(generalSettingsSht, "Enable Quick Find", "A", idx, "PM_QUICKFIND_ENABLED", True)
        MyClass.InsertNewSetting(generalSettingsSht, "Enable Quick Filter", "A", idx, "PM_QUICKFILTER_ENABLED", True)
        MyClass.InsertNewSetting(generalSettingsSht, "Enable Quick Filter + Current Filter", "A", idx, "PM_QUICKFILTER_PLUS_CURRENTFILTER_ENABLED", True)

        idx = AddTemplateDomainSettings(templateWbk, idx)

        MyClass.InsertNewSetting(generalSettingsSht, "Enable Estimate Workflow", "A", idx, "PM_ESTIMATE_WORKFLOW_ENABLED", False)

        MyClass.InsertNewSetting(generalSettingsSht, "Also clone attached estimate when cloning project", "A", idx, "PM_CLONE_PROJECT_WITH_ESTIMATE", False)
        MyClass.InsertNewSetting(generalSettingsSht, "Refresh projects on ProMo+ activation/focus", "A", idx, "PM_RefreshOnApplicationActivated", False)
        MyClass.InsertNewSetting(generalSettingsSht, "Memorize search options for child tables", "A", idx, "PM_MemorizeSearchOptionsForChildTables", False)
        MyClass.InsertNewSetting(generalSettingsSht, "Quick Find default column", "A", idx, "PM_QuickFindDefaultColumn", "")
        MyClass.InsertNewSetting(generalSettingsSht, "Quick Find default condition", "A", idx, "PM_QuickFindDefaultCondition", "StartsWith")

        ' Creates the PM sheet when it is missing. VeryHidden keeps it out of the workbook's own
        ' unhide list.
        Dim PM_WorkSht = templateWbk.Worksheets("PM")
        If PM_WorkSht Is Nothing Then
            PM_WorkSht = templateWbk.Worksheets.Add()
            PM_WorkSht.Name = "PM"
        End If
        PM_WorkSht.Visible = SheetVisibility.VeryHidden
        ' Each name is rebuilt at workbook scope, after any sheet-scoped copy on PM is removed.
        ' The entries without a sheet get an empty formula.
        CreateWkbSetting(PM_WorkSht, templateWbk, "PMLogin", "=PM!$A$1")
        CreateWkbSetting(PM_WorkSht, templateWbk, "PMLoginIsAdmin", "=PM!$A$2")
        CreateWkbSetting(PM_WorkSht, templateWbk, "PMLoginGroupID", "=PM!$A$3")
        CreateWkbSetting(PM_WorkSht, templateWbk, "PMLoginGroupName", "=PM!$A$4")
        CreateWkbSetting(Nothing, templateWbk, "PMLoginUserGroupPath", "")
        CreateWkbSetting(Nothing, templateWbk, "PMLoginEmail", "")
        CreateWkbSetting(Nothing, templateWbk, "PMLoginTelephone", "")
        CreateWkbSetting(Nothing, templateWbk, "PMLoginComment", "")
        CreateWkbSetting(PM_WorkSht, templateWbk, "PMInRestrictedMode", "=PM!$A$5")
        CreateWkbSetting(PM_WorkSht, templateWbk, "PMNTAccount", "=PM!$A$6")
        CreateWkbSetting(Nothing, templateWbk, "PMProjectGroupPath", "")
        CreateWkbSetting(Nothing, templateWbk, "PMProjectGroupName", "")

        Dim internalTablesSht = templateWbk.Worksheets("tables")
        internalTablesSht.Range("O2").Formula = "Serie name"
        internalTablesSht.Range("P2").Formula = "Computed expression"
        internalTablesSht.Range("Q2").Formula = "Virtual expression"
        internalTablesSht.Range("R2").Formula = "Is Quick Search enabled" & vbCrLf & "(1 or yes; 0 or no)"
        ' Copies the header formatting of N1:N3 onto the four new header columns O to R.
        internalTablesSht.Range("N1:N3").Copy(internalTablesSht.Range("O1:R3"), PasteType.PasteFormats)
        internalTablesSht.Range("R2").EntireColumn.HorizontalAlignment = HAlign.Center

        InsertInternalProjectColumns(internalTablesSht)

        Dim validationsSht As IWorksheet = templateWbk.Worksheets("Validations")
        With validationsSht
            .Range("D:Z").EntireColumn.Hidden = False
            .Range("D1").Value = "Native language"
            .Range("D2").Value = "English"
            .Range("E2").Value = "French"
            .Range("F2").Value = "Spanish"
            .Range("G2").Value = "Dutch"
            .Range("H2").Value = "Italian"
            .Range("I2").Value = "German"
            .Range("J2").Value = "Chinese"
            .Range("D1:J2").Interior.Color = .Range("A1").Interior.Color
        End With

        ' Rows 24 to 26 must hold email, telephone and comment. When B24 holds something else, for
        ' example "x", a row is inserted and "x" moves to B25; the next two checks then insert
        ' again, so "x" ends up at B27 below the three fixed rows.
        Dim internalCtrlsShts = templateWbk.Worksheets("internal_tables")
        If internalCtrlsShts IsNot Nothing Then
            If internalCtrlsShts.Range("B24").Value Is Nothing OrElse internalCtrlsShts.Range("B24").Value.ToString() <> "email" Then
                internalCtrlsShts.Range("B24").EntireRow.Insert()
                internalCtrlsShts.Range("B24").Value = "email"
                internalCtrlsShts.Range("C24").Value = "varchar"
                internalCtrlsShts.Range("D24").Value = 100
                internalCtrlsShts.Range("M24").Value = "Email"
            End If
            If internalCtrlsShts.Range("B25").Value Is Nothing OrElse internalCtrlsShts.Range("B25").Value.ToString() <> "telephone" Then
                internalCtrlsShts.Range("B25").EntireRow.Insert()
                internalCtrlsShts.Range("B25").Value = "telephone"
                internalCtrlsShts.Range("C25").Value = "varchar"
                internalCtrlsShts.Range("D25").Value = 25
                internalCtrlsShts.Range("M25").Value = "Telephone"
            End If
            If internalCtrlsShts.Range("B26").Value Is Nothing OrElse internalCtrlsShts.Range("B26").Value.ToString() <> "comment" Then
                internalCtrlsShts.Range("B26").EntireRow.Insert()
                internalCtrlsShts.Range("B26").Value = "comment"
                internalCtrlsShts.Range("C26").Value = "varchar"
                internalCtrlsShts.Range("D26").Value = 250
                internalCtrlsShts.Range("M26").Value = "Comment"
            End If

            ' When M1 or M2 still hold language headers, columns M:S are moved to BA:BG, and
            ' BA2:BG2 are copied from the tables sheet.
            If internalCtrlsShts.Range("M1").Text.ToLowerInvariant() = "native language" OrElse
               internalCtrlsShts.Range("M2").Text.ToLowerInvariant() = "english" OrElse
               internalCtrlsShts.Range("M2").Text.ToLowerInvariant() = "french" Then
                internalCtrlsShts.Range("M:S").Copy(internalCtrlsShts.Range("BA:BG"))
                internalCtrlsShts.Range("M:S").Clear()
                internalCtrlsShts.Range("BA2:BG2").Value = internalTablesSht.Range("BA2:BG2").Value
            End If
        End If


        ' Errors while adjusting the Controls header are logged, and the rest of the repair
        ' continues.
        Try
            Dim controlsSht = templateWbk.Worksheets("Controls")
            controlsSht.Range("Y1:Y3").UnMerge()
            controlsSht.Range("Y2").Formula = "Is enabled in read mode for old project versions (True/False)"
        Catch ex As Exception
            classLogger.Error(ex)
        End Try

        Dim internalLstsSht = templateWbk.Worksheets("internal_lists")
        If internalLstsSht IsNot Nothing Then
            ' The quick-find condition list that the PM_QuickFindDefaultCondition setting (default
            ' StartsWith) is meant to choose from.
            internalLstsSht.Range("C1").Value = "Quick Find default condition"
            internalLstsSht.Range("C2").Value = "Equals"
            internalLstsSht.Range("C3").Value = "StartsWith"
            internalLstsSht.Range("C4").Value = "EndsWith"
            internalLstsSht.Range("C5").Value = "LikeOp"
            internalLstsSht.Range("C6").Value = "GreaterThan"
            internalLstsSht.Range("C7").Value = "LessThan"
            internalLstsSht.Range("C8").Value = "GreaterThanOrEqual"
            internalLstsSht.Range("C9").Value = "LessThanOrEqual"
            internalLstsSht.Range("C10").Value = "NotEquals"
            internalLstsSht.Range("C11").Value = "NotStartsWith"
            internalLstsSht.Range("C12").Value = "NotEndsWith"
            internalLstsSht.Range("C13").Value = "NotLikeOp"
        End If

        UpdateControlDeclarations(templateWbk.Worksheets(ProMoPlus.Apps.PMDescriptor.ViewModeE.projects.ToString))
        UpdateControlDeclarations(templateWbk.Worksheets(ProMoPlus.Apps.PMDescriptor.ViewModeE.filters.ToString))
        AddControlNames(templateWbk, True)
        ProMoPlus.Apps.PMDescriptor.SetDefaultProjectExcelNames(templateWbk, CurrentUser.UserGroupPath)
        ProMoPlus.Apps.PMDescriptor.SetDefaultModeExcelNames(templateWbk)

        ' The menu sheet is offered only when a client exists, the sheet is missing and the client
        ' agrees. Its whole range is copied from TEMPLATE_PMMenuSheet.xlsx in the installation
        ' folder.
        If repairTemplateClient IsNot Nothing AndAlso templateWbk.Sheets("PMMenu") Is Nothing AndAlso repairTemplateClient.CanAddPMMenuSheetPrompt() Then
            Dim srcWbk As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(Path.Combine(GetInstallationDirectory(), "TEMPLATE_PMMenuSheet.xlsx"), CultureInfo.CurrentCulture)
            Dim destWsht = templateWbk.Worksheets.Add()
            destWsht.Name = "PMMenu"
            srcWbk.Worksheets("PMMenu").Range.Copy(destWsht.Range, PasteType.PasteAll)
            srcWbk.Close()
        End If

        If closeWbk Then
            templateWbk.Save()
            templateWbk.Close()
        End If
    End Sub

    ''' <summary>
    ''' Removes any sheet-scoped name (when a sheet is given) and any workbook-scoped name before
    ''' adding the workbook-scoped one, so exactly one definition remains.
    ''' </summary>
    Private Sub CreateWkbSetting(wsht As IWorksheet, wbk As IWorkbook, name As String, formula As String)
        If wsht IsNot Nothing Then
            ProMoPlus.Common.CommonUtility.DeleteWorksheetName(wsht, name)
        End If
        ProMoPlus.Common.CommonUtility.DeleteWorkbookName(wbk, name)
        ProMoPlus.Common.CommonUtility.AddWorkbookName(wbk, name, formula)
    End Sub

    ''' <summary>
    ''' Collects existing column names from column B, starting at zero-based row 3 and stopping at
    ''' the first row with text in column A. Each missing internal column is inserted at row 4, so
    ''' later inserts sit above earlier ones, with display orders counting down from 7. When all are
    ''' missing, they read from top to bottom: number 1, projectver_letter 2, creationdate 3,
    ''' lastchgdate 4, lastchguser 5, lastqdvpath 6, project_creationdate 7. A single missing column
    ''' still gets 7.
    ''' </summary>
    Private Sub InsertInternalProjectColumns(tablesSht As IWorksheet)
        Dim existingCols As New List(Of String)
        Dim arIdx As Integer = 3
        While arIdx < tablesSht.UsedRange.RowCount AndAlso tablesSht.Range(arIdx, 0).Text.Trim() = ""
            existingCols.Add(tablesSht.Range(arIdx, 1).Text)
            arIdx += 1
        End While

        Dim InsertColumn = Sub(columnName As String, rowNo As Integer, colDisplayOrder As Integer)
                               tablesSht.Range("A" & rowNo).EntireRow.Insert()
                               tablesSht.Range("B" & rowNo).Value = columnName
                               tablesSht.Range("F" & rowNo).Value = colDisplayOrder
                               tablesSht.Range("F" & rowNo).Interior.Color = SpreadsheetGear.Colors.White
                           End Sub
        Dim aInternalCol = New String() {"project_creationdate", "lastqdvpath", "lastchguser", "lastchgdate", "creationdate", "projectver_letter", "number"}
        Dim colCount As Integer = aInternalCol.Count()
        For Each internalCol In aInternalCol
            If Not existingCols.Contains(internalCol) Then
                InsertColumn(internalCol, 4, colCount)
                colCount -= 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tests the description in column colName at row rowIdx+1. When it differs, a row is inserted
    ''' and the name is recreated to point at column C of that row, with the default value. Example:
    ''' rowIdx 16 and BridgeFullPathToTemplate gives A17 and 'General Settings'!$C$17. A matching
    ''' row keeps its current value, and rowIdx advances either way.
    ''' </summary>
    Private Sub InsertNewSetting(wsht As IWorksheet, desc As String, colName As String, ByRef rowIdx As Integer, name As String, value As Object, Optional comment As String = Nothing)
        Dim cellName As String = colName & (rowIdx + 1).ToString()
        If wsht.Range(cellName).Formula <> desc Then
            wsht.Range(cellName).EntireRow.Insert()
            wsht.Range(cellName).Formula = desc
            wsht.Range(cellName).HorizontalAlignment = HAlign.Right
            ProMoPlus.Common.CommonUtility.DeleteWorksheetName(wsht, name)
            ProMoPlus.Common.CommonUtility.DeleteWorkbookName(wsht.Workbook, name)
            ProMoPlus.Common.CommonUtility.AddWorkbookName(wsht.Workbook, name, "='General Settings'!$C$" & (rowIdx + 1))
            wsht.Workbook.Names(name).RefersToRange.Value = value
            wsht.Workbook.Names(name).RefersToRange.HorizontalAlignment = HAlign.Left
            If Not String.IsNullOrEmpty(comment) Then
                wsht.Range(cellName).ClearComments()
                wsht.Range(cellName).AddComment(comment)
            End If
        End If
        rowIdx += 1
    End Sub

    Public Shared ReadOnly Property IsBeta As Boolean
        Get
            Return LicenseVersion.IsBeta
        End Get
    End Property

    ''' <summary>
    ''' Only major.minor; CheckPMversion parses exactly this string.
    ''' </summary>
    Public Shared ReadOnly Property CurrentPMVersion As String
        Get
            Return LicenseVersion.GetMajorVersion().ToString() & "." & LicenseVersion.GetMinorVersion().ToString()
        End Get
    End Property

    Public Shared ReadOnly Property VersionCompleteAndBetaMention As String
        Get
            Dim betaMention As String = ""
            If IsBeta Then
                betaMention = " Beta"
            End If
            Return LicenseVersion.GetMajorVersion().ToString() & "." & LicenseVersion.GetMinorVersion().ToString() & "." & LicenseVersion.GetMinorSubVersion().ToString() & betaMention
        End Get
    End Property

    Public Shared ReadOnly Property VersionComplete As String
        Get
            Return LicenseVersion.GetMajorVersion().ToString() & "." & LicenseVersion.GetMinorVersion().ToString() & "." & LicenseVersion.GetMinorSubVersion().ToString()
        End Get
    End Property

    ''' <summary>
    ''' Audit name for lock and change columns: the login for application users and the directory's
    ''' current NT name for others. Any exception yields "N/A".
    ''' </summary>
    Public Function GetChangeUserName() As String
        Try
            If CurrentUser.UserType = PMUserType.Application Then
                Return CurrentUser.Login
            Else
                Return AD.CurrentUserNTName
            End If
        Catch
            Return "N/A"
        End Try
    End Function

    ''' <summary>
    ''' For non-application users, the account name is resolved from the stored SID and falls back
    ''' to the stored login when that gives Nothing. Any exception yields "N/A".
    ''' </summary>
    Public Function GetPMLoginName() As String
        Try
            If CurrentUser.UserType = PMUserType.Application Then
                Return CurrentUser.Login
            Else
                Return If(ActiveDirectory.GetAccountNameFromSID(CurrentUser.SID), CurrentUser.Login)
            End If
        Catch
            Return "N/A"
        End Try
    End Function

    ''' <summary>
    ''' Directories store their folder name and other types their file name. Only the Document type
    ''' loads zipped file bytes; it requires the file to exist and otherwise logs a warning and
    ''' returns without writing. The table adapter receives filename, estimatenumber and
    ''' document_type plus id, and InsertOrUpdate is given an empty criteria dictionary.
    ''' </summary>
    Public Sub AddProjectDocument(projDoc As EmbeddedDocument)
        If projDoc.DocumentType = DocumentType.Directory Then
            projDoc.FileName = New DirectoryInfo(projDoc.FilePath).Name
        Else
            projDoc.FileName = Path.GetFileName(projDoc.FilePath)
            If projDoc.DocumentType = DocumentType.Document Then
                If Not File.Exists(projDoc.FilePath) Then
                    ProMoPlus.Common.CommonUtility.WriteToLog(String.Format("WARNING: PMapp.AddProjectDocument - File '{0}' NOT exists.", projDoc.FilePath))
                    Return
                End If
                projDoc.Data = ZipUtility.GetFileZipBytes(projDoc.FilePath, "")
            End If
        End If
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Dim ta = New TableAdapter(connMgr, "embededdocuments", True, New List(Of String) From {"filename", "estimatenumber", "document_type"}, "id")
            ta.AddParameter("filepath", DbType.String, 255, projDoc.FilePath)
            ta.AddParameter("whoown", DbType.String, 50, projDoc.Whoown)
            ta.AddParameter("estimatenumber", DbType.Int32, 0, projDoc.ProjectID)
            ta.AddParameter("filename", DbType.String, 255, projDoc.FileName)
            ta.AddParameter("filepath", DbType.String, 255, projDoc.FilePath)
            If projDoc.DocumentType = DocumentType.Document Then
                ta.AddParameter("datareport", DbType.Binary, -1, projDoc.Data)
            End If
            ta.AddParameter("username", DbType.String, 50, GetChangeUserName())
            ta.AddParameter("document_type", DbType.Int32, 0, projDoc.DocumentType)
            ta.AddParameter("lastchguser", DbType.String, 50, GetChangeUserName())
            ' reportchunk 1 and iszipped "yes" match the single zipped blob built by
            ' GetFileZipBytes; GetProjectDocument later unzips it.
            ta.AddParameter("reportchunk", DbType.Int32, -1, 1)
            ta.AddParameter("iszipped", DbType.String, 3, "yes")
            Dim keySelectCrit As New Dictionary(Of String, Object)
            ta.InsertOrUpdate(keySelectCrit)
        End Using
    End Sub

    ''' <summary>
    ''' datareport is selected only when loadData is True; otherwise Data stays Nothing. The result
    ''' is Nothing when no row has that id.
    ''' </summary>
    Public Function GetEmbeddedDocument(docID As Integer, Optional loadData As Boolean = False) As EmbeddedDocument
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Using cmd = connMgr.CreateCommand("SELECT whoown, estimatenumber, filename, filepath, document_type" & If(loadData, ", datareport", "") & " FROM embededdocuments WHERE id = @id")
                cmd.AddParameter("@id", DbType.Int32, docID)
                Using dr = cmd.ExecuteReader()
                    If dr.Read Then
                        Dim embDoc As New EmbeddedDocument
                        With embDoc
                            .Whoown = CStr(dr.Item("whoown"))
                            .ProjectID = CInt(dr.Item("estimatenumber"))
                            .FileName = CStr(dr.Item("filename"))
                            .FilePath = CStr(dr.Item("filepath"))
                            .DocumentType = CType(dr.Item("document_type"), DocumentType)
                            .Data = CType(If(loadData, dr.Item("datareport"), Nothing), Byte())
                        End With
                        Return embDoc
                    Else
                        Return Nothing
                    End If
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Scans every used cell. Text that starts with a known control keyword, checked after Trim and
    ''' ToUpper, gets a trailing ';' when it has none. Example: "ComboList: x" becomes "ComboList:
    ''' x;", written with its original casing.
    ''' </summary>
    Public Shared Sub UpdateControlDeclarations(wsht As IWorksheet)
        Dim usedRange As IRange = wsht.UsedRange
        For rIdx As Integer = 0 To usedRange.RowCount - 1
            For cIdx As Integer = 0 To usedRange.ColumnCount - 1
                Dim ctrlType = usedRange.Item(rIdx, cIdx).Text
                If Not String.IsNullOrEmpty(ctrlType) Then
                    ctrlType = ctrlType.Trim().ToUpper()
                    If (ctrlType.StartsWith("TEXTBOX") OrElse ctrlType.StartsWith("BUILT") OrElse
                       ctrlType.StartsWith("COMBOLIST") OrElse ctrlType.StartsWith("CALENDAR") OrElse
                       ctrlType.StartsWith("MULTIPLELIST")) OrElse ctrlType.StartsWith("CHECKBOX") Or
                       ctrlType.StartsWith("CHECKEDLISTBOX") Then
                        If Not ctrlType.EndsWith(";") Then
                            usedRange.Item(rIdx, cIdx).Value = usedRange.Item(rIdx, cIdx).Text.Trim() & ";"
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Walks the Controls sheet from zero-based row 3, skipping names with spaces or '#'. With the
    ''' flag set, NAME_VALUE, NAME_OLDVALUE and NAME_ISCHANGED are rebuilt at workbook scope on
    ''' columns D, V and W of that row. For a control "Client" in row 6, CLIENT_VALUE refers to
    ''' ='Controls'!$D$6 and W6 becomes =NOT(EXACT(CLIENT_VALUE,CLIENT_OLDVALUE)), using the API's
    ''' list separator. Errors are reported and not rethrown.
    ''' </summary>
    Public Shared Sub AddControlNames(templateWbk As IWorkbook, addControlValueExcelNames As Boolean)
        Try
            Using New TimeReport("AddControlNames", classLogger)
                Dim srcRange = templateWbk.Worksheets("Controls").Range
                Dim lastRowIdx = ProMoPlus.Common.CommonUtility.RangeLastRow(templateWbk.Worksheets("Controls").UsedRange)
                For rowIdx As Integer = 3 To lastRowIdx
                    Dim ctrlName = srcRange(rowIdx, 0).Text
                    If Not String.IsNullOrEmpty(ctrlName) AndAlso Not ctrlName.Contains(" ") AndAlso Not ctrlName.Contains("#") Then
                        ctrlName = ctrlName.Trim().ToUpper()
                        If addControlValueExcelNames Then
                            'Remove value excel name if existing on sheet
                            For Each xlSht As IWorksheet In templateWbk.Worksheets
                                ProMoPlus.Common.CommonUtility.DeleteWorksheetName(xlSht, ctrlName + "_VALUE")
                                ProMoPlus.Common.CommonUtility.DeleteWorksheetName(xlSht, ctrlName + "_OLDVALUE")
                                ProMoPlus.Common.CommonUtility.DeleteWorksheetName(xlSht, ctrlName + "_ISCHANGED")
                            Next
                            'Remove value excel name if existing on workbook
                            ProMoPlus.Common.CommonUtility.DeleteWorkbookName(templateWbk, ctrlName + "_VALUE")
                            ProMoPlus.Common.CommonUtility.DeleteWorkbookName(templateWbk, ctrlName + "_OLDVALUE")
                            ProMoPlus.Common.CommonUtility.DeleteWorkbookName(templateWbk, ctrlName + "_ISCHANGED")
                            ProMoPlus.Common.CommonUtility.AddWorkbookName(templateWbk, ctrlName + "_VALUE", "='Controls'!" & srcRange(rowIdx, 3).Address)
                            ProMoPlus.Common.CommonUtility.AddWorkbookName(templateWbk, ctrlName + "_OLDVALUE", "='Controls'!" & srcRange(rowIdx, 21).Address)
                            ProMoPlus.Common.CommonUtility.AddWorkbookName(templateWbk, ctrlName + "_ISCHANGED", "='Controls'!" & srcRange(rowIdx, 22).Address)
                            ' The list separator comes from the API, so the formula keeps the
                            ' argument separator it expects.
                            srcRange(rowIdx, 22).Formula = "=NOT(EXACT(" & ctrlName & "_VALUE" & ProMoPlus_API.ProMoPlusAPI.ListSeparator & ctrlName & "_OLDVALUE))"
                        Else
                            srcRange(rowIdx, 22).Formula = "=NOT(EXACT(" & srcRange(rowIdx, 3).Address & ProMoPlus_API.ProMoPlusAPI.ListSeparator & srcRange(rowIdx, 21).Address & "))"
                        End If
                    End If
                Next
            End Using
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Takes the edit lock with a single conditional update: the project must be active and its
    ''' editing_date_time must be more than 6 minutes old. The result is True only when exactly one
    ''' row changed. The date function names come from the connection manager, so the SQL fits the
    ''' provider.
    ''' </summary>
    Public Function BeginProjectUpdate(projectID As Integer) As Boolean
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Using cmd = connMgr.CreateCommand(String.Format("UPDATE projects SET being_edited_by = @being_edited_by, editing_date_time = {0} WHERE id = @id and isactive = 1 and {1}(minute,editing_date_time,{0}) > 6",
                                                           connMgr.GetDateFncName(), connMgr.GetDateDiffFncName()))
                cmd.AddParameter("@being_edited_by", DbType.String, GetChangeUserName())
                cmd.AddParameter("@id", DbType.Int32, projectID)
                Dim nb As Integer = cmd.ExecuteNonQuery()
                Return nb = 1
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Resets the holder and timestamp to their column defaults, whoever holds the lock.
    ''' </summary>
    Public Sub EndProjectUpdate(projectID As Integer)
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Using cmd = connMgr.CreateCommand("UPDATE projects SET being_edited_by = default, editing_date_time = default WHERE id = @id")
                cmd.AddParameter("@being_edited_by", DbType.String, GetChangeUserName())
                cmd.AddParameter("@id", DbType.Int32, projectID)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Refreshes the holder and timestamp with no age or active check. A holder has to call it
    ''' within 6 minutes, or BeginProjectUpdate lets another user take the lock.
    ''' </summary>
    Public Sub UpdateProjectUpdate(projectID As Integer)
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Using cmd = connMgr.CreateCommand(String.Format("UPDATE projects SET being_edited_by = @being_edited_by, editing_date_time = {0} WHERE id = @id", connMgr.GetDateFncName()))
                cmd.AddParameter("@being_edited_by", DbType.String, GetChangeUserName())
                cmd.AddParameter("@id", DbType.Int32, projectID)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns its results through ByRef. IsLocked uses the same 6-minute window as
    ''' BeginProjectUpdate: 1 when the last edit time lies within the last 6 minutes, else 0. A
    ''' missing project sets every output to its empty value.
    ''' </summary>
    Public Sub CheckProject(projectID As Integer, ByRef projectExists As Boolean, ByRef isActive As Boolean, ByRef isLocked As Boolean, ByRef beingEditedBy As String, ByRef editingDate As Date)
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Using dr = connMgr.GetDataReader(String.Format("SELECT isactive, being_edited_by, editing_date_time, case when {1}(minute,editing_date_time,{2}) > 6 then 0 else 1 end as IsLocked FROM projects WHERE id = {0}",
                                                          projectID, connMgr.GetDateDiffFncName(), connMgr.GetDateFncName()))
                projectExists = dr.Read
                If projectExists Then
                    isActive = CBool(dr.Item("isactive"))
                    isLocked = CBool(dr.Item("IsLocked"))
                    beingEditedBy = CStr(dr.Item("being_edited_by"))
                    editingDate = CDate(dr.Item("editing_date_time"))
                Else
                    isActive = False
                    isLocked = False
                    beingEditedBy = ""
                    editingDate = Nothing
                End If
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Exact, case-sensitive table names; anything else counts as user-defined.
    ''' </summary>
    Public Shared Function IsBuiltInTable(tblName As String) As Boolean
        Select Case tblName
            Case "document_type", "embededdocuments", "list_permissions", "list_relations", "list_tree", "list_values",
                 MainTableName, "rules", "settings", "upgrade", "users", "xlreports"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The first list applies to every table; project_creationdate, lastqdvpath and
    ''' projectver_letter count as built-in only for the projects table.
    ''' </summary>
    Public Shared Function IsBuiltInColumn(columnName As String, tblName As String) As Boolean
        Select Case columnName
            Case "number", "whoown", "creationdate", "lastchguser", "lastchgdate", "projectid", "projectver", "isactive",
                 "being_edited_by", "editing_date_time", "ltlabel"
                Return True
            Case Else
                If tblName = MainTableName Then
                    Select Case columnName
                        Case "project_creationdate", "lastqdvpath", "projectver_letter"
                            Return True
                        Case Else
                    End Select
                End If
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Converts user types 2 and 3 whose sid does not yet start with "S-". A login that already
    ''' looks like a SID is used as is; otherwise the SID is resolved from the login and then from
    ''' the username. Resolved rows get login set to username and the new sid, unresolved rows are
    ''' left alone, and errors are only reported.
    ''' </summary>
    Private Sub UpgradeUsersChangeLoginToSID(pConMgr As ConnectionManager)
        Try
            Using connMgr = pConMgr
                connMgr.OpenConnection()
                Try
                    Using dt = connMgr.GetDataTable("select id, username, login, user_type, sid from users where user_type in (2,3) and sid not like 'S-%'")
                        If dt.Rows.Count > 0 Then
                            Using cmd = connMgr.CreateCommand("update users set login = @login, sid = @sid where id = @id")
                                cmd.AddParameter("@id", DbType.Int32, 0)
                                cmd.AddParameter("@login", DbType.String, "")
                                cmd.AddParameter("@sid", DbType.String, "")
                                For Each dr As DataRow In dt.Rows
                                    Dim username As String = CStr(dr.Item("username"))
                                    Dim login As String = CStr(dr.Item("login"))
                                    Dim userID As Integer = CInt(dr.Item("id"))
                                    Dim userType As Integer = CInt(dr.Item("user_type"))
                                    Dim sid As String = Nothing
                                    If login.StartsWith("S-") Then
                                        sid = login
                                    Else
                                        sid = AD.GetSIDFromLogin(login, userType)
                                        If sid Is Nothing Then
                                            sid = AD.GetSIDFromLogin(username, userType)
                                        End If
                                    End If
                                    If sid IsNot Nothing Then
                                        cmd.Parameters("@id").Value = userID
                                        cmd.Parameters("@login").Value = username
                                        cmd.Parameters("@sid").Value = sid
                                        cmd.ExecuteNonQuery()
                                    End If
                                Next
                            End Using
                        End If
                    End Using
                Catch ex As Exception
                    ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, False, "")
                End Try
            End Using
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the stored procedure on this instance's connection and joins the caller's transaction
    ''' when one is given.
    ''' </summary>
    Public Sub InsertNewProjectVersion(projectGuid As Guid, projectVer As Integer, Optional transaction As DbTransaction = Nothing)
        Using cmd = _conMgr.CreateCommand("dbo.InsertNewProjectVersion", transaction)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.AddParameter("@projectID", DbType.Guid, projectGuid)
            cmd.AddParameter("@projectVer", DbType.Int32, projectVer)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

#Region "Customizations"

    ''' <summary>
    ''' Settings are loaded first because UCC needs the stored password. IsInitialized becomes True
    ''' only after everything has succeeded.
    ''' </summary>
    Public Sub Init()
        LoadSettings()
        UCC = New UCC(Me, _UCCpsw)
        PMNumber = New PMNumber(Me)
        _isInitialized = True
    End Sub

    ''' <summary>
    ''' Mapped from the numeric STATUSMODIFY setting; 0, 1 and 2 map to Ask, AlwaysChange and
    ''' NeverChange.
    ''' </summary>
    Public Enum ModifyNumberOption
        Ask = 0
        AlwaysChange = 1
        NeverChange = 2
    End Enum

    ''' <summary>
    ''' Sets defaults, then detects optional schema features from column existence. It reads two
    ''' result sets: settings rows dispatched by upper-cased variablename, then the top-level user
    ''' groups, whose ids are exactly four characters. Flags are True when the value equals 1; the
    ''' hide-buttons setting is inverted into _QDVFunctionsEnabled. Unknown names are ignored.
    ''' </summary>
    Private Sub LoadSettings()
        Dim oidcClientOptions = New IdentityModel.OidcClient.OidcClientOptions()
        GLB_DOC_ALLOWED_EXTENSIONS = "xls* ; doc* ; pdf ; txt".Split(";"c)
        GLB_DOC_MAX_ZIP_FILESIZE = 10

        Using cm As ConnectionManager = MasterConMgr
            cm.OpenConnection()
            _projectCreationDateEnabled = cm.ColumnExists(MainTableName, "project_creationdate")
            _PMEstWfEnabled = cm.ColumnExists(MainTableName, "ewf_parent_projectid")
            Using reader = cm.GetDataReader("select * from settings; select id, label from list_tree where source = 'users' and label in ('Added Users', 'Removed Users') and len(id) = 4")
                While reader.Read()
                    Dim varText As String = reader.Item("variabletext").ToString()
                    Select Case reader.Item("variablename").ToString().ToUpper()
                        Case "CHANGE_TRACKING_ENABLED"
                            _changeTrackingEnabled = CInt(reader.Item("variablevalue")) = 1
                        Case "USE_UTC_TIMES"
                            _useUTCtimes = CInt(reader.Item("variablevalue")) = 1
                        Case "UCC_ENABLED"
                            _UCCEnabled = CInt(reader.Item("variablevalue")) = 1
                        Case "UCC_PSW"
                            _UCCpsw = varText
                        Case "HIDEQDVESTIMATEBUTTONS"
                            ' A stored 1 means hide, so the functions are enabled for any other
                            ' value.
                            _QDVFunctionsEnabled = CInt(reader.Item("variablevalue")) <> 1
                        Case "STATUSMODIFY"
                            Me.GLB_StatusModify = CType(CInt(reader.Item("variablevalue")), ModifyNumberOption)
                        Case DOCSORLINKS
                            Me.GLB_LinksOrDocuments = CInt(reader.Item("variablevalue"))
                        Case DOC_ALLOWED_EXTENSIONS
                            Me.GLB_DOC_ALLOWED_EXTENSIONS = reader.Item("variabletext").ToString().Split(";"c)
                        Case DOC_MAX_ZIP_FILESIZE
                            Me.GLB_DOC_MAX_ZIP_FILESIZE = CInt(reader.Item("variablevalue"))
                        Case "PROMOPLUS_VERSION"
                            _PMdbVersion = CDbl(reader.Item("variablevalue"))
                        Case "OIDC_ENABLED"
                            _isOidcEnabled = CInt(reader.Item("variablevalue")) = 1
                        Case "OIDC_AUTHORITY"
                            oidcClientOptions.Authority = varText
                        Case "OIDC_CLIENTID"
                            oidcClientOptions.ClientId = varText
                        Case "OIDC_SCOPE"
                            oidcClientOptions.Scope = varText
                        Case "OIDC_REDIRECTURI"
                            oidcClientOptions.RedirectUri = varText
                        Case "OIDC_CLIENTSECRET"
                            oidcClientOptions.ClientSecret = varText
                        Case "OIDC_AUTHORIZERESPONSEMODE"
                            oidcClientOptions.ResponseMode = CType(CInt(reader.Item("variablevalue")), IdentityModel.OidcClient.OidcClientOptions.AuthorizeResponseMode)
                        Case "OIDC_AUTHENTICATIONFLOW"
                            oidcClientOptions.Flow = CType(CInt(reader.Item("variablevalue")), IdentityModel.OidcClient.OidcClientOptions.AuthenticationFlow)
                        Case "OIDC_POLICY.REQUIREAUTHORIZATIONCODEHASH"
                            oidcClientOptions.Policy.RequireAuthorizationCodeHash = CInt(reader.Item("variablevalue")) = 1
                        Case "OIDC_POLICY.REQUIREACCESSTOKENHASH"
                            oidcClientOptions.Policy.RequireAccessTokenHash = CInt(reader.Item("variablevalue")) = 1
                        Case "OIDC_POLICY.REQUIREIDENTITYTOKENONREFRESHTOKENRESP"
                            oidcClientOptions.Policy.RequireIdentityTokenOnRefreshTokenResponse = CInt(reader.Item("variablevalue")) = 1
                        Case "OIDC_POLICY.REQUIREIDENTITYTOKENSIGNATURE"
                            oidcClientOptions.Policy.RequireIdentityTokenSignature = CInt(reader.Item("variablevalue")) = 1
                        Case "OIDC_LOGIN_ATTRIBUTE"
                            _oidcAppLoginClaimType = varText
                    End Select
                End While

                ' Moves on to the second SELECT, the list_tree groups.
                reader.NextResult()
                While reader.Read()
                    Select Case reader.Item("label").ToString()
                        Case "Added Users"
                            _addedUsersPMGroup = New PMGroup With {.ID = reader.Item("id").ToString(), .Name = reader.Item("label").ToString()}
                        Case "Removed Users"
                            _removedUsersPMGroup = New PMGroup With {.ID = reader.Item("id").ToString(), .Name = reader.Item("label").ToString()}
                    End Select
                End While
            End Using
        End Using

        ' The options are assigned only after reading succeeds, so an exception part-way through
        ' keeps the previous options.
        _oidcClientOptions = oidcClientOptions

        classLogger.Info("QDVFunctionsEnabled: {0}", _QDVFunctionsEnabled)
    End Sub

#End Region

#Region "Customize_Excel_Editor.dll"

    ''' <summary>
    ''' Under a debugger, three particular Windows user names map to fixed development build paths.
    ''' Everyone else, and any debugger user not listed, gets bin\Customize_Excel_Editor.dll in the
    ''' admin folder.
    ''' </summary>
    Public ReadOnly Property CustomizeLibraryFileName As String
        Get
            If System.Diagnostics.Debugger.IsAttached Then
                If Environment.UserName = "devuser1" Then
                    Return "C:\Pro\7.00 sources files\Shared\QDV\Customize_Excel_Editor\bin\x86\Debug\Customize_Excel_Editor.dll"
                Else
                    If Environment.UserName = "devuser2" Then
                        Return "C:\QDV7\Customize_Excel_Editor\bin\x86\Debug\Customize_Excel_Editor.dll"
                    Else
                        If Environment.UserName = "devuser3" Then
                            Return "C:\QDV_trunk\Customize_Excel_Editor\bin\Debug\Customize_Excel_Editor.dll"
                        End If
                    End If
                End If
            End If
            Return GetPMappDirectory() & "\bin\Customize_Excel_Editor.dll"
        End Get
    End Property

#End Region

    Public Sub ImportUsersFromAD(fileName As String)
        Dim xlBook As SpreadsheetGear.IWorkbook = Nothing
        Try
            xlBook = SpreadsheetGear.Factory.GetWorkbook(fileName, CultureInfo.CurrentCulture)
            If xlBook IsNot Nothing AndAlso xlBook.Worksheets("Users") IsNot Nothing Then
                Dim rIdx As Integer = 1
                With xlBook.Worksheets("Users")
                    xlBook.Save()
                    .Range("C:I").ClearContents()
                    .Range("1:1").Font.Bold = True
                    .Range(0, 2).Value = "Result"
                    .Range(0, 3).Value = "Name"
                    .Range(0, 4).Value = "DisplayName"
                    .Range(0, 5).Value = "SamAccountName"
                    .Range(0, 6).Value = "EmailAddress"
                    .Range(0, 7).Value = "DistinguishedName"
                    .Range(0, 8).Value = "UserPrincipalName"
                    ' Rebuilds the global connection, so the Using below works with a fresh
                    ' manager.
                    CreatePMAppConnection()
                    Using connMgr = MasterConMgr
                        connMgr.OpenConnection()
                        Using trans = connMgr.BeginTransaction()
                            Using cmd = connMgr.CreateCommand("PM_AddUser")
                                cmd.CommandType = CommandType.StoredProcedure
                                cmd.AddParameter("@userName", DbType.String, "")
                                cmd.AddParameter("@login", DbType.String, "")
                                ' 2 is PMNT, 3 is NT, and any other value means an application
                                ' user.
                                cmd.AddParameter("@user_type", DbType.Int32, 3) '2=PMNT, 3=NT (Else = PM = 1)
                                cmd.AddParameter("@sid", DbType.String, "")
                                cmd.AddParameter("@BUcode", DbType.String, "")
                                cmd.AddParameter("@ReturnValue", DbType.Int32, -1)
                                cmd.Parameters("@ReturnValue").Direction = ParameterDirection.ReturnValue
                                Dim userID As String
                                While .Range(rIdx, 0).Value IsNot Nothing
                                    userID = CStr(.Range(rIdx, 0).Value)
                                    If Not String.IsNullOrEmpty(userID) Then
                                        Dim principal As UserPrincipal
                                        principal = AD.FindNTUser(userID)
                                        If principal IsNot Nothing Then
                                            Try
                                                .Range(rIdx, 3).Value = principal.Name
                                                .Range(rIdx, 4).Value = principal.DisplayName
                                                .Range(rIdx, 5).Value = principal.SamAccountName
                                                .Range(rIdx, 6).Value = principal.EmailAddress
                                                .Range(rIdx, 7).Value = principal.DistinguishedName
                                                .Range(rIdx, 8).Value = principal.UserPrincipalName
                                                cmd.Parameters("@userName").Value = If(principal.DisplayName, principal.Name)
                                                cmd.Parameters("@login").Value = principal.Name
                                                cmd.Parameters("@sid").Value = principal.Sid.ToString()
                                                cmd.Parameters("@BUcode").Value = CStr(.Range(rIdx, 1).Value) & ""
                                                cmd.ExecuteNonQuery()
                                                Dim retVal As Integer = CInt(cmd.Parameters("@ReturnValue").Value)
                                                ' The procedure's return value 0 means the user was
                                                ' added; any other value is reported as already
                                                ' existing.
                                                If retVal = 0 Then
                                                    .Range(rIdx, 2).Value = "IMPORTED"
                                                Else
                                                    .Range(rIdx, 2).Value = "ALREADY EXISTS IN ProMo+"
                                                End If
                                            Catch ex As Exception
                                                .Range(rIdx, 2).Value = "ERROR: " & ex.Message
                                            End Try
                                        Else
                                            .Range(rIdx, 2).Value = "NOT FOUND IN AD"
                                        End If
                                    End If
                                    rIdx += 1
                                End While
                                xlBook.Save()
                            End Using
                            trans.Commit()
                        End Using
                    End Using
                End With
            Else
                Throw New PMInvalidTemplateException(xlBook.FullName)
            End If
        Finally
            ProMoPlus.Common.CommonUtility.SafeCloseWorkbook(xlBook)
        End Try
    End Sub

    ''' <summary>
    ''' "INSTALLPM" goes to row id 1002 and every other type to 1003. Deleting before inserting
    ''' keeps one row per id. The whole file is stored as binary, with a 120-second timeout for
    ''' large files.
    ''' </summary>
    Public Sub PublishUpgrade(version As String, upgradeType As String, fullFileName As String, sourceURI As String)
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Dim id As Integer = If(upgradeType = "INSTALLPM", 1002, 1003)
            Using cmd = connMgr.CreateCommand("delete from upgrade where id = @id; insert into upgrade (id,version,remotelink,application) values (@id,@version,@remotelink,@application)")
                cmd.CommandTimeout = 120
                cmd.AddParameter("@id", DbType.Int32, id)
                cmd.AddParameter("@version", DbType.String, version)
                cmd.AddParameter("@remotelink", DbType.String, sourceURI)
                cmd.AddParameter("@application", DbType.Binary, LorsaTro.Common.CommonUtility.GetFileBytes(fullFileName))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Writes the stored bytes to fileName and returns True, or False when no row has that id.
    ''' </summary>
    Public Function LoadUpgrades(upgradeID As Integer, fileName As String) As Boolean
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Using cmd = connMgr.CreateCommand("select application from upgrade where id = @id")
                cmd.CommandTimeout = 120
                cmd.AddParameter("@id", DbType.Int32, upgradeID)
                Using dr = cmd.ExecuteReader()
                    If dr.Read Then
                        Dim data() As Byte = CType(dr.Item("application"), Byte())
                        File.WriteAllBytes(fileName, data)
                        Return True
                    End If
                End Using
            End Using

        End Using

        Return False
    End Function

    ''' <summary>
    ''' A numeric defined name is formatted invariantly with two decimals, so 4.5 gives "4.50".
    ''' Other values have commas replaced by dots, so "4,5" gives "4.5". The result is "0" when no
    ''' descriptor workbook is open.
    ''' </summary>
    Public Function GetCompanyPMVersion() As String
        If _pmDesc IsNot Nothing AndAlso _pmDesc.Workbook IsNot Nothing Then
            Dim v As Object = ProMoPlus.Common.CommonUtility.GetWorkbookDefinedName(_pmDesc.Workbook, "CompanyPMversion", 0D)
            If TypeOf v Is Double Then
                Return CDbl(v).ToString("0.00", CultureInfo.InvariantCulture)
            Else
                Return v.ToString().Replace(",", ".")
            End If
        Else
            Return "0"
        End If
    End Function

    Public Function IsReservedWord(identifer As String) As Boolean
        Return ConnectionManager.IsReservedWord(identifer)
    End Function

    ''' <summary>
    ''' Write-only. It stores the given value with a fixed suffix appended, which guarantees that
    ''' the zip-password code can take its first four characters.
    ''' </summary>
    Public Shared WriteOnly Property MWP() As String
        Set(ByVal value As String)
            _wbkMP = value & "F@8,o\a|+a"
        End Set
    End Property

    Public Sub PublishTemplates()
        PublishTemplatesExtended()
    End Sub

    ''' <summary>
    ''' The source defaults to the admin folder and the target defaults to the source. Each of the
    ''' three workbooks is zipped into its .dat counterpart only when its .xlsx exists, and a failed
    ''' zip throws with the file named. The password is derived from _wbkMP exactly as in
    ''' GetTemplateFileName, so InitProMoPlus must have run and both sides must agree.
    ''' </summary>
    Public Sub PublishTemplatesExtended(Optional PublishDirectory As String = "", Optional TargetDirectory As String = "")
        Dim PMappDir As String = ""
        If PublishDirectory = "" Then
            PMappDir = Me.GetPMappDirectory() & "\"
        Else
            PMappDir = PublishDirectory & "\"
        End If

        If String.IsNullOrEmpty(TargetDirectory) Then
            TargetDirectory = PMappDir
        End If

        Dim fileToZip As String = Path.Combine(PMappDir, "TEMPLATE.xlsx")
        Dim ZipFile As String = Path.Combine(TargetDirectory, "TEMPLATE.dat")
        Dim zipPassword As String = Crypto.EncryptData(_wbkMP, _wbkMP.Substring(0, 4) & ",o\a")

        If File.Exists(fileToZip) Then
            If Not ZipUtility.NewZip(ZipFile, New String() {fileToZip}, "", zipPassword, CompressionLevel.Ultra) Then
                Throw New System.ApplicationException("Publishing of Template failed.")
            End If
        End If

        fileToZip = Path.Combine(PMappDir, "Master_CALCULATION.xlsx")
        ZipFile = Path.Combine(TargetDirectory, "Master_CALCULATION.dat")
        If File.Exists(fileToZip) Then
            If Not ZipUtility.NewZip(ZipFile, New String() {fileToZip}, "", zipPassword, CompressionLevel.Ultra) Then
                Throw New System.ApplicationException("Publishing of Master_CALCULATION failed.")
            End If
        End If

        fileToZip = Path.Combine(PMappDir, "Master_INPUT.xlsx")
        ZipFile = Path.Combine(TargetDirectory, "Master_INPUT.dat")
        If File.Exists(fileToZip) Then
            If Not ZipUtility.NewZip(ZipFile, New String() {fileToZip}, "", zipPassword, CompressionLevel.Ultra) Then
                Throw New System.ApplicationException("Publishing of Master_INPUT failed.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order matters. The config is first written into the editable template, so the published .dat
    ''' carries it. The .dat files are then created, because the package includes them. The package
    ''' is stored as an upgrade row (type PMCUSTOMIZATION, id 1003), and the .dat files are removed
    ''' afterwards, so later template loads fall back to the .xlsx files.
    ''' </summary>
    Public Sub PublishCustomization(templateVersionNo As Decimal, companyLogo As String, companyDoc As String)
        SaveConfigToTemplate(UserTemplateFileName, AppSettings.ConnectionConfig, AppSettings.DomainSettings, templateVersionNo)
        PublishTemplates()

        Dim PMCustomizationDir As String = Path.GetTempPath() & "PMCUSTOMIZATION.ZIP"
        ProMoPlus.Common.CommonUtility.SafeDeleteFile(PMCustomizationDir, True)

        ' Relative entries such as "Images\*.*" and "bin\Customize_Excel_Editor.dll" are resolved
        ' against the admin folder, which is passed as the base folder.
        Dim zipFiles As String() = {TemplateDatFileName, "Images\*.*", companyLogo, companyDoc,
                                    GetPMappDirectory() & "\Master_CALCULATION.dat", GetPMappDirectory() & "\Master_INPUT.dat", "bin\Customize_Excel_Editor.dll"}
        If Not ZipUtility.NewZip(PMCustomizationDir, zipFiles, GetPMappDirectory(), Nothing, CompressionLevel.Ultra) OrElse
           Not File.Exists(PMCustomizationDir) Then
            Throw New System.ApplicationException("Creation of ProMo+ Customization package failed.")
        End If
        ' The version is written with the invariant culture, so 4.5 is stored as "4.5" whatever
        ' the machine's culture.
        PublishUpgrade(Convert.ToString(templateVersionNo, CultureInfo.InvariantCulture), "PMCUSTOMIZATION", PMCustomizationDir, "")
        DeleteDatTemplates()
    End Sub

    ''' <summary>
    ''' Writes the connection values as stored in the config into defined names, using
    ''' "_USE_WIN_AUTH_" as pmuser under Windows authentication. A domain settings block is added at
    ''' row 61 when the template has none. CompanyPMversion is written only when a version is given.
    ''' </summary>
    Public Shared Sub SaveConfigToTemplate(templateFileName As String, PMcfg As PMConfig, domainSettings As DomainSettings, Optional templateVersionNo As Decimal? = Nothing)
        Dim wbkTemplate As SpreadsheetGear.IWorkbook = Nothing
        Try
            wbkTemplate = SpreadsheetGear.Factory.GetWorkbook(templateFileName, CultureInfo.CurrentCulture)

            With PMcfg
                ProMoPlus.Common.CommonUtility.SetWorkbookDefinedName(wbkTemplate, "DatabaseType", CType(.DatabaseType, EProvider).ToString())
                ProMoPlus.Common.CommonUtility.SetWorkbookDefinedName(wbkTemplate, "server", .Remote_Address)
                ProMoPlus.Common.CommonUtility.SetWorkbookDefinedName(wbkTemplate, "Database", .Remote_Database)
                ProMoPlus.Common.CommonUtility.SetWorkbookDefinedName(wbkTemplate, "pmuser", If(.WindowsAuthentication, "_USE_WIN_AUTH_", .Remote_Login))
                ProMoPlus.Common.CommonUtility.SetWorkbookDefinedName(wbkTemplate, "password", .Remote_Password)
            End With

            If Not DomainSettingsExcelTemplate.Exists(wbkTemplate) Then
                AddTemplateDomainSettings(wbkTemplate, 61)
            End If
            DomainSettingsExcelTemplate.SaveDomainSettings(domainSettings, wbkTemplate)

            If templateVersionNo IsNot Nothing Then
                ProMoPlus.Common.CommonUtility.SetWorkbookDefinedName(wbkTemplate, "CompanyPMversion", templateVersionNo)
            End If
            wbkTemplate.Save()
        Finally
            ProMoPlus.Common.CommonUtility.SafeCloseWorkbook(wbkTemplate)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the row index following the inserted domain settings block.
    ''' </summary>
    Private Shared Function AddTemplateDomainSettings(wbk As IWorkbook, rowIdx As Integer) As Integer
        Return ProMoPlus.Common.DomainSettingsExcelTemplate.UpdateTemplate(wbk.Worksheets("General Settings"), "A", "C", rowIdx)
    End Function

    ''' <summary>
    ''' 0 selects the template, 1 the master calculation workbook and any other value the master
    ''' input workbook. A .dat file is unzipped with the derived password into a fresh temp name,
    ''' and a failed unzip returns Nothing. Without a .dat, a temp copy of the .xlsx is returned, or
    ''' Nothing. The admin files themselves are never handed out.
    ''' </summary>
    Private Function GetTemplateFileName(i As Integer) As String
        Dim filename As String
        Dim PMAppDir As String = GetPMappDirectory()

        Select Case i
            Case 0
                If _excelTemplateFileName IsNot Nothing AndAlso File.Exists(_excelTemplateFileName) Then
                    Return _excelTemplateFileName
                End If
                filename = "TEMPLATE.dat"
            Case 1
                filename = "Master_CALCULATION.dat"
            Case Else
                If _masterInputWbkFileName IsNot Nothing AndAlso File.Exists(_masterInputWbkFileName) Then
                    Return _masterCalcWbkFileName
                End If
                filename = "Master_INPUT.dat"
        End Select

        Dim fullFileName As String = PMAppDir & "\" & filename
        If File.Exists(fullFileName) Then
            Dim tmpFileName As String = LorsaTro.Common.CommonUtility.GetQdvTempFileName("tmp", "QDVTempFiles", "QDVtemp_", False)
            If Not ZipUtility.UnZip(fullFileName, System.IO.Path.GetDirectoryName(tmpFileName), System.IO.Path.GetFileName(tmpFileName), Crypto.EncryptData(_wbkMP, _wbkMP.Substring(0, 4) & ",o\a")) Then
                Return Nothing
            End If
            Return tmpFileName
        Else
            fullFileName = Path.ChangeExtension(fullFileName, "xlsx")
            If File.Exists(fullFileName) Then
                Return LorsaTro.Common.CommonUtility.GetTempFileCopy(fullFileName)
            Else
                Return Nothing
            End If
        End If
    End Function

    Public ReadOnly Property MasterCalcWbkFileName As String
        Get
            If _masterCalcWbkFileName Is Nothing OrElse Not File.Exists(_masterCalcWbkFileName) Then
                _masterCalcWbkFileName = GetTemplateFileName(1)
            End If
            Return _masterCalcWbkFileName
        End Get
    End Property

    Public ReadOnly Property MasterInputWbkFileName As String
        Get
            If _masterInputWbkFileName Is Nothing OrElse Not File.Exists(_masterInputWbkFileName) Then
                _masterInputWbkFileName = GetTemplateFileName(2)
            End If
            Return _masterInputWbkFileName
        End Get
    End Property

    ''' <summary>
    ''' Closes the descriptor workbook and deletes its file, deletes the master temp copies and
    ''' clears the tree-path cache. It then closes both connections, empties the UCC working
    ''' subfolders (removing those left with no files), and disposes the directory object. Errors
    ''' while cleaning folders are only reported.
    ''' </summary>
    Public Sub Close()
        If _pmDesc IsNot Nothing AndAlso _pmDesc.Workbook IsNot Nothing Then
            Dim fileName As String = _pmDesc.Workbook.FullName
            ProMoPlus.Common.CommonUtility.SafeCloseWorkbook(_pmDesc.Workbook)
            ProMoPlus.Common.CommonUtility.SafeDeleteFile(fileName, False)
        End If
        ProMoPlus.Common.CommonUtility.SafeDeleteFile(_masterCalcWbkFileName, False)
        ProMoPlus.Common.CommonUtility.SafeDeleteFile(_masterInputWbkFileName, False)
        InvalidateTreeItems()

        If PMGlobal.MasterConMgr IsNot Nothing Then
            PMGlobal.MasterConMgr.CloseConnection(True)
        End If
        If _conMgr IsNot Nothing Then
            _conMgr.CloseConnection(True)
        End If

        If UCC IsNot Nothing AndAlso Directory.Exists(UCC.ProjectDirectory() & "\UCC\") Then
            Try
                For Each dir As String In Directory.GetDirectories(UCC.ProjectDirectory() & "\UCC\")
                    LorsaTro.Common.CommonUtility.CleanDirectory("*", dir)
                    Dim di As New DirectoryInfo(dir)
                    If di.GetFiles().Length = 0 Then
                        Directory.Delete(dir)
                    End If
                Next
            Catch ex As Exception
                ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, False, "")
            End Try
        End If

        If AD IsNot Nothing Then
            AD.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' The editable template in the admin folder, used by ChangeTemplate, UpgradeTemplate,
    ''' RepairTemplate and PublishCustomization.
    ''' </summary>
    Public ReadOnly Property UserTemplateFileName As String
        Get
            Return GetPMappDirectory() & "\TEMPLATE.xlsx"
        End Get
    End Property

    ''' <summary>
    ''' Copies only when the destination is missing or the source's UTC write time is strictly
    ''' later; a missing source does nothing.
    ''' </summary>
    Private Sub CopyNewerFile(sourceFileName As String, destFileName As String)
        If Not File.Exists(sourceFileName) Then
            Return
        End If

        If Not File.Exists(destFileName) OrElse
           DateTime.Compare(New FileInfo(sourceFileName).LastWriteTimeUtc, New FileInfo(destFileName).LastWriteTimeUtc) > 0 Then
            File.Copy(sourceFileName, destFileName, True)
        End If
    End Sub

    ''' <summary>
    ''' The password is encrypted before it is stored and kept encrypted in memory. Only an existing
    ''' UCC_PSW row is updated. UCC must already exist, which Init guarantees.
    ''' </summary>
    Public Sub SetEEP(psw As String)
        psw = Crypto.EncryptData(psw)
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Using cmd = connMgr.CreateCommand("update settings set variabletext = @eep where variablename = 'UCC_PSW'")
                cmd.AddParameter("@eep", DbType.String, psw)
                cmd.ExecuteNonQuery()
                Me._UCCpsw = psw
                UCC.EEP = psw
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Fills the TreeView and returns the branch dictionary keyed by tree id. Rows are ordered by
    ''' id length, so parents arrive before their children; a node's parent key is its id minus the
    ''' last four characters. For "00010002" that key is "0001", and the node becomes top-level when
    ''' no parent is found. An empty id is the root. Tag keeps the initial checked state.
    ''' </summary>
    Public Function LoadUserBranchAccessTree(uid As Integer, userLevelID As String, currentUserAccessLevelID As String, tw As TreeView) As Dictionary(Of String, PMBranch)
        Try
            Dim branches As New Dictionary(Of String, PMBranch)
            ' HasUserAccess is 1 for nodes with an explicit access row or inside the user's own
            ' subtree. Nodes in the own subtree take the user's projects list permissions; the
            ' others take the branch access settings, with 0 when there are none.
            Dim sql As String = <a><![CDATA[
SELECT a.id, a.label, case when uba.uid is not null or a.id like u.whoown + '%' then 1 else 0 end as HasUserAccess, isnull(case when a.id like u.whoown + '%' then (select settings from list_permissions where uid=u.id and source='projects') else uba.settings end,0) as settings
FROM list_tree a 
join users u on u.id = @uid
left join users_branch_access uba on uba.bid = a.id and uba.uid = u.id
WHERE a.source = 'users' and a.id like @userAccessLevelID 
ORDER BY len(a.id), a.label
]]></a>.Value
            tw.BeginUpdate()
            tw.Nodes.Clear()
            Using connMgr = MasterConMgr
                connMgr.OpenConnection()
                Using cmd = connMgr.CreateCommand(sql)
                    cmd.AddParameter("@uid", DbType.Int32, uid)
                    cmd.AddParameter("@userAccessLevelID", DbType.String, currentUserAccessLevelID & "%")
                    Using dr = cmd.ExecuteReader()
                        Dim newNode As TreeNode
                        While dr.Read
                            Dim treeID = dr.Item("id").ToString
                            If Not String.IsNullOrEmpty(treeID) Then
                                Dim ids = treeID.Substring(0, treeID.Length - 4)
                                Dim parentNodes = tw.Nodes.Find(ids, True)
                                If parentNodes.Count > 0 Then
                                    newNode = parentNodes(0).Nodes.Add(treeID, dr.Item("label").ToString())
                                Else
                                    newNode = tw.Nodes.Add(treeID, dr.Item("label").ToString())
                                End If
                            Else
                                newNode = tw.Nodes.Add("", My.Resources.Resources.Tous)
                            End If
                            branches.Add(treeID, New PMBranch(treeID, dr.Item("label").ToString(), -1, Nothing, Nothing, CShort(dr.Item("settings"))))
                            newNode.Checked = CBool(dr.Item("HasUserAccess"))
                            If newNode.Checked Then
                                ' The create flag is shown only for nodes inside the edited user's
                                ' own level.
                                newNode.Text += "     " & GetPermText(True, CInt(dr.Item("settings")), treeID.StartsWith(userLevelID))
                            End If
                            newNode.Tag = newNode.Checked
                        End While
                    End Using
                End Using
            End Using
            Return branches
        Finally
            tw.ExpandAll()
            tw.EndUpdate()
        End Try
    End Function

    ''' <summary>
    ''' Builds a compact flag string. With view allowed, create not shown, and the Update and Remove
    ''' bits set, the result is "[V-ED]".
    ''' </summary>
    Private Shared Function GetPermText(hasViewPerm As Boolean, perm As Integer, addCreatePerm As Boolean) As String
        If hasViewPerm Then
            Return "[V" &
                   If(addCreatePerm AndAlso HasListPermission(perm, PMListPermission.Create), "C", "-") &
                   If(HasListPermission(perm, PMListPermission.Update), "E", "-") &
                   If(HasListPermission(perm, PMListPermission.Remove), "D]", "-]")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' True only when every bit of listPerm is present in perm.
    ''' </summary>
    Private Shared Function HasListPermission(perm As Integer, listPerm As PMListPermission) As Boolean
        Return (perm And listPerm) = listPerm
    End Function

    ''' <summary>
    ''' Runs inside one transaction: True entries update their settings and fall back to a guarded
    ''' insert when no row changed, False entries delete their row. branchSettings must contain
    ''' every key marked True.
    ''' </summary>
    Public Sub SaveUserBranchAccessList(uid As Integer, branchList As Dictionary(Of String, Boolean), branchSettings As Dictionary(Of String, Integer))
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Using trans = connMgr.BeginTransaction()
                Using cmdDelete = connMgr.CreateCommand("delete from users_branch_access where uid = @uid and bid = @bid")
                    cmdDelete.AddParameter("@uid", DbType.Int32, uid)
                    cmdDelete.AddParameter("@bid", DbType.String, "")
                    Using cmdInsert = connMgr.CreateCommand("insert into users_branch_access (uid,bid,source,settings) select @uid, @bid, 'users', @settings where not exists(select * from users_branch_access where uid = @uid and bid = @bid)")
                        cmdInsert.AddParameter("@uid", DbType.Int32, uid)
                        cmdInsert.AddParameter("@bid", DbType.String, "")
                        cmdInsert.AddParameter("@settings", DbType.Byte, 0)
                        Using cmdUpdate = connMgr.CreateCommand("update users_branch_access set settings = @settings where uid = @uid and bid = @bid")
                            cmdUpdate.AddParameter("@uid", DbType.Int32, uid)
                            cmdUpdate.AddParameter("@bid", DbType.String, "")
                            cmdUpdate.AddParameter("@settings", DbType.Byte, 0)
                            For Each branchAccess In branchList
                                If branchAccess.Value Then
                                    cmdUpdate.Parameters("@bid").Value = branchAccess.Key
                                    cmdUpdate.Parameters("@settings").Value = branchSettings(branchAccess.Key)
                                    If cmdUpdate.ExecuteNonQuery() = 0 Then
                                        cmdInsert.Parameters("@bid").Value = branchAccess.Key
                                        cmdInsert.Parameters("@settings").Value = branchSettings(branchAccess.Key)
                                        cmdInsert.ExecuteNonQuery()
                                    End If
                                Else
                                    cmdDelete.Parameters("@bid").Value = branchAccess.Key
                                    cmdDelete.ExecuteNonQuery()
                                End If
                            Next
                        End Using
                    End Using
                End Using
                trans.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Owners inside the deleted subtree move up to its first four characters; "00010002" hands its
    ''' items to "0001", and a four-character id hands them to "". For users, branch access rows and
    ''' project owners in the subtree are handled too, and the tree nodes are deleted last, all in
    ''' one transaction. source is used directly as a table name.
    ''' </summary>
    Public Sub DeleteListCategory(id As String, source As String)
        Dim prefix As String = ""
        If id.Length > 4 Then
            prefix = id.Substring(0, 4)
        End If
        Using connMgr = MasterConMgr
            connMgr.OpenConnection()
            Using trans = connMgr.BeginTransaction()
                Using cmd = connMgr.CreateCommand(String.Format("UPDATE {0} SET whoown = {1} WHERE whoown LIKE {2}", source, DataFunctions.SQLString(prefix), DataFunctions.SQLString(id & "%")))
                    cmd.ExecuteNonQuery()
                End Using
                If source = ListTableEnum.users.ToString() Then
                    Using cmd = connMgr.CreateCommand(String.Format("DELETE FROM users_branch_access WHERE bid LIKE {2}; UPDATE projects SET whoown = {1} WHERE whoown LIKE {2}", source, DataFunctions.SQLString(prefix), DataFunctions.SQLString(id & "%")))
                        cmd.ExecuteNonQuery()
                    End Using
                End If
                Using cmd = connMgr.CreateCommand(String.Format("DELETE FROM list_tree WHERE source = {0} AND id LIKE {1}", DataFunctions.SQLString(source), DataFunctions.SQLString(id & "%")))
                    cmd.ExecuteNonQuery()
                End Using
                trans.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Clears the stored estimate path for the project, then renames the file only when requested
    ''' and present; the file itself is never deleted.
    ''' </summary>
    Public Sub DeleteEstimate(pid As Long, renameEstimate As Boolean, estimateFullName As String, newEstimateName As String)
        Dim estimateName As String = ""
        Using connMgr = _conMgr
            connMgr.OpenConnection()
            connMgr.ExecuteScalar("update projects set lastqdvpath = '' where id = " & pid.ToString)
        End Using
        If renameEstimate AndAlso File.Exists(estimateFullName) Then
            LorsaTro.Common.CommonUtility.RenameFile(estimateFullName, newEstimateName)
        End If
    End Sub

    ''' <summary>
    ''' Copies the project-level calculation workbook, checksum and status, then the input workbooks
    ''' per matching bu_id, from the source project to the destination. It uses this instance's
    ''' connection as it is, without opening it.
    ''' </summary>
    Public Sub CopyUCCWorkbooks(sourcePID As Integer, destPID As Integer)
        Dim sql As String = <a><![CDATA[
update uccp_dest
set uccp_dest.calculationworkbook = uccp_source.calculationworkbook, uccp_dest.filechecksum = uccp_source.filechecksum, uccp_dest.status = uccp_source.status
from eucc_projects uccp_dest join eucc_projects uccp_source on uccp_dest.pid = @destPID and uccp_source.pid = @sourcePID

update uccp_dest
set uccp_dest.inputworkbook = uccp_source.inputworkbook, uccp_dest.filechecksum = uccp_source.filechecksum, uccp_dest.status = uccp_source.status
from eucc_projects_bu uccp_dest join eucc_projects_bu uccp_source on uccp_dest.bu_id = uccp_source.bu_id
where uccp_dest.pid = @destPID and uccp_source.pid = @sourcePID
]]></a>.Value
        Using cmd = _conMgr.CreateCommand(sql)
            cmd.AddParameter("@sourcePID", DbType.Int32, sourcePID)
            cmd.AddParameter("@destPID", DbType.Int32, destPID)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Removes the three published .dat files from the admin folder; the .xlsx sources stay.
    ''' </summary>
    Private Sub DeleteDatTemplates()
        ProMoPlus.Common.CommonUtility.SafeDeleteFile(TemplateDatFileName, False)
        ProMoPlus.Common.CommonUtility.SafeDeleteFile(GetPMappDirectory() & "\Master_CALCULATION.dat", False)
        ProMoPlus.Common.CommonUtility.SafeDeleteFile(GetPMappDirectory() & "\Master_INPUT.dat", False)
    End Sub

    ''' <summary>
    ''' Loads the stored zipped bytes, writes them to a temp zip and extracts them into a temp file
    ''' with the original extension. The returned path belongs to the caller, the result is Nothing
    ''' when extraction fails, and the temp zip is always deleted.
    ''' </summary>
    Public Function GetProjectDocument(docId As Integer) As String
        Dim doc As EmbeddedDocument = GetEmbeddedDocument(docId, True)
        Dim tmpZipFile As String = LorsaTro.Common.CommonUtility.GetQdvTempFileName("zip", "QDVTempFiles", "QDVtemp_", False)
        Try
            Dim tmpDocFile As String = LorsaTro.Common.CommonUtility.GetQdvTempFileName(Path.GetExtension(doc.FileName), "QDVTempFiles", "PMtemp_", False)
            IO.File.WriteAllBytes(tmpZipFile, doc.Data)
            If ZipUtility.UnZip(tmpZipFile, System.IO.Path.GetDirectoryName(tmpDocFile), System.IO.Path.GetFileName(tmpDocFile), Nothing) Then
                Return tmpDocFile
            Else
                Return Nothing
            End If
        Finally
            ProMoPlus.Common.CommonUtility.SafeDeleteFile(tmpZipFile, False)
        End Try
    End Function

    ''' <summary>
    ''' Each id's path is fetched once from the database function and cached until
    ''' InvalidateTreeItems runs.
    ''' </summary>
    Public Function GetTreeItemFullPath(id As String) As String
        If Not _treeItems.ContainsKey(id) Then
            _treeItems.Add(id, _conMgr.GetScalarValue(String.Format("select dbo.GetUserGroupPath({0}) as path", DataFunctions.SQLString(id))).ToString())
        End If
        Return _treeItems(id)
    End Function

    Public Sub InvalidateTreeItems()
        _treeItems.Clear()
    End Sub

    ''' <summary>
    ''' Imports the users described by the file inside a TransactionScope, so the changes persist
    ''' only when Complete is reached. Every user except ADMIN is either updated or created in Added
    ''' Users with full permissions. New NT users need a SID found through the passed directory
    ''' object, otherwise they are reported as not found and skipped. Only the mapped fields are
    ''' overwritten. Users of the same type missing from the file are then moved to Removed Users
    ''' and reported as Deleted.
    ''' </summary>
    Public Shared Function ImportPMUsers(pConMgr As ConnectionManager, AD As ActiveDirectory, fd As Common4Server.CommonFunctions.FileDescriptor) As List(Of PMUserImportResult)
        Dim errors As String = ""
        Dim users = Common4Server.CommonFunctions.GetUsersInfo(fd, errors)
        If Not String.IsNullOrEmpty(errors) Then
            Throw New System.ApplicationException(errors)
        End If

        Dim ir As PMUserImportResult
        Dim usersList As New List(Of PMUserImportResult)()
        Dim userType As PMUserType = If(fd.CreateWhichUsers = Common4Server.CommonFunctions.FileDescriptor.WhichUsers.NTUsers, PMUserType.WindowsAuthentication, PMUserType.Application)

        Using pConMgr
            pConMgr.OpenConnection()
            ' Sets the global connection to the passed manager, which the Using disposes at the
            ' end.
            PMGlobal.MasterConMgr = pConMgr
            Dim addedUsersGroup = GetPMGroupByName(pConMgr, "Added Users")
            If addedUsersGroup Is Nothing Then
                Throw New ApplicationException("PM Group 'Added Users' not exists.")
            End If
            Dim removedUsersGroup = GetPMGroupByName(pConMgr, "Removed Users")
            If removedUsersGroup Is Nothing Then
                Throw New ApplicationException("PM Group 'Removed Users' not exists.")
            End If

            Using trans = pConMgr.BeginTranScope
                For Each user In users
                    Dim ud = user.Value

                    Dim importedUser As New PMUser
                    If ud.ID.ToUpperInvariant() = "ADMIN" Then
                        Continue For
                    End If
                    ir = New PMUserImportResult With {.UserID = ud.ID}
                    usersList.Add(ir)

                    Dim userCreated As Boolean
                    Try
                        ' An existing user loads normally and is marked Updated;
                        ' PMUserNotExistsException is the signal to create the user instead.
                        importedUser.LoadUserByLogin(ud.ID, ud.Password, userType, False)
                        userCreated = False
                        ir.ImportResult = PMUserImportResultEnum.Updated
                    Catch uex As PMUserNotExistsException
                        userCreated = True
                        ir.ImportResult = PMUserImportResultEnum.Inserted
                    End Try
                    Dim sid = ""
                    If userCreated AndAlso userType = PMUserType.WindowsAuthentication Then
                        Dim principal = AD.GetNTUser(ud.ID)
                        If principal IsNot Nothing Then
                            sid = principal.Sid.Value
                        Else
                            ir.ImportResult = PMUserImportResultEnum.NTUserNotFound
                        End If
                    End If
                    If ir.ImportResult <> PMUserImportResultEnum.NTUserNotFound Then
                        With importedUser
                            If userCreated Then
                                .UserType = userType
                                .Login = ud.ID
                                .UserLevelID = addedUsersGroup.ID
                                .SID = sid
                                .SetUserPermission(PMUserPermission.All, True)
                                .SetListPermission(MainTableName, PMListPermission.All, True)
                            End If

                            If fd.Fields.Contains(Common4Server.CommonFunctions.FileDescriptor.MappedField.Name) Then .UserName = If(ud.Name, "")
                            If fd.Fields.Contains(Common4Server.CommonFunctions.FileDescriptor.MappedField.Password) Then .Password = Crypto.EncryptData(If(ud.Password, ""))
                            If fd.Fields.Contains(Common4Server.CommonFunctions.FileDescriptor.MappedField.Email) Then .Email = If(ud.Email, "")
                            If fd.Fields.Contains(Common4Server.CommonFunctions.FileDescriptor.MappedField.Telephone) Then .Telephone = If(ud.Telephone, "")
                            If fd.Fields.Contains(Common4Server.CommonFunctions.FileDescriptor.MappedField.Comment) Then .Comment = If(ud.Comment, "")
                            .LastChgUser = Environment.UserName
                            .Save(userCreated)
                        End With
                    End If
                Next

                ' Users already in Removed Users and the ADMIN login are left out, so repeated
                ' imports do not report them again.
                Using dr = pConMgr.ExecuteReader(String.Format("select id, login from users where user_type = {0} and whoown <> {1} and login <> 'ADMIN'",
                                                               Convert.ToInt32(userType), DataFunctions.SQLString(removedUsersGroup.ID)))
                    While dr.Read()
                        If Not users.ContainsKey(dr.Item("login").ToString()) Then
                            pConMgr.ExecuteNonQuery(String.Format("update users set whoown = {0} where id = {1}", DataFunctions.SQLString(removedUsersGroup.ID), dr.Item("id")))
                            ir = New PMUserImportResult With {.UserID = dr.Item("login").ToString(), .ImportResult = PMUserImportResultEnum.Deleted}
                            usersList.Add(ir)
                        End If
                    End While
                End Using

                trans.Complete()
            End Using
        End Using

        Return usersList
    End Function

    Public Function GetPMGroup(id As String) As PMGroup
        Using connMgr = _conMgr
            connMgr.OpenConnection()
            Using dataReader = connMgr.GetDataReader(String.Format("select * from list_tree where source = 'users' and id = {0}", DataFunctions.SQLString(id)))
                If dataReader.Read Then
                    Return New PMGroup With {.ID = dataReader("id").ToString(), .Name = dataReader("label").ToString()}
                End If
            End Using
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False when LoadSettings did not find the group.
    ''' </summary>
    Public Function IsAddedUsersPMGroup(id As String) As Boolean
        Return _addedUsersPMGroup IsNot Nothing AndAlso id = _addedUsersPMGroup.ID
    End Function

    Public Function IsRemovedUsersPMGroup(id As String) As Boolean
        Return _removedUsersPMGroup IsNot Nothing AndAlso id = _removedUsersPMGroup.ID
    End Function

    ''' <summary>
    ''' Returns the first group with that label, or Nothing. The caller must have opened the
    ''' connection.
    ''' </summary>
    Public Shared Function GetPMGroupByName(connMgr As ConnectionManager, name As String) As PMGroup
        Using dataReader = connMgr.GetDataReader(String.Format("select * from list_tree where source = 'users' and label = {0}", DataFunctions.SQLString(name)))
            If dataReader.Read Then
                Return New PMGroup With {.ID = dataReader("id").ToString(), .Name = dataReader("label").ToString()}
            End If
        End Using
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects the SIDs of every user stored as an NT group.
    ''' </summary>
    Public Function GetPMNTGroupSIDList() As List(Of String)
        Dim sidList As New List(Of String)
        Using connMgr = _conMgr
            connMgr.OpenConnection()
            Using reader = connMgr.GetDataReader(String.Format("select sid from users where user_type = {0}", CInt(PMUserType.NTGroup)))
                While reader.Read()
                    sidList.Add(reader.GetString(0))
                End While
            End Using
        End Using
        Return sidList
    End Function

    ''' <summary>
    ''' A non-empty MasterProfilePath value in the machine registry switches the admin root to that
    ''' folder. Any error is reported and a new default instance is returned.
    ''' </summary>
    Public Shared Function GetPMGlobalSettings() As PMGlobalSettings
        Try
            Dim masterPrfDir As Object

            masterPrfDir = LorsaTro.Common.CommonUtility.AccessRegistry.ReadAKeyLMProMoPlus("MasterProfilePath")

            Dim PMglbSettings As New PMGlobalSettings With {
                .MasterProfileDirectory = If(masterPrfDir, "").ToString()
                }
            PMglbSettings.UseMasterProfile = Not String.IsNullOrEmpty(PMglbSettings.MasterProfileDirectory)

            Return PMglbSettings
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, False, "")
            Return New PMGlobalSettings
        End Try

    End Function

    ''' <summary>
    ''' An empty path is written when the master profile is off, which GetPMGlobalSettings reads
    ''' back as disabled.
    ''' </summary>
    Public Shared Sub SavePMGlobalSettings(PMglbSettings As PMGlobalSettings)
        Dim dirPath As String = If(PMglbSettings.UseMasterProfile, PMglbSettings.MasterProfileDirectory, "")
        LorsaTro.Common.CommonUtility.AccessRegistry.WriteAKeyLMProMoPlus("MasterProfilePath", dirPath, LorsaTro.Common.CommonUtility.AccessRegistry.DataType.REG_SZ)
    End Sub

#Region "Oidc"

    ''' <summary>
    ''' Builds a new OIDC helper on each call from the options read by LoadSettings, so Init must
    ''' have run first. The helper is kept so that Logout can sign out of the same session.
    ''' </summary>
    Public Async Function OidcLogin(closeLogoutFormText As String) As Task(Of LorsaTro.Oidc.OidcLoginResult)
        _oidc = New LorsaTro.Oidc.Oidc(_oidcClientOptions, _oidcAppLoginClaimType, closeLogoutFormText)
        Return Await _oidc.LoginAsync()
    End Function

#End Region

End Class
