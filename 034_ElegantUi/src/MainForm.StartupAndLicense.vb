' Finishes the main window's startup after the form has loaded, then decides whether the session
' may continue. A one-shot delay timer completes the UI, calls CheckLicenseStatus, enforces
' registration data for ClickOnce installs, and starts a file integrity check on a background
' worker. That worker's result comes back through RunWorkerCompleted and the bgworkerEnded event
' to a UI-thread handler, which either records success or closes every child window and launches
' the updater. CheckLicenseStatus sets the shared fields CurrentServerID, TokenIsBorrowed and
' IsEduOrLoan, which the manage-licence button and the delayed usage sign-up timer read later. Any
' outcome other than a running licence locks the menus and exits the application.
Option Explicit On

Imports Microsoft.Office.Interop
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements QDV.IProgressStatus
    Implements QDAPI.IGuiInterface
    Implements QDAPI.ImacrosMDIMenus
    Implements LorsaTro.Common.IMyWWMainform

#Region " DATA MEMBERS : FIELDS  "
    ''' <summary>
    ''' Declared WithEvents so its events can be handled on the form; the delayed load reads its
    ''' value to set the zoom percentage caption.
    ''' </summary>
    Private WithEvents ZoomSlider As Slider

    'License server data fields

    Private WithEvents Separator113 As Separator
#End Region

#Region "Events"
#End Region

#Region " MEMBERS : METHODS  "

#End Region


