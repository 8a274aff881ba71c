Imports System.Reflection

''' <summary>
''' The licence check of the program and the editions it knows.
''' A licence comes from one of three sources, chosen in the licence manager (registry value
''' "FromServerOnly"): a local licence code typed by the user (0), a licence server (1) or a
''' corporate licence file (2). A borrowed server token counts as a server licence.
''' Each source is verified with the licensor's own means (the code algorithm, the signature of the
''' corporate file, the licence server); none of them is part of this program, so no source is
''' accepted here and CheckLicense answers Manage: the main window then locks its menus and shows
''' the licence manager.
''' The registry and server parts are in the other LicenseVersion files.
''' </summary>
Partial Public NotInheritable Class LicenseVersion

    ''' <summary>
    ''' The editions. The numbers order them (a lower edition has a lower number); several names
    ''' used by the callers stand for the same edition.
    ''' </summary>
    Public Enum QDV7Versions
        NoLicense = 0
        Demo = 1
        QDV7BasicDemo = 1
        QDV7Light = 2
        QDVLight = 2
        QDV7Lite = 2
        QDV7Std = 3
        QDV7Express = 4
        ''' <summary>
        ''' The first edition of version 7: all the editions below are limited older ones.
        ''' </summary>
        QDV7Version = 10
        Free = 10
        FreeEdition = 10
        QDV7_FREE_EDITION = 10
        QDV_Free_v7 = 10
        Small = 20
        Smallbusiness = 20
        QDV7_SMALL_BUSINESS_EDITION = 20
        QDV_SmallBusiness_v7 = 20
        Artichaut = 20
        Enterprise = 30
        ExtendedEdition = 30
        QDV7_ENTERPRISE_EDITION = 30
        QDV_Enterprise_v7 = 30
        QDV30Enterprise = 30
        ProfessionalV3_0 = 30
        QDV7_ULTIMATE_EDITION = 40
        QDV40Ultimate = 40
        Edition40 = 40
        QDV7 = 40
    End Enum

    ''' <summary>
    ''' Product codes of the update tool: the first edition of version 7, projects is the small business
    ''' edition, estimates the enterprise edition.
    ''' </summary>
    Public Const QDV7Version As QDV7Versions = QDV7Versions.QDV7Version
    Public Const QDV7Projects As QDV7Versions = QDV7Versions.Small
    Public Const QDV7Devis As QDV7Versions = QDV7Versions.Enterprise

    ''' <summary>
    ''' Restrictions of a licence given free of charge.
    ''' </summary>
    Public Enum FreeLicense
        NoFree = 0
        UnlimitedLicense = 1
        Education = 2
        Loan = 3
    End Enum

    ''' <summary>
    ''' What the main window must do after CheckLicense: run, let the user manage the licence (the
    ''' menus stay locked), quit, or stop for want of a licence.
    ''' </summary>
    Public Enum LicenseReturn
        NoLicense = 0
        Run = 1
        Manage = 2
        Quit = 3
    End Enum

    ''' <summary>
    ''' The module reported by SignQDVUsage.
    ''' </summary>
    Public Enum ModuleIn
        MainApplicationModule = 0
        InvoicingModule = 1
        ExcelQuoteModule = 2
    End Enum

