Imports System.IO
Imports System.Reflection
Imports LorsaTro.Common

Namespace Global.Ixdaza.QdvInterface

    ''' <summary>
    ''' The entry point of the programs that drive estimates from outside (InterfaceQDV's QDVInterface, add-ins,
    ''' command-line tools). Initialize starts the program's API without its main window (usage
    ''' UsedFromExternalExe); QdvUserApiManager then gives the user API, whose estimate factory opens each
    ''' estimate with its estimate window, as the program does. The licence of the program is looked up at
    ''' Initialize; LicenseManager shows the no-licence notice before the calls that need one, and
    ''' GetLicenseInfo tells the caller which edition runs.
    ''' </summary>
    Public Class Qdv

        Private ReadOnly _ApplicationStartupPath As String = ""
        Private _QdvProxy As QDVUserAPI.QdvProxy = Nothing
        Private _LicenseManager As QdvLicenseManager = Nothing

        Private _Edition As LicenseVersion.QDV7Versions = LicenseVersion.QDV7Versions.NoLicense
        Private _LicenseError As String = ""

        ''' <summary>
        ''' applicationStartupPath is the folder of the program when the caller runs from another folder
        ''' (Nothing or "": the caller's own folder); the program's assemblies the caller lacks are loaded
        ''' from there.
        ''' </summary>
        Public Sub New(applicationStartupPath As String)
            _ApplicationStartupPath = If(applicationStartupPath, "").Trim()
            If _ApplicationStartupPath <> "" AndAlso Directory.Exists(_ApplicationStartupPath) Then
                AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveFromApplicationFolder
            End If
        End Sub

        Private Function ResolveFromApplicationFolder(sender As Object, args As ResolveEventArgs) As Assembly
            Dim name As String = New AssemblyName(args.Name).Name
            For Each extension As String In {".dll", ".exe"}
                Dim fileName As String = Path.Combine(_ApplicationStartupPath, name & extension)
                If File.Exists(fileName) Then Return Assembly.LoadFrom(fileName)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Starts the API. silentMode keeps the program's messages on the silent message stack instead of
        ''' showing them. licenseCode is the caller's licence code: when it gives no right on this computer,
        ''' the licence installed for the program is used. Initialize does nothing once it succeeded.
        ''' </summary>
        Public Sub Initialize(Optional silentMode As Boolean = False, Optional licenseCode As String = "")
            If IsInitialized Then Return

            Try
                Dim api As New QDAPI.Common()
                api.InitializeAPI("", "QuickDevis", GetType(Quick_Devis.NET.frmEstimate).Assembly.GetName().Version.ToString(),
                                  "", "", "", "", QDAPI.Common.Usage.UsedFromExternalExe, silentMode, True, "")

                CheckLicenseOfCaller(api, If(licenseCode, "").Trim())

                _LicenseManager = New QdvLicenseManager(Me)
                Dim factory As Quick_Devis.NET.EstimateWithFrmFactory =
                    Quick_Devis.NET.EstimateWithFrmFactory.GetFactory(api, New Quick_Devis.NET.clEstimateHandler(api))
                _QdvProxy = New QDVUserAPI.QdvProxy(api, factory, _LicenseManager)
            Catch ex As Exception
                _QdvProxy = Nothing
                QDAPI.Common.MsgBox("Cannot initialize the interface!" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical)
            End Try
        End Sub

        ''' <summary>
        ''' Looks for the licence: the caller's code first, then the licence the program runs with (local
        ''' code, licence server or corporate file). Without one the edition stays NoLicense.
        ''' </summary>
        Private Sub CheckLicenseOfCaller(api As QDAPI.Common, licenseCode As String)
            _Edition = LicenseVersion.QDV7Versions.NoLicense
            _LicenseError = ""

            If licenseCode <> "" Then
                Dim rights As LicenseVersion.RightsFromLicense =
                    LicenseVersion.GetRightsFromCode(LicenseVersion.GetUniqueIdentifierToHardware(), licenseCode.Replace("-", ""))
                If rights.Allowed AndAlso (Not rights.TimeLimited OrElse rights.ExpiryDate >= Date.UtcNow) Then
                    _Edition = rights.LicenseVersion
                    QDAPI.Common.LicenseIdentifier = LicenseVersion.GetUniqueIdentifierToHardware()
                    Return
                End If
            End If

            Dim timeLimitedOnServer As Boolean = False
            Dim diagnosed As Boolean = False
            Dim edition As LicenseVersion.QDV7Versions = LicenseVersion.QDV7Versions.NoLicense
            Dim free As LicenseVersion.FreeLicense = LicenseVersion.FreeLicense.NoFree
            Dim expired As Boolean = False
            Dim twoDaysLeft As Boolean = False
            Dim threeDaysLeft As Boolean = False
            Dim userProfileExtendedPath As String = ""
            If LicenseVersion.GetRights(timeLimitedOnServer, diagnosed, Nothing, edition, free, expired, twoDaysLeft, threeDaysLeft,
                                        api.GetUserProfilePath(), userProfileExtendedPath) Then
                _Edition = edition
                QDAPI.Common.LicenseIdentifier = LicenseVersion.RunningLicenseID
            ElseIf expired Then
                _LicenseError = "The licence has expired."
            Else
                _LicenseError = "No valid licence was found on this computer."
            End If
        End Sub

        ''' <summary>
        ''' True once Initialize has started the API.
        ''' </summary>
        Public ReadOnly Property IsInitialized As Boolean
            Get
                Return _QdvProxy IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The user API of the started program (Nothing before Initialize).
        ''' </summary>
        Public ReadOnly Property QdvUserApiManager As Ixdaza.UserApi.IxdazaManager
            Get
                If _QdvProxy Is Nothing Then Return Nothing
                Return _QdvProxy.QdvManager
            End Get
        End Property

        ''' <summary>
        ''' The licence check of the calls made through the interface.
        ''' </summary>
        Public ReadOnly Property LicenseManager As QDVUserAPI.ILicenseManager
            Get
                If _LicenseManager Is Nothing Then _LicenseManager = New QdvLicenseManager(Me)
                Return _LicenseManager
            End Get
        End Property

        ''' <summary>
        ''' The edition found at Initialize (NoLicense without a licence).
        ''' </summary>
        Friend ReadOnly Property Edition As LicenseVersion.QDV7Versions
            Get
                Return _Edition
            End Get
        End Property

        ''' <summary>
        ''' The messages the program kept while in silent mode (Nothing when there is none).
        ''' </summary>
        Public Function GetSilentMessageStack() As String()
            Return QDAPI.Common.GetSilentMessageStack()
        End Function

        ''' <summary>
        ''' Tells which licence runs. Returns False, with licenseError set, when the interface is not initialized or
        ''' no licence runs; otherwise licenseInfo is the edition's keyword (ULTIMATE, ENTERPRISE, SMALLBUSINESS,
        ''' FREE, LIGHT) and licenseInfoLabel its name.
        ''' </summary>
        Public Function GetLicenseInfo(ByRef licenseError As String, ByRef licenseInfo As String, ByRef licenseInfoLabel As String,
                                       ByRef licenseIsGrandfathered As Boolean, ByRef overheadControlIsValid As Boolean) As Boolean
            licenseError = ""
            licenseInfo = ""
            licenseInfoLabel = ""
            licenseIsGrandfathered = False
            overheadControlIsValid = False

            If Not IsInitialized Then
                licenseError = "The interface is not initialized."
                Return False
            End If
            If _Edition = LicenseVersion.QDV7Versions.NoLicense Then
                licenseError = _LicenseError
                Return False
            End If

            Select Case _Edition
                Case Is >= LicenseVersion.QDV7Versions.QDV7_ULTIMATE_EDITION
                    licenseInfo = "ULTIMATE"
                    licenseInfoLabel = "Ultimate edition"
                Case Is >= LicenseVersion.QDV7Versions.QDV7_ENTERPRISE_EDITION
                    licenseInfo = "ENTERPRISE"
                    licenseInfoLabel = "Enterprise edition"
                Case Is >= LicenseVersion.QDV7Versions.QDV7_SMALL_BUSINESS_EDITION
                    licenseInfo = "SMALLBUSINESS"
                    licenseInfoLabel = "Small business edition"
                Case Is >= LicenseVersion.QDV7Versions.QDV7_FREE_EDITION
                    licenseInfo = "FREE"
                    licenseInfoLabel = "Free edition"
                Case Else
                    licenseInfo = "LIGHT"
                    licenseInfoLabel = "Light edition"
            End Select
            ' Overhead sheets are controlled by the estimates of the enterprise editions and above.
            overheadControlIsValid = _Edition >= LicenseVersion.QDV7Versions.QDV7_ENTERPRISE_EDITION
            Return True
        End Function

    End Class

End Namespace
