''' <summary>
''' The licence server: its information, tokens borrowed from it for some days, the periodic check
''' of a running server licence, and the usage record.
''' The requests go to LicenseServerStandIn, which refuses them all.
''' </summary>
Partial Public NotInheritable Class LicenseVersion

    Private Const BorrowedTokenValueName As String = "BorrowedToken"

    ''' <summary>
    ''' Asks the licence server at address for its identifier, its code and its limits (scan
    ''' interval in seconds, tokens, maximal borrowing days, missing days, its UTC date as an OLE
    ''' Automation date). Returns False when the server cannot be reached or refuses;
    ''' userNotAllowed is then set when it refused this user.
    ''' </summary>
    Public Shared Function GetInformationFromServer(forBorrowing As Boolean, address As String,
                                                    ByRef serverID As String, ByRef serverCode As String,
                                                    ByRef scanInterval As Integer, ByRef maxTokensOnServer As Integer,
                                                    ByRef maxDurationInDays As Integer, ByRef maxMissingInDays As Integer,
                                                    ByRef lastServerDate As Double, ByRef userNotAllowed As Boolean) As Boolean
        userNotAllowed = False
        If ApplicationISQuitting OrElse String.IsNullOrEmpty(address) Then Return False
        Dim answer As LicenseServerStandIn.Answer = LicenseServerStandIn.Request(address, If(forBorrowing, "INFOBORROW", "INFO"), Environment.UserName)
        If Not answer.Accepted Then
            userNotAllowed = answer.UserNotAllowed
            Return False
        End If
        serverID = answer.ServerID
        serverCode = answer.ServerCode
        scanInterval = answer.ScanInterval
        maxTokensOnServer = answer.MaxTokensOnServer
        maxDurationInDays = answer.MaxDurationInDays
        maxMissingInDays = answer.MaxMissingInDays
        lastServerDate = answer.ServerDate
        Return True
    End Function

    ''' <summary>
    ''' Asks the server of the stored address for a token until limitDateAsNumber (an OLE Automation
    ''' day number, UTC).
    ''' </summary>
    Public Shared Function BorrowTokenFromServer(ByRef limitDateAsNumber As Integer, ByRef userNotAllowed As Boolean) As Boolean
        userNotAllowed = False
        Dim answer As LicenseServerStandIn.Answer = LicenseServerStandIn.Request(CurrentServerAddress(), "BORROW", Environment.UserName & "|" & limitDateAsNumber.ToString())
        userNotAllowed = answer.UserNotAllowed
        Return answer.Accepted
    End Function

    ''' <summary>
    ''' Gives a borrowed token back to the server at address.
    ''' </summary>
    Public Shared Function RestituteTokenToServer(address As String, ByRef userNotAllowed As Boolean) As Boolean
        Dim answer As LicenseServerStandIn.Answer = LicenseServerStandIn.Request(address, "RESTITUTE", Environment.UserName)
        userNotAllowed = answer.UserNotAllowed
        Return answer.Accepted
    End Function

    ''' <summary>
    ''' Releases the server token the running licence holds, so that another user can take it.
    ''' </summary>
    Public Shared Sub ReleaseMyCurrentToken()
        If Not LoggedOnAServer Then Exit Sub
        LicenseServerStandIn.Request(CurrentServerAddress(), "RELEASE", Environment.UserName)
        _loggedOnAServer = False
    End Sub

    ''' <summary>
    ''' Run every FrequencyForServer seconds while a server licence runs: the token is renewed;
    ''' when the server no longer answers, the server licence stops.
    ''' </summary>
    Public Shared Sub CheckServerFromTimeToTime()
        If Not LoggedOnAServer OrElse ApplicationISQuitting Then Exit Sub
        Dim userNotAllowed As Boolean = False
        Dim serverID As String = ""
        Dim serverCode As String = ""
        Dim scanInterval As Integer = 0
        Dim maxTokens As Integer = 0
        Dim maxDuration As Integer = 0
        Dim maxMissing As Integer = 0
        Dim lastServerDate As Double = 0
        If Not GetInformationFromServer(False, CurrentServerAddress(), serverID, serverCode, scanInterval, maxTokens, maxDuration, maxMissing, lastServerDate, userNotAllowed) Then
            ClearRunningLicense()
        End If
    End Sub

    ''' <summary>
    ''' Stores the borrowed token (server identifier, limit day as an OLE Automation number, server
    ''' code) for this user, encrypted; removeToken deletes it instead. Returns False when it cannot
    ''' be written.
    ''' </summary>
    Public Shared Function StoreBorrowedToken(serverID As String, limitDateAsNumber As Integer, serverCode As String, removeToken As Boolean, tokenIsBorrowed As Boolean) As Boolean
        If removeToken OrElse Not tokenIsBorrowed Then
            Return CommonUtility.AccessRegistry.WriteAKey(BorrowedTokenValueName, "", CommonUtility.AccessRegistry.DataType.REG_SZ)
        End If
        Dim data As String = String.Join("|", serverID, limitDateAsNumber.ToString(Globalization.CultureInfo.InvariantCulture), serverCode)
        Return CommonUtility.AccessRegistry.WriteAKey(BorrowedTokenValueName, EncryptString(data), CommonUtility.AccessRegistry.DataType.REG_SZ)
    End Function

    ''' <summary>
    ''' Reads the stored borrowed token; limitDate is in UTC. False when there is none.
    ''' </summary>
    Public Shared Function GetBorrowedToken(ByRef serverID As String, ByRef serverCode As String, ByRef limitDate As Date) As Boolean
        Try
            Dim stored As String = ReadUserString(BorrowedTokenValueName)
            If stored = "" Then Return False
            Dim parts As String() = DecryptString(stored).Split("|"c)
            If parts.Length <> 3 Then Return False
            Dim limit As Integer
            If Not Integer.TryParse(parts(1), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, limit) Then Return False
            serverID = parts(0)
            limitDate = Date.FromOADate(limit)
            serverCode = parts(2)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records the use of the program (language, module, kind of licence) with the licensor while a
    ''' licence runs. The record goes to the licence server stand-in, which takes nothing.
    ''' </summary>
    Public Shared Sub SignQDVUsage(languageCode As String, moduleWhich As ModuleIn, kindOfLicense As String)
        If RunningLicenseID = "" Then Exit Sub
        LicenseServerStandIn.Request(CurrentServerAddress(), "USAGE", String.Join("|", RunningLicenseID, languageCode, moduleWhich.ToString(), kindOfLicense))
    End Sub

    Private Shared Function CurrentServerAddress() As String
        Dim address As String = ReadForcedLicenseAddressByAdmin(False)
        If address = "" Then address = GetSelectedDataFromRegistry("ServerAddress").Trim()
        Return address
    End Function

End Class