#Region " EVENT HANDLING METHODS "


    ''' <summary>
    ''' Runs once after load and does its steps in a fixed order: UI setup, licence check, ClickOnce
    ''' registration, deployment integrity, then arming the sign-up timer. It leaves early when
    ''' registration stays incomplete or the ClickOnce marker file is missing.
    ''' </summary>
    Private Sub TimerDelayLoad_Tick(sender As System.Object, e As System.EventArgs) Handles TimerDelayLoad.Tick
        ' The timer is switched off first because the modal dialogs and DoEvents calls below pump
        ' messages, and a still-enabled timer could tick again and rerun the whole startup.
        TimerDelayLoad.Enabled = False

        ' The backstage view opens by default unless RanFromWindowsExplorer is set.
        If Not RanFromWindowsExplorer Then
            MainRibbon.BackstageViewVisible = True
        End If
        ' Paired with ResumeLayout further down so the many control changes are laid out in one
        ' pass.
        SuspendLayout()


        ' Whitespace around the registry value is trimmed, so a blank or all-space value hides the
        ' label rather than showing an empty address.
        Dim DLAdress As String = Trim(ReadUpdateAddressFromRegistry)
        If DLAdress <> "" Then
            DownloadAddress.Text = My.Resources.Resources.UpdateFrom & " " & DLAdress 'Read from registry
            DownloadAddress.Visible = True
        Else
            DownloadAddress.Visible = False
        End If

        AdaptProperTabs()

        'CONTROLS
        FormControlsPanel.Font = SystemFonts.MenuFont

        ' The caption shows the slider's value as a percentage, for example a value of 100 becomes
        ' "100%".
        Dim zoomValue As Integer = ReflectZoomSliderValueChanged(ZoomSlider)
        ScaleIndicatorButton.Text = $"{zoomValue}%"

        If Not RanFromWindowsExplorer Then
            MainRibbon.BackstageViewVisible = True
        End If
        Cursor = Cursors.Default

        'BLINKING IF APPLICABLE
        BlinkingTimer.Enabled = True
        ResumeLayout()

        ' The help file is opened only when the shared WhatsNewWasClicked flag is set.
        If LorsaTro.Common.CommonUtility.WhatsNewWasClicked Then
            ShowWhatsNew()
        End If

        ' The session start is kept in UTC, so it does not depend on the local time zone.
        SessionWasStartedAt = Date.UtcNow



        ' Only for the QdvDuModule module: one extended-feature button is added for each entry in
        ' the settings' AdditionalFeatures, copied into a new list first, and then all of them are
        ' disabled together.
        Dim qdvModule = CurrentQDVModule
        If qdvModule = QDAPI.CommonFunctions.EQDVModule.QdvDuModule Then
            Dim listOfAdditionalFeaturesBordereau As New List(Of String)(
                DirectCast(QDVModuleSettings, QDAPI.QDVSettingsMain).AdditionalFeatures)
            For Each aFeature In listOfAdditionalFeaturesBordereau
                AddExtendedFeatureButton(aFeature, False)
            Next

            EnableDisableExtendedFeaturesControls(False)
        End If

        ' Lets pending paint messages run so the window is drawn before the licence check, which
        ' may open modal dialogs.
        Application.DoEvents()

        CheckLicenseStatus()

#Region "ENSURE MANDATORY DETAILS IN CASE OF CLICKONCE"
        ' For ClickOnce deployments that require contact data, all four registration fields must
        ' be non-empty. The user gets one pass through the licence manager, the data is read
        ' again, and if anything is still empty the menus are locked and the application exits.
        If LorsaTro.Common.mdlClickOnceStuff.EnableClickOnce Then
            If LorsaTro.Common.mdlClickOnceStuff.MakeNameTelephoneMandatory Then
                ' The variables start empty, so any field that GetRegistrationData leaves unset
                ' counts as missing.
                Dim Name1, Name2, Company, EmailAddress As String
                Name1 = ""
                Name2 = ""
                Company = ""
                EmailAddress = ""
                LorsaTro.Common.LicenseVersion.GetRegistrationData(Name1, Name2, Company, EmailAddress)
                If Name1 = "" OrElse Name2 = "" OrElse Company = "" OrElse EmailAddress = "" Then
                    QDAPI.Common.MsgBox(My.Resources.Resources.MustRegister1 & vbCrLf & vbCrLf & My.Resources.Resources.PleaseEnterYourData, MsgBoxStyle.Information, My.Resources.Resources.RegistrationRequired)
                    Dim FormManageLicense As LicenseManager = New LicenseManager(MyAPI, False)
                    FormManageLicense.ShowDialog(Me)
                    FormManageLicense.Dispose()
                    FormManageLicense = Nothing
                    ' The data is read again because the licence manager dialog is where the user
                    ' enters it.
                    LorsaTro.Common.LicenseVersion.GetRegistrationData(Name1, Name2, Company, EmailAddress)
                    If Name1 = "" OrElse Name2 = "" OrElse Company = "" OrElse EmailAddress = "" Then
                        QDAPI.Common.MsgBox(My.Resources.Resources.MustRegister2, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.MissingRegistrationData)
                        LockAllMenusNoLicense()
                        Application.Exit()
                        Exit Sub
                    End If
                End If
            End If
        End If
#End Region

        ' Detects a ClickOnce install by checking whether the startup path lies under
        ' LocalApplicationData\Apps. Both sides are lowercased, so a difference only in letter
        ' case still matches.
        Dim appDataProfileLowerCase As String
        appDataProfileLowerCase = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Apps"

        If LorsaTro.Common.CommonUtility.ApplicationStartupPath().ToLower.StartsWith(appDataProfileLowerCase.ToLower) Then
            ' The marker file must sit in the startup folder. Without it the install is treated as
            ' altered and the application exits before any file check.
            If Not IO.File.Exists(LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\checkintegrity.dat") Then
                QDAPI.Common.MsgBox("QDV deployed by ClickOnce is altered. Please reinstall the application using the ClickOnce installer!" & vbCrLf & vbCrLf &
                                    "Some files are missing!", MsgBoxStyle.Critical, "QDV installation was altered!")
                Application.Exit()
                Exit Sub
            End If

            ' When a debugger is attached the file check is skipped and recorded as passed, so
            ' debugging sessions are not sent to the updater.
            Dim mustCheckFiles As Boolean
            mustCheckFiles = True
            If Debugger.IsAttached Then
                mustCheckFiles = False
            End If

            ' The shared success flag keeps the check from running again once it has passed.
            If Not LorsaTro.Common.mdlClickOnceStuff.IntegrityOfFilesCheckedAndSuccess Then
                If mustCheckFiles Then
                    ' Assigning the WithEvents field connects the DoWork and RunWorkerCompleted
                    ' handlers below. No progress or cancellation is supported, so the worker runs
                    ' to completion.
                    bgworker = New BackgroundWorker
                    bgworker.WorkerReportsProgress = False
                    bgworker.WorkerSupportsCancellation = False
                    bgworker.RunWorkerAsync()
                Else
                    LorsaTro.Common.mdlClickOnceStuff.IntegrityOfFilesCheckedAndSuccess = True
                End If
            End If
        End If

        '30 seconds before considering using on the same PC
        TimerSignUp.Interval = 30000
        TimerSignUp.Enabled = True

    End Sub

    ''' <summary>
    ''' Runs on a worker thread and does not touch the UI. The result is an empty string when every
    ''' file checks out, otherwise the message filled in by CheckIntegrityOfFiles.
    ''' </summary>
    Private Sub bgworker_DoWork(sender As Object, e As DoWorkEventArgs) Handles bgworker.DoWork
        Dim Message As String
        Message = ""
        If LorsaTro.Common.mdlClickOnceStuff.CheckIntegrityOfFiles(Message) Then
            e.Result = ""
        Else
            e.Result = Message
        End If
    End Sub


    ''' <summary>
    ''' RunWorkerCompleted is raised on the UI thread for a worker started from it. The result is
    ''' forwarded as the bgworkerEnded event so the form's handler can show dialogs and close
    ''' windows.
    ''' </summary>
    Private Sub bgworker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgworker.RunWorkerCompleted
        RaiseEvent bgworkerEnded(CStr(e.Result))
    End Sub

    ''' <summary>
    ''' An empty message marks integrity as passed. Any other text warns the user, closes every MDI
    ''' child, stops running updater processes, starts the updater and exits the application.
    ''' </summary>
    Private Sub bgworker_ended(message As String) Handles Me.bgworkerEnded
        If message = "" Then
            LorsaTro.Common.mdlClickOnceStuff.IntegrityOfFilesCheckedAndSuccess = True
        Else
            QDAPI.Common.MsgBox($"{My.Resources.Resources.QDVWillBeUpdated}" & vbCrLf & vbCrLf &
                        $"{My.Resources.Resources.AtLeastOneFileWrong} " & message, MsgBoxStyle.Exclamation, $"{My.Resources.Resources.IntegrityAltered}")
            ' The children are collected into their own list first and then closed one by one.
            Dim listOfChildForms As New List(Of System.Windows.Forms.Form)
            For Each item As System.Windows.Forms.Form In Me.MdiChildren
                listOfChildForms.Add(item)
            Next
            For Each freeForm As System.Windows.Forms.Form In listOfChildForms
                freeForm.Close()
            Next
            If IO.File.Exists($"{LorsaTro.Common.CommonUtility.ApplicationStartupPath()}\CheckUpdates.exe") Then
                Dim param As String
                param = ""
                ' The edition becomes the updater's first argument (FreeEdition /1, Smallbusiness
                ' /2, ExtendedEdition /3, anything else /4), followed by the language and /UI. For
                ' example, Smallbusiness with language "fr" gives "/2 /FR /UI".
                Select Case Version
                    Case LorsaTro.Common.LicenseVersion.QDV7Versions.FreeEdition
                        param = "/1"
                    Case LorsaTro.Common.LicenseVersion.QDV7Versions.Smallbusiness
                        param = "/2"
                    Case LorsaTro.Common.LicenseVersion.QDV7Versions.ExtendedEdition
                        param = "/3"
                    Case Else
                        param = "/4"
                End Select
                Dim languageCode = MyAPI.CommonSettings.UserInterfaceLanguageCode
                param &= $" /{languageCode.ToUpper} /UI"
                Try
                    Dim arrProc As System.Diagnostics.Process()
                    ' Already running updater instances are killed before a new one starts. At
                    ' most ten are tried, and failures are ignored per process and for the whole
                    ' lookup.
                    arrProc = System.Diagnostics.Process.GetProcessesByName("CheckUpdates")
                    Dim i As Integer
                    i = 0
                    For Each Proc As System.Diagnostics.Process In arrProc
                        i += 1
                        If i > 10 Then Exit For
                        Try
                            Proc.Kill()
                        Catch
                        End Try
                    Next
                Catch
                End Try
                Application.DoEvents()
                ' The updater is started only after the kills and a DoEvents call.
                Process.Start($"{LorsaTro.Common.CommonUtility.ApplicationStartupPath()}\CheckUpdates.exe", param)
            Else
                ' Without the updater executable the user is asked to reinstall, and the
                ' application exits in this case too.
                QDAPI.Common.MsgBox($"{My.Resources.Resources.CannotFind} {LorsaTro.Common.CommonUtility.ApplicationStartupPath()}\CheckUpdates.exe" & vbCrLf & vbCrLf &
                                    $"{My.Resources.Resources.PleaseReinstall}",
                                    MsgBoxStyle.Critical, $"{My.Resources.Resources.CannotFind}")

            End If
            Application.Exit()
        End If
        ' The worker reference is cleared on both paths, so a later startup check would create a
        ' fresh worker.
        bgworker = Nothing

    End Sub


    ''' <summary>
    ''' Called from the delayed load and again after the manage-licence dialog. CheckLicense fills
    ''' the edition, free-licence kind, unlock permission, licence-ID-path flag and extended profile
    ''' path, and its return value picks the branch. Quit exits; Run fills the licence labels,
    ''' server timer, LLCU.inf and any pending unlock code; Manage locks the menus, may show the
    ''' licence manager, then exits; any other value locks the menus and exits.
    ''' </summary>
    Private Sub CheckLicenseStatus()
        Dim editionVersion As LorsaTro.Common.LicenseVersion.QDV7Versions
        ' These defaults are the values passed into CheckLicense before it returns its own.
        editionVersion = LorsaTro.Common.LicenseVersion.QDV7Versions.ExtendedEdition

        Dim Free As LorsaTro.Common.LicenseVersion.FreeLicense
        Free = LorsaTro.Common.LicenseVersion.FreeLicense.NoFree

        Dim UnlockAllowed As Boolean
        UnlockAllowed = False

        Dim ReturnCheck As LorsaTro.Common.LicenseVersion.LicenseReturn
        ReturnCheck = LorsaTro.Common.LicenseVersion.LicenseReturn.NoLicense

        Dim LicenseIDPath As Boolean
        LicenseIDPath = False

        Dim UserProfileExtendedPath As String
        UserProfileExtendedPath = ""

        ReturnCheck = LorsaTro.Common.LicenseVersion.CheckLicense(Me, editionVersion, Free, UnlockAllowed, LicenseIDPath, MyAPI.GetUserProfilePath(), UserProfileExtendedPath)

        Dim bCheckFree As Boolean = False 'allows to avoid conflicting with License.doc if a corporate one has been identified

        ' A corporate licence is looked up only when CheckLicense returned an extended profile
        ' path. When one is found, the corporate panel shows its logo and company name under a
        ' "License" heading; otherwise the standard picture and a "Version" heading are shown.
        If UserProfileExtendedPath <> "" Then
            Dim logopath As String
            logopath = ""
            Dim corplic As LorsaTro.Common.LicenseVersion.CorporateLicense = LorsaTro.Common.LicenseVersion.GetCorporateLicenseFromFile(logopath, UserProfileExtendedPath, True)
            If Not IsNothing(corplic) Then
                PictureBox2.Visible = False
                PanelCorporate.Visible = True
                LabelCorporateLicense.Visible = True
                PictureBoxLogoCompany.Image = corplic.Logo
                LabelCompany.Text = corplic.CompanyName
                Separator113.Text = "License"
                bCheckFree = True
            End If
        End If

        If Not bCheckFree Then
            PictureBox2.Visible = True
            PanelCorporate.Visible = False
            Separator113.Text = "Version"
        End If

        ' Starts at "No" on every check; only a running licence with UnlockAllowed switches it to
        ' "Yes" below.
        ProgrammingAllowedLabel.Text = $"{My.Resources.Resources.ProgrammingAllowed} {My.Resources.Resources.AnswerNo}"

        If ReturnCheck = LorsaTro.Common.LicenseVersion.LicenseReturn.Quit Then
            Application.Exit()
            Exit Sub
        End If

        ' The string set here is what the sign-up timer later sends with the usage report.
        Select Case Free
            Case LorsaTro.Common.LicenseVersion.FreeLicense.Education
                IsEduOrLoan = "EDUCATION"
            Case LorsaTro.Common.LicenseVersion.FreeLicense.Loan
                IsEduOrLoan = "LOAN"
            Case Else
                IsEduOrLoan = "REGULAR"
        End Select

        ' Both fields are reset before branching, so a recheck after the manage-licence dialog
        ' does not keep a previous server or borrowed-token state.
        CurrentServerID = ""
        TokenIsBorrowed = False

        Dim iDofLicense As String = ""

        If ReturnCheck = LorsaTro.Common.LicenseVersion.LicenseReturn.Run Then

            If LorsaTro.Common.LicenseVersion.LoggedOnAServer Then
                ' FrequencyForServer is treated as seconds and converted to milliseconds, then
                ' held between 5 and 15 minutes. For example, 120 gives 120000, which is raised to
                ' 300000, and 1200 gives 1200000, which is lowered to 900000.
                Dim CheckServerInterval = LorsaTro.Common.LicenseVersion.FrequencyForServer * 1000

                If CheckServerInterval < 5 * 60 * 1000 Then
                    CheckServerInterval = 5 * 60 * 1000
                End If
                If CheckServerInterval > 15 * 60 * 1000 Then
                    CheckServerInterval = 15 * 60 * 1000
                End If

                ' The clamped value is also kept in CheckServerDefaultInterval, separate from the
                ' timer's current Interval.
                CheckServerDefaultInterval = CheckServerInterval
                TimerCheckServer.Interval = CheckServerDefaultInterval
                TimerCheckServer.Enabled = True

                CurrentServerID = LorsaTro.Common.LicenseVersion.RunningLicenseID

                LicenseIDLabel.Text = $"{My.Resources.Resources.LicenseID} {CurrentServerID} (Server)"
                QDAPI.Common.LicenseIdentifier = CurrentServerID

                WriteLastServerAccessKeys(False)

                iDofLicense = CurrentServerID

            Else

                ' For a borrowed token, the limit date and the borrowed flag are kept so the
                ' manage-licence button can pass them to the dialog.
                If LorsaTro.Common.LicenseVersion.LoggedOnABorrowedToken Then
                    CurrentServerID = LorsaTro.Common.LicenseVersion.RunningLicenseID

                    LicenseIDLabel.Text = $"{My.Resources.Resources.LicenseID} {CurrentServerID} (Borrowed Token)"
                    QDAPI.Common.LicenseIdentifier = CurrentServerID
                    TokenLimitDate = LorsaTro.Common.LicenseVersion.TokenLimitDate
                    TokenIsBorrowed = True

                    iDofLicense = CurrentServerID

                Else
                    ' A local licence leaves CurrentServerID empty, so the licence manager later
                    ' receives no server ID.
                    LicenseIDLabel.Text = $"{My.Resources.Resources.LicenseID} {LorsaTro.Common.LicenseVersion.RunningLicenseID}"
                    QDAPI.Common.LicenseIdentifier = LorsaTro.Common.LicenseVersion.RunningLicenseID
                    iDofLicense = LorsaTro.Common.LicenseVersion.RunningLicenseID
                End If
            End If

            LicenseCodeLabel.Text = $"{My.Resources.Resources.LicenseCode} {LorsaTro.Common.LicenseVersion.RunningLicenseCode}"

            Select Case Free
                Case LorsaTro.Common.LicenseVersion.FreeLicense.Education
                    SpecialMentionLabel.Text = $"{My.Resources.Resources.RestrictedLicense} {My.Resources.Resources.ForEducationOnly}"
                Case LorsaTro.Common.LicenseVersion.FreeLicense.Loan
                    SpecialMentionLabel.Text = $"{My.Resources.Resources.RestrictedLicense} {My.Resources.Resources.LoanForTestOnly}"
                Case Else
                    SpecialMentionLabel.Text = $"{My.Resources.Resources.RestrictedLicense} {My.Resources.Resources.NoRestriction}"
            End Select

            If UnlockAllowed Then
                ProgrammingAllowedLabel.Text = $"{My.Resources.Resources.ProgrammingAllowed} {My.Resources.Resources.AnswerYes}"
            End If

            'I used to write LLCU.INF before by timer, now I write it here
            Dim filename As String
            ' LLCU.inf in the user profile is overwritten, not appended: the first line is the
            ' licence ID and the second is the full version text. Write errors are ignored.
            filename = MyAPI.GetUserProfilePath() & "LLCU.inf"
            Try
                Dim LogFile As New StreamWriter(filename, False)
                LogFile.WriteLine(iDofLicense)
                LogFile.WriteLine(LorsaTro.Common.LicenseVersion.FullVersionAsText)
                LogFile.Close()
            Catch
            End Try

            'PATCH TO UNLOCK SERIES FROM UNLOCKCODE
            If LorsaTro.Common.LicenseVersion.RunningLicenseID.Length = 12 Then
                ' This block runs only for licence IDs exactly 12 characters long. The registry
                ' value "lldc" is decrypted into a list of entries; a missing or unreadable value
                ' leaves the list empty, so no unlock dialog appears.
                Dim AllCodes As String
                AllCodes = ""
                Try

                    Dim dataFromReg As String

                    dataFromReg = LorsaTro.Common.CommonUtility.AccessRegistry.ReadAKey("lldc").ToString
                    If dataFromReg <> "" Then
                        AllCodes = LorsaTro.Common.LicenseVersion.DecryptString(dataFromReg)
                    End If
                Catch
                End Try

                'will try to read data
                Dim LocationOfChunk1 As Integer
                ' Entries have the form "|[ID]code" and are concatenated. InStr is 1-based and
                ' returns 0 when this licence has no entry.
                LocationOfChunk1 = InStr(AllCodes, "|[" & LorsaTro.Common.LicenseVersion.RunningLicenseID & "]")
                If LocationOfChunk1 > 0 Then
                    'to the end
                    Dim UnlockCodeIs As String
                    ' Mid from the match plus one drops the leading "|". For
                    ' "|[111111111111]ABC|[222222222222]DEF" the match is at 1, this gives
                    ' "[111111111111]ABC|[2...", the next "|[" is at 18, and Left keeps 17
                    ' characters, "[111111111111]ABC".
                    UnlockCodeIs = Mid(AllCodes, LocationOfChunk1 + 1)
                    'we must isolate the following part: |[111111111111]XXXXXX|[....
                    'so we must cut just before the |, to find only the unlockcode part XXXXXX
                    Dim CutPosition As Integer
                    CutPosition = InStr(UnlockCodeIs, "|[", Microsoft.VisualBasic.CompareMethod.Binary)
                    If CutPosition > 0 Then
                        UnlockCodeIs = Microsoft.VisualBasic.Left(UnlockCodeIs, CutPosition - 1)
                    End If
                    ' The extracted text is passed to the unlock dialog, and its Unlock property
                    ' decides the outcome.
                    Dim UnlockObject As UnlockCode = New UnlockCode(UnlockCodeIs)
                    UnlockObject.ShowDialog()
                    If UnlockObject.Unlock Then
                        'we have to remove it from all codes (for next time)
                        AllCodes = AllCodes.Replace("|" & UnlockCodeIs, "")
                        If AllCodes = "" Then
                            LorsaTro.Common.CommonUtility.AccessRegistry.WriteAKey("lldc", "", 1)
                        Else
                            LorsaTro.Common.CommonUtility.AccessRegistry.WriteAKey("lldc", LorsaTro.Common.LicenseVersion.EncryptString(AllCodes), 1)
                        End If
                    Else
                        If Not IsNothing(UnlockObject) Then
                            UnlockObject.Dispose()
                            UnlockObject = Nothing
                        End If
                        ' A rejected unlock code locks the menus and ends the application.
                        LockAllMenusNoLicense()
                        Application.Exit()
                        Exit Sub
                    End If
                    If Not IsNothing(UnlockObject) Then
                        UnlockObject.Dispose()
                        UnlockObject = Nothing
                    End If
                End If

            End If

        Else

            ' In the Manage case the menus stay locked and the application exits whether or not
            ' the dialog is shown. The dialog appears only when LicenseIDPath is false, and it can
            ' ask for an update check first.
            If ReturnCheck = LorsaTro.Common.LicenseVersion.LicenseReturn.Manage Then
                LockAllMenusNoLicense()

                If Not LicenseIDPath Then
                    ' Refresh repaints the button at once, because the licence manager is
                    ' constructed and shown modally before the message loop would redraw it.
                    ButtonManageLicense.Text = "Gathering information..." 'Do not translate here..
                    ButtonManageLicense.Refresh()

                    Dim FormManageLicense As LicenseManager = New LicenseManager(MyAPI, True)
                    FormManageLicense.ServerID = ""
                    FormManageLicense.TokenIsBorrowed = False
                    Dim iReturned As DialogResult = FormManageLicense.ShowDialog(Me)

                    If FormManageLicense.Check4Upgrade Then
                        CheckUpdatesNow()
                        Application.DoEvents()
                    End If

                    FormManageLicense.Dispose()
                    FormManageLicense = Nothing
                    ButtonManageLicense.Text = "Manage License..." 'Do not translate here..
                End If

                Application.Exit()
                Exit Sub


            End If

            ' Any return value other than Run, Quit or Manage ends here.
            LockAllMenusNoLicense()
            Application.Exit()
        End If
    End Sub


    ''' <summary>
    ''' Identifies the machine and installs placeholder licence labels, which CheckLicenseStatus
    ''' overwrites for a running licence. It also makes sure a printer exists before loading
    ''' printers and paper sizes.
    ''' </summary>
    Private Sub LongTasksAtStartup()
        IDLic = LorsaTro.Common.LicenseVersion.GetUniqueIdentifierToHardware()
        ' An empty or "CANTIDENTIFY" hardware ID sets CannotIdentifyComputer, which later stops
        ' the usage sign-up.
        If IDLic = "" Or IDLic = "CANTIDENTIFY" Then
            CannotIdentifyComputer = True
        End If

        LicenseIDLabel.Text = $"{My.Resources.Resources.LicenseID} {My.Resources.Resources.None}"
        QDAPI.Common.LicenseIdentifier = My.Resources.Resources.None

        LicenseCodeLabel.Text = $"{My.Resources.Resources.LicenseCode} {My.Resources.Resources.NotRegistered}"

        Dim ProblemWithPrinter As Boolean
        ProblemWithPrinter = False
        ' An exception, a Nothing collection and an empty collection all count as no printer.
        Try
            _installedPrinters = PrinterSettings.InstalledPrinters
        Catch u As Exception
            ProblemWithPrinter = True
        End Try
        If IsNothing(_installedPrinters) Then
            ProblemWithPrinter = True
        Else
            If _installedPrinters.Count = 0 Then
                ProblemWithPrinter = True
            End If
        End If
        If ProblemWithPrinter Then
            ' For the MainApplication, Bordereau and FactureGratuites usages, only a message is
            ' shown and execution continues to LoadPrinters. Any other usage shows a topmost
            ' dialog and exits.
            Select Case QDAPI.Common.UsageOfAPI
                Case QDAPI.Common.Usage.MainApplication, QDAPI.Common.Usage.Bordereau, QDAPI.Common.Usage.FactureGratuites
                    QDAPI.Common.MsgBox("QDV requires at least one installed printer.", MsgBoxStyle.Critical, "NO PRINTER FOUND")
                Case Else
                    Dim splashForm As New frmShowWhenSplashScreen

                    splashForm.Text = "NO PRINTER FOUND!"
                    splashForm.Label1.Text = "QDV requires at least one installed printer." & vbCrLf & vbCrLf &
                                    "Please install a printer or a PDF printer driver."
                    splashForm.TopMost = True
                    splashForm.ShowDialog()
                    Application.Exit()
                    Exit Sub
            End Select
        End If

        ' Printers are loaded before paper sizes, and both receive the same installed-printer
        ' collection.
        LoadPrinters(_installedPrinters)
        InitPaperSizes(_installedPrinters)


    End Sub

    ''' <summary>
    ''' Opens the compiled help file from the startup folder with its associated viewer, maximized.
    ''' Close releases the Process object without ending the viewer.
    ''' </summary>
    Private Sub ShowWhatsNew()
        Dim aProc As New Process
        aProc.StartInfo.FileName = $"{LorsaTro.Common.CommonUtility.ApplicationStartupPath()}\WhatsNewQDV7.chm"
        aProc.StartInfo.Arguments = ""
        aProc.StartInfo.WorkingDirectory = LorsaTro.Common.CommonUtility.ApplicationStartupPath()
        aProc.StartInfo.WindowStyle = ProcessWindowStyle.Maximized
        aProc.Start()
        aProc.Close()
    End Sub

    ''' <summary>
    ''' Disabling also releases the pressed state, so the toggle is never left pressed while
    ''' disabled.
    ''' </summary>
    Public Sub enableToggleButtonTakeAllRowsIDIQ(value As Boolean) Implements QDAPI.ImacrosMDIMenus.enableToggleButtonTakeAllRowsIDIQ
        If value Then
            ToggleButtonTakeAllRowsIDIQ.Enabled = True
        Else
            ToggleButtonTakeAllRowsIDIQ.Enabled = False
            If ToggleButtonTakeAllRowsIDIQ.Pressed Then
                ToggleButtonTakeAllRowsIDIQ.Pressed = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Refreshes Version from WhichVersion, then maps it to an edition code: FE7, SBE7, EE7, or UE7
    ''' for anything else. It opens the support page in the default browser with the edition, the
    ''' interface language (defaulting to "EN" when blank) and the running licence ID as query
    ''' values. The three known editions also make the upgrade button visible.
    ''' </summary>
    Private Sub ButtonHelpPageContactUs_Click(sender As Object, e As EventArgs) Handles ButtonHelpPageContactUs.Click
        'LAUNCH CONTACT US PAGE
        'GetVersionFromRegistry - So no confusion with Extended edition
        LorsaTro.Common.LicenseVersion.Version = LorsaTro.Common.LicenseVersion.WhichVersion
        Dim Produitis As String = "EE7"
        Select Case LorsaTro.Common.LicenseVersion.Version
            Case LorsaTro.Common.LicenseVersion.QDV7Versions.FreeEdition
                Produitis = "FE7"
                ButtonGetExtendedEdition.Visible = True
            Case LorsaTro.Common.LicenseVersion.QDV7Versions.Smallbusiness
                Produitis = "SBE7"
                ButtonGetExtendedEdition.Visible = True
            Case LorsaTro.Common.LicenseVersion.QDV7Versions.ExtendedEdition 'By Design
                Produitis = "EE7"
                ButtonGetExtendedEdition.Visible = True
            Case Else
                Produitis = "UE7"
        End Select
        'LAUNCH CONTACT US PAGE IN CORRECT LANGUAGE
        Dim Langue As String = "EN"
        Langue = GetUsedLanguage()
        If Langue.Trim() = "" Then Langue = "EN"
        Dim RunningID As String = LorsaTro.Common.LicenseVersion.RunningLicenseID
        Process.Start("http://www.support-portal.example/scripts/getsupport/getsupport.aspx?EDITION=" & Produitis.ToUpper.Trim() & "&LANG=" & Langue.ToUpper.Trim() & "&CODE=" & RunningID.ToString().ToUpper)
        'END CONTACT US PAGE
    End Sub

    ''' <summary>
    ''' A saved width of 0 means there is no saved geometry, so only the ribbon settings apply.
    ''' Otherwise the saved bounds are restored on the first screen where the left edge lies in
    ''' [Left, Right-100) or the right edge lies in [Left+100, Right]. For example, on a screen
    ''' spanning 0..1920, X=1850 with width 800 fails both tests, while X=-200 with width 800 passes
    ''' on its right edge (600).
    ''' </summary>
    Private Sub AdaptMainForm(ribbonApplicationButtonStyle As RibbonApplicationButtonStyle, ribbonTabPage As RibbonTabPage)
        MainRibbon.ApplicationButtonStyle = ribbonApplicationButtonStyle
        MainRibbon.CurrentTabPage = ribbonTabPage
        If QDVModuleSettings.MainSize.Width = 0 Then Exit Sub
        Dim screens() = Screen.AllScreens
        For Each aScreen In screens
            If Not ((QDVModuleSettings.MainLocation.X >= aScreen.Bounds.Left And QDVModuleSettings.MainLocation.X < aScreen.Bounds.Right - 100) OrElse
                    (QDVModuleSettings.MainLocation.X + QDVModuleSettings.MainSize.Width >= aScreen.Bounds.Left + 100 And QDVModuleSettings.MainLocation.X + QDVModuleSettings.MainSize.Width <= aScreen.Bounds.Right)) Then
                Continue For
            End If
            ' The state is set to Normal before Location and Size so they take effect, and the
            ' result is clamped by ConstrainToScreen before a saved maximized state is reapplied.
            WindowState = FormWindowState.Normal
            StartPosition = FormStartPosition.Manual
            Location = QDVModuleSettings.MainLocation
            Size = QDVModuleSettings.MainSize
            Bounds = LorsaTro.Common.CommonUtility.ConstrainToScreen(Bounds)
            If (QDVModuleSettings.MainWindowState = FormWindowState.Maximized) Then
                WindowState = FormWindowState.Maximized
            End If
            Exit For
        Next
    End Sub


    ''' <summary>
    ''' Passes the current server ID and borrowed state to the licence manager, and the limit date
    ''' only for a borrowed token. Afterwards CheckLicenseStatus runs again, so a changed licence
    ''' can update the labels or end the application.
    ''' </summary>
    Private Sub Button43_Click(sender As Object, e As EventArgs) Handles ButtonManageLicense.Click
        'MANAGE LICENSE BUTTON
        'API.VB ; Module LicenseVersion.VB
        ButtonManageLicense.Refresh()
        Dim FormManageLicense As New LicenseManager(MyAPI, False)
        FormManageLicense.ServerID = CurrentServerID
        FormManageLicense.TokenIsBorrowed = TokenIsBorrowed
        If TokenIsBorrowed Then
            FormManageLicense.TokenLimitDate = TokenLimitDate
        End If
        Dim iReturned As DialogResult = FormManageLicense.ShowDialog(Me)
        FormManageLicense.Dispose()
        FormManageLicense = Nothing
        CheckLicenseStatus()
    End Sub


    ''' <summary>
    ''' One-shot, armed 30 seconds after startup. Usage is reported only when NoSignUp.inf is absent
    ''' from the startup folder and the computer was identified. Modules not listed in the Select
    ''' keep the default enum value, and any error from the report is swallowed.
    ''' </summary>
    Private Sub TimerSignUp_Tick(sender As System.Object, e As System.EventArgs) Handles TimerSignUp.Tick
        TimerSignUp.Enabled = False

        'ONLY ONLINE (WITH INTERNET)
        If Not System.IO.File.Exists(LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\NoSignUp.inf") Then
            If Not CannotIdentifyComputer Then
                Dim ModuleWhich As LorsaTro.Common.LicenseVersion.ModuleIn
                Select Case CurrentQDVModule
                    Case QDAPI.CommonFunctions.EQDVModule.QdvDuModule
                        ModuleWhich = LorsaTro.Common.LicenseVersion.ModuleIn.MainApplicationModule
                    Case QDAPI.CommonFunctions.EQDVModule.FermetureDuModule
                        ModuleWhich = LorsaTro.Common.LicenseVersion.ModuleIn.InvoicingModule
                    Case QDAPI.CommonFunctions.EQDVModule.BordereauBPU
                        ModuleWhich = LorsaTro.Common.LicenseVersion.ModuleIn.ExcelQuoteModule
                End Select
                Try
                    LorsaTro.Common.LicenseVersion.SignQDVUsage(MyAPI.CommonSettings.UserInterfaceLanguageCode.ToUpper, ModuleWhich, IsEduOrLoan)
                Catch ex As Exception

                End Try
            End If
        End If

    End Sub


    ''' <summary>
    ''' Only a left mouse click changes the profile. When Click is raised without MouseEventArgs,
    ''' for example from the keyboard, TryCast returns Nothing and nothing happens.
    ''' </summary>
    Private Sub UserProfileLabel_Click(sender As Object, e As EventArgs) Handles UserProfileLabel.Click
        Dim eMouse As MouseEventArgs = TryCast(e, MouseEventArgs)
        If Not eMouse Is Nothing Then
            If eMouse.Button = MouseButtons.Left Then
                ApplicationCommands.ChangeUserProfile.Execute()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The pin lists are saved first. The recent documents, pinned documents and pinned places are
    ''' then stored capped at 25 entries each, the quick access toolbar is saved by control name
    ''' along with its placement, and the ribbon state is stored before the settings are written
    ''' with SaveQDVSettings(True).
    ''' </summary>
    Private Sub SaveQDVSettings()
        RecentDocuments.SaveRecentPinLists()
        With MyAPI.QDVModuleSettings
            .RecentDocumentsList = RecentDocuments.RecentDocumentsList.Take(25).ToList
            .RecentDocumentsPinList = RecentDocuments.RecentDocumentsPinList.Take(25).ToList
            .RecentPlacesPinList = RecentDocuments.RecentPlacesPinList.Take(25).ToList
            Dim qatList As New List(Of String)
            For Each i As Control In MainRibbon.QuickAccessToolbarControls
                qatList.Add(i.Name)
            Next
            QDVModuleSettings.QuickAccessControls = qatList
            QDVModuleSettings.QuickAccessAbove = MainRibbon.QuickAccessToolbarPlacementMode = QuickAccessToolbarPlacementMode.Above
        End With
        QDVModuleSettings.RibbonMinimized = MainRibbon.Minimized
        QDVModuleSettings.RibbonControlsValid = True
        MyAPI.SaveQDVSettings(True)
    End Sub


#End Region

    ''' <summary>
    ''' A preview click runs the combo's command directly.
    ''' </summary>
    Private Sub cmbNomenTask_PreviewClick(sender As Object, e As PreviewEventArgs) Handles cmbNomenTask.PreviewClick
        cmbNomenTask.Command.Execute()
    End Sub
End Class
