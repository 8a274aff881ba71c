' Shows and edits how this installation is licensed: a 28-character code tied to a 12-character
' hexadecimal hardware identifier, a license server that hands out or lends tokens, or an imported
' corporate license file. Load reads the stored choices from deployment settings or the registry,
' then hands off to Timer3, which calls DisplayVersion, SetServerIDButtons and
' BlockAccordingToClickOnce and only then sets FormIsLoaded, so checkbox changes made during
' startup are not written back. Each edit button switches between an edit mode and an accept mode
' by comparing its own caption with a resource string, and disables the other buttons while
' editing. CheckBox2 (server) and CheckBox1 (corporate) behave as mutually exclusive options
' guarded by the AvoidChanging flags, and each change of license source ends in DisplayVersion,
' which fills in the edition, expiry and token fields.
Imports System.IO
Imports LorsaTro.Common
Public Class LicenseManager
    ''' <summary>
    ''' Hardware identifier read in Load. It is treated as usable only when it is exactly 12
    ''' characters, each 0-9 or A-F.
    ''' </summary>
    Dim ComputerIdentifier As String = ""
    ''' <summary>
    ''' Friend, so code in the same assembly can set it. Load copies it into TextBox9 only when a
    ''' server address is present.
    ''' </summary>
    Friend ServerID As String = ""
    ''' <summary>
    ''' True while a borrowed token is held. SetServerIDButtons uses it to choose between the borrow
    ''' button (Button5) and the return button (Button6), and DisplayVersion uses it to choose how
    ''' the server token is displayed. Button5 sets it and Button6 clears it.
    ''' </summary>
    Friend TokenIsBorrowed As Boolean = False
    ''' <summary>
    ''' Local-time expiry of the borrowed token. Button5 sets it from the day number sent to the
    ''' server.
    ''' </summary>
    Friend TokenLimitDate As Date
    ''' <summary>
    ''' Set in Load when the hardware identifier fails the length or hexadecimal check. It disables
    ''' Panel1 and arms Timer1.
    ''' </summary>
    Dim InvalidLocalLicense As Boolean = False
    ''' <summary>
    ''' Code text captured when entering edit mode. Accept compares the current text with it and
    ''' skips validation and saving when nothing changed.
    ''' </summary>
    Dim OldCodeID As String = ""
    ''' <summary>
    ''' Server address captured when entering address edit mode, used the same way as OldCodeID.
    ''' </summary>
    Dim OldServerAddressID As String = ""
    ''' <summary>
    ''' False until Timer3_Tick finishes setup. While it is False, the checkbox handlers update the
    ''' UI but do not write FromServerOnly to the registry.
    ''' </summary>
    Dim FormIsLoaded As Boolean = False
    ''' <summary>
    ''' Set when an administrator has forced a server address. It keeps the address edit button
    ''' (Button3) disabled in the handlers that re-enable it.
    ''' </summary>
    Dim LockServerAddress As Boolean = False
    ''' <summary>
    ''' Set when the forced address comes with the corporate flag from
    ''' ReadForcedLicenseAddressByAdmin. It keeps code entry off and server mode on.
    ''' </summary>
    Dim LockUseServerOnly As Boolean = False
    ''' <summary>
    ''' Read from ReadForcedCorporateByAdmin. When True, only the corporate license controls stay
    ''' usable and CheckBox1 is not persisted by its handler.
    ''' </summary>
    Dim LockUseCorporateOnly As Boolean = False
    ''' <summary>
    ''' While True, CheckBox1_CheckedChanged returns at once, so programmatic changes to CheckBox1
    ''' neither write the registry nor cascade into CheckBox2 or DisplayVersion.
    ''' </summary>
    Dim AvoidChangingCheckBox1 As Boolean = False
    ''' <summary>
    ''' Same guard for CheckBox2_CheckedChanged. Without it, setting CheckBox2 from code would call
    ''' TestServer and contact the server.
    ''' </summary>
    Dim AvoidChangingCheckBox2 As Boolean = False
    Dim _ShowUpdateButton As Boolean = False
    ''' <summary>
    ''' Public result flag. ButtonCheckForUpdates sets it just before closing, so the caller can
    ''' read it after the dialog returns.
    ''' </summary>
    Public Check4Upgrade As Boolean = False
    ''' <summary>
    ''' Supplies the user profile path, where per-user corporate license files live, and the
    ''' interface language code sent with code requests.
    ''' </summary>
    Dim MyAPI As QDAPI.Common

    ''' <summary>
    ''' Only stores the arguments. All layout and state reading happens in LicenseManager_Load.
    ''' </summary>
    Public Sub New(ByVal MyAPI As QDAPI.Common, ByVal ShowUpdateButton As Boolean)
        InitializeComponent()
        Me.MyAPI = MyAPI
        _ShowUpdateButton = ShowUpdateButton
    End Sub

    ''' <summary>
    ''' Closes without touching Check4Upgrade, so the caller sees False unless the update button was
    ''' used.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns True when the code may be saved: either an empty code, which lets the user clear it,
    ''' or a 28-character code that LicenseVersion accepts for this machine. A wrong code increments
    ''' the CountCode registry counter, and the fifth failure locks code entry behind the UnlockCode
    ''' dialog. A correct code resets the counter to 0.
    ''' </summary>
    Private Function CheckCodeID(ByVal CodePassed As String) As Boolean
        ' Dashes are removed before measuring, so a masked entry that contains separators still
        ' counts as 28 characters.
        CodePassed = CodePassed.Replace("-", "").Trim
        If CodePassed = "" Then
            Return True
        End If
        ' A wrong length is rejected before the rights check and does not count as a failed
        ' attempt.
        If Len(CodePassed) <> 28 Then
            QDAPI.Common.MsgBox(My.Resources.CodeMustBe28Chars, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
            Return False
        End If
        ' Rights come from the identifier shown in TextBox1 together with the code, so the same
        ' code is valid only on the matching machine.
        Dim MyRights As LicenseVersion.RightsFromLicense = LicenseVersion.GetRightsFromCode(TextBox1.Text.Trim, CodePassed)
        Dim LockMULingerie As Boolean = False
        If MyRights.Allowed Then
            CommonUtility.AccessRegistry.WriteAKey("CountCode", 0, CommonUtility.AccessRegistry.DataType.DT_DWord)
            Return True
        Else
            Dim NbOfRetries As Integer = 0
            Dim obj As Object = Nothing
            ' A missing CountCode value is read as 0 attempts.
            obj = CommonUtility.AccessRegistry.ReadAKey("CountCode")
            If Not IsNothing(obj) Then
                NbOfRetries = CInt(obj)
            End If
            ' Trace of the counter: stored 0 becomes 1 and the message says 4 tries remain. Stored
            ' 4 becomes 5, NextNbOfRetries is 0, and the locked message appears. From stored 5
            ' onward the counter is not incremented and MoreThan5Codes is shown.
            If NbOfRetries < 5 Then
                NbOfRetries += 1
                Dim NextNbOfRetries As Integer = 5 - NbOfRetries
                CommonUtility.AccessRegistry.WriteAKey("CountCode", NbOfRetries, CommonUtility.AccessRegistry.DataType.DT_DWord)
                If NextNbOfRetries > 0 Then
                    QDAPI.Common.MsgBox(String.Format(My.Resources.CodeTypedIsWrong, NextNbOfRetries, Chr(13) & Chr(10)), MsgBoxStyle.Critical, My.Resources.WrongCode, CType(0, MsgBoxResult))
                Else
                    QDAPI.Common.MsgBox(My.Resources.FunctionHasBeenLocked, MsgBoxStyle.Critical, My.Resources.WrongCode, CType(0, MsgBoxResult))
                    ' The fifth failure leads straight to the unlock dialog, without waiting for
                    ' another attempt.
                    LockMULingerie = True
                End If
            Else
                QDAPI.Common.MsgBox(My.Resources.MoreThan5Codes, MsgBoxStyle.Critical, My.Resources.FunctionIsLocked, CType(0, MsgBoxResult))
                LockMULingerie = True
            End If
            If LockMULingerie Then
                ' The counter is reset only if the unlock dialog reports Unlock as True. Otherwise
                ' it stays at 5, and Button1 refuses edit mode next time.
                Dim UnlockFrm As New UnlockCode("")
                UnlockFrm.Unlock = False
                UnlockFrm.ShowDialog(Me)
                If Not IsNothing(UnlockFrm) Then
                    If UnlockFrm.Unlock Then
                        CommonUtility.AccessRegistry.WriteAKey("CountCode", 0, CommonUtility.AccessRegistry.DataType.DT_DWord)
                    End If
                    UnlockFrm.Dispose()
                End If
            End If
            ' False is returned even after a successful unlock, so the caller stays in edit mode
            ' and the user must enter the code again.
            Return False
        End If
    End Function

    ''' <summary>
    ''' One button with two roles, chosen by its caption. With the Accept_Code caption it validates
    ''' and saves the typed code and leaves edit mode. With Enter_Code it checks the Citrix,
    ''' admin-lock and retry-counter conditions before unlocking the masked text box for editing.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        If Button1.Text = My.Resources.Accept_Code Then
            ' When the text equals the snapshot taken on entering edit mode, nothing is validated
            ' or written and the form simply leaves edit mode.
            If OldCodeID <> MaskedTextBox1.Text.ToUpper.Trim Then
                If CheckCodeID(MaskedTextBox1.Text.Trim) Then
                    ' When WriteSelectedDataToRegistry returns False, the user gets the message
                    ' saying the code applies to the current user only, and no admin lock question
                    ' is asked.
                    If LicenseVersion.WriteSelectedDataToRegistry("LicenseCode", MaskedTextBox1.Text.Trim) Then
                        ' An administrator on a terminal server or Citrix session gets the
                        ' non-admin lock applied without a question.
                        If QDAPI.CommonFunctions.CurrentUserIsAdmin AndAlso QDAPI.CommonFunctions.IsRunningTSEOrCitrix Then
                            QDAPI.Common.MsgBox(My.Resources.CodeIsOK2, MsgBoxStyle.Information, "", CType(0, MsgBoxResult))
                            LicenseVersion.PreventNonAdminsFromEntering("LicenseCode", True)
                        Else
                            ' DefaultButton2 makes No the default, so pressing Enter leaves
                            ' non-admins free to change the code.
                            Dim Answer As MsgBoxResult = QDAPI.Common.MsgBox(String.Format(My.Resources.CodeIsOK, Chr(13) & Chr(10)), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, My.Resources.PreventNonAdminsCode, CType(0, MsgBoxResult))
                            If Answer = MsgBoxResult.Yes Then
                                LicenseVersion.PreventNonAdminsFromEntering("LicenseCode", True)
                            Else
                                LicenseVersion.PreventNonAdminsFromEntering("LicenseCode", False)
                            End If
                        End If
                    Else
                        QDAPI.Common.MsgBox(String.Format(My.Resources.CodeIsForCurrentUserOnly, Chr(13) & Chr(10)), MsgBoxStyle.Information, My.Resources.CodeValidForCurrentUser, CType(0, MsgBoxResult))
                    End If
                Else
                    ' A rejected code keeps the form in edit mode with focus back on the code.
                    MaskedTextBox1.Focus()
                    ' Storing the rejected text as the snapshot means that pressing Accept again
                    ' with identical text is treated as unchanged, so the same wrong code is not
                    ' counted again against the retry limit.
                    OldCodeID = MaskedTextBox1.Text.ToUpper.Trim
                    Exit Sub
                End If
            End If
            ' Leaving edit mode re-enables the other actions, each subject to the admin locks.
            MaskedTextBox1.Enabled = False
            Button1.Text = My.Resources.Enter_Code
            ' Requesting a code (Button2) is offered only when neither the server-only lock nor
            ' the corporate-only lock is set.
            If Not LockUseServerOnly And LockUseCorporateOnly = False Then
                Button2.Enabled = True
            End If
            Button7.Enabled = True
            If Not LockServerAddress And LockUseCorporateOnly = False Then
                Button3.Enabled = True
            End If
            SetServerIDButtons(True)
        Else
            ' Entering a code is refused outright under a terminal server or Citrix session. For
            ' non-admins elsewhere, it is refused only when an administrator locked the code.
            If QDAPI.CommonFunctions.IsRunningTSEOrCitrix Then
                QDAPI.Common.MsgBox(My.Resources.RestrictionsUnderCitrix, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                Exit Sub
            Else
                If Not QDAPI.CommonFunctions.CurrentUserIsAdmin Then
                    If LicenseVersion.GetPreventNonAdminFrom("LicenseCode") Then
                        QDAPI.Common.MsgBox(My.Resources.CodeLockedByAdmin, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                        Exit Sub
                    End If
                End If
            End If

            ' The retry counter is checked before edit mode starts, so a machine already at 5
            ' failures goes straight to the unlock dialog.
            Dim NbOfRetries As Integer = 0
            Dim obj As Object = Nothing
            obj = CommonUtility.AccessRegistry.ReadAKey("CountCode")
            If Not IsNothing(obj) Then
                NbOfRetries = CInt(obj)
            End If
            If NbOfRetries < 5 Then
                ' The snapshot is taken upper-cased and trimmed, matching the comparison made when
                ' accepting.
                OldCodeID = MaskedTextBox1.Text.ToUpper.Trim
                MaskedTextBox1.Enabled = True
                MaskedTextBox1.Focus()
                Button1.Text = My.Resources.Accept_Code
                ' While editing, request, user info, address and all server buttons are disabled,
                ' so only the code can change.
                Button2.Enabled = False
                Button7.Enabled = False
                Button3.Enabled = False
                SetServerIDButtons(False)
            Else
                QDAPI.Common.MsgBox(My.Resources.MoreThan5Codes, MsgBoxStyle.Critical, My.Resources.FunctionIsLocked, CType(0, MsgBoxResult))
                Dim UnlockFrm As New UnlockCode("")
                UnlockFrm.Unlock = False
                UnlockFrm.ShowDialog(Me)
                If Not IsNothing(UnlockFrm) Then
                    If UnlockFrm.Unlock Then
                        CommonUtility.AccessRegistry.WriteAKey("CountCode", 0, CommonUtility.AccessRegistry.DataType.DT_DWord)
                    End If
                    UnlockFrm.Dispose()
                End If
            End If
        End If
        ' Reached on every path that does not exit early, so the displayed edition and expiry
        ' follow the saved code.
        DisplayVersion()
    End Sub

    ''' <summary>
    ''' Sets the enabled state of the borrow, return and test buttons and of the server checkbox.
    ''' With Enable False, all of them are turned off, as used while any field is being edited. With
    ''' Enable True, each control is enabled according to the server ID, the server address, the
    ''' borrowed state and the admin locks.
    ''' </summary>
    Private Sub SetServerIDButtons(ByVal Enable As Boolean)
        If Enable Then
            ' Borrowing or returning needs a server ID, which TestServer places in TextBox9 only
            ' after a successful contact.
            If TextBox9.Text <> "" Then
                ' Exactly one of borrow and return is enabled, depending on whether a token is
                ' already held.
                If Not TokenIsBorrowed Then
                    Button5.Enabled = True
                    Button6.Enabled = False
                Else
                    Button5.Enabled = False
                    Button6.Enabled = True
                End If
            Else
                Button5.Enabled = False
                Button6.Enabled = False
            End If
            ' Testing the server and choosing server mode both need a non-empty address.
            If TextBox5.Text.Trim <> "" Then
                Button8.Enabled = True
                If Not LockUseServerOnly And LockUseCorporateOnly = False Then
                    CheckBox2.Enabled = True

                End If
            Else
                Button8.Enabled = False
                ' With no address, CheckBox2 is forced with its handler suppressed: checked under
                ' the server-only lock, unchecked otherwise, and unchecked and disabled under the
                ' corporate lock. The checkbox ends up disabled in all three cases.
                AvoidChangingCheckBox2 = True
                If Not LockUseCorporateOnly Then
                    If Not LockUseServerOnly Then
                        CheckBox2.Checked = False
                    Else
                        CheckBox2.Checked = True
                    End If
                Else
                    CheckBox2.Checked = False
                    CheckBox2.Enabled = False
                End If
                AvoidChangingCheckBox2 = False
                CheckBox2.Enabled = False
            End If
        Else
            CheckBox2.Enabled = False
            Button5.Enabled = False
            Button6.Enabled = False
            Button8.Enabled = False
        End If
    End Sub

    Private Function CheckServerAddress(ByVal ServerAddress As String) As Boolean
        ServerAddress = ServerAddress.Trim
        TextBox5.Text = ServerAddress
        Dim OldStyle As Boolean = False
        ' Counts colons. Any slash rules out the IP and port form straight away.
        If Not ServerAddress.Contains("/") Then
            Dim NbOfDots As Integer = 0
            For i = 1 To Len(ServerAddress)
                If Mid(ServerAddress, i, 1) = ":" Then
                    NbOfDots += 1
                End If
            Next
            If NbOfDots = 1 Then
                If Len(ServerAddress) > 12 Then
                    OldStyle = True
                    For i = 1 To Len(ServerAddress)
                        Dim ch As String = Mid(ServerAddress, i, 1)
                        ' Any character other than a digit, dot or colon, such as a letter in a
                        ' host name, cancels the IP and port form.
                        If ch < "0" OrElse ch > "9" Then
                            If ch <> "." AndAlso ch <> ":" Then
                                OldStyle = False
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If
        Dim ServerIP As String
        Dim ServerPort As String
        If OldStyle Then
            ServerIP = Strings.Left(ServerAddress, InStr(ServerAddress, ":") - 1).Trim
            ServerPort = Mid(ServerAddress, InStr(ServerAddress, ":") + 1).Trim
        Else
            If Strings.Right(ServerAddress.ToLower, 12) <> "/server.aspx" Then
                If ServerAddress.Trim <> "" Then
                    If Strings.Right(ServerAddress.ToLower, 1) = "/" Then
                        ServerAddress += "server.aspx"
                    Else
                        ServerAddress += "/server.aspx"
                    End If
                End If
                TextBox5.Text = ServerAddress
            End If
            ServerAddress = ServerAddress.Trim
        End If
        Return True
    End Function
    ''' <summary>
    ''' Caption-driven toggle like Button1. Accept normalizes and saves the address, then calls
    ''' TestServer silently to refresh the server ID. Edit checks the admin lock and opens the
    ''' address for editing.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If Button3.Text = My.Resources.Accept_Address Then
            ' An unchanged address is not saved again, but the form still leaves edit mode and
            ' contacts the server below.
            If OldServerAddressID <> TextBox5.Text.Trim Then
                If CheckServerAddress(TextBox5.Text.Trim) Then
                    ' The saved value is TextBox5 after CheckServerAddress has rewritten it, not
                    ' the raw typed text.
                    If LicenseVersion.WriteSelectedDataToRegistry("ServerAddress", TextBox5.Text.Trim) Then
                        If QDAPI.CommonFunctions.CurrentUserIsAdmin AndAlso QDAPI.CommonFunctions.IsRunningTSEOrCitrix Then
                            QDAPI.Common.MsgBox(My.Resources.ServerAddressIsOK2, MsgBoxStyle.Information, "", CType(0, MsgBoxResult))
                            LicenseVersion.PreventNonAdminsFromEntering("ServerAddress", True)
                        Else
                            Dim Answer As MsgBoxResult = QDAPI.Common.MsgBox(String.Format(My.Resources.ServerAddressIsOK, Chr(13) & Chr(10)), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, My.Resources.PreventNonAdminsCode, CType(0, MsgBoxResult))
                            If Answer = MsgBoxResult.Yes Then
                                LicenseVersion.PreventNonAdminsFromEntering("ServerAddress", True)
                            Else
                                LicenseVersion.PreventNonAdminsFromEntering("ServerAddress", False)
                            End If
                        End If
                    Else
                        QDAPI.Common.MsgBox(String.Format(My.Resources.ServerAddressIsForCurrentUserOnly, Chr(13) & Chr(10)), MsgBoxStyle.Information, My.Resources.ServerAddressValidForCurrentUser, CType(0, MsgBoxResult))
                    End If
                Else
                    TextBox5.Focus()
                    ' Same snapshot step as for codes, so a repeated Accept with the same text
                    ' counts as unchanged.
                    OldServerAddressID = TextBox5.Text.Trim
                    Exit Sub
                End If
            End If
            TextBox5.Enabled = False
            Button3.Text = My.Resources.Edit_Address
            ' Code entry and code request come back only when neither the server-only lock nor the
            ' corporate-only lock is set.
            If Not LockUseServerOnly And LockUseCorporateOnly = False Then
                Button1.Enabled = True
            End If
            If Not LockUseServerOnly And LockUseCorporateOnly = False Then
                Button2.Enabled = True
            End If
            Button7.Enabled = True
            SetServerIDButtons(True)
            ' NoMessage True: on success only TextBox9 and the license display change. A
            ' connection failure still shows a message.
            TestServer(True)
        Else
            ' Administrators can always edit the address. Non-admins are refused when an
            ' administrator set the lock.
            If Not QDAPI.CommonFunctions.CurrentUserIsAdmin Then
                If LicenseVersion.GetPreventNonAdminFrom("ServerAddress") Then
                    QDAPI.Common.MsgBox(My.Resources.ServerAddressLockedByAdmin, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    Exit Sub
                End If
            End If
            OldServerAddressID = TextBox5.Text.Trim
            ' Under a lock the text box stays disabled even in edit mode, so only the caption
            ' changes.
            If Not LockUseServerOnly And LockUseCorporateOnly = False Then
                TextBox5.Enabled = True
            End If
            TextBox5.Focus()
            Button1.Enabled = False
            Button2.Enabled = False
            Button7.Enabled = False
            Button3.Text = My.Resources.Accept_Address
            SetServerIDButtons(False)
        End If
    End Sub
    ''' <summary>
    ''' Builds the initial state in a fixed order: layout for the edition, then identifier
    ''' validation, user registration data, the license source checkboxes, the code, the server
    ''' address and admin locks, and finally the captions the click handlers compare against. The
    ''' remaining steps are left to Timer3 so they run after Load has returned.
    ''' </summary>
    Private Sub LicenseManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The wait cursor set here is reset at the end of Timer3_Tick, not in Load.
        Me.Cursor = Cursors.WaitCursor
        Dim CurrentVersion As LicenseVersion.QDV7Versions = LicenseVersion.WhichVersion()
        ' The free edition shrinks the form and hides the edition, expiry and token fields and
        ' their separator lines.
        If CurrentVersion = LicenseVersion.QDV7Versions.QDV7_FREE_EDITION Then
            Me.Width = 450
            Me.Height = 285
            TextBox6.Visible = False
            Label10.Visible = False
            Label11.Visible = False
            Label12.Visible = False
            Label13.Visible = False
            TextBox7.Visible = False
            TextBox8.Visible = False
            LineShape2.Visible = False
            LineShape3.Visible = False
            LineShape4.Visible = False
            LineShape5.Visible = False
            Button4.Left = 150
        End If
        If _ShowUpdateButton Then
            ButtonCheckForUpdates.Visible = True
        Else
            ButtonCheckForUpdates.Visible = False
        End If
        ComputerIdentifier = LicenseVersion.GetUniqueIdentifierToHardware
        ' Both tests flag a bad identifier. Mid past the end returns an empty string, which also
        ' fails the range checks. For example, "0A1B2C3D4E5F" passes, while lowercase letters or
        ' any character beyond F are flagged.
        If Len(ComputerIdentifier) <> 12 Then
            InvalidLocalLicense = True
        End If
        For i = 1 To 12
            Dim ch As String = Mid(ComputerIdentifier, i, 1)
            If ch < "0" OrElse ch > "9" Then
                If ch < "A" OrElse ch > "F" Then
                    InvalidLocalLicense = True
                End If
            End If
        Next
        ' When a debugger is attached, the identifier is accepted whatever its format.
        If Debugger.IsAttached Then
            InvalidLocalLicense = False
        End If
        If InvalidLocalLicense = False Then
            TextBox1.Text = ComputerIdentifier
        Else
            TextBox1.Text = My.Resources.Cannot_get_identifier
            ' Disabling Panel1 blocks license editing. The explanatory message is shown from
            ' Timer1, from a tick after Load has returned rather than from inside Load.
            Panel1.Enabled = False
            Timer1.Enabled = True
        End If
        If Panel1.Enabled Then
            ' A non-admin in a terminal server or Citrix session is blocked the same way, with its
            ' message deferred to Timer2.
            If Not QDAPI.CommonFunctions.CurrentUserIsAdmin() AndAlso QDAPI.CommonFunctions.IsRunningTSEOrCitrix() Then
                TextBox1.Text = My.Resources.Cannot_get_identifier
                Panel1.Enabled = False
                Timer2.Enabled = True
            End If
        End If
        Dim ReadData As Object = Nothing
        Dim LinapName As String = ""
        Dim LinapEmail As String = ""
        Dim LinapTelephone As String = ""
        Dim LinapCompany As String = ""
        ' Name, company, telephone and email are filled through ByRef arguments, in that argument
        ' order, and shown read-only until Button7 enables them.
        LicenseVersion.GetRegistrationData(LinapName, LinapCompany, LinapTelephone, LinapEmail)
        TextBox2.Text = LinapName
        TextBox10.Text = LinapCompany
        TextBox4.Text = LinapTelephone
        TextBox3.Text = LinapEmail
        ' With deployment settings active, the checkboxes are set only when the settings block
        ' license changes. Otherwise they keep their designer state.
        If mdlClickOnceStuff.EnableClickOnce Then
            If mdlClickOnceStuff.BlockLicenseSettings Then
                AvoidChangingCheckBox2 = True
                AvoidChangingCheckBox1 = True
                Select Case mdlClickOnceStuff.TypeOfLicense
                    Case mdlClickOnceStuff.License.ServerLicense
                        CheckBox2.Checked = True 'radioButtonLicenseFromServer
                        CheckBox1.Checked = False 'radioButtonLicenseCorporate
                    Case mdlClickOnceStuff.License.CorporateLicense
                        CheckBox2.Checked = False 'radioButtonLicenseFromServer
                        CheckBox1.Checked = True 'radioButtonLicenseCorporate
                    Case Else
                        CheckBox2.Checked = False 'radioButtonLicenseFromServer
                        CheckBox1.Checked = False 'radioButtonLicenseCorporate
                End Select
                AvoidChangingCheckBox1 = False
                AvoidChangingCheckBox2 = False
            End If
        Else
            ReadData = Nothing
            ' FromServerOnly encodes the license source: 1 is server, 2 is corporate, and any
            ' other value or a missing key means neither. Both checkbox handlers are suppressed
            ' while it is applied.
            ReadData = CommonUtility.AccessRegistry.ReadAKey("FromServerOnly")
            If Not IsNothing(ReadData) Then
                AvoidChangingCheckBox2 = True
                AvoidChangingCheckBox1 = True
                If CInt(ReadData) = 1 Then
                    CheckBox2.Checked = True
                    CheckBox1.Checked = False
                ElseIf CInt(ReadData) = 2 Then
                    CheckBox2.Checked = False
                    CheckBox1.Checked = True
                Else
                    CheckBox2.Checked = False
                    CheckBox1.Checked = False
                End If
                AvoidChangingCheckBox1 = False
                AvoidChangingCheckBox2 = False
            Else
                AvoidChangingCheckBox2 = True
                AvoidChangingCheckBox1 = True
                CheckBox2.Checked = False
                CheckBox1.Checked = False
                AvoidChangingCheckBox1 = False
                AvoidChangingCheckBox2 = False
            End If
        End If
        ' The masked box gets the stored code before the admin locks are read, so the code stays
        ' visible even if editing it is later blocked.
        MaskedTextBox1.Text = LicenseVersion.GetSelectedDataFromRegistry("LicenseCode")
        Dim ServerAddress As String = ""
        Dim ItIsForcedAndItsCorporate As Boolean = False
        LockUseCorporateOnly = LicenseVersion.ReadForcedCorporateByAdmin
        ' A non-empty forced address overrides the user's own saved address and also reports,
        ' through ItIsForcedAndItsCorporate, whether server mode is compulsory.
        ServerAddress = LicenseVersion.ReadForcedLicenseAddressByAdmin(ItIsForcedAndItsCorporate)
        If ServerAddress = "" Then
            ServerAddress = LicenseVersion.GetSelectedDataFromRegistry("ServerAddress").Trim
        Else
            LockServerAddress = True
            Button3.Enabled = False
            ' A compulsory server mode turns server on and corporate off, and disables code entry,
            ' code request, the corporate buttons and the address box.
            If ItIsForcedAndItsCorporate Then
                LockUseServerOnly = True
                CheckBox2.Enabled = False
                AvoidChangingCheckBox2 = True
                CheckBox2.Checked = True
                AvoidChangingCheckBox2 = False
                Button1.Enabled = False
                Button2.Enabled = False
                Button9.Enabled = False
                Button10.Enabled = False
                Button11.Enabled = False
                CheckBox1.Enabled = False
                AvoidChangingCheckBox1 = True
                CheckBox1.Checked = False
                AvoidChangingCheckBox1 = False
                TextBox5.Enabled = False
            End If
        End If
        TextBox5.Text = ServerAddress
        ' Without an address, server mode cannot apply, so CheckBox2 is cleared without running
        ' its handler.
        If TextBox5.Text.Trim = "" Then
            AvoidChangingCheckBox2 = True
            CheckBox2.Checked = False
            AvoidChangingCheckBox2 = False
        End If
        ' Under the corporate lock only the corporate buttons (Button9, Button10, Button11) remain
        ' enabled. The code, request, address, borrow, return and test buttons and both checkboxes
        ' are disabled.
        If LockUseCorporateOnly Then
            Button1.Enabled = False
            Button2.Enabled = False
            AvoidChangingCheckBox1 = False
            CheckBox1.Checked = True
            AvoidChangingCheckBox1 = False
            AvoidChangingCheckBox2 = True
            CheckBox2.Checked = False
            AvoidChangingCheckBox2 = False
            CheckBox1.Enabled = False
            CheckBox2.Enabled = False
            Button9.Enabled = True
            Button10.Enabled = True
            Button11.Enabled = True
            Button3.Enabled = False
            Button5.Enabled = False
            Button6.Enabled = False
            Button8.Enabled = False
        End If
        ' These captions put every toggle button in its non-editing state. Button1, Button3 and
        ' Button7 decide their behaviour by comparing against these exact resource strings.
        Button1.Text = My.Resources.Enter_Code
        Button7.Text = My.Resources.LicenseEditUserInfo
        Button3.Text = My.Resources.Edit_Address
        If TextBox5.Text.Trim <> "" Then
            TextBox9.Text = ServerID
        End If
        ' Timer3 completes the setup: display, server buttons, deployment blocking, and finally
        ' FormIsLoaded.
        Timer3.Enabled = True
    End Sub

    ''' <summary>
    ''' Toggles the four user-info boxes between read-only and editable. Recording writes them to
    ''' the registry and restores the other buttons.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        If Button7.Text = My.Resources.LicenseEditUserInfo Then
            Button1.Enabled = False
            Button2.Enabled = False
            Button3.Enabled = False
            TextBox2.Enabled = True
            TextBox10.Enabled = True
            TextBox3.Enabled = True
            TextBox4.Enabled = True
            Button7.Text = My.Resources.LicenseRecordUserInfo
            SetServerIDButtons(False)
            TextBox2.Focus()
        Else
            ' The four fields are required only when deployment settings demand it. They are
            ' checked in the order name, company, telephone, email, and the first empty one gets
            ' focus and stops the save.
            If mdlClickOnceStuff.EnableClickOnce Then
                If mdlClickOnceStuff.MakeNameTelephoneMandatory Then
                    If TextBox2.Text.Trim = "" Then
                        QDAPI.Common.MsgBox(My.Resources.UserNameMissing, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                        TextBox2.Focus()
                        Exit Sub
                    End If
                    If TextBox10.Text.Trim = "" Then
                        QDAPI.Common.MsgBox(My.Resources.UserCompanyMissing, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                        TextBox10.Focus()
                        Exit Sub
                    End If
                    If TextBox4.Text.Trim = "" Then
                        QDAPI.Common.MsgBox(My.Resources.UserTelephoneMissing, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                        TextBox4.Focus()
                        Exit Sub
                    End If
                    If TextBox3.Text.Trim = "" Then
                        QDAPI.Common.MsgBox(My.Resources.UserEmailMissing, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                        TextBox3.Focus()
                        Exit Sub
                    End If
                End If
            End If
            ' Values are stored trimmed under separate registry keys, the same data that
            ' GetRegistrationData reads back in Load.
            CommonUtility.AccessRegistry.WriteAKey("UserName", TextBox2.Text.Trim, CommonUtility.AccessRegistry.DataType.DT_String)
            CommonUtility.AccessRegistry.WriteAKey("UserCompany", TextBox10.Text.Trim, CommonUtility.AccessRegistry.DataType.DT_String)
            CommonUtility.AccessRegistry.WriteAKey("UserTelephone", TextBox4.Text.Trim, CommonUtility.AccessRegistry.DataType.DT_String)
            CommonUtility.AccessRegistry.WriteAKey("UserEmail", TextBox3.Text.Trim, CommonUtility.AccessRegistry.DataType.DT_String)
            ' Code and request buttons come back unless server mode is compulsory. The address
            ' button comes back unless the address is forced.
            If Not LockUseServerOnly Then
                Button1.Enabled = True
            End If
            If Not LockUseServerOnly Then
                Button2.Enabled = True
            End If
            If Not LockServerAddress Then
                Button3.Enabled = True
            End If
            SetServerIDButtons(True)
            TextBox2.Enabled = False
            TextBox10.Enabled = False
            TextBox3.Enabled = False
            TextBox4.Enabled = False
            Button7.Text = My.Resources.LicenseEditUserInfo
        End If
    End Sub

    ''' <summary>
    ''' One-shot: disabling the timer first keeps the message from repeating on later ticks while
    ''' the dialog is open.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        QDAPI.Common.MsgBox(String.Format(My.Resources.CannotGetIdentifier, Chr(13) & Chr(10)), MsgBoxStyle.Critical, My.Resources.TitleCannotGetIdentifier, CType(0, MsgBoxResult))
    End Sub

    ''' <summary>
    ''' One-shot like Timer1. Explains the terminal server and Citrix admin requirement detected in
    ''' Load.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        QDAPI.Common.MsgBox(My.Resources.MustHaveAdminRightsCitrix, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
    End Sub

    ''' <summary>
    ''' Handles a user switch to or from server licensing. It persists the choice as 1 or 0 only
    ''' after setup and when server mode is not compulsory. Turning server on clears the corporate
    ''' option and contacts the server. Turning it off just refreshes the display.
    ''' </summary>
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        If AvoidChangingCheckBox2 Then Exit Sub
        If LockUseServerOnly = False Then
            If FormIsLoaded Then
                CommonUtility.AccessRegistry.WriteAKey("FromServerOnly", If(CheckBox2.Checked, 1, 0), CommonUtility.AccessRegistry.DataType.DT_DWord)
            End If
        End If
        If CheckBox2.Checked Then
            ' The previous guard value is restored rather than set to False, so an outer caller
            ' that had already suppressed CheckBox1 stays suppressed.
            Dim SaveMode As Boolean = AvoidChangingCheckBox1
            AvoidChangingCheckBox1 = True
            CheckBox1.Checked = False
            AvoidChangingCheckBox1 = SaveMode
            ' TestServer ends with DisplayVersion, so no separate refresh is needed on this
            ' branch.
            TestServer(True)
        Else
            DisplayVersion()
        End If
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        ' The explicit test shows the server details on success, unlike the silent calls after
        ' address changes or server selection.
        TestServer(False)
    End Sub

    ''' <summary>
    ''' Queries the server at the address in TextBox5 and stores the returned server ID in TextBox9.
    ''' That ID is what enables borrowing and the server display path. NoMessage suppresses only the
    ''' success summary. A connection failure is reported unless the server answered that the user
    ''' is not allowed, in which case TextBox9 is just cleared.
    ''' </summary>
    Private Sub TestServer(ByVal NoMessage As Boolean)
        Me.Cursor = Cursors.WaitCursor
        Dim NewServerID As String = ""
        Dim NewServerCode As String = ""
        Dim ScanInterval As Integer = 0
        Dim MaxTokensOnServer As Integer = 0
        Dim MaxDurationInDays As Integer = 0
        Dim MaxMissingInDays As Integer = 0
        Dim UserNotAllowed As Boolean = False
        Dim LastServerDate As Double = 0
        ' All the zeroed locals are filled through ByRef arguments when the call succeeds.
        If LicenseVersion.GetInformationFromServer(False, _
                                                   TextBox5.Text.Trim, _
                                                   NewServerID, _
                                                   NewServerCode, _
                                                   ScanInterval, _
                                                   MaxTokensOnServer, _
                                                   MaxDurationInDays, _
                                                   MaxMissingInDays, _
                                                   LastServerDate, _
                                                   UserNotAllowed) Then
            If Not NoMessage Then
                QDAPI.Common.MsgBox(My.Resources.ServerID & " " & NewServerID & Chr(13) & Chr(10) & _
                       My.Resources.ServerCode & " " & NewServerCode & Chr(13) & Chr(10) & _
                       String.Format(My.Resources.ServerScanPeriod, ScanInterval.ToString) & Chr(13) & Chr(10) & _
                       My.Resources.OverallNumberOfTokens & " " & MaxMissingInDays.ToString & Chr(13) & Chr(10) & _
                       My.Resources.TokensThatCanBeBorrowed & " " & MaxTokensOnServer.ToString & Chr(13) & Chr(10) & _
                       String.Format(My.Resources.MaxDurationForTokens, MaxDurationInDays.ToString), _
                       MsgBoxStyle.Information, My.Resources.ConnectionSuccesful, CType(0, MsgBoxResult))
            End If
            ' A successful contact sets the ID, which SetServerIDButtons and DisplayVersion both
            ' depend on.
            TextBox9.Text = NewServerID
        Else
            If Not UserNotAllowed Then
                QDAPI.Common.MsgBox(My.Resources.CannotConnectServer, MsgBoxStyle.Exclamation, My.Resources.CheckAddress, CType(0, MsgBoxResult))
                TextBox9.Text = ""
            Else
                TextBox9.Text = ""
            End If
        End If
        ' The display is refreshed after success and failure alike, so a cleared ID moves the
        ' token field to NoToken.
        DisplayVersion()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Fills the edition (TextBox6), expiry (TextBox7) and license type (TextBox8) from the first
    ''' source that applies. The order is: a stored code when neither checkbox is set, then an
    ''' installed corporate file when server mode is off, then the server when an address exists and
    ''' corporate mode is off. If none applies, no valid license is shown.
    ''' </summary>
    Private Sub DisplayVersion()
        Me.Cursor = Cursors.WaitCursor
        Dim FilesFoldersName As String = ""
        ' The corporate file path is resolved only when server mode is off. An all-users file sits
        ' next to the executable, and a per-user file sits in the profile path.
        If Not CheckBox2.Checked Then
            Select Case LicenseVersion.IsCorporateLicenseInstalled(MyAPI.GetUserProfilePath, False)
                Case LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForAllUsers
                    FilesFoldersName = CommonUtility.ApplicationStartupPath() & "\CorporateLic.license"
                Case LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForCurrentUserOnly
                    FilesFoldersName = MyAPI.GetUserProfilePath & "CorporateLic.license"
            End Select
        End If
        ' A non-empty code wins only when both checkboxes are clear. With CheckBox1 checked,
        ' evaluation falls through to the corporate file.
        If MaskedTextBox1.Text.Replace("-", "").Trim <> "" And CheckBox2.Checked = False And CheckBox1.Checked = False Then
            Dim CodePassed As String = MaskedTextBox1.Text.Replace("-", "").Trim
            Dim HomeBusinessLicense As LicenseVersion.RightsFromLicense = LicenseVersion.GetRightsFromCode(TextBox1.Text.Trim, CodePassed)
            If HomeBusinessLicense.Allowed Then
                Select Case HomeBusinessLicense.LicenseVersion
                    Case LicenseVersion.QDV7Versions.QDV7_FREE_EDITION
                        TextBox6.Text = "FREE EDITION"
                    Case LicenseVersion.QDV7Versions.QDV7_SMALL_BUSINESS_EDITION
                        TextBox6.Text = "SMALL BUSINESS EDITION"
                    Case LicenseVersion.QDV7Versions.QDV7_ENTERPRISE_EDITION
                        TextBox6.Text = "ENTERPRISE EDITION"
                    Case LicenseVersion.QDV7Versions.QDV7_ULTIMATE_EDITION
                        TextBox6.Text = "ULTIMATE EDITION"
                End Select
                If HomeBusinessLicense.TimeLimited Then
                    TextBox7.Text = HomeBusinessLicense.ExpiryDate.ToLongDateString
                Else
                    TextBox7.Text = My.Resources.NoTimeLimit
                End If
            Else
                TextBox6.Text = My.Resources.NoValidLicense
                TextBox7.Text = My.Resources.NoValidLicense
            End If
            ' A local code clears TextBox9, so the server ID stays blank while a code is in use.
            TextBox9.Text = ""
            TextBox8.Text = My.Resources.LocalLicense
        ElseIf FilesFoldersName <> "" And CheckBox2.Checked = False Then
            Dim MyCorpLicense As LicenseVersion.CorporateLicense = Nothing
            Dim LicensePath As String = ""
            ' Reads the file resolved above. A Nothing result, meaning unreadable or invalid, is
            ' shown as no valid license and no token.
            MyCorpLicense = LicenseVersion.GetCorporateLicenseFromFile(LicensePath, FilesFoldersName, True)
            If IsNothing(MyCorpLicense) Then
                TextBox6.Text = My.Resources.NoValidLicense
                TextBox7.Text = My.Resources.NoValidLicense
                TextBox9.Text = ""
                TextBox8.Text = My.Resources.NoToken
            Else
                Dim EditionName As String = MyCorpLicense.Edition
                ' Edition names are matched as exact strings. Any unrecognised name is shown as
                ' the free edition.
                Select Case EditionName
                    Case "ULTIMATE EDITION"
                        TextBox6.Text = "ULTIMATE EDITION"
                    Case "ENTERPRISE EDITION"
                        TextBox6.Text = "ENTERPRISE EDITION"
                    Case "SMALL BUSINESS EDITION"
                        TextBox6.Text = "SMALL BUSINESS EDITION"
                    Case Else
                        TextBox6.Text = "FREE EDITION"
                End Select
                TextBox8.Text = "Corporate License"
                TextBox7.Text = MyCorpLicense.LimitDate.ToLongDateString & " " & MyCorpLicense.LimitDate.ToLongTimeString
            End If
        ElseIf TextBox5.Text.Trim <> "" And CheckBox1.Checked = False Then
            If TextBox9.Text <> "" Then
                Dim Code12ID As String = ""
                ' The server is queried again on every display refresh to get its code and
                ' 12-character ID for decoding.
                Dim Code As String = GetServerCode(Code12ID)
                ' Edition starts at the enterprise value. The Select below shows whatever value it
                ' holds after ReverseCode.
                Dim Edition As LicenseVersion.QDV7Versions = LicenseVersion.QDV7Versions.QDV7_ENTERPRISE_EDITION
                Dim FreeLicense As LicenseVersion.FreeLicense = LicenseVersion.FreeLicense.UnlimitedLicense
                Dim DateLimit As Integer = 0
                Dim TimeLimitedOnServer As Boolean = False
                Dim BorrowedLimitDate As Date = CDate("2000.1.1")
                If Not TokenIsBorrowed Then
                    LicenseVersion.ReverseCode(Code12ID, Code,
                                               0, 0, 0, DateLimit, 0, False, TimeLimitedOnServer, "",
                                               Edition, FreeLicense, False)
                    TextBox8.Text = My.Resources.TokenOnServer
                    ' DateLimit is an OLE Automation day number, so 0 means the server grant has
                    ' no time limit.
                    If DateLimit > 0 Then
                        TextBox7.Text = Date.FromOADate(DateLimit).ToLongDateString & " " & Date.FromOADate(DateLimit).ToLongTimeString
                    Else
                        TextBox7.Text = My.Resources.NoTimeLimit
                    End If
                Else
                    ' For a borrowed token, the expiry comes from the stored borrowed token, and
                    ' the server code decode is used only for the edition.
                    LicenseVersion.GetBorrowedToken(Code12ID, Code, BorrowedLimitDate)
                    LicenseVersion.ReverseCode(Code12ID, Code,
                                               0, 0, 0, DateLimit, 0, False, TimeLimitedOnServer, "",
                                               Edition, FreeLicense, False)
                    TextBox8.Text = My.Resources.BorrowedToken
                    ' The stored limit is converted to local time before display.
                    TextBox7.Text = BorrowedLimitDate.ToLocalTime.ToLongDateString & " " & BorrowedLimitDate.ToLocalTime.ToLongTimeString
                End If
                Select Case Edition
                    Case LicenseVersion.QDV7Versions.QDV7_FREE_EDITION
                        TextBox6.Text = "FREE EDITION"
                    Case LicenseVersion.QDV7Versions.QDV7_SMALL_BUSINESS_EDITION
                        TextBox6.Text = "SMALL BUSINESS EDITION"
                    Case LicenseVersion.QDV7Versions.QDV7_ENTERPRISE_EDITION
                        TextBox6.Text = "ENTERPRISE EDITION"
                    Case LicenseVersion.QDV7Versions.QDV7_ULTIMATE_EDITION
                        TextBox6.Text = "ULTIMATE EDITION"
                End Select
            Else
                TextBox7.Text = ""
                TextBox8.Text = My.Resources.NoToken
            End If
        Else
            TextBox6.Text = My.Resources.NoValidLicense
            TextBox7.Text = My.Resources.NoValidLicense
            TextBox9.Text = ""
            TextBox8.Text = My.Resources.NoToken
        End If
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Returns the server code and sets Code12ID to the server ID, both from a live
    ''' GetInformationFromServer call. When the address is blank or the call fails, it returns an
    ''' empty string and leaves Code12ID unchanged.
    ''' </summary>
    Private Function GetServerCode(ByRef Code12ID As String) As String
        If Trim(TextBox5.Text) = "" Then
            Return ""
        End If
        Dim NewServerID As String = ""
        Dim NewServerCode As String = ""
        Dim ScanInterval As Integer = 0
        Dim MaxTokensOnServer As Integer = 0
        Dim MaxDurationInDays As Integer = 0
        Dim MaxMissingInDays As Integer = 0
        Dim UserNotAllowed As Boolean = False
        Dim LastServerDate As Double = 0
        If LicenseVersion.GetInformationFromServer(False, _
                                                   TextBox5.Text.Trim, _
                                                   NewServerID, _
                                                   NewServerCode, _
                                                   ScanInterval, _
                                                   MaxTokensOnServer, _
                                                   MaxDurationInDays, _
                                                   MaxMissingInDays, _
                                                   LastServerDate, _
                                                   UserNotAllowed) Then
            Code12ID = NewServerID
            Return NewServerCode
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Opens the code request page in the default browser, with the identifier, edition, user
    ''' details and interface language in the query string. Nothing is read back: the user later
    ''' types the received code through Button1.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Requires a 12-character identifier, a name, a company and an email that contains "@" and
        ' is at least 4 characters after trimming. For example, "a@b" fails on length. The
        ' telephone is optional.
        If Len(TextBox1.Text) <> 12 Or TextBox2.Text.Trim = "" Or TextBox10.Text.Trim = "" Or TextBox3.Text.Trim = "" Or InStr(TextBox3.Text, "@") = 0 Or Len(TextBox3.Text.Trim) < 4 Then
            QDAPI.Common.MsgBox(String.Format(My.Resources.NeedMoreData, Chr(13) & Chr(10)), MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Exit Sub
        End If
        If QDAPI.CommonFunctions.IsRunningTSEOrCitrix Then
            QDAPI.Common.MsgBox(My.Resources.RestrictionsUnderCitrix, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            Exit Sub
        End If
        ' A machine that already holds a 28-character code is not sent to the request page.
        If Len(MaskedTextBox1.Text.Replace("-", "").Trim) = 28 Then
            QDAPI.Common.MsgBox(My.Resources.AlreadyHaveACode,
                   MsgBoxStyle.Information, "", CType(0, MsgBoxResult))
            Exit Sub
        End If

        ' The edition comes from the running build's version, not from the stored code, and falls
        ' back to "UNKNOWN".
        Dim FinalEdition As String = "UNKNOWN"
        Select Case LicenseVersion.WhichVersion
            Case LicenseVersion.QDV7Versions.QDV7_ENTERPRISE_EDITION
                FinalEdition = "ENTERPRISE EDITION"
            Case LicenseVersion.QDV7Versions.QDV7_FREE_EDITION
                FinalEdition = "FREE EDITION"
            Case LicenseVersion.QDV7Versions.QDV7_SMALL_BUSINESS_EDITION
                FinalEdition = "SMALL BUSINESS EDITION"
            Case LicenseVersion.QDV7Versions.QDV7_ULTIMATE_EDITION
                FinalEdition = "ULTIMATE EDITION"
        End Select
        Dim StrToSend As String = "?id=" & TextBox1.Text.Trim
        StrToSend = StrToSend & "&version=" & FinalEdition
        ' User-typed fields are percent-encoded so that characters such as "&" or spaces cannot
        ' split the query string.
        StrToSend = StrToSend & "&name=" & Uri.EscapeDataString(TextBox2.Text.Trim)
        StrToSend = StrToSend & "&email=" & Uri.EscapeDataString(TextBox3.Text.Trim)
        StrToSend = StrToSend & "&telephone=" & Uri.EscapeDataString(TextBox4.Text.Trim)
        StrToSend = StrToSend & "&company=" & Uri.EscapeDataString(TextBox10.Text.Trim)
        StrToSend = StrToSend & "&lang=" & MyAPI.CommonSettings.UserInterfaceLanguageCode
        Diagnostics.Process.Start("http://licensing.example/scripts/connect/querylicenseqdv7.aspx" & StrToSend)
    End Sub

    ''' <summary>
    ''' Borrows a token for offline use. It contacts the server, requires borrowing to be allowed,
    ''' rejects a clock difference over 2 hours, and asks for a duration. It then releases the
    ''' current token, borrows until the chosen day and stores the result locally. The token counts
    ''' as borrowed only if GetRights afterwards reports a time-limited server license.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Dim NewServerID As String = ""
        Dim NewServerCode As String = ""
        Dim ScanInterval As Integer = 0
        Dim MaxTokensOnServer As Integer = 0
        Dim MaxDurationInDays As Integer = 0
        Dim MaxMissingInDays As Integer = 0
        Dim UserNotAllowed As Boolean = False
        Dim LastServerDate As Double = 0
        If LicenseVersion.GetInformationFromServer(True, _
                                                   TextBox5.Text.Trim, _
                                                   NewServerID, _
                                                   NewServerCode, _
                                                   ScanInterval, _
                                                   MaxTokensOnServer, _
                                                   MaxDurationInDays, _
                                                   MaxMissingInDays, _
                                                   LastServerDate, _
                                                   UserNotAllowed) Then
            ' Borrowing needs both a token count and a maximum duration above 0. Otherwise the
            ' server is reported as prohibiting it.
            If MaxTokensOnServer > 0 And MaxDurationInDays > 0 Then
                ' The server date arrives as an OLE Automation value and is compared with local
                ' UTC. For example, server 10:00 and local 12:30 differ by 2.5 hours, so the
                ' borrow is refused and both times are shown.
                Dim ServerDate As Date = Date.FromOADate(LastServerDate)
                Dim LocalDate As Date = Date.UtcNow
                Dim MyD As TimeSpan = ServerDate - LocalDate
                If Math.Abs(MyD.TotalHours) > 2 Then
                    QDAPI.Common.MsgBox(My.Resources.MoreThan2Hours & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                           My.Resources.ServerDateTimeUTC & " " & ServerDate.ToLongDateString & " " & ServerDate.ToLongTimeString & Chr(13) & Chr(10) & _
                           My.Resources.YourComputerDateTimeUTC & " " & Date.UtcNow.ToLongDateString & " " & Date.UtcNow.ToLongTimeString, _
                           MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                    Exit Sub
                End If
                Dim MyFrm As New BorrowToken
                MyFrm.FillDays(MaxDurationInDays, Date.FromOADate(LastServerDate))
                MyFrm.ShowDialog(Me)
                ' Zero days means the dialog was cancelled, and nothing is changed.
                If MyFrm.BorrowForDays > 0 Then
                    Dim DataWasImported As Boolean = False
                    Try
                        ' The token held on the server is released before borrowing.
                        LicenseVersion.ReleaseMyCurrentToken()
                        Dim BorrowedTo As Date = Date.UtcNow.AddDays(MyFrm.BorrowForDays)
                        ' The day number is floored, so the expiry lands at the start of that day.
                        ' For example, UtcNow plus 7 days at 15:00 has a fraction of .625, which
                        ' is dropped.
                        Dim BorrowedToAsNumber As Integer = CInt(Math.Floor(BorrowedTo.ToOADate))
                        If LicenseVersion.BorrowTokenFromServer(BorrowedToAsNumber, UserNotAllowed) Then
                            If LicenseVersion.StoreBorrowedToken(NewServerID, BorrowedToAsNumber, NewServerCode, False, True) Then
                                Dim LocalTimeLimitedOnServer As Boolean = False
                                Dim Diagnosed As Boolean = False
                                Dim Edition As LicenseVersion.QDV7Versions = LicenseVersion.QDV7Versions.QDV7_ENTERPRISE_EDITION
                                Dim FreeLicense As LicenseVersion.FreeLicense = LicenseVersion.FreeLicense.UnlimitedLicense
                                Dim LocalExpired As Boolean = False
                                Dim LocalTwoDaysLeft As Boolean = False
                                Dim LocalThreeDaysLeft As Boolean = False
                                ' GetRights re-reads the licensing state. Only a time-limited
                                ' server result switches the buttons, sets TokenIsBorrowed and
                                ' refreshes the display.
                                If LicenseVersion.GetRights(LocalTimeLimitedOnServer, Diagnosed, Nothing, Edition, FreeLicense, LocalExpired, LocalTwoDaysLeft, LocalThreeDaysLeft, MyAPI.GetUserProfilePath, "") Then
                                    If LocalTimeLimitedOnServer Then
                                        TokenLimitDate = Date.FromOADate(BorrowedToAsNumber).ToLocalTime
                                        Button6.Enabled = True
                                        Button5.Enabled = False
                                        TokenIsBorrowed = True
                                        DataWasImported = True
                                        DisplayVersion()
                                    End If
                                End If
                            End If
                        Else
                            If Not UserNotAllowed Then
                                QDAPI.Common.MsgBox(My.Resources.CannotBorrowFromCurrentServer, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                            End If
                        End If
                    Finally
                        If Not DataWasImported Then
                            LicenseVersion.CheckServerFromTimeToTime()
                        End If
                    End Try
                End If
                MyFrm.Dispose()
            Else
                QDAPI.Common.MsgBox(My.Resources.ServerDisallowBorrowing, MsgBoxStyle.Exclamation, My.Resources.ServerProhibitsBorrowing, CType(0, MsgBoxResult))
            End If
        Else
            If Not UserNotAllowed Then
                QDAPI.Common.MsgBox(My.Resources.CannotConnectServer, MsgBoxStyle.Exclamation, My.Resources.CheckAddress, CType(0, MsgBoxResult))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a borrowed token. It contacts the server, hands the token back, then clears the
    ''' locally stored token with empty values. If GetRights then reports no time-limited license,
    ''' borrowing becomes available again.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Dim NewServerID As String = ""
        Dim NewServerCode As String = ""
        Dim ScanInterval As Integer = 0
        Dim MaxTokensOnServer As Integer = 0
        Dim MaxDurationInDays As Integer = 0
        Dim MaxMissingInDays As Integer = 0
        Dim UserNotAllowed As Boolean = False
        Dim LastServerDate As Double = 0
        If LicenseVersion.GetInformationFromServer(False, _
                                                   TextBox5.Text.Trim, _
                                                   NewServerID, _
                                                   NewServerCode, _
                                                   ScanInterval, _
                                                   MaxTokensOnServer, _
                                                   MaxDurationInDays, _
                                                   MaxMissingInDays, _
                                                   LastServerDate, _
                                                   UserNotAllowed) Then
            LicenseVersion.RestituteTokenToServer(TextBox5.Text.Trim, UserNotAllowed)
            ' Clearing the local copy decides the outcome. When it fails, the user is told the
            ' token could not be returned.
            If LicenseVersion.StoreBorrowedToken("", 0, "", True, False) Then
                Dim LocalTimeLimitedOnServer As Boolean = False
                Dim Diagnosed As Boolean = False
                Dim Edition As LicenseVersion.QDV7Versions = LicenseVersion.QDV7Versions.QDV7_ENTERPRISE_EDITION
                Dim FreeLicense As LicenseVersion.FreeLicense = LicenseVersion.FreeLicense.UnlimitedLicense
                Dim LocalExpired As Boolean = False
                Dim LocalTwoDaysLeft As Boolean = False
                Dim LocalThreeDaysLeft As Boolean = False
                If LicenseVersion.GetRights(LocalTimeLimitedOnServer, Diagnosed, Nothing, Edition, FreeLicense, LocalExpired, LocalTwoDaysLeft, LocalThreeDaysLeft, MyAPI.GetUserProfilePath, "") Then
                    ' The borrowed state is cleared only when GetRights no longer sees a
                    ' time-limited license. The display is refreshed whenever GetRights succeeds.
                    If Not LocalTimeLimitedOnServer Then
                        Button6.Enabled = False
                        Button5.Enabled = True
                        TokenIsBorrowed = False
                    End If
                    DisplayVersion()
                End If
            Else
                QDAPI.Common.MsgBox(My.Resources.CannotRestituteTokenToServer, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
            End If
        Else
            If Not UserNotAllowed Then
                QDAPI.Common.MsgBox(My.Resources.CannotConnectServer, MsgBoxStyle.Exclamation, My.Resources.CheckAddress, CType(0, MsgBoxResult))
            End If
        End If
    End Sub

    ''' <summary>
    ''' One-shot finish of Load. FormIsLoaded is set last, so the DisplayVersion and button changes
    ''' here never persist checkbox states.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        DisplayVersion()
        ' When the identifier was unreadable, the token field repeats that reason instead of the
        ' license result.
        If TextBox1.Text = My.Resources.Cannot_get_identifier Then
            TextBox8.Text = My.Resources.Cannot_get_identifier
        End If
        SetServerIDButtons(True)
        ' Runs after SetServerIDButtons, so the deployment restrictions override anything it just
        ' enabled.
        BlockAccordingToClickOnce()
        FormIsLoaded = True
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Applies deployment-imposed restrictions when license settings are blocked. The home and
    ''' business type keeps only code entry and the corporate view button. The server type keeps the
    ''' borrow, return and test buttons. The corporate type keeps only viewing the corporate license
    ''' (Button11).
    ''' </summary>
    Private Sub BlockAccordingToClickOnce()
        If mdlClickOnceStuff.EnableClickOnce Then
            If mdlClickOnceStuff.BlockLicenseSettings Then
                Select Case mdlClickOnceStuff.TypeOfLicense
                    Case mdlClickOnceStuff.License.HomeBusinessLicense
                        Button9.Enabled = False
                        Button10.Enabled = False
                        CheckBox1.Enabled = False
                        Button11.Enabled = False
                        Label9.Enabled = False
                        Label14.Enabled = False
                        TextBox5.Enabled = False
                        TextBox9.Enabled = False
                        Button3.Enabled = False
                        Button5.Enabled = False
                        Button6.Enabled = False
                        Button8.Enabled = False
                        CheckBox2.Enabled = False
                    Case mdlClickOnceStuff.License.ServerLicense
                        Button9.Enabled = False
                        Button10.Enabled = False
                        CheckBox1.Enabled = False
                        Button11.Enabled = False
                        Label9.Enabled = False
                        Label14.Enabled = False
                        TextBox5.Enabled = False
                        TextBox9.Enabled = False
                        Button3.Enabled = False
                        CheckBox2.Enabled = False
                        Label2.Enabled = False
                        MaskedTextBox1.Enabled = False
                        Button1.Enabled = False
                        Button2.Enabled = False
                    Case mdlClickOnceStuff.License.CorporateLicense
                        Button9.Enabled = False
                        Button10.Enabled = False
                        CheckBox1.Enabled = False
                        Label9.Enabled = False
                        Label14.Enabled = False
                        TextBox5.Enabled = False
                        TextBox9.Enabled = False
                        Button3.Enabled = False
                        Button5.Enabled = False
                        Button6.Enabled = False
                        Button8.Enabled = False
                        CheckBox2.Enabled = False
                        Label2.Enabled = False
                        MaskedTextBox1.Enabled = False
                        Button1.Enabled = False
                        Button2.Enabled = False
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Imports a corporate license file after showing it in the CorporateLicense dialog.
    ''' Administrators install it next to the executable for all users and have any per-user copy
    ''' removed. Other users get a per-user copy in their profile, subject to the Citrix and
    ''' admin-lock checks. Expired licenses are refused before the dialog.
    ''' </summary>
    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        Dim MyCorpLicense As LicenseVersion.CorporateLicense = Nothing
        Dim CurrentPath As String = ""
        Dim LicensePath As String = ""
        MyCorpLicense = LicenseVersion.GetCorporateLicenseFromFile(CurrentPath, LicensePath, True)
        ' An empty LicensePath after the call means no file was chosen, and nothing happens.
        If LicensePath <> "" Then
            If IsNothing(MyCorpLicense) Then
                ' The reported path is added to the error only when one was returned.
                If CurrentPath <> "" Then
                    QDAPI.Common.MsgBox(My.Resources.CannotReadCorporateLic & Chr(13) & Chr(10) & Chr(13) & Chr(10) & CurrentPath, MsgBoxStyle.Critical, My.Resources.CannotImportCorporate, CType(0, MsgBoxResult))
                Else
                    QDAPI.Common.MsgBox(My.Resources.CannotReadCorporateLic, MsgBoxStyle.Critical, My.Resources.CannotImportCorporate, CType(0, MsgBoxResult))
                End If
            Else
                ' The limit date is compared with UTC now, and a license already past its limit is
                ' not offered for install.
                If MyCorpLicense.LimitDate < Date.UtcNow Then
                    QDAPI.Common.MsgBox(My.Resources.LimiteDatePassed, MsgBoxStyle.Exclamation, My.Resources.CannotImportCorporate, CType(0, MsgBoxResult))
                    Exit Sub
                End If
                Dim MyFrm As New LorsaTro.Common.CorporateLicense(MyCorpLicense, False, False)
                MyFrm.ShowDialog(Me)
                ' The dialog's MustInstall decides whether anything is copied. Otherwise the
                ' dialog is disposed at the end and nothing changes.
                If MyFrm.MustInstall Then
                    MyFrm.Dispose()
                    If QDAPI.CommonFunctions.CurrentUserIsAdmin Then
                        Try
                            ' An existing all-users file is overwritten. Any copy failure stops
                            ' the import with the exception message.
                            File.Copy(LicensePath, CommonUtility.ApplicationStartupPath() & "\CorporateLic.license", True)
                        Catch ex As Exception
                            QDAPI.Common.MsgBox(String.Format(My.Resources.CannotInstallCorpToFolder, CommonUtility.ApplicationStartupPath() & "\CorporateLic.license") & Chr(13) & Chr(10) & Chr(13) & Chr(10) & ex.Message, MsgBoxStyle.Critical, My.Resources.CannotInstCorpLic, CType(0, MsgBoxResult))
                            Exit Sub
                        End Try
                        ' A per-user copy is removed after an all-users install. If the delete
                        ' fails, it is ignored silently.
                        If IO.File.Exists(MyAPI.GetUserProfilePath & "CorporateLic.license") Then
                            Try
                                IO.File.Delete(MyAPI.GetUserProfilePath & "CorporateLic.license")
                                QDAPI.Common.MsgBox(My.Resources.ACorporateLicWasAlreadyThere, MsgBoxStyle.Information, My.Resources.PerUserLicRemoved, CType(0, MsgBoxResult))
                            Catch
                            End Try
                        End If
                        ' After an admin install, the same non-admin lock question as for a code
                        ' is asked, on the LicenseCode key.
                        If QDAPI.CommonFunctions.IsRunningTSEOrCitrix Then
                            QDAPI.Common.MsgBox(My.Resources.CodeIsOK2, MsgBoxStyle.Information, "", CType(0, MsgBoxResult))
                            LicenseVersion.PreventNonAdminsFromEntering("LicenseCode", True)
                        Else
                            Dim Answer As MsgBoxResult = QDAPI.Common.MsgBox(String.Format(My.Resources.CodeIsOK, Chr(13) & Chr(10)), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, My.Resources.PreventNonAdminsCode, CType(0, MsgBoxResult))
                            If Answer = MsgBoxResult.Yes Then
                                LicenseVersion.PreventNonAdminsFromEntering("LicenseCode", True)
                            Else
                                LicenseVersion.PreventNonAdminsFromEntering("LicenseCode", False)
                            End If
                        End If
                    Else
                        ' Non-admins are blocked in terminal server or Citrix sessions, and
                        ' elsewhere when an administrator locked the license code.
                        If QDAPI.CommonFunctions.IsRunningTSEOrCitrix Then
                            QDAPI.Common.MsgBox(My.Resources.RestrictionsUnderCitrix, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                            Exit Sub
                        Else
                            If LicenseVersion.GetPreventNonAdminFrom("LicenseCode") Then
                                QDAPI.Common.MsgBox(My.Resources.CodeLockedByAdmin, MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
                                Exit Sub
                            End If
                        End If
                        Try
                            File.Copy(LicensePath, MyAPI.GetUserProfilePath & "CorporateLic.license", True)
                        Catch ex As Exception
                            QDAPI.Common.MsgBox(String.Format(My.Resources.CannotInstallCorp, MyAPI.GetUserProfilePath & "CorporateLic.license") & Chr(13) & Chr(10) & Chr(13) & Chr(10) & ex.Message, MsgBoxStyle.Critical, My.Resources.CannotInstCorpLic, CType(0, MsgBoxResult))
                            Exit Sub
                        End Try
                        QDAPI.Common.MsgBox(String.Format(My.Resources.CodeIsForCurrentUserOnly, Chr(13) & Chr(10)), MsgBoxStyle.Information, My.Resources.CodeValidForCurrentUser, CType(0, MsgBoxResult))
                    End If
                    ' A display refresh picks up the newly installed file, provided server mode is
                    ' off.
                    DisplayVersion()
                    Exit Sub
                End If
                MyFrm.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the CorporateLicense dialog for the installed file, passing True as its second
    ''' argument and whether the file is the per-user copy. It reports instead when no corporate
    ''' license is installed.
    ''' </summary>
    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Dim Found As LicenseVersion.CorporateLicenseInstalled = LicenseVersion.IsCorporateLicenseInstalled(MyAPI.GetUserProfilePath, False)
        Dim CorpLicFileName As String = ""
        Select Case Found
            Case LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForAllUsers
                CorpLicFileName = CommonUtility.ApplicationStartupPath() & "\CorporateLic.license"
            Case LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForCurrentUserOnly
                CorpLicFileName = MyAPI.GetUserProfilePath & "CorporateLic.license"
            Case Else
                QDAPI.Common.MsgBox(My.Resources.NoCorporate, MsgBoxStyle.Information, My.Resources.NoCorp, CType(0, MsgBoxResult))
                Exit Sub
        End Select
        Dim MyCorpLicense As LicenseVersion.CorporateLicense = Nothing
        Dim LicensePath As String = ""
        MyCorpLicense = LicenseVersion.GetCorporateLicenseFromFile(LicensePath, CorpLicFileName, True)
        ' MyCorpLicense can be Nothing here if the installed file cannot be read. It is passed to
        ' the dialog as it is.
        Dim MyFrm As New LorsaTro.Common.CorporateLicense(MyCorpLicense, True, (Found = LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForCurrentUserOnly))
        MyFrm.ShowDialog(Me)
        MyFrm.Dispose()
    End Sub

    ''' <summary>
    ''' Handles a user switch to or from corporate licensing. Turning it on is refused and undone
    ''' when no corporate file is installed. Otherwise the choice is persisted as 2 or 0, provided
    ''' setup is finished and corporate mode is not compulsory. Turning it on also clears server
    ''' mode. The display is refreshed at the end.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If AvoidChangingCheckBox1 Then Exit Sub
        If LockUseCorporateOnly = False Then
            If FormIsLoaded Then
                If CheckBox1.Checked Then
                    Dim Found As LicenseVersion.CorporateLicenseInstalled = LicenseVersion.IsCorporateLicenseInstalled(MyAPI.GetUserProfilePath, False)
                    Select Case Found
                        Case LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForAllUsers, LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForCurrentUserOnly
                            'Obviously nothing to do here
                        Case Else
                            QDAPI.Common.MsgBox(My.Resources.NoCorporate & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                                   My.Resources.PleaseImportOne, MsgBoxStyle.Information, My.Resources.NoCorp, CType(0, MsgBoxResult))
                            ' The checkbox is reset with its own handler suppressed, and the
                            ' registry keeps its previous value.
                            AvoidChangingCheckBox1 = True
                            CheckBox1.Checked = False
                            AvoidChangingCheckBox1 = False
                            Exit Sub
                    End Select
                End If
                CommonUtility.AccessRegistry.WriteAKey("FromServerOnly", If(CheckBox1.Checked, 2, 0), CommonUtility.AccessRegistry.DataType.DT_DWord)
            End If
        End If
        If CheckBox1.Checked Then
            ' Same save-and-restore of the guard as in the server handler.
            Dim SaveMode As Boolean = AvoidChangingCheckBox2
            AvoidChangingCheckBox2 = True
            CheckBox2.Checked = False
            AvoidChangingCheckBox2 = SaveMode
        End If
        DisplayVersion()
    End Sub

    ''' <summary>
    ''' Deletes installed corporate license files, all-users or per-user. Because both copies may
    ''' exist, after a successful delete it asks again and deletes whatever copy remains. A failed
    ''' delete, typically from missing rights, stops the second pass and leads to the run-as-admin
    ''' message.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Dim Found As LicenseVersion.CorporateLicenseInstalled = LicenseVersion.IsCorporateLicenseInstalled(MyAPI.GetUserProfilePath, False)
        Dim CorpLicFileName As String = ""
        Select Case Found
            Case LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForAllUsers
                CorpLicFileName = CommonUtility.ApplicationStartupPath() & "\CorporateLic.license"
            Case LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForCurrentUserOnly
                CorpLicFileName = MyAPI.GetUserProfilePath & "CorporateLic.license"
            Case Else
                QDAPI.Common.MsgBox(My.Resources.NoCorporate, MsgBoxStyle.Information, My.Resources.NoCorp, CType(0, MsgBoxResult))
                Exit Sub
        End Select
        Dim RightsOK As Boolean = True
        Dim FilesDeleted As Boolean = False
        If CorpLicFileName <> "" Then
            Try
                IO.File.Delete(CorpLicFileName)
                FilesDeleted = True
            Catch
                RightsOK = False
            End Try
            If RightsOK Then
                ' The second lookup finds a copy that the first one did not report, if any.
                Found = LicenseVersion.IsCorporateLicenseInstalled(MyAPI.GetUserProfilePath, False)
                CorpLicFileName = ""
                Select Case Found
                    Case LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForAllUsers
                        CorpLicFileName = CommonUtility.ApplicationStartupPath() & "\CorporateLic.license"
                    Case LicenseVersion.CorporateLicenseInstalled.CorporateInstalledForCurrentUserOnly
                        CorpLicFileName = MyAPI.GetUserProfilePath & "CorporateLic.license"
                End Select
                If CorpLicFileName <> "" Then
                    Try
                        IO.File.Delete(CorpLicFileName)
                        FilesDeleted = True
                    Catch
                        RightsOK = False
                    End Try
                End If
            End If
        End If
        ' With corporate mode on, the stored source is reset to 0 and the checkbox is cleared with
        ' its handler suppressed, even if a delete failed.
        If CheckBox1.Checked Then
            CommonUtility.AccessRegistry.WriteAKey("FromServerOnly", 0, CommonUtility.AccessRegistry.DataType.DT_DWord)
            AvoidChangingCheckBox1 = True
            CheckBox1.Checked = False
            AvoidChangingCheckBox1 = False
        End If
        ' The failure message takes precedence. The success message appears only when at least one
        ' file was removed.
        If Not RightsOK Then
            QDAPI.Common.MsgBox(My.Resources.OnceCorporateDeleted & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                   My.Resources.RunAsAdminAndRetry, _
                   MsgBoxStyle.Exclamation, _
                   My.Resources.CannotDeleteCorporate, CType(0, MsgBoxResult))
        ElseIf FilesDeleted Then
            QDAPI.Common.MsgBox(My.Resources.CorporateLiceSuccessRemoved, MsgBoxStyle.Information, My.Resources.CorporateLicenseRemoved, CType(0, MsgBoxResult))
        End If
        DisplayVersion()

    End Sub

    ''' <summary>
    ''' Flags the caller to check for updates and closes. The form itself does no update work.
    ''' </summary>
    Private Sub ButtonCheckForUpdates_Click(sender As Object, e As EventArgs) Handles ButtonCheckForUpdates.Click
        Check4Upgrade = True
        Me.Close()
    End Sub
End Class