#Region "Running licence"

    Private Shared _runningEdition As QDV7Versions = QDV7Versions.NoLicense
    Private Shared _runningFree As FreeLicense = FreeLicense.NoFree
    Private Shared _runningUnlockAllowed As Boolean = False

    Private Shared _runningLicenseID As String = ""
    Private Shared _runningLicenseCode As String = ""
    Private Shared _loggedOnAServer As Boolean = False
    Private Shared _loggedOnABorrowedToken As Boolean = False
    Private Shared _frequencyForServer As Integer = 600
    Private Shared _tokenLimitDate As Date = Date.MinValue

    ''' <summary>
    ''' Identifier of the running licence (the computer identifier for a local code, the server
    ''' identifier for a server licence); "" while no licence runs.
    ''' </summary>
    Public Shared ReadOnly Property RunningLicenseID As String
        Get
            Return _runningLicenseID
        End Get
    End Property

    ''' <summary>
    ''' The code of the running licence; "" while no licence runs.
    ''' </summary>
    Public Shared ReadOnly Property RunningLicenseCode As String
        Get
            Return _runningLicenseCode
        End Get
    End Property

    Public Shared ReadOnly Property LoggedOnAServer As Boolean
        Get
            Return _loggedOnAServer
        End Get
    End Property

    Public Shared ReadOnly Property LoggedOnABorrowedToken As Boolean
        Get
            Return _loggedOnABorrowedToken
        End Get
    End Property

    ''' <summary>
    ''' Seconds between two checks of the licence server, as the server asks.
    ''' </summary>
    Public Shared ReadOnly Property FrequencyForServer As Integer
        Get
            Return _frequencyForServer
        End Get
    End Property

    ''' <summary>
    ''' Expiry (UTC) of the borrowed token in use.
    ''' </summary>
    Public Shared ReadOnly Property TokenLimitDate As Date
        Get
            Return _tokenLimitDate
        End Get
    End Property

    ''' <summary>
    ''' The edition shown by the main window; set by the main window from WhichVersion.
    ''' </summary>
    Public Shared Property Version As QDV7Versions = QDV7Versions.NoLicense
    ''' <summary>
    ''' Set when the program closes, so that nothing asks the licence server again.
    ''' </summary>
    Public Shared Property ApplicationISQuitting As Boolean = False

    ''' <summary>
    ''' The edition of the running licence, NoLicense while none runs.
    ''' </summary>
    Public Shared Function WhichVersion() As QDV7Versions
        Return _runningEdition
    End Function

    ''' <summary>
    ''' True when the running licence allows writing macros.
    ''' </summary>
    Public Shared Function ProgrammingAllowed() As Boolean
        Return _runningEdition <> QDV7Versions.NoLicense AndAlso _runningUnlockAllowed
    End Function

    Private Shared Sub ClearRunningLicense()
        _runningEdition = QDV7Versions.NoLicense
        _runningFree = FreeLicense.NoFree
        _runningUnlockAllowed = False
        _runningLicenseID = ""
        _runningLicenseCode = ""
        _loggedOnAServer = False
        _loggedOnABorrowedToken = False
        _tokenLimitDate = Date.MinValue
    End Sub

#End Region

#Region "Check"

    ''' <summary>
    ''' Checks the licence at start and after the licence manager closes. With a valid licence the
    ''' edition, the free-licence kind and the macro right are given back and the answer is Run.
    ''' Without one the running licence is cleared and the answer is Manage, with licenseIDPath
    ''' False, so that the licence manager is shown. userProfileExtendedPath receives the
    ''' corporate licence file when one is installed.
    ''' </summary>
    Public Shared Function CheckLicense(mainform As Object, ByRef edition As QDV7Versions, ByRef free As FreeLicense, ByRef unlockAllowed As Boolean, ByRef licenseIDPath As Boolean, userProfilePath As String, ByRef userProfileExtendedPath As String) As LicenseReturn
        Dim timeLimitedOnServer As Boolean = False
        Dim diagnosed As Boolean = False
        Dim expired As Boolean = False
        Dim twoDaysLeft As Boolean = False
        Dim threeDaysLeft As Boolean = False

        If GetRights(timeLimitedOnServer, diagnosed, mainform, edition, free, expired, twoDaysLeft, threeDaysLeft, userProfilePath, userProfileExtendedPath) Then
            unlockAllowed = _runningUnlockAllowed
            licenseIDPath = False
            If mainform IsNot Nothing Then mainform.Version = edition
            If twoDaysLeft OrElse threeDaysLeft Then
                MessageBox.Show(String.Format("Your licence expires in {0} days.", If(twoDaysLeft, 2, 3)), "Licence", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Return LicenseReturn.Run
        End If

        edition = QDV7Versions.NoLicense
        free = FreeLicense.NoFree
        unlockAllowed = False
        licenseIDPath = False
        Return LicenseReturn.Manage
    End Function

    ''' <summary>
    ''' Looks for a valid licence in the source chosen in the licence manager and, when one is
    ''' found, makes it the running licence. Returns False (and clears the running licence) when
    ''' there is none. expired is set for a time-limited licence past its date; twoDaysLeft and
    ''' threeDaysLeft announce the end of one. timeLimitedOnServer is set for a borrowed token.
    ''' </summary>
    Public Shared Function GetRights(ByRef timeLimitedOnServer As Boolean, ByRef diagnosed As Boolean, mainform As Object, ByRef edition As QDV7Versions, ByRef free As FreeLicense, ByRef expired As Boolean, ByRef twoDaysLeft As Boolean, ByRef threeDaysLeft As Boolean, userProfilePath As String, ByRef userProfileExtendedPath As String) As Boolean
        ClearRunningLicense()
        timeLimitedOnServer = False
        diagnosed = True
        expired = False
        twoDaysLeft = False
        threeDaysLeft = False

        Dim source As Integer = 0
        Dim storedSource As Object = CommonUtility.AccessRegistry.ReadAKey("FromServerOnly")
        If storedSource IsNot Nothing Then Integer.TryParse(storedSource.ToString(), source)
        If ReadForcedCorporateByAdmin() Then source = 2
        Dim forcedToServer As Boolean = False
        If ReadForcedLicenseAddressByAdmin(forcedToServer) <> "" AndAlso forcedToServer Then source = 1

        Select Case source
            Case 1
                Return GetRightsFromServer(timeLimitedOnServer, edition, free, expired)
            Case 2
                Return GetRightsFromCorporateLicense(userProfilePath, userProfileExtendedPath, edition, expired, twoDaysLeft, threeDaysLeft)
            Case Else
                Return GetRightsFromLocalCode(edition, expired, twoDaysLeft, threeDaysLeft)
        End Select
    End Function

    Private Shared Function GetRightsFromLocalCode(ByRef edition As QDV7Versions, ByRef expired As Boolean, ByRef twoDaysLeft As Boolean, ByRef threeDaysLeft As Boolean) As Boolean
        Dim identifier As String = GetUniqueIdentifierToHardware()
        Dim code As String = GetSelectedDataFromRegistry("LicenseCode").Replace("-", "").Trim()
        If code = "" OrElse identifier = "CANTIDENTIFY" Then Return False
        Dim rights As RightsFromLicense = GetRightsFromCode(identifier, code)
        If Not rights.Allowed Then Return False
        If rights.TimeLimited Then
            Dim daysLeft As Double = (rights.ExpiryDate - Date.UtcNow).TotalDays
            If daysLeft < 0 Then
                expired = True
                Return False
            End If
            twoDaysLeft = daysLeft <= 2
            threeDaysLeft = Not twoDaysLeft AndAlso daysLeft <= 3
        End If
        edition = rights.LicenseVersion
        _runningEdition = rights.LicenseVersion
        _runningUnlockAllowed = rights.ProgrammingAllowed
        _runningLicenseID = identifier
        _runningLicenseCode = code
        Return True
    End Function

    Private Shared Function GetRightsFromCorporateLicense(userProfilePath As String, ByRef userProfileExtendedPath As String, ByRef edition As QDV7Versions, ByRef expired As Boolean, ByRef twoDaysLeft As Boolean, ByRef threeDaysLeft As Boolean) As Boolean
        Dim fileName As String = ""
        Select Case IsCorporateLicenseInstalled(userProfilePath, False)
            Case CorporateLicenseInstalled.CorporateInstalledForAllUsers
                fileName = CommonUtility.ApplicationStartupPath() & "\CorporateLic.license"
            Case CorporateLicenseInstalled.CorporateInstalledForCurrentUserOnly
                fileName = userProfilePath & "CorporateLic.license"
            Case Else
                Return False
        End Select
        userProfileExtendedPath = fileName
        Dim readPath As String = ""
        Dim license As CorporateLicense = GetCorporateLicenseFromFile(readPath, fileName, False)
        If license Is Nothing Then Return False
        Dim daysLeft As Double = (license.LimitDate - Date.UtcNow).TotalDays
        If daysLeft < 0 Then
            expired = True
            Return False
        End If
        twoDaysLeft = daysLeft <= 2
        threeDaysLeft = Not twoDaysLeft AndAlso daysLeft <= 3
        edition = EditionFromName(license.Edition)
        _runningEdition = edition
        _runningLicenseID = license.LicenseID
        Return True
    End Function

    Private Shared Function GetRightsFromServer(ByRef timeLimitedOnServer As Boolean, ByRef edition As QDV7Versions, ByRef free As FreeLicense, ByRef expired As Boolean) As Boolean
        ' A borrowed token is used first, as long as it has not expired.
        Dim tokenID As String = ""
        Dim tokenCode As String = ""
        Dim tokenLimit As Date = Date.MinValue
        If GetBorrowedToken(tokenID, tokenCode, tokenLimit) Then
            If tokenLimit < Date.UtcNow Then
                expired = True
            ElseIf ReverseCode(tokenID, tokenCode, 0, 0, 0, 0, 0, True, timeLimitedOnServer, Environment.UserName, edition, free, False) Then
                _runningEdition = edition
                _runningFree = free
                _runningLicenseID = tokenID
                _runningLicenseCode = tokenCode
                _loggedOnABorrowedToken = True
                _tokenLimitDate = tokenLimit
                Return True
            End If
        End If

        Dim userNotAllowed As Boolean = False
        Dim serverID As String = ""
        Dim serverCode As String = ""
        Dim scanInterval As Integer = 0
        Dim maxTokens As Integer = 0
        Dim maxDuration As Integer = 0
        Dim maxMissing As Integer = 0
        Dim lastServerDate As Double = 0
        Dim address As String = ReadForcedLicenseAddressByAdmin(False)
        If address = "" Then address = GetSelectedDataFromRegistry("ServerAddress").Trim()
        If address = "" Then Return False
        If Not GetInformationFromServer(False, address, serverID, serverCode, scanInterval, maxTokens, maxDuration, maxMissing, lastServerDate, userNotAllowed) Then Return False
        If Not ReverseCode(serverID, serverCode, scanInterval, maxTokens, maxDuration, 0, maxMissing, False, timeLimitedOnServer, Environment.UserName, edition, free, False) Then Return False
        _runningEdition = edition
        _runningFree = free
        _runningLicenseID = serverID
        _runningLicenseCode = serverCode
        _loggedOnAServer = True
        If scanInterval > 0 Then _frequencyForServer = scanInterval
        Return True
    End Function

    Private Shared Function EditionFromName(editionName As String) As QDV7Versions
        Select Case If(editionName, "").Trim().ToUpperInvariant()
            Case "ULTIMATE EDITION"
                Return QDV7Versions.QDV7_ULTIMATE_EDITION
            Case "ENTERPRISE EDITION"
                Return QDV7Versions.QDV7_ENTERPRISE_EDITION
            Case "SMALL BUSINESS EDITION"
                Return QDV7Versions.QDV7_SMALL_BUSINESS_EDITION
            Case Else
                Return QDV7Versions.QDV7_FREE_EDITION
        End Select
    End Function

#End Region

#Region "Program version"

    Private Shared Function ProgramVersion() As Version
        Dim entry As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
        Return entry.GetName().Version
    End Function

    Public Shared Function GetMajorVersion() As Integer
        Return ProgramVersion().Major
    End Function

    Public Shared Function GetMinorVersion() As Integer
        Return ProgramVersion().Minor
    End Function

    Public Shared Function GetMinorSubVersion() As Integer
        Return Math.Max(ProgramVersion().Build, 0)
    End Function

    ''' <summary>
    ''' True when the product version of the program is marked as a beta.
    ''' </summary>
    Public Shared Function IsBeta() As Boolean
        Dim entry As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
        Dim information = entry.GetCustomAttribute(Of AssemblyInformationalVersionAttribute)()
        Return information IsNot Nothing AndAlso information.InformationalVersion.ToLowerInvariant().Contains("beta")
    End Function

    ''' <summary>
    ''' For example "7.3.12 (build 4)", with " Beta" for a beta.
    ''' </summary>
    Public Shared Function FullVersionAsText() As String
        Dim v As Version = ProgramVersion()
        Return String.Format("{0}.{1}.{2} (build {3}){4}", v.Major, v.Minor, Math.Max(v.Build, 0), Math.Max(v.Revision, 0), If(IsBeta(), " Beta", ""))
    End Function

#End Region

End Class
