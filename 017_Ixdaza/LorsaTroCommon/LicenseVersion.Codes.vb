''' <summary>
''' Licence codes and corporate licence files.
''' </summary>
Partial Public NotInheritable Class LicenseVersion

    ''' <summary>
    ''' Where a corporate licence file is installed: beside the program (all users) or in the
    ''' user's profile folder.
    ''' </summary>
    Public Enum CorporateLicenseInstalled
        NotInstalled = 0
        CorporateInstalledForAllUsers = 1
        CorporateInstalledForCurrentUserOnly = 2
    End Enum

    ''' <summary>
    ''' What a licence code grants.
    ''' </summary>
    Public Class RightsFromLicense
        Public Allowed As Boolean = False
        Public LicenseVersion As QDV7Versions = QDV7Versions.NoLicense
        Public TimeLimited As Boolean = False
        Public ExpiryDate As Date = Date.MinValue
        Public ProgrammingAllowed As Boolean = False
    End Class

    ''' <summary>
    ''' A corporate licence read from its file.
    ''' </summary>
    Public Class CorporateLicense
        Public LicenseID As String = ""
        Public CompanyName As String = ""
        ''' <summary>
        ''' "ULTIMATE EDITION", "ENTERPRISE EDITION", "SMALL BUSINESS EDITION" or "FREE EDITION".
        ''' </summary>
        Public Edition As String = ""
        ''' <summary>
        ''' End of validity, in UTC.
        ''' </summary>
        Public LimitDate As Date = Date.MinValue
        Public Logo As Image = Nothing
    End Class

    Private Const CorporateLicenseFileName As String = "CorporateLic.license"

    ''' <summary>
    ''' Checks a licence code typed by the user against the computer identifier it was issued for.
    ''' A code is 28 characters produced by the licensor from the identifier; it can be checked
    ''' only with the licensor's algorithm, which is not part of this program: no code is granted
    ''' any right here.
    ''' </summary>
    Public Shared Function GetRightsFromCode(computerIdentifier As String, code As String) As RightsFromLicense
        Return New RightsFromLicense()
    End Function

    ''' <summary>
    ''' Reads the edition, the limits and the identifier out of a server or borrowed-token code.
    ''' Server codes are produced by the licensor's licence server and can only be read with its
    ''' key, which is not part of this program: False is returned and nothing is changed.
    ''' </summary>
    Public Shared Function ReverseCode(licenseID As String, code As String,
                                       ByRef scanInterval As Integer, ByRef maxTokensOnServer As Integer, ByRef maxDurationInDays As Integer,
                                       ByRef dateLimit As Integer, ByRef maxMissingInDays As Integer, ByRef borrowedToken As Boolean,
                                       ByRef timeLimitedOnServer As Boolean, userName As String,
                                       ByRef edition As QDV7Versions, ByRef freeLicense As FreeLicense, diagnose As Boolean) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Tells whether a corporate licence file is installed, beside the program first, then in the
    ''' user's profile folder. With mustBeValid the file must also be readable as a licence.
    ''' </summary>
    Public Shared Function IsCorporateLicenseInstalled(userProfilePath As String, mustBeValid As Boolean) As CorporateLicenseInstalled
        Dim candidates As New List(Of KeyValuePair(Of String, CorporateLicenseInstalled)) From {
            New KeyValuePair(Of String, CorporateLicenseInstalled)(CommonUtility.ApplicationStartupPath() & "\" & CorporateLicenseFileName, CorporateLicenseInstalled.CorporateInstalledForAllUsers),
            New KeyValuePair(Of String, CorporateLicenseInstalled)(If(userProfilePath, "") & CorporateLicenseFileName, CorporateLicenseInstalled.CorporateInstalledForCurrentUserOnly)}
        For Each candidate In candidates
            If Not File.Exists(candidate.Key) Then Continue For
            If mustBeValid Then
                Dim readPath As String = ""
                Dim fileName As String = candidate.Key
                If GetCorporateLicenseFromFile(readPath, fileName, False) Is Nothing Then Continue For
            End If
            Return candidate.Value
        Next
        Return CorporateLicenseInstalled.NotInstalled
    End Function

    ''' <summary>
    ''' Reads a corporate licence file. When licensePath is empty and allowFileDialog is set, the
    ''' user picks the file; a cancelled choice leaves licensePath empty. currentPath receives the
    ''' file that was read (for the error messages). Returns Nothing when the file cannot be used.
    ''' A corporate licence file is issued and signed by the licensor; its signature can only be
    ''' checked with the licensor's key, which is not part of this program, so no file is accepted.
    ''' </summary>
    Public Shared Function GetCorporateLicenseFromFile(ByRef currentPath As String, ByRef licensePath As String, allowFileDialog As Boolean) As CorporateLicense
        If String.IsNullOrEmpty(licensePath) Then
            If Not allowFileDialog Then Return Nothing
            Using dialog As New OpenFileDialog()
                dialog.Title = "Corporate licence"
                dialog.Filter = "Corporate licence (*.license)|*.license|All files (*.*)|*.*"
                dialog.CheckFileExists = True
                If dialog.ShowDialog() <> DialogResult.OK Then
                    licensePath = ""
                    Return Nothing
                End If
                licensePath = dialog.FileName
            End Using
        End If
        currentPath = licensePath
        Return Nothing
    End Function

End Class
