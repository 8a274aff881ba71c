' Decides whether the product may be opened, returning "YES" or "NO", by combining an encrypted
' per-user registry record, a hidden web check and a seven-day grace period. CheckAuth first
' creates the product's registry key and seeds two encrypted dates: "F" holds the first-run day
' and "L" holds the date by which the next online check is due. VerifyRegistry then grades "L",
' and only when it is due or nearly due does VerifyOnTheWeb query the server with the Windows
' login and a hardware hash. The methods pass results through shared fields (ResultFromWeb,
' MessageFromWeb, MessageDetail, DemoEndDate, LimitDate), and ShowWindowsMessage shows whatever
' those fields hold at that moment. ProductID must be set before CheckAuth, because every registry
' path is built from it.
Imports System.Management
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports Microsoft.Win32
Imports System.Windows.Forms
Public Class CheckMITANIAAuth
    Private str_ProductID As String = Nothing
    Private str_Caller As String = Nothing
    Private str_FileName As String = Nothing
    ''' <summary>
    ''' Set in CheckAuth to the "F" day plus seven days, then compared with Today whenever the
    ''' server reports a demo-type status.
    ''' </summary>
    Friend DemoEndDate As Date
    ''' <summary>
    ''' HTML text for the dialog: either built locally by CreateHtmlPage or the full server page
    ''' kept by VerifyOnTheWeb when the status is not "OK".
    ''' </summary>
    Friend MessageFromWeb As String = Nothing
    ''' <summary>
    ''' Status string written by VerifyOnTheWeb. Transport outcomes are matched by substring and
    ''' server statuses by exact equality.
    ''' </summary>
    Friend ResultFromWeb As String = Nothing
    ''' <summary>
    ''' Second text line for the dialog. It keeps its value between calls unless a branch clears it.
    ''' </summary>
    Friend MessageDetail As String = Nothing
    Property ProductID() As String
        Get
            Return str_ProductID
        End Get
        Set(ByVal Value As String)
            str_ProductID = Value
        End Set
    End Property
    Property Caller() As String
        Get
            Return str_Caller
        End Get
        Set(ByVal Value As String)
            str_Caller = Value
        End Set
    End Property
    Property FileName() As String
        Get
            Return str_FileName
        End Get
        Set(ByVal Value As String)
            str_FileName = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns "YES" or "NO". Only the empty ProductID, an unreadable "F", a registry exception, an
    ''' expired grace period and the REFUSED, BLOCKED and INACTIVE statuses lead to "NO", and the
    ''' last two do so only when the check was already overdue.
    ''' </summary>
    Function CheckAuth() As String
        If IsNothing(ProductID) OrElse ProductID.Trim = "" Then
            MessageFromWeb = CreateHtmlPage("<p class=""Title"">ATTENTION : FORMAT INCONNU ou ANCIEN</p><p class=""Normal"">Veuillez retélécharger cette base</p>")
            ShowWindowsMessage()
            Return "NO"
        End If
        Try
            ' The parent key must exist before the product key, and the product key must exist
            ' before WriteDateInRegistry, which opens it rather than creating it.
            If Registry.CurrentUser.OpenSubKey("SoftWare\MITANIA\", True) Is Nothing Then
                Registry.CurrentUser.CreateSubKey("Software\MITANIA")
            End If
            If Registry.CurrentUser.OpenSubKey("SoftWare\MITANIA\" & ProductID, True) Is Nothing Then
                Registry.CurrentUser.CreateSubKey("Software\MITANIA\" & ProductID)
                ' "F" is written only when the product key is newly created, so it keeps the day
                ' of first run.
                WriteDateInRegistry("F", Today.ToShortDateString)
            End If

            'Contrôle de la présence de l'instanciation de la date de fin de démo
            'rem Sécurité
            Dim Maybevoid As String = ReadDateInRegistry("F")
            ' ReadDateInRegistry returns Nothing when the value is absent or cannot be decrypted,
            ' and either case refuses access.
            If IsNothing(Maybevoid) Then
                MessageFromWeb = CreateHtmlPage("<p class=""Title"">LE REGISTRE A ETE MODIFIE</p><p>Accès refusé.</p>")
                ShowWindowsMessage()
                Return "NO"
            End If

            'Instanciation date de fin de démo
            DemoEndDate = DateAdd(DateInterval.Day, 7, Convert.ToDateTime(Maybevoid))
            If IsNothing(ReadDateInRegistry("L")) Then
                ' The seeded value is a fixed early date, so VerifyRegistry reports OUTDATED for a
                ' fresh install and the first run goes straight to the web check.
                WriteDateInRegistry("L", "01/10/2010")
            End If
        Catch ex As Exception
            MessageFromWeb = CreateHtmlPage("<p class=""Title"">ATTENTION : CONTROLE IMPOSSIBLE</p><p class=""Normal"">Veuillez contacter votre responsable informatique.<br/>Accès refusé.</p>")
            ShowWindowsMessage()
            Return "NO"
        End Try

        ' Possible answers are OUTDATED, NEAR_OUTDATED, OK and NOT FOUND.
        Dim CheckRegistryAnswer As String = VerifyRegistry()

        If CheckRegistryAnswer = "OUTDATED" Then
            VerifyOnTheWeb(ProductID)
            If ResultFromWeb.Contains("INTERNET_CONNEXION") Then
                MessageFromWeb = CreateHtmlPage("<p class=""Title"">IMPOSSIBLE DE CONTROLER VOS DROITS.</p>Vérifiez votre connexion internet")
                ' If DemoEndDate is three days from today, DateDiff gives 3 and the dialog shows
                ' "Il reste 3 jours". Once DemoEndDate has passed, the result is "NO".
                If DemoEndDate < Today Then
                    MessageDetail = "la période de 7 jours est dépassée." & vbNewLine & "Ouverture impossible"
                    ShowWindowsMessage()
                    Return "NO"
                Else
                    MessageDetail = "Il reste " & DateDiff(DateInterval.Day, Today, DemoEndDate) & " jours" & vbNewLine & "Ouverture possible"
                    ShowWindowsMessage()
                    Return "YES"
                End If
            ElseIf ResultFromWeb.Contains("UNREACHABLE") Then
                Return "YES"
            ElseIf ResultFromWeb.Contains("DATABASE_PROBLEM") Then
                Return "YES"
            ElseIf ResultFromWeb.Contains("FATAL_ERROR") Then
                Return "YES"
            ElseIf ResultFromWeb = "UNKNOWN_USER" Or _
                ResultFromWeb = "OUTSTANDING" Or _
                ResultFromWeb = "NO_SUBSCRIPTION" Then
                If DemoEndDate < Today Then
                    MessageDetail = "la période de 7 jours est dépassée." & vbNewLine & "Ouverture impossible"
                    ShowWindowsMessage()
                    ' Cleared after the dialog closes so this refusal text does not reappear in a
                    ' later dialog.
                    MessageDetail = ""
                    Return "NO"
                Else
                    MessageDetail = "Il reste " & DateDiff(DateInterval.Day, Today, DemoEndDate) & " jours" & vbNewLine & "Ouverture possible"
                    ShowWindowsMessage()
                    Return "YES"
                End If
            ElseIf ResultFromWeb = "REFUSED" Then
                ' VerifyOnTheWeb has already put the server page into MessageFromWeb for any
                ' non-OK status, so the dialog shows the server's explanation.
                ShowWindowsMessage()
                Return "NO"
            ElseIf ResultFromWeb = "BLOCKED" Then
                MessageDetail = "Contactez rapidement" & vbNewLine & "votre administrateur"
                ShowWindowsMessage()
                Return "NO"
            ElseIf ResultFromWeb = "INACTIVE" Then
                MessageDetail = "Contactez rapidement" & vbNewLine & "votre administrateur"
                ShowWindowsMessage()
                Return "NO"
            Else
                ' Every other status, "OK" included, moves the due date five days ahead. With L =
                ' today+5, VerifyRegistry answers OK for the next two days, NEAR_OUTDATED on days
                ' three to five, and OUTDATED from day six.
                WriteDateInRegistry("L", Today.AddDays(5).ToString)
                Return "YES"
            End If
        ElseIf CheckRegistryAnswer = "NEAR_OUTDATED" Then
            VerifyOnTheWeb(ProductID)
            If ResultFromWeb.Contains("INTERNET_CONNEXION") Then
                MessageFromWeb = CreateHtmlPage("<p class=""Title"">IMPOSSIBLE DE CONTROLER VOS DROITS.</p>Vérifiez votre connexion internet")
                ' LimitDate was loaded by the VerifyRegistry call just above.
                MessageDetail = "Connexion requise avant le" & vbNewLine & LimitDate
                ShowWindowsMessage()
                Return "YES"
            ElseIf ResultFromWeb.Contains("UNREACHABLE") Then
                Return "YES"
            ElseIf ResultFromWeb.Contains("DATABASE_PROBLEM") Then
                Return "YES"
            ElseIf ResultFromWeb.Contains("FATAL_ERROR") Then
                MessageFromWeb = CreateHtmlPage("<p class=""Title"">ERREUR FATALE.</p>Impossible de joindre le site de contrôle.")
                ShowWindowsMessage()
                Return "YES"
            ElseIf ResultFromWeb = "UNKNOWN_USER" Or _
                ResultFromWeb = "OUTSTANDING" Or _
                ResultFromWeb = "NO_SUBSCRIPTION" Then
                If DemoEndDate < Today Then
                    MessageDetail = "la période de 7 jours est dépassée." & vbNewLine & "Ouverture impossible."
                    ShowWindowsMessage()
                    MessageDetail = ""
                    Return "NO"
                Else
                    ShowWindowsMessage()
                    Return "YES"
                End If
            ElseIf ResultFromWeb = "REFUSED" Then
                ShowWindowsMessage()
                Return "NO"
            ElseIf ResultFromWeb = "BLOCKED" Then
                MessageDetail = "Contactez rapidement" & vbNewLine & "votre administrateur"
                ShowWindowsMessage()
                Return "YES"
            ElseIf ResultFromWeb = "INACTIVE" Then
                MessageDetail = "Contactez rapidement" & vbNewLine & "votre administrateur"
                ShowWindowsMessage()
                Return "YES"
            Else
                WriteDateInRegistry("L", Today.AddDays(5).ToString)
                Return "YES"
            End If
        ElseIf CheckRegistryAnswer = "OK" Then
            Return "YES"
        Else
            ' Reached for "NOT FOUND", when "L" could not be read or parsed. The user is warned
            ' but the product still opens.
            MessageFromWeb = CreateHtmlPage("ERREUR SYSTEME<br/>Contacter votre revendeur.<br/>")
            ShowWindowsMessage()
            Return "YES"
        End If
    End Function

    ''' <summary>
    ''' Loads the check page in a hidden WebBrowser and records the outcome in ResultFromWeb, plus
    ''' MessageFromWeb for non-OK statuses. It waits at most ten seconds for the page to finish
    ''' loading.
    ''' </summary>
    Sub VerifyOnTheWeb(ByVal ProductID As String)
        Dim strUrl As String = Nothing
        Dim loggedInUser As WindowsIdentity = WindowsIdentity.GetCurrent()
        Dim strUser As String = loggedInUser.Name
        Dim WBrowser As New WebBrowser

        'Navigate to site
        Try
            WBrowser.Hide()
            Dim UniqueID = GetUniqueIdentifierToHardware()
            strUrl = "http://check.licensing.example/checkautorisation.aspx?Type=NAMEDUSER&ProductID=" & ProductID & "&UserLogin=" & strUser & "&PCID=" & UniqueID
            Dim dtTimeIn10Seconds = Now.AddSeconds(10)

            WBrowser.Navigate(strUrl)
            While WBrowser.ReadyState <> WebBrowserReadyState.Complete
                If Now > dtTimeIn10Seconds Then
                    ResultFromWeb = "INTERNET_CONNEXION"
                    MessageFromWeb = ""
                    Exit Sub
                End If
                Threading.Thread.Sleep(1)
                ' The WebBrowser control loads through the UI message loop, so without DoEvents
                ' ReadyState would never reach Complete inside this loop.
                Application.DoEvents()
            End While
            ' Any page body containing "404", in any position, counts as unreachable.
            If WBrowser.Document.Body.InnerText.ToUpper.Contains("404") Then
                ResultFromWeb = "UNREACHABLE"
                MessageFromWeb = ""
                Exit Sub
            ElseIf ResultFromWeb = "DATABASE_PROBLEM" Then
                ResultFromWeb = "DATABASE_PROBLEM"
                MessageFromWeb = ""
                Exit Sub
            Else
                'verify authorisation
                Dim ElementHTMLResult = WBrowser.Document.GetElementById("Result")
                ' The server reports the status in the value attribute of an element with id
                ' "Result". If that element is missing, the call fails and the Catch below records
                ' FATAL_ERROR.
                ResultFromWeb = ElementHTMLResult.GetAttribute("value")
                If ResultFromWeb <> "OK" Then
                    MessageFromWeb = WBrowser.DocumentText
                End If
            End If
        Catch ex As Exception
            ResultFromWeb = "FATAL_ERROR"
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Filled by VerifyRegistry and read by CheckAuth to show the due date in the NEAR_OUTDATED
    ''' message.
    ''' </summary>
    Friend strLimitDate As String
    Friend LimitDate As Date

    ''' <summary>
    ''' With L = today+2, L is not before today, but L-3 is, so the answer is NEAR_OUTDATED. A
    ''' missing value, a failed decryption or an unparsable date all end in the Catch as "NOT
    ''' FOUND".
    ''' </summary>
    Private Function VerifyRegistry() As String
        Try
            strLimitDate = ReadDateInRegistry("L")
            LimitDate = Convert.ToDateTime(strLimitDate)

            If LimitDate < Today Then
                Return "OUTDATED"
            ElseIf LimitDate.AddDays(-3) < Today Then
                Return "NEAR_OUTDATED"
            Else
                Return "OK"
            End If
        Catch ex As Exception
            Return "NOT FOUND"

        End Try
    End Function

    ''' <summary>
    ''' The value is encrypted and then stored as a string. OpenSubKey returns Nothing when the
    ''' product key is absent, so the key must already exist before this is called.
    ''' </summary>
    Friend Sub WriteDateInRegistry(ByVal KeyToWrite As String, ByVal DateToWrite As String)
        Dim objReg As RegistryKey = Registry.CurrentUser
        Dim objKey As RegistryKey = objReg.OpenSubKey("Software\MITANIA\" & ProductID, True)

        objKey.SetValue(KeyToWrite, AES_Encrypt(DateToWrite, "REGISTRY_PASSPHRASE_PLACEHOLDER"))
        objKey.Close()
        objReg.Close()
    End Sub

    ''' <summary>
    ''' Returns the decrypted text, or Nothing when the guard finds nothing or AES_Decrypt fails.
    ''' </summary>
    Private Function ReadDateInRegistry(ByVal KeyToRead As String) As String
        Dim StrReading As String
        If Registry.CurrentUser.GetValue("Software\MITANIA\" & ProductID, KeyToRead, RegistryValueOptions.None) Is Nothing Then
        Else
            Dim objReg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\MITANIA\" & ProductID)
            StrReading = AES_Decrypt(objReg.GetValue(KeyToRead), "REGISTRY_PASSPHRASE_PLACEHOLDER")
        End If
        Return StrReading
    End Function

    ''' <summary>
    ''' Modal dialog: CheckAuth does not return until the user closes it.
    ''' </summary>
    Private Sub ShowWindowsMessage()
        Dim FrmMessageCheck As New frmMessage(MessageFromWeb, MessageDetail)
        FrmMessageCheck.ShowDialog()
    End Sub

    ''' <summary>
    ''' Wraps a fragment in a full HTML page whose Title, Normal and Small classes match the ones
    ''' used in CheckAuth's fragments.
    ''' </summary>
    Private Function CreateHtmlPage(ByVal TextToWrite As String) As String
        Dim strText As String = Nothing
        Dim strHead As String = Nothing
        Dim TheHTML As String = Nothing
        strHead = "<html><head><style>body {font-family:Calibri; font-size:small;}" & _
                ".Normal {font-family:Calibri;font-size:small;}" & _
                ".Title { font-family:Calibri; font-size:medium; font-weight:bold;}" & _
                ".Small { font-family:Calibri; font-size:xx-small;} " & _
                "</style></head><body>"

        TheHTML = strHead & TextToWrite & "</body></html>"
        Return TheHTML
    End Function

    ''' <summary>
    ''' Concatenates the processor id and the board serial and reduces them to a 12-character code.
    ''' The same machine gives the same code on each call.
    ''' </summary>
    Friend Function GetUniqueIdentifierToHardware() As String
        Dim cpu As String = GetProcessorId()
        Dim MotherBoard As String = GetMotherBoardID()
        Dim strRetour As String = getLicense12Code(cpu & MotherBoard)
        Return strRetour
    End Function

    ''' <summary>
    ''' MD5 of the ASCII bytes gives 16 bytes. Each group of four bytes is combined with weights
    ''' into a Long, the four Longs are weighted, summed and scaled, and the result is divided
    ''' repeatedly until it is no larger than the threshold.
    ''' </summary>
    Friend Function getLicense12Code(ByVal strToHash As String) As String
        Dim md5gen As MD5 = New MD5CryptoServiceProvider

        'Hash strToHash using MD5 returning an array of 16 int8
        Dim bytHash() As Byte '16 int8
        bytHash = System.Text.Encoding.ASCII.GetBytes(strToHash)
        bytHash = md5gen.ComputeHash(bytHash)

        'Splitting bytHash into DWORDA, DWORDB, DWORDC, DWORDD and assign value after masking 
        'and shifting, the computation is "as array of int8 as array of uint16".    
        ' Word manipulations
        Dim DWORDA As Long = bytHash(0) * 65535 + bytHash(1) * 4095 + bytHash(2) * 255 + bytHash(3)
        Dim DWORDB As Long = bytHash(4) * 65535 + bytHash(5) * 4095 + bytHash(6) * 255 + bytHash(7)
        Dim DWORDC As Long = bytHash(8) * 65535 + bytHash(9) * 4095 + bytHash(10) * 255 + bytHash(11)
        Dim DWORDD As Long = bytHash(12) * 65535 + bytHash(13) * 4095 + bytHash(14) * 255 + bytHash(15)
        Dim ddwTempKey As Double
        Dim ddwTempKey2 As Long

        'Setting result with possible real value by multiplied by a random value here: 7.31385496
        ddwTempKey = (DWORDA * 1048575 + DWORDB * 65535 + DWORDC * 4095 + DWORDD * 255) * 7.31385496

        'security 
        While ddwTempKey > 33232930569601
            'Setting result
            ddwTempKey = ddwTempKey / 13.586942158809
        End While

        ' Assigning a Double to a Long rounds to the nearest whole number rather than truncating.
        ddwTempKey2 = ddwTempKey
        ' Results are padded to 11 hex digits and prefixed with "E". For example, 1A2B becomes
        ' "E0000001A2B". A value above 16^11 has 12 hex digits, and Right keeps only the lowest
        ' 11.
        Return "E" & Right("00000000000" & Hex(ddwTempKey2), 11)
    End Function

    ''' <summary>
    ''' Reads processorId through WMI. With several processors the last one listed wins, and with
    ''' none the result is an empty string.
    ''' </summary>
    Friend Function GetProcessorId() As String
        Dim strReturn As String = String.Empty
        Dim mcUniqueIdentifier As ManagementObject
        Dim sltUniqueIdentifier As New SelectQuery("Win32_processor")
        Dim srcUniqueIdentifier As New ManagementObjectSearcher(sltUniqueIdentifier)
        For Each mcUniqueIdentifier In srcUniqueIdentifier.Get
            strReturn = mcUniqueIdentifier("processorId").ToString
        Next
        Return strReturn
    End Function

    ''' <summary>
    ''' Reads the baseboard serial through WMI, with the same rule that the last instance wins.
    ''' </summary>
    Friend Function GetMotherBoardID() As String
        Dim strReturn As String = String.Empty
        Dim mcUniqueIdentifier As ManagementObject
        Dim sltUniqueIdentifier As New SelectQuery("Win32_BaseBoard")
        Dim srcUniqueIdentifier As New ManagementObjectSearcher(sltUniqueIdentifier)
        For Each mcUniqueIdentifier In srcUniqueIdentifier.Get
            strReturn = mcUniqueIdentifier("SerialNumber").ToString
        Next
        Return strReturn
    End Function

    ''' <summary>
    ''' The 32-byte key is built from the 16-byte MD5 digest of the passphrase, copied at offsets 0
    ''' and 15. ECB mode with RijndaelManaged's default padding is used, and the output is Base64.
    ''' Any failure returns Nothing, and ASCII encoding turns characters outside ASCII into "?".
    ''' </summary>
    Private Function AES_Encrypt(ByVal input As String, ByVal pass As String) As String
        Dim AES As New RijndaelManaged
        Dim Hash_AES As New MD5CryptoServiceProvider
        Dim encrypted As String = ""
        Try
            Dim hash(31) As Byte
            Dim temp As Byte() = Hash_AES.ComputeHash(ASCIIEncoding.ASCII.GetBytes(pass))
            Array.Copy(temp, 0, hash, 0, 16)
            Array.Copy(temp, 0, hash, 15, 16)
            AES.Key = hash
            AES.Mode = CipherMode.ECB
            Dim DESEncrypter As ICryptoTransform = AES.CreateEncryptor
            Dim Buffer As Byte() = ASCIIEncoding.ASCII.GetBytes(input)
            encrypted = Convert.ToBase64String(DESEncrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
            Return encrypted
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Mirrors AES_Encrypt with the same key layout, so it decrypts only values made with the same
    ''' passphrase. Invalid Base64 or bad padding returns Nothing, which CheckAuth treats as a
    ''' missing date.
    ''' </summary>
    Function AES_Decrypt(ByVal input As String, ByVal Pass As String) As String
        Dim AES As New RijndaelManaged
        Dim Hash_AES As New MD5CryptoServiceProvider
        Dim decrypted As String = ""
        Try
            Dim hash(31) As Byte
            Dim temp As Byte() = Hash_AES.ComputeHash(ASCIIEncoding.ASCII.GetBytes(Pass))
            Array.Copy(temp, 0, hash, 0, 16)
            Array.Copy(temp, 0, hash, 15, 16)
            AES.Key = hash
            AES.Mode = CipherMode.ECB
            Dim DESDecrypter As ICryptoTransform = AES.CreateDecryptor
            Dim Buffer As Byte() = Convert.FromBase64String(input)
            decrypted = ASCIIEncoding.ASCII.GetString(DESDecrypter.TransformFinalBlock(Buffer, 0, Buffer.Length))
            Return decrypted
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
