' Routes the main window's application commands (new, open, recent items, repair, compact, expand,
' delete, database pickers, options, logs) to handlers that create or open estimates and databases
' as MDI child windows. Creation, file dialogs, recent documents and samples funnel into OpenFile,
' which dispatches by extension: estimates go through OpenEstimate (API open with retries,
' consistency check, profile selection, window setup) and databases go to their managers.
' Initialize must run after construction, since it stores the main form and waiting bar and
' subscribes every handler. UpgradeGlossaries separately upgrades glossary and buffer files
' against versions recorded in the main settings.
Imports System.IO
Imports MelneRia.clEsSpecialFormulas
Imports QDAPI.Common
Imports Elegant.Ui
Imports MelneRia
Imports SyveVik
Imports LorsaTroGroupManager
Imports System.ComponentModel

Namespace Quick_Devis.NET
Partial Public Class clEstimateHandler


    ''' <summary>
    ''' Set by the constructor; Settings is taken from its MainSettings there, so both refer to the
    ''' settings object that UpgradeGlossaries and several handlers later edit and save.
    ''' </summary>
    Dim MyAPI As QDAPI.Common
    Dim Settings As QDAPI.QDVSettingsMain
    ''' <summary>
    ''' Empty means no override, so Open_Executed and CompactAnEstimateOrDatabase_Executed fall back
    ''' to Settings.DirEstimates. Only RecentPlaces_Executed sets it and nothing here clears it, so
    ''' every later Open dialog keeps starting in the last chosen recent place.
    ''' </summary>
    Dim _initialDirectory As String = "" 'To store the last opened directory (used for the "RecentPlaces")
    ''' <summary>
    ''' Taken from clGuiWrapper.MainWaitingBar in Initialize, so it is Nothing until Initialize has
    ''' run. Most handlers stop it in Finally blocks, and the upgrade prompts stop it and restart it
    ''' around their message boxes.
    ''' </summary>
    Dim _waitBar As QDAPI.APIWaitingBar
    ''' <summary>
    ''' Read by OpenFavoriteDatabase_Executed, where Nothing sends the user to the full database
    ''' dialog, and passed to frmEstimateSettings; this class never assigns it, so callers keep it
    ''' up to date.
    ''' </summary>
    Public ActiveEstimate As QDAPI.Estimate = Nothing
    ''' <summary>
    ''' When True, UpgradeEstimate refuses every upgrade request with a warning and sets cancel, so
    ''' older estimates cannot be upgraded while it is set.
    ''' </summary>
    Public DoNotUpgradeEstimate As Boolean = False

    ''' <summary>
    ''' Only stores the API and its main settings; the command subscriptions, the main form and the
    ''' waiting bar are set up later by Initialize.
    ''' </summary>
    Public Sub New(MyAPI As QDAPI.Common)
        Me.MyAPI = MyAPI
        Me.Settings = MyAPI.MainSettings
    End Sub
    ''' <summary>
    ''' Wires each application command to its handler. Calling it a second time adds every handler
    ''' again, so each command would then run its handler twice.
    ''' </summary>
    Public Sub Initialize(ByVal API As QDAPI.Common, ByVal _mainform As MainForm)
        'Subscribe to the Open and New events of the command manager.
        mainform = _mainform
        _waitBar = QDAPI.clGuiWrapper.MainWaitingBar
        AddHandler ApplicationCommands.NewEstimate.Executed, AddressOf New_Executed
        AddHandler ApplicationCommands.Open.Executed, AddressOf Open_Executed
        AddHandler ApplicationCommands.PinListRecentDocuments.Executed, AddressOf RecentDocuments_Executed
        AddHandler ApplicationCommands.PinListRecentPlaces.Executed, AddressOf RecentPlaces_Executed
        AddHandler CommandManager.CommandDataChanged, AddressOf CommandManager_CommandDataChanged
        AddHandler ApplicationCommands.Options.Executed, AddressOf Options_Executed
        AddHandler ApplicationCommands.CompactAnEstimateOrDatabase.Executed, AddressOf CompactAnEstimateOrDatabase_Executed
        AddHandler ApplicationCommands.RepairAnEstimate.Executed, AddressOf RepairAnEstimate_Executed
        AddHandler ApplicationCommands.DeleteAnEstimate.Executed, AddressOf DeleteAnEstimate_Executed
        AddHandler ApplicationCommands.CompactAnEstimate.Executed, AddressOf CompactAnEstimate_Executed
        AddHandler ApplicationCommands.ExpandAnEstimate.Executed, AddressOf ExpandAnEstimate_Executed
        AddHandler ApplicationCommands.PerformanceAndSafety.Executed, AddressOf PerformanceAndSafety_Executed
        AddHandler ApplicationCommands.RecoverAnEstimate.Executed, AddressOf RecoverAnEstimate_Executed
        AddHandler ApplicationCommands.NewEstimateSettings.Executed, AddressOf NewEstimateSettings_Executed
        AddHandler ApplicationCommands.SummarizeEstimates.Executed, AddressOf SummarizeEstimates_Executed
        AddHandler ApplicationCommands.PerformanceTuning.Executed, AddressOf PerformanceTuning_Executed
        AddHandler ApplicationCommands.DomainSettings.Executed, AddressOf DomainSettings_Executed
        AddHandler ApplicationCommands.OpenLogFiles.Executed, AddressOf OpenLogFiles_Executed
        AddHandler ApplicationCommands.ReportGenerator.Executed, AddressOf ReportGenerator_Executed
        AddHandler ApplicationCommands.DatabaseConvertor.Executed, AddressOf DatabaseConvertor_Executed
        AddHandler ApplicationCommands.OpenFavoriteDatabase.Executed, AddressOf OpenFavoriteDatabase_Executed
        AddHandler ApplicationCommands.OpenAllDatabases.Executed, AddressOf OpenAllDatabase_Executed
        AddHandler ApplicationCommands.OpenDatabasesPaths.Executed, AddressOf OpenDatabasePaths_Executed
        AddHandler ApplicationCommands.FavoriteDatabases.Executed, AddressOf FavoriteDatabases_Executed
        AddHandler ApplicationCommands.SetPrefixDefinitions.Executed, AddressOf SetPrefixDefinitions_Executed
        AddHandler ApplicationCommands.OpenChoiceDatabases.Executed, AddressOf OpenChoiceDatabases_Executed
        AddHandler ApplicationCommands.Samples.Executed, AddressOf Samples_Executed
        AddHandler ApplicationCommands.OpenQDVEvents.Executed, AddressOf OpenQDVEvents_Executed
        AddHandler ApplicationCommands.OpenSetDatabaseEvents.Executed, AddressOf OpenSetDatabaseEvents_Executed
        AddHandler ApplicationCommands.EventsManagement.Executed, AddressOf EventsManagement_Executed
        'While root windows all raise the MdiChildActivate event, child windows only raise the Activated and Deactivate event of forms. Just by selecting another window, the estimate sheet would loose the focus. 
        AddHandler CType(mainform, Form).MdiChildActivate, AddressOf MdiChildActivate
        ' Both are shared events on the API types, so these handlers answer upgrade and
        ' fixed-duration questions for any estimate the API opens, including those opened by
        ' OpenEstimate and CreateNewEstimate.
        AddHandler QDAPI.Estimate.UpgradeEstimate, AddressOf UpgradeEstimate
        AddHandler QDAPI.Common.FixedDurationUsed, AddressOf FixedDurationUsed

    End Sub

    ''' <summary>
    ''' Answers the API's request to upgrade an older estimate through the ByRef cancel flag, where
    ''' True stops the upgrade. The waiting bar's current operation name is remembered, the bar is
    ''' stopped before any message box, and when the upgrade goes ahead the same operation is
    ''' restarted with a range of 100; on a cancel the bar stays stopped.
    ''' </summary>
    Private Sub UpgradeEstimate(estimate As QDAPI.Estimate, ByRef cancel As Boolean)
        Dim currentProcessName As String = _waitBar.OperationName
        If _waitBar IsNot Nothing Then
            currentProcessName = _waitBar.OperationName
        Else
            currentProcessName = "Open estimate"
        End If
        _waitBar.StopAllProcesses()

        If DoNotUpgradeEstimate Then
            MsgBox(My.Resources.EstimateNeedsUpgrade, MsgBoxStyle.Exclamation,
                   My.Resources.General_Warning)
            cancel = True
            Return
        End If

        ' First confirmation: Yes continues to the set-of-fields check below, No sets cancel.
        If MsgBox(String.Format(My.Resources.TheFileMustBeUpdated, vbNewLine & vbNewLine),
                   MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
                   My.Resources.UpgradeTheFile, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
            Dim cmd As SQLite.SQLiteCommand
            ' Counts definitions of RealCostPerUnitMT or CostForTimePerUnit whose
            ' IsPartOfCostPerUnit is 0. A count of 0 lets the upgrade go on at once; any positive
            ' count, e.g. 1, shows a second warning and only Yes lets the upgrade continue.
            cmd = New SQLite.SQLiteCommand("Select count(*) from Mincolsdefinition Where HardcolumnName IN ('RealCostPerUnitMT', 'CostForTimePerUnit') and IsPartOfCostPerUnit = 0", estimate.EstimateConnection)
            If CInt(cmd.ExecuteScalar) > 0 Then
                If MsgBox(String.Format(My.Resources.SetOffieldsNotFundingWarning, vbNewLine),
                   MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
                   My.Resources.UpgradeTheFile, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                    If currentProcessName <> "" Then
                        _waitBar.StartProcess(currentProcessName, 100, True)
                    End If
                    cancel = False
                Else
                    cancel = True
                End If
            Else
                If currentProcessName <> "" Then
                    _waitBar.StartProcess(currentProcessName, 100, True)
                End If
                cancel = False
            End If
        Else
            cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Asks which fixed-duration mode to use and returns the answer through UseNewMode: Yes gives
    ''' True, No gives False. Like UpgradeEstimate it stops the waiting bar for the prompt and
    ''' restarts the remembered operation afterwards when it had a name.
    ''' </summary>
    Private Sub FixedDurationUsed(ByRef UseNewMode As Boolean)
        Dim currentProcessName As String = _waitBar.OperationName
        If _waitBar IsNot Nothing Then
            currentProcessName = _waitBar.OperationName
        Else
            currentProcessName = "Open estimate"
        End If
        _waitBar.StopAllProcesses()


        Dim response As DialogResult = MsgBox(String.Format(My.Resources.NewModeForFixedDuration1, vbNewLine),
                   MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
                   My.Resources.NewModeForFixedDuration, MsgBoxResult.Yes)
        ' MsgBox returns a MsgBoxResult that is stored as a DialogResult; both enumerations use 6
        ' for Yes, so the comparison holds.
        UseNewMode = (response = DialogResult.Yes)
        If currentProcessName <> "" Then
            _waitBar.StartProcess(currentProcessName, 100, True)
        End If
    End Sub
    Private Sub New_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        'Handle the New command event and create a new windows with a common.
        CreateNewEstimate(False)
    End Sub

    ''' <summary>
    ''' Creates a new estimate and returns its window, or Nothing on the window limit, the
    ''' management branch, a cancel, an .xlsx target or any failure. Steps: check the limit, choose
    ''' a master template, decide the file name (given path and file, a save dialog, or a temp
    ''' file), then either copy the master and open it through OpenFile, or create a blank estimate,
    ''' localize it and build its window from scratch.
    ''' </summary>
    Public Function CreateNewEstimate(ByVal FromProMo As Boolean,
                                      Optional ByVal MasterFile As String = "",
                                      Optional ByVal DestinationPath As String = "",
                                      Optional ByVal DestinationFile As String = "",
                                      Optional ByVal FromMgt As Boolean = False) As frmEstimate
        ' Any exception below is reported by MyError and turns into Nothing; the Finally block
        ' stops the waiting bar on every exit, including the early returns.
        Try
            'Handle the New command event and create a new windows with a common.
            If MDIChildHandler.Childs >= 20 Then
                ' With 20 or more MDI children nothing is created; OpenEstimate enforces the same
                ' limit when opening files.
                msgbox(String.Format(My.Resources.MDI_Msg_MoreThan20Estimates, vbCrLf & vbCrLf),
                           MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Return Nothing
            End If

            Dim SelectResult As frmEstimateSelect.SelectResult
            Dim FileName As String = ""
            Dim FormNewEstimate As frmEstimate
            Dim NewEstimate As QDAPI.Estimate
            ' When the caller is neither the management side nor ProMo, and the common settings
            ' ask to open a management file with a non-empty name, the request goes to the
            ' management executable in the startup folder instead of creating an estimate. This
            ' branch always returns Nothing, whether the executable was started or could not be
            ' found.
            If (Not FromMgt And Not FromProMo) And myAPI.CommonSettings.OpenManagementCommon And myAPI.CommonSettings.NameManagementCommon <> "" Then

                Dim ProgrammName As String = Application.StartupPath & "\QDV7 Management.exe"
                If File.Exists(ProgrammName) Then
                    Dim mystartinfo As ProcessStartInfo
                    Dim myargumet As Object
                    mystartinfo = New ProcessStartInfo
                    mystartinfo.FileName = ProgrammName
                    ' The configured management file name is passed in quotes together with a
                    ' FromQDV flag; String.Format writes the Boolean as True.
                    myargumet = String.Format("\Filename=""{0}"" \FromQDV=""{1}""",
                                              myAPI.CommonSettings.NameManagementCommon, True)
                    mystartinfo.Arguments = myargumet
                    mystartinfo.WindowStyle = ProcessWindowStyle.Maximized
                    Process.Start(mystartinfo)

                Else
                    MsgBox(My.Resources.CannotFindManagementModule, vbInformation, My.Resources.General_Load)

                End If
                Return Nothing
            End If

            'MasterFile is if you want to specify a master file to start with as a template
            If MasterFile = "" Then
                ' Without an explicit master the template selector decides; Cancel ends creation
                ' with Nothing, and any other result is kept in SelectResult so only
                ' CreateNewEstimateFromMaster leads to copying a master below.
                SelectResult = MelneRia.EstimateUtility.SelectMasterTemplate(MyAPI.CommonSettings.ListOfMasterEstimates, FromProMo, MasterFile)
                If SelectResult = MelneRia.frmEstimateSelect.SelectResult.Cancel Then
                    Return Nothing
                End If
            Else
                ' A supplied master file always means copying that file rather than creating a
                ' blank estimate.
                SelectResult = MelneRia.frmEstimateSelect.SelectResult.CreateNewEstimateFromMaster
            End If

            FileName = ""
            ' A target is taken from the arguments only when both parts are given; a folder
            ' without a file name leaves FileName empty and falls through to the dialog or
            ' temp-file logic, where the folder still serves as the dialog's start folder.
            If DestinationPath <> "" And DestinationFile <> "" Then
                FileName = Path.Combine(DestinationPath, DestinationFile)
            End If
            If FileName = "" Then

                ' The save dialog is shown for management or ProMo callers or when settings ask
                ' for a name; otherwise the estimate goes to a temp file. The added .xlsx filter
                ' entry lets the same dialog create a native workbook instead of an estimate.
                If FromMgt Or FromProMo = True Or Settings.PromptForName Then
                    Dim SaveAs As SaveFileDialog
                    Dim Filter As String
                    Dim Result As DialogResult
                    SaveAs = New SaveFileDialog
                    SaveAs.Title = My.Resources.MDI_CreateEstimate
                    Filter = My.Resources.EstimateSettings_Dlg_Filter1
                    Filter = Filter & "|" & My.Resources.ExcelWorkbook & " (*.xlsx)|*.xlsx"
                    SaveAs.Filter = Filter
                    SaveAs.CheckPathExists = True
                    If DestinationPath <> "" Then
                        SaveAs.InitialDirectory = DestinationPath
                    ElseIf Settings.DirEstimates <> "" Then
                        SaveAs.InitialDirectory = Settings.DirEstimates
                    End If
                    If DestinationFile <> "" Then
                        SaveAs.FileName = DestinationFile
                    End If
                    Result = SaveAs.ShowDialog()
                    ' Only management callers stop on a non-OK result here; for other callers the
                    ' checks below decide, and an empty file name returns Nothing.
                    If FromMgt = True Then
                        If Not Result = DialogResult.OK Then
                            Return Nothing
                        End If
                    End If
                    'Check that the file is not already open
                    Dim ExistingForm As Form
                    ' Rejects a target already shown in an open estimate window, comparing full
                    ' paths case-insensitively; the master branch below deletes and overwrites the
                    ' target file.
                    For Each ExistingForm In MDIChildHandler.GetChilds
                        If TypeOf ExistingForm Is frmEstimate Then
                            If DirectCast(ExistingForm, frmEstimate).MatchingEstimate.FullPathOnDisk.ToLower = SaveAs.FileName.ToLower Then
                                msgbox(String.Format(My.Resources.FileAlreadyInUse, SaveAs.FileName),
                                           MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                Return Nothing
                            End If
                        End If
                    Next
                    If SaveAs.FileName = "" Then
                        Return Nothing
                    End If
                    FileName = SaveAs.FileName
                Else
                    ' Temp file name from the API with the qdv extension and the QDVtemp_ prefix;
                    ' an empty result aborts creation.
                    FileName = MyAPI.GetQdvTempFileName("qdv", "QDVtemp_")

                    If FileName = "" Then
                        Return Nothing
                    End If
                End If
            End If
            ' An .xlsx target opens a native workbook window instead of an estimate; Nothing is
            ' returned although a window was shown, because no estimate window exists.
            If FileName.EndsWith(".xlsx") Then
                Dim ChildForm As New frmNativeWorkbook(mainform, FileName)
                ChildForm.Text = FileName
                MDIChildHandler.AddForm(ChildForm, True)
                ChildForm.Show()
                Return Nothing
            End If


            ' Master branch: any existing target is deleted, the master is copied over it, and a
            ' read-only attribute carried over from the master is cleared, ignoring failures of
            ' that step. The copy is then opened like any other file, so it passes the usual open
            ' checks and profile selection.
            If SelectResult = MelneRia.frmEstimateSelect.SelectResult.CreateNewEstimateFromMaster Then
                If File.Exists(FileName) Then
                    File.Delete(FileName)
                End If
                File.Copy(MasterFile, FileName)
                Try
                    Dim fileInfo As New FileInfo(FileName)
                    If fileInfo.IsReadOnly Then
                        fileInfo.IsReadOnly = False
                    End If
                Catch ex As Exception

                End Try
                FormNewEstimate = OpenFile(FileName)
                If FormNewEstimate IsNot Nothing Then
                    NewEstimate = FormNewEstimate.MatchingEstimate
                Else
                    Return Nothing
                End If
            Else
                ' Blank branch: the database file is created, recorded as a recent document, then
                ' opened; the waiting bar label changes between the two stages.
                _waitBar.StartProcess(My.Resources.CreateNewEstimate & " " & Path.GetFileName(FileName), 100, True)
                MyAPI.CreateEstimate(FileName, True)
                myAPI.Mainform.AddRecentDocument(FileName, Nothing)

                _waitBar.StartProcess(My.Resources.OpenEstimate & " " & Path.GetFileName(FileName), 100, True)
                NewEstimate = MyAPI.OpenEstimate(FileName, 2, False)
                ' Transactions are managed by this caller, which is why LocalizeEstimate below
                ' runs inside an explicit begin, commit and rollback.
                NewEstimate.TransactionsAreManagedOutside = True
                Dim toinsert = If(myAPI.CommonSettings.DefaultQtyIs1, 1, 0)
                Dim cmd As SQLite.SQLiteCommand = New SQLite.SQLiteCommand("Update Minutes Set Quantity = " & toinsert & " Where LineNumber <> 0", NewEstimate.EstimateConnection)
                cmd.ExecuteNonQuery()
                ' Profile selection may show a password dialog; without a profile the new estimate
                ' is closed and Nothing returned, while the created file stays on disk.
                Dim UserProFile As QDAPI.UserProfile = SelectUserProfile(NewEstimate, False, True)
                If UserProFile Is Nothing Then
                    NewEstimate.CloseEstimate()
                    Return Nothing
                End If

                ' Fewer than 50 default column settings stops creation, closes the estimate and
                ' returns Nothing.
                If DefaultColumnsSettings.Count < 50 Then
                    msgbox("Info for developement: DefaultColumnsettings count is only " & DefaultColumnsSettings.Count, MsgBoxStyle.Exclamation)
                    NewEstimate.CloseEstimate()
                    Return Nothing
                End If

                ' Localization runs in one transaction named clEstimateHandler1; on failure it is
                ' rolled back, reported and the estimate closed, so no partly localized estimate
                ' gets a window.
                NewEstimate.BeginTransaction("clEstimateHandler1", False)
                Try
                    NewEstimate.LocalizeEstimate()
                    NewEstimate.CommitTransaction(False)
                Catch ex As Exception
                    NewEstimate.RollbackTransaction()
                    MyError(ex)
                    NewEstimate.CloseEstimate()
                    Return Nothing
                End Try

                ' For the Artichaut license version two subcontracting sets of fields are added,
                ' one on MATERIAL and one on WORKFORCE.
                If MyAPI.Mainform.Version = LorsaTro.Common.LicenseVersion.QDV7Versions.Artichaut Then
                    NewEstimate.SetOfFieldAdd("SUBCONTRACTINGMT", "SUBCONTRACTINGMT", "SUBCONTRACTINGMT", "MATERIAL")
                    NewEstimate.SetOfFieldAdd("SUBCONTRACTINGWF", "SUBCONTRACTINGWF", "SUBCONTRACTINGWF", "WORKFORCE")
                End If

                _waitBar.StartProcess(My.Resources.InitializeEstimate, 100, True)
                Dim EstimateForm As Form = Mainform

                ' The steps run in this order: global options are written to the database, the
                ' form is registered with the MDI handler, built from scratch, loaded and shown,
                ' and the estimate is saved last so the new file holds the initialized state.
                FormNewEstimate = New frmEstimate(MyAPI, EstimateForm, NewEstimate, UserProFile, Me)
                FormNewEstimate.Text = FileName
                FormNewEstimate.MdiParent = EstimateForm
                FormNewEstimate.InitializeGlobalOptionsInDbase()
                MDIChildHandler.AddForm(FormNewEstimate, True)
                FormNewEstimate.InitializeFromScratch()
                FormNewEstimate.FormLoad()
                FormNewEstimate.Show()
                FormNewEstimate.SaveEstimate()
            End If
            Return FormNewEstimate

        Catch ex As Exception
            MyError(ex)
            Return Nothing
        Finally
            _waitBar.StopAllProcesses()
        End Try

    End Function
    ''' <summary>
    ''' Runs before the Open dialog closes. CheckIfFileInUse is called with the chosen name; if the
    ''' name is then empty the close is cancelled and the dialog stays open, otherwise the name is
    ''' written back to the dialog.
    ''' </summary>
    Private Sub OpenFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim FileName As String
        Dim FileDialog As OpenFileDialog

        FileDialog = sender
        FileName = FileDialog.FileName

        If Not FileName = "" Then
            MyAPI.CheckIfFileInUse(FileName, False)
            If FileName = "" Then
                e.Cancel = True
            Else
                FileDialog.FileName = FileName
            End If
        End If
    End Sub

    ''' <summary>
    ''' Lets the user pick an estimate, article database or set database and hands it to OpenFile.
    ''' The FileOk check is attached only around ShowDialog and removed afterwards, and any error is
    ''' reported by MyError.
    ''' </summary>
    Private Sub Open_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        'Handle the Open command event and open a new window.

        Try
            Dim LoadEstimate As OpenFileDialog
            Dim FileName As String = ""
            Dim Filter As String

            LoadEstimate = New OpenFileDialog
            LoadEstimate.Title = My.Resources.MDI_OpenEstimate
            Filter = My.Resources.EstimateSettings_Dlg_Filter1
            Filter = Filter & "|" & My.Resources.Filter_ArticleDatabases
            Filter = Filter & "|" & My.Resources.Filter_SetDatabases
            LoadEstimate.Filter = Filter
            If Settings.DirEstimates <> "" Then
                LoadEstimate.InitialDirectory = Settings.DirEstimates
            End If
            ' The recent place stored by RecentPlaces_Executed takes precedence over the default
            ' estimate folder.
            If Not String.IsNullOrEmpty(_initialDirectory) Then
                'Overrule the common read file path
                LoadEstimate.InitialDirectory = _initialDirectory
            End If
            LoadEstimate.CheckFileExists = True
            AddHandler LoadEstimate.FileOk, AddressOf OpenFileDialog1_FileOk
            LoadEstimate.ShowDialog()
            RemoveHandler LoadEstimate.FileOk, AddressOf OpenFileDialog1_FileOk
            ' A cancelled dialog leaves FileName empty.
            If LoadEstimate.FileName = "" Then
                'Do not show anything, as this is a user action.
                Return
            End If
            ' Read-only .grp and .qdb files are refused here; estimate files are not checked this
            ' way.
            If LoadEstimate.FileName.ToLower.EndsWith(".grp") Or LoadEstimate.FileName.ToLower.EndsWith(".qdb") Then
                If (File.GetAttributes(LoadEstimate.FileName) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                    msgbox(My.Resources.FileIsReadonly, MsgBoxStyle.Exclamation,
                               My.Resources.General_Warning)
                    Return
                End If
            End If

            FileName = LoadEstimate.FileName

            OpenFile(FileName)

        Catch ex As Exception
            MyError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the profile to open the estimate with, or Nothing when the user cancels. With no
    ''' profile rows, or exactly one row whose decrypted password is empty, the Admin profile is
    ''' chosen without prompting; every other case is resolved through frmEnterPassword. Being
    ''' Shared, it is called by CreateNewEstimate and OpenEstimate without needing the handler
    ''' instance.
    ''' </summary>
    Friend Shared Function SelectUserProfile(ByVal Estimate As QDAPI.Estimate, ByVal ForcePasswordPrompting As Boolean, ByVal OnOpeningEstimate As Boolean) As QDAPI.UserProfile
        Dim SelectedProfile As QDAPI.UserProfile
        Dim UserProfileCmd As SQLite.SQLiteCommand = New SQLite.SQLiteCommand("Select count(*) from UserProfileNames", Estimate.EstimateConnection)
        Dim ProfilesExistCount As Integer = UserProfileCmd.ExecuteScalar()

        Dim ProfileId As String = ""
        'Special case if:
        ' There is no Admin defined
        ' OR
        ' There are only 1 Profile defined and its password was defined to "" : in this case automatically select to Admin profile
        Select Case ProfilesExistCount
            ' No rows at all, as in a fresh estimate, goes straight to Admin.
            Case 0
                ProfileId = "Admin"
            ' The single Password is read without a filter, so whatever that one profile is
            ' called, an empty password selects the Admin id; a non-empty one leaves ProfileId
            ' empty and the dialog path below takes over.
            Case 1
                Dim AdminPassword As String
                UserProfileCmd.CommandText = "Select Password from UserProfileNames"
                AdminPassword = LorsaTro.Common.Crypto.DecryptData(UserProfileCmd.ExecuteScalar)
                If AdminPassword = "" Then
                    ProfileId = "Admin"
                End If
        End Select

        If ProfileId <> "" Then
            ' An Admin profile with an empty full name gets the localized admin label.
            SelectedProfile = New QDAPI.UserProfile(ProfileId, Estimate, True)
            If SelectedProfile.FullName = "" Then
                SelectedProfile.FullName = My.Resources.Profile_Admin
            End If
        Else

            If QDAPI.clGuiWrapper.MainWaitingBar IsNot Nothing Then
                QDAPI.clGuiWrapper.MainWaitingBar.StopAllProcesses()
            End If
            'Else use the Windows User name of the current user
            Dim SelectProfilerDlg As frmEnterPassword = New frmEnterPassword(Estimate, ForcePasswordPrompting, OnOpeningEstimate, False)
            Dim SelectedProfileDlgResult As System.Windows.Forms.DialogResult
            SelectedProfileDlgResult = System.Windows.Forms.DialogResult.OK
            Dim Password As String
            ProfileId = SelectProfilerDlg.ProfileID
            Password = ""
            If ProfileId = "{CANCELLED}" Then
                SelectProfilerDlg.Dispose()
                SelectedProfile = Nothing
            Else
                If ProfileId = "" Then
                    'Windows Domain profile has not been found
                    SelectedProfileDlgResult = SelectProfilerDlg.ShowDialog()
                    ProfileId = SelectProfilerDlg.ProfileID
                    Password = SelectProfilerDlg.StorePassWord
                End If
                SelectProfilerDlg.Dispose()
                ' The result stays OK when the dialog was never shown, so an id resolved at
                ' construction always yields a profile; a shown dialog must return OK.
                If (SelectedProfileDlgResult = System.Windows.Forms.DialogResult.OK) Then
                    'Optins are related to a profile
                    SelectedProfile = New QDAPI.UserProfile(ProfileId, Estimate, True, Password)
                Else
                    SelectedProfile = Nothing
                End If
            End If
        End If
        Return SelectedProfile
    End Function

    ''' <summary>
    ''' Returns whether admin access is granted. No profiles grants it; otherwise the Admin row's
    ''' decrypted password decides: empty grants it, else frmEnterPassword is built in admin mode
    ''' and its ProfileID read: {CANCELLED} denies, a non-empty id grants without prompting, and an
    ''' empty id shows frmPassword, where Cancel denies.
    ''' </summary>
    Friend Function EnterAdminProfileID(ByVal Estimate As QDAPI.Estimate) As Boolean
        Dim UserProfileCmd As SQLite.SQLiteCommand = New SQLite.SQLiteCommand("Select count(*) from UserProfileNames", Estimate.EstimateConnection)
        Dim ProfilesExistCount As Integer = UserProfileCmd.ExecuteScalar()
        Dim result As String = False
        'Special case if:
        ' There is no Admin defined
        ' OR
        ' There are only 1 Profile defined and its password was defined to "" : in this case automatically select to Admin profile
        If ProfilesExistCount = 0 Then
            result = True
        Else
            Dim AdminPassword As String

            UserProfileCmd.CommandText = "Select Password from UserProfileNames Where ProfileId = 'Admin'"
            AdminPassword = LorsaTro.Common.Crypto.DecryptData(UserProfileCmd.ExecuteScalar)
            result = True
            If AdminPassword <> "" Then
                'Else use the Windows User name of the current user
                Dim SelectProfilerDlg As frmEnterPassword = New frmEnterPassword(Estimate, False, False, True)
                Dim ProfileId As String = SelectProfilerDlg.ProfileID
                SelectProfilerDlg.Dispose()
                If ProfileId = "{CANCELLED}" Then
                    result = False
                ElseIf ProfileId = "" Then
                    Dim frm As New frmPassword(AdminPassword)
                    frm.lblPassword.Text = My.Resources.AdministratorPassword
                    If frm.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                        result = False
                    End If
                End If
            End If
        End If
        Return result
    End Function


    ''' <summary>
    ''' Opens an estimate file and returns its MDI window, or Nothing. With ProgressStatement above
    ''' 0 it first copies CurrentEstimate to a temp file and opens that copy with the current
    ''' password, so CurrentEstimate must then be set. After the API open come the consistency
    ''' check, profile selection, PM-link check and the On_Open_Estimate user event before the
    ''' window is built; the final Finally stops the waiting bar.
    ''' </summary>
    Public Function OpenEstimate(ByVal FileName As String, Optional CurrentEstimate As QDAPI.Estimate = Nothing, Optional ProgressStatement As Integer = 0) As frmEstimate
        Dim NewEstimate As QDAPI.Estimate
        'Open the estimate
        Dim Password As String
        Dim UserProFile As QDAPI.UserProfile
        Dim RecordEstimate As Boolean = False

        ' Debug levels 4 and 5 time the open: each milestone appends the elapsed milliseconds,
        ' padded to five digits such as 00342, to StoredDebugInfo, which is written to
        ' QDV_Dump.txt in the temp folder and opened at the end.
        If MyAPI.DebugNr = 4 Or MyAPI.DebugNr = 5 Then
            MyAPI.StopWatch = New Stopwatch()
            MyAPI.StopWatch.Start()
            MyAPI.StoredDebugInfo = New List(Of String)
            MyAPI.StoredDebugInfo.Add("FileName: " & FileName & "  DebugNr: " & MyAPI.DebugNr & "   DateTime: " & Now.ToString & vbCrLf)
            MyAPI.StoredDebugInfo.Add(Format(MyAPI.StopWatch.ElapsedMilliseconds, "00000") & "  Start Open Estimate")
        End If
        ' When the given name differs from the full path the file system reports, e.g. a relative
        ' name, the user is told and the full path is used from here on.
        If File.Exists(FileName) Then
            Dim FoundFileName As FileInfo
            FoundFileName = New FileInfo(FileName)
            If Not FileName = FoundFileName.FullName Then
                msgbox(String.Format(My.Resources.FileNameIs, FileName), MsgBoxStyle.Exclamation)
                FileName = FoundFileName.FullName
            End If
        End If

        If mdichildhandler.Childs >= 20 Then
            msgbox(String.Format(My.Resources.MDI_Msg_MoreThan20Estimates, vbCrLf & vbCrLf),
                       MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            Return Nothing
        End If
        Password = ""

        ' The copy is named after the original with {Version X}.qdv in the temp folder, where X is
        ' GetColumnAsLetters(ProgressStatement - 1); a window already showing that copy blocks the
        ' open.
        If ProgressStatement > 0 Then
            Dim temppath As String = System.IO.Path.GetTempPath
            Dim version As String = QDAPI.Common.GetColumnAsLetters(ProgressStatement - 1)
            Dim copyFileName As String = temppath & IO.Path.GetFileNameWithoutExtension(FileName) & " {Version " _
                                  & version & "}.qdv"
            Dim childForms As List(Of Form) = MelneRia.MDIChildHandler.GetChilds
            For Each Child As Form In childForms
                If TypeOf Child Is frmEstimate Then
                    If DirectCast(Child, frmEstimate).MatchingEstimate.FullPathOnDisk.ToLower = copyFileName.ToLower Then
                        msgbox(String.Format(My.Resources.FileAlreadyInUse, copyFileName),
                                   MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Return Nothing
                    End If
                End If
            Next

            'Make a copy of this version
            CurrentEstimate.CopyEstimate(copyFileName)
            FileName = copyFileName
            Password = CurrentEstimate.PassWord
        End If

        ' Becomes True when the user accepts the cached version or when the estimate must reindex;
        ' it is stored in mustrecord at the end.
        Dim recover As Boolean = False

        Try
            ' First attempt passes open mode 2 with the progress statement and the password, which
            ' is empty unless a progress copy is opened; the QDAPIException cases below retry with
            ' another mode or give up.
            NewEstimate = MyAPI.OpenEstimate(FileName, 2, RecordEstimate, ProgressStatement, Password)
            NewEstimate.TransactionsAreManagedOutside = True
        Catch ex As QDAPI.QDAPIException
            ' For error 30031 the user chooses: Yes reopens with mode 0 and marks the estimate as
            ' recovered, No reopens with mode 1; a failure of either retry is reported and returns
            ' Nothing.
            If ex.ContainsErrorNumber(30031) Then
                Try
                    If _waitBar IsNot Nothing Then
                        _waitBar.StopAllProcesses()
                    End If
                    If MsgBox(My.Resources.MoreRecentVersionInCache, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                        NewEstimate = MyAPI.OpenEstimate(FileName, 0, RecordEstimate)
                        recover = True
                    Else
                        NewEstimate = MyAPI.OpenEstimate(FileName, 1, RecordEstimate)
                    End If
                    NewEstimate.TransactionsAreManagedOutside = True
                Catch ex1 As Exception
                    NewEstimate = Nothing
                    MyError(ex1)
                    Return Nothing
                End Try
            ElseIf ex.ContainsErrorNumber(30095) Then
                ' 30095 shows an already-opened warning, 30111 and 30212 return without any
                ' message, and every other code is reported; all of them stop the waiting bar and
                ' return Nothing.
                If _waitBar IsNot Nothing Then
                    _waitBar.StopAllProcesses()
                End If
                msgbox(String.Format(My.Resources.EstimateAlreadyOpened, FileName), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                NewEstimate = Nothing
                Return Nothing
            ElseIf ex.ContainsErrorNumber(30111) OrElse ex.ContainsErrorNumber(30212) Then
                'Do not trace , this is handled at main level
                If _waitBar IsNot Nothing Then
                    _waitBar.StopAllProcesses()
                End If
                NewEstimate = Nothing
                Return Nothing
            Else
                If _waitBar IsNot Nothing Then
                    _waitBar.StopAllProcesses()
                End If
                MyError(ex)
                NewEstimate = Nothing
                Return Nothing
            End If
        Catch ex As Exception
            If _waitBar IsNot Nothing Then
                _waitBar.StopAllProcesses()
            End If
            MyError(ex)
            NewEstimate = Nothing
            Return Nothing

        End Try

        'Add the new Estimate, and clean it up
        If NewEstimate IsNot Nothing AndAlso ProgressStatement > 0 Then
            'Add the environment. This is a workaround: this data is lost to the development process, but it would be good to retrieve of course. We just add it from the previous version
            Dim attributeList = NewEstimate.GetAllColumnsFromTable("Environ")
            ' Copies the base Environ row (statement 0) to this progress statement: the column
            ' list doubles as the SELECT list with the ProgressStatementItBelongs name replaced by
            ' the number, so for statement 3 the copied row carries 3 there. INSERT OR IGNORE
            ' keeps a row that already exists.
            Dim valueList = attributeList.Replace("ProgressStatementItBelongs", ProgressStatement.ToString)
            Dim ecmd = New SQlite.SQLiteCommand("", NewEstimate.EstimateConnection)
            SQLiteExecNonQuery("INSERT OR IGNORE INTO Environ (" & attributeList & ") SELECT " & valueList & " FROM Environ Where ProgressStatementItBelongs = 0", ecmd)
            ecmd.Dispose()
        End If


        Try
            If MyAPI.DebugNr = 4 Or MyAPI.DebugNr = 5 Then
                MyAPI.StoredDebugInfo.Add(Format(MyAPI.StopWatch.ElapsedMilliseconds, "00000") & "  Before Consistency check")
            End If
            ' ConsistencyCheck reports its own errors, so opening continues even when it fails.
            ConsistencyCheck(NewEstimate)

            Dim ProfileID As String = Nothing
            Try
                ' The profile id saved in the SYS_ProfileID global variable is remembered; a
                ' missing row or a read error leaves it Nothing, which later forces a full
                ' initialization.
                Dim gv As DataRow = NewEstimate.GlobalVars.Rows.Find("SYS_ProfileID")
                If gv IsNot Nothing Then
                    ProfileID = gv.Item("StringValue")
                End If
            Catch ex As Exception

            End Try

            UserProFile = SelectUserProfile(NewEstimate, False, True)
            If UserProFile Is Nothing Then
                NewEstimate.CloseEstimate()
                Return Nothing
            End If

            ' The bar is restarted only when no operation is running, since profile selection may
            ' have stopped it.
            If _waitBar IsNot Nothing AndAlso _waitBar.OperationName = "" Then
                _waitBar.StartProcess(My.Resources.OpeningEstimate & " " & Path.GetFileName(FileName), 100, True)
            End If
            Dim WbTotal As AlroNia.EstimateCalculation = New AlroNia.EstimateCalculation(NewEstimate)
            WbTotal.EstimateProperlyLinkedToPM()

            ' When the PM check leaves the estimate disconnected, the profile is rebuilt against
            ' it, keeping its id and stored password.
            If NewEstimate.DisconnectedFromPM = True Then
                UserProFile = New QDAPI.UserProfile(UserProFile.ProfileID, NewEstimate, True, UserProFile.StoreThisPassword)
            End If


            Dim FormNewEstimate As Form = Mainform

            Dim ChildForm As New frmEstimate(MyAPI, FormNewEstimate, NewEstimate, UserProFile, Me)
            ChildForm.Text = FileName

            ChildForm.MdiParent = FormNewEstimate
            Try
                ' A True return from the On_Open_Estimate user event vetoes the open: the window
                ' is disposed and the estimate closed. An exception in the event only shows a
                ' warning and the open goes on.
                If ChildForm.FireUserEvent("On_Open_Estimate") = True Then
                    ChildForm.Dispose()
                    NewEstimate.CloseEstimate()
                    Return Nothing

                End If
            Catch ex As Exception
                msgbox(My.Resources.OnOpenEstimateFailed, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            End Try

            MDIChildHandler.AddForm(ChildForm, True)

            If MyAPI.DebugNr = 4 Or MyAPI.DebugNr = 5 Then
                MyAPI.StoredDebugInfo.Add(Format(MyAPI.StopWatch.ElapsedMilliseconds, "00000") & "  Before Initialize frmestimate")
            End If
            If NewEstimate.MustReindex Then
                recover = True
            End If

            ' A full reinitialization is requested when the estimate must reindex, when it is a
            ' progress copy, or when the profile differs from the saved SYS_ProfileID; e.g. an
            ' estimate last saved under Admin and opened under another profile is rebuilt from
            ' scratch.
            Dim doinit As Boolean = NewEstimate.MustReindex
            If ProgressStatement > 0 Then
                doinit = True
            End If
            If ProfileID Is Nothing OrElse ProfileID <> UserProFile.ProfileID Then
                doinit = True
            End If

            ChildForm.InitializeFromScratch(doinit)
            If MyAPI.DebugNr = 4 Or MyAPI.DebugNr = 5 Then
                MyAPI.StoredDebugInfo.Add(Format(MyAPI.StopWatch.ElapsedMilliseconds, "00000") & "  Before show frmestimate")
            End If
            ChildForm.FormLoad()
            ChildForm.Show()

            ' Paths containing \qdvtempfilesmain\ are kept out of the recent documents list.
            If Not FileName.ToLower.Contains("\qdvtempfilesmain\") Then
                myAPI.Mainform.AddRecentDocument(FileName, Nothing)
            End If
            If MyAPI.DebugNr = 4 Or MyAPI.DebugNr = 5 Then
                MyAPI.StoredDebugInfo.Add(Format(MyAPI.StopWatch.ElapsedMilliseconds, "00000") & "  After open estimate")
                Dim newpath As String = Path.GetTempPath
                newpath += "QDV_Dump.txt"
                If File.Exists(newpath) Then
                    File.Delete(newpath)
                End If
                Using sw As StreamWriter = New StreamWriter(newpath)
                    For Each line In MyAPI.StoredDebugInfo
                        sw.Write(line & vbCrLf)
                    Next
                End Using
                Process.Start(newpath)
            End If
            ' mustrecord is set just before On_After_Estimate_Opened fires.
            NewEstimate.mustrecord = recover
            ChildForm.FireUserEvent("On_After_Estimate_Opened")

            Return ChildForm
        Finally
            ' Runs on every exit from this block, including the early Nothing returns after
            ' profile selection or a vetoed open.
            _waitBar.StopAllProcesses()
        End Try

    End Function

    ''' <summary>
    ''' Walks the column definitions of all views and rewrites formulas that cannot stay: formula
    ''' columns and WBS-only variables lose any formula, and other computed fields whose formula
    ''' differs from the reference are reset to it. Each change is announced and saved with
    ''' SetColumnDefinition; an exception is reported and the remaining columns are skipped.
    ''' </summary>
    Private Sub ConsistencyCheck(ByVal NewEstimate As QDAPI.Estimate)
        Try
            'do A consistency Check In order to make sure the formulas in the estimate are the same as in the definition of the template
            'If you are correcting a formula in the dabatase template, then all formulas in all estimates must be updated
            Dim ecd As Dictionary(Of String, QDAPI.ColumnDefiner) = NewEstimate.GetColumnDefinitionMap(QDAPI.Common.COLUMNDEFFINITION_FOR_ALL_VIEWS, False)
            For Each csd As QDAPI.ColumnDefiner In ecd.Values
                Dim fcd As QDAPI.ColumnDefiner = csd
                ' fcd starts as the same definer as csd and is handed to FindReferenceField; the
                ' third branch compares csd against fcd's SetOfFields and Formula, and runs only
                ' when the returned name is not empty.
                Dim LastLevelSetOfField As String = FindReferenceField(fcd)

                'Remove the formulas for Formula columns. Formulas were possible in this earlier version , but lead to major issues through the triggers.
                If csd.FromWhichTable = QDAPI.FromWhichTableEnum.FORMULA_COLUMN And csd.Formula <> "" Then
                    msgbox("The estimate contains a formula '" & csd.Formula & "' for return field '" & csd.ColumnId & "'. This was only possible due to a bug in previous versions, but is not longer possible now." & vbCrLf &
                            "The formula will be removed.", MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    csd.Formula = ""
                    NewEstimate.SetColumnDefinition(QDAPI.Common.COLUMNDEFFINITION_FOR_ALL_VIEWS, csd, True)
                ElseIf csd.FromWhichTable = QDAPI.FromWhichTableEnum.WBS_ONLY_VARIABLE And csd.Formula <> "" Then
                    msgbox("The estimate contains a formula '" & csd.Formula & "' for WBS only field '" & csd.ColumnId & "'. This was only possible due to a bug in previous versions, but is not longer possible now." & vbCrLf &
                           "The formula will be removed.", MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    csd.Formula = ""
                    NewEstimate.SetColumnDefinition(QDAPI.Common.COLUMNDEFFINITION_FOR_ALL_VIEWS, csd, True)
                ElseIf LastLevelSetOfField <> "" AndAlso fcd.AllowEntry <> 1 AndAlso
                    Not (fcd.ColumnId = "Quantity" Or fcd.ColumnId = "LineColor" Or
                    fcd.ColumnId = "ForcedSellingPricePerUnit" Or fcd.ColumnId = "CurrencyOfForcedPrice" Or fcd.ColumnId = "TakeForcedSellingPrice") Then

                    ' The reference formula gets the estimate's own set-of-fields prefix: with
                    ' reference MT and estimate MT2 each [MT becomes [MT2. Fields allowing entry,
                    ' the five listed user columns, selection fields and rich text are never
                    ' rewritten.
                    Dim CorrectedFormula As String = ""
                    If fcd.SetOfFields = "" Then
                        CorrectedFormula = fcd.Formula
                    Else
                        CorrectedFormula = fcd.Formula.Replace("[" & fcd.SetOfFields, "[" & csd.SetOfFields)
                    End If
                    If CorrectedFormula <> csd.Formula AndAlso
                               csd.FromWhichTable <> QDAPI.FromWhichTableEnum.SELECTION_FIELD AndAlso csd.FromWhichTable <> QDAPI.FromWhichTableEnum.RICH_TEXT Then
                        msgbox("The estimate contains a formula '" & csd.Formula & "' for field '" & csd.ColumnId & "' which is different from the default template. This was only possible due to a bug in previous versions, but is not longer possible now." & vbCrLf &
                            "The estimate will be automatically corrected to the proper default formula.  You need to check and adapt your calculation model!", MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        csd.Formula = CorrectedFormula
                        NewEstimate.SetColumnDefinition(QDAPI.Common.COLUMNDEFFINITION_FOR_ALL_VIEWS, csd, True)
                    End If
                End If
            Next
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Unregisters an estimate window from the MDI child list.
    ''' </summary>
    Friend Sub RemoveEstimate(ByVal frmestimate As frmEstimate)
        MDIChildHandler.RemoveForm(frmestimate)
    End Sub
    ''' <summary>
    ''' Points the estimate of every open estimate window at the given buffer file; other kinds of
    ''' child windows are skipped.
    ''' </summary>
    Friend Sub AssignBuffer(ByVal bufferFile As String)
        Dim itm As Form
        For Each itm In MDIChildHandler.GetChilds
            If TypeOf itm Is frmEstimate Then
                CType(itm, frmEstimate).MatchingEstimate.AssignBuffer(bufferFile)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Upgrades each .glo file in the user path and the buffer file. Two settings strings hold
    ''' name|version pairs: GlossaryVersions with integers and GlossaryVersionsFull with decimals,
    ''' and the decimal one decides what gets upgraded. Files recorded as newer than the API are
    ''' renamed to backups after the settings are saved, and a missing buffer file is recreated at
    ''' the end.
    ''' </summary>
    Public Sub UpgradeGlossaries()
        'Upgrade all glossaries to the new version.
        Dim BufferFile As String
        Dim GloBufferNames As String
        Dim IntAPIVersion As Integer
        Dim dirName As String

        'Scheck the content of the user path by selecting the file with '*.glo' inside.
        dirName = MyAPI.GetUserPath
        'Go trough all the glossaries that need to be upgraded by reading in the mainsetting
        'GloBufferNames contains all glossaries names, version numbers and progress statement into a string that looks like:
        'GlossaryName|AppVersion|ProgressStatement|       ex:
        ' Global-All.glo|0|                                                                          
        ' Luxembourg-all.glo|2                               '

        Dim myglo As Dictionary(Of String, Integer)
        ' Both maps start at version 0 for every file found plus the buffer file, so a file
        ' without a recorded version is always upgraded below.
        myglo = New Dictionary(Of String, Integer)
        Dim myglofull As Dictionary(Of String, Decimal)
        myglofull = New Dictionary(Of String, Decimal)
        Dim mydirList As IO.DirectoryInfo = New IO.DirectoryInfo(dirName)
        Dim mygloList As IO.FileInfo()
        mygloList = mydirList.GetFiles("*.glo")
        Dim indexitm As Integer
        Dim FileInfo As IO.FileInfo
        For indexitm = 0 To mygloList.Length - 1
            FileInfo = mygloList(indexitm)
            myglo.Add(FileInfo.Name, 0)
            myglofull.Add(FileInfo.Name, 0)
        Next
        BufferFile = MyAPI.GetBufferFileName
        Dim BufferName As String = IO.Path.GetFileName(BufferFile)
        myglo.Add(BufferName, 0)
        myglofull.Add(BufferName, 0)


        IntAPIVersion = GetAPIVersion()
        Dim IntAPIVersionFull As Decimal = GetFullAPIVersion()
        Dim GloUsed() As String

        Dim myMainSettings As QDAPI.QDVSettingsMain = Me.Settings
        GloBufferNames = myMainSettings.GlossaryVersions

        Dim GloBufferNamesFull As String
        GloBufferNamesFull = myMainSettings.GlossaryVersionsFull


        GloUsed = GloBufferNames.Split("|")
        Dim ListOfGlossaryToUpgrade As List(Of String)
        ListOfGlossaryToUpgrade = New List(Of String)
        ' Only an even number of pieces is parsed: A.glo|3|buffer.s3db|2 gives two pairs, while an
        ' empty string gives one piece and is skipped. Recorded versions are capped at the API
        ' version, and a file recorded above it is queued for renaming.
        If GloUsed.Length Mod 2 = 0 Then
            For z As Integer = 0 To GloUsed.Length - 2 Step 2
                If myglo.ContainsKey(GloUsed(z)) Then
                    myglo(GloUsed(z)) = Math.Min(CInt(GloUsed(z + 1)), IntAPIVersion)
                    If CInt(GloUsed(z + 1)) > IntAPIVersion Then
                        Dim gname As String
                        ' Names ending in glo resolve into the user path by plain concatenation,
                        ' so GetUserPath has to end with a separator; any other recorded name is
                        ' taken as the buffer file.
                        If GloUsed(z).EndsWith("glo") Then
                            gname = dirName & GloUsed(z)
                        Else
                            gname = BufferFile
                        End If
                        ListOfGlossaryToUpgrade.Add(gname)
                    End If
                End If
            Next
        End If

        Dim GloUsedFull() As String
        GloUsedFull = GloBufferNamesFull.Split("|")

        If GloUsedFull.Length Mod 2 = 0 Then
            For z As Integer = 0 To GloUsedFull.Length - 2 Step 2
                If myglofull.ContainsKey(GloUsedFull(z)) Then
                    ' Full versions are stored with a dot and switched to the local decimal
                    ' separator before CDec, e.g. 7.5 becomes 7,5 where the separator is a comma.
                    Dim fullVersion As String = GloUsedFull(z + 1).Replace(".", QDAPI.Common.DecimalSeparator)
                    myglofull(GloUsedFull(z)) = Math.Min(CDec(fullVersion), IntAPIVersionFull)
                End If
            Next
        End If
        'When the current date is bigger than the Latest date of the glossary vacuum, reset the vacuum date to zero in mainsettings
        Dim CurDate As Integer = Now.ToOADate
        ' OLE automation dates count days, so once more than 7 days have passed since
        ' LatestGlossaryVacuum, the buffer's recorded versions drop to 0, forcing it through the
        ' upgrade below, and the vacuum date moves to today.
        If CurDate > (myMainSettings.LatestGlossaryVacuum + 7) Then
            myglo(BufferName) = 0
            myglofull(BufferName) = 0
            myMainSettings.LatestGlossaryVacuum = CurDate
        End If


        ' Keys are copied to an array because the loop writes back into myglofull. A file is
        ' upgraded when the API full version exceeds its recorded one; success records both
        ' current versions, failure leaves them unchanged so the next run tries again.
        For Each glo In myglofull.Keys.ToArray
            If IntAPIVersionFull > myglofull(glo) Then
                Dim gname As String
                If glo.EndsWith("glo") Then
                    gname = dirName & glo
                Else
                    gname = BufferFile
                End If
                Try
                    If QDAPI.Common.UpgradeEstimateOrGlossary(gname) Then
                        myglo(glo) = IntAPIVersion
                        myglofull(glo) = IntAPIVersionFull
                    End If
                Catch ex As Exception
                    ' A buffer file that fails to upgrade is copied to a timestamped backup in its
                    ' folder and deleted, so the end of this method recreates it empty.
                    If gname.ToLower.EndsWith("buffer.s3db") Then
                        Try
                            Dim todayDate As String = Date.Now.ToString("dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)
                            Dim todaytime As String = todayDate & "-" & Date.Now.ToString("hh.mm.ss", System.Globalization.CultureInfo.InvariantCulture)
                            File.Copy(gname, Path.GetDirectoryName(gname) & "\buffer backup at " & todaytime & ".s3db")
                            File.Delete(gname)
                        Catch ex2 As Exception
                        End Try

                    End If
                    MsgBox(String.Format(My.Resources.NotPossibleToUpgradeFile, gname), MsgBoxStyle.Critical, My.Resources.General_Error)
                End Try
            End If

        Next
        ' Both settings strings are rebuilt from the maps as name|version pairs without a trailing
        ' separator and saved before the renames below.
        Dim newstring As String = ""
        For Each adic As String In myglo.Keys
            newstring += adic.ToString & "|" & myglo(adic).ToString & "|"
        Next
        newstring = newstring.TrimEnd("|")
        myMainSettings.GlossaryVersions = newstring

        newstring = ""
        For Each adic As String In myglofull.Keys
            'Note that in glo version,  .  is replaced in , although locally . is necessary otherwise double is not found in collection
            Dim shouldbeadouble As Decimal = myglofull(adic)
            Dim reformatteddoublewithlocal As String = shouldbeadouble.ToString.Replace(".", ".").Replace(",", ".")
            newstring += adic.ToString & "|" & (myglofull(adic)).ToString() & "|"
        Next
        newstring = newstring.TrimEnd("|")
        myMainSettings.GlossaryVersionsFull = newstring
        MyAPI.SaveQDVSettings(True)
        'if ther was a problem of upgrading, you need to rename the file
        For Each glofilename In ListOfGlossaryToUpgrade
            Try
                Dim todayDate As String = Date.Now.ToString("dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)
                Dim todaytime As String = todayDate & "-" & Date.Now.ToString("hh.mm.ss", System.Globalization.CultureInfo.InvariantCulture)
                Dim fname As String = IO.Path.GetFileName(glofilename)
                If fname.Contains("_backup_") Then
                    Dim indexincrement As Integer = fname.IndexOf("_backup_")
                    Dim filecore = fname.Substring(0, indexincrement)
                    My.Computer.FileSystem.RenameFile(glofilename, filecore & "_backup_" & todaytime & Path.GetExtension(glofilename))
                Else
                    My.Computer.FileSystem.RenameFile(glofilename, fname & "_backup_" & todaytime & Path.GetExtension(glofilename))
                End If
            Catch
            End Try

        Next
        'Maker sure Buffer file exists, recreate it when it is not the case.
        Dim NewBufferFile = MyAPI.GetBufferFileName
        ' A buffer deleted above or otherwise missing is recreated as an empty estimate; a failure
        ' becomes a QDAPIException numbered 30006 wrapping the cause.
        If Not File.Exists(NewBufferFile) Then
            Try
                MyAPI.CreateEstimate(NewBufferFile, True)
            Catch ex As Exception
                Throw New QDAPI.QDAPIException(30006, ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Delegates enabling and disabling of command items to MDIChildHandler.
    ''' </summary>
    Private Sub CommandManager_CommandDataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        'Handle the Execute command event and for the handled command, 
        'reflect the changes by enabling/disabling the corresponding menu items
        MelneRia.MDIChildHandler.CommandManager_CommandDataChanged(sender, e)
    End Sub
    ''' <summary>
    ''' Picks one estimate or database file and compacts it with Utility.CompactDatabase, confirming
    ''' only on success; the dialog is disposed by Using and the main waiting bar stopped in
    ''' Finally.
    ''' </summary>
    Private Sub CompactAnEstimateOrDatabase_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        'if the database is pen, compact it now
        Try

            Using OpenDbase As OpenFileDialog = New OpenFileDialog
                With OpenDbase
                    .Title = My.Resources.MDI_OpenEstimate
                    Dim Filter As String = My.Resources.EstimateSettings_Dlg_Filter1
                    Filter = Filter & "|" & My.Resources.Filter_ArticleDatabases
                    Filter = Filter & "|" & My.Resources.Filter_SetDatabases
                    .Filter = Filter
                    If Settings.DirEstimates <> "" Then
                        .InitialDirectory = Settings.DirEstimates
                    End If
                    If Not String.IsNullOrEmpty(_initialDirectory) Then
                        'Overrule the common read file path
                        .InitialDirectory = _initialDirectory
                    End If
                    .CheckFileExists = True
                    If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        If Utility.CompactDatabase(.FileName, MyAPI) Then
                            Elegant.Ui.MessageBox.Show(String.Format(My.Resources.DatabaseCompacted, .FileName),
                                                   "", Elegant.Ui.MessageBoxButtons.OK, Elegant.Ui.MessageBoxIcon.Information)
                        End If
                    End If
                End With
            End Using

        Catch ex As Exception
            MyError(ex)
        Finally
            MyAPI.MainWaitingBar.StopAllProcesses()
        End Try

    End Sub
    ''' <summary>
    ''' After a file is picked, frmRepairEstimate asks how to repair; only a result of Repair opens
    ''' the estimate with mode 1 and recording on, removes the WBS workbook and/or overhead sheet as
    ''' chosen, cleans up, saves and closes it. Any failure closes what was opened and shows a
    ''' cannot-open error.
    ''' </summary>
    Private Sub RepairAnEstimate_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        'Handle the repair command event and repair a curruptect file.

        Try
            Dim LoadEstimate As OpenFileDialog
            Dim result As DialogResult
            Dim FileName As String = ""
            Dim Filter As String

            LoadEstimate = New OpenFileDialog
            LoadEstimate.Title = My.Resources.MDI_RepairEstimate
            Filter = My.Resources.EstimateSettings_Dlg_Filter1
            LoadEstimate.Filter = Filter
            If Settings.DirEstimates <> "" Then
                LoadEstimate.InitialDirectory = Settings.DirEstimates
            End If
            LoadEstimate.CheckFileExists = True
            result = LoadEstimate.ShowDialog()
            If LoadEstimate.FileName = "" Then
                'Do not show anything, as this is a user action.
                Return
            End If

            Dim RepairEstimate As frmRepairEstimate
            RepairEstimate = New frmRepairEstimate
            RepairEstimate.ShowDialog()

            If RepairEstimate.result = "Repair" Then
                Dim clEs As QDAPI.Estimate = Nothing
                Try
                    clEs = MyAPI.OpenEstimate(LoadEstimate.FileName, 1, True, 0)
                    clEs.TransactionsAreManagedOutside = True

                    If RepairEstimate.RemoveBoq Then
                        clEs.RemoveWbsWorkbook()
                    End If
                    If RepairEstimate.RemoveOverhead Then
                        clEs.RemoveOverheadDatasheet()
                    End If
                    clEs.CleanUp(True)
                    clEs.SaveEstimate(, True)
                    clEs.CloseEstimate()
                Catch
                    If clEs IsNot Nothing Then
                        clEs.CloseEstimate()
                    End If
                    msgbox(My.Resources.MDI_Msg_EstimateCannotBeOpened, MsgBoxStyle.Critical,
                                My.Resources.General_Error)
                End Try
            End If
            RepairEstimate.Dispose()

        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the chosen .qdv or .qdx file only after a Yes confirmation; a delete failure is
    ''' reported by MyError.
    ''' </summary>
    Private Sub DeleteAnEstimate_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        'Handle the delete command event and Delete 

        Try
            Dim LoadEstimate As OpenFileDialog
            Dim result As DialogResult
            Dim FileName As String = ""
            Dim Filter As String

            LoadEstimate = New OpenFileDialog
            LoadEstimate.Title = My.Resources.MDI_DeleteEstimateOrDatabase
            LoadEstimate.Filter = My.Resources.MDI_QDVFiles & " (*.qdv;*.qdx)|*.qdv;*.qdx"
            If Settings.DirEstimates <> "" Then
                LoadEstimate.InitialDirectory = Settings.DirEstimates
            End If
            LoadEstimate.CheckFileExists = True
            result = LoadEstimate.ShowDialog()
            If LoadEstimate.FileName = "" Then
                'Do not show anything, as this is a user action.
                Return
            End If
            If MsgBox(String.Format(My.Resources.MDI_Msg_AreYouSureToDelete, LoadEstimate.FileName),
                      MsgBoxStyle.YesNo, My.Resources.General_Confirmation, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                Try
                    File.Delete(LoadEstimate.FileName)
                Catch ex As Exception
                    MyError(ex)
                End Try
            End If

        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Compresses every selected file with CompressEstimate, reading each file's password first; a
    ''' False result shows an error for that file and the loop continues. A cancelled dialog leaves
    ''' FileNames empty, so nothing runs.
    ''' </summary>
    Private Sub CompactAnEstimate_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

        Try
            Dim LoadEstimate As OpenFileDialog
            Dim result As DialogResult
            Dim FileName As String = ""
            Dim Filter As String
            LoadEstimate = New OpenFileDialog
            LoadEstimate.Title = My.Resources.MDI_CompressEstimate
            LoadEstimate.Filter = LoadEstimate.Filter & My.Resources.EstimateSettings_Dlg_Filter2
            LoadEstimate.Multiselect = True
            If Settings.DirEstimates <> "" Then
                LoadEstimate.InitialDirectory = Settings.DirEstimates
            End If
            LoadEstimate.CheckFileExists = True
            result = LoadEstimate.ShowDialog()

            For Each filename In LoadEstimate.FileNames
                If filename <> "" Then
                    If Not MyAPI.CompressEstimate(filename, GetPassWordFromEstimate(filename)) Then
                        msgbox(String.Format(My.Resources.MDI_Msg_CompressNotPossible, filename),
                           MsgBoxStyle.Critical, My.Resources.General_Error)
                    End If
                End If
            Next

        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the estimate-wide password option (empty Profile, label #PASSWORD# in any case) and
    ''' returns it decrypted; a read-only connection, no row or NULL gives an empty string. Finally
    ''' closes the connection on every path, including the early read-only return.
    ''' </summary>
    Private Function GetPassWordFromEstimate(filename)
        Dim connMgrDst As LorsaTro.Data.ConnectionManager = Nothing
        Dim PassWordcmd As SQLite.SQLiteCommand


        Try

            connMgrDst = QDAPI.Common.GetConnectionManager(filename, "")
            If connMgrDst.IsReadOnly Then
                Return ""
            End If
            PassWordcmd = New SQlite.SQLiteCommand("SELECT OptionText FROM GlobalOptions WHERE Profile = '' AND UPPER(OptionLabel) = '#PASSWORD#'",
                                                   CType(connMgrDst.Connection, SQlite.SQLiteConnection))
            Dim ObjValue As Object = PassWordcmd.ExecuteScalar()
            PassWordcmd.Dispose()
            If IsNothing(ObjValue) OrElse IsDBNull(ObjValue) Then
                Return ""
            End If

            Return Lorsatro.Common.crypto.DecryptData(ObjValue.ToString)

        Finally
            If Not connMgrDst Is Nothing Then
                connMgrDst.CloseConnection()
            End If
        End Try

    End Function
    ''' <summary>
    ''' Expands every selected file; an ExpandEstimate result of 1 is reported as not possible, any
    ''' other result is accepted.
    ''' </summary>
    Private Sub ExpandAnEstimate_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Dim LoadEstimate As OpenFileDialog
            Dim result As DialogResult
            Dim FileName As String = ""
            Dim Filter As String
            LoadEstimate = New OpenFileDialog
            LoadEstimate.Title = My.Resources.MDI_ExpandEstimate
            LoadEstimate.Filter = LoadEstimate.Filter & My.Resources.EstimateSettings_Dlg_Filter1
            LoadEstimate.Multiselect = True
            If Settings.DirEstimates <> "" Then
                LoadEstimate.InitialDirectory = Settings.DirEstimates
            End If
            LoadEstimate.CheckFileExists = True
            result = LoadEstimate.ShowDialog()

            For Each filename In LoadEstimate.FileNames
                If filename <> "" Then
                    Dim ecToExpand As String = ""
                    If myAPI.ExpandEstimate(filename, ecToExpand) = 1 Then
                        msgbox(String.Format(My.Resources.MDI_Msg_ExpandNotPossible, filename),
                           MsgBoxStyle.Critical, My.Resources.General_Error)
                    End If
                End If
            Next

        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub

    Private Sub PerformanceAndSafety_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub
    ''' <summary>
    ''' Shows the recovery dialog modally and disposes it.
    ''' </summary>
    Private Sub RecoverAnEstimate_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim frmrecover As frmRecoverEstimate
        frmrecover = New frmRecoverEstimate(MyAPI)
        frmrecover.ShowDialog()
        frmrecover.Dispose()
    End Sub
    ''' <summary>
    ''' Settings are saved after the dialog closes, whatever the user did in it.
    ''' </summary>
    Private Sub NewEstimateSettings_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim EstimateSettings As frmEstimateSettings


        EstimateSettings = New frmEstimateSettings(MyAPI, ActiveEstimate)
        EstimateSettings.ShowDialog()
        EstimateSettings.Dispose()
        MyAPI.SaveQDVSettings(True)
    End Sub
    ''' <summary>
    ''' Shows the estimate summary dialog modally and disposes it.
    ''' </summary>
    Private Sub SummarizeEstimates_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim SumEstimate As IxbeTec.frmSumEstimates
        SumEstimate = New IxbeTec.frmSumEstimates(MyAPI)
        SumEstimate.ShowDialog()
        SumEstimate.Dispose()
    End Sub
    ''' <summary>
    ''' Shows the performance tuning dialog modally and disposes it.
    ''' </summary>
    Private Sub PerformanceTuning_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim frmPerformance As frmPerformanceTuning


        frmPerformance = New frmPerformanceTuning(MyAPI)
        frmPerformance.ShowDialog()
        frmPerformance.Dispose()
    End Sub
    ''' <summary>
    ''' Only an OK result stores the new domain settings, saves them and disposes clActiveDirectory.
    ''' </summary>
    Private Sub DomainSettings_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Dim DomainSettingsDialoge As LorsaTro.Common.DomainSettingsDialog
            DomainSettingsDialoge = New LorsaTro.Common.DomainSettingsDialog(myAPI.CommonSettings.DomainSettings, False)
            If DomainSettingsDialoge.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                MyAPI.CommonSettings.DomainSettings = DomainSettingsDialoge.DomainSettings
                MyAPI.SaveQDVSettings(True)
                clActiveDirectory.Dispose()
            End If

        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Concatenates the error and log files of the three usages plus QDVErrors.txt from the temp
    ''' folder into one temp text file, each under a banner line with its path and skipping files
    ''' that do not exist, then opens it with the shell's default handler.
    ''' </summary>
    Private Sub OpenLogFiles_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim BatchFileName As String = Nothing
        Try
            Dim list = New List(Of String)()
            Dim usages() As QDAPI.Common.Usage = {QDAPI.Common.Usage.QDV, QDAPI.Common.Usage.Management, QDAPI.Common.Usage.SetDb}
            For Each usage1 As QDAPI.Common.Usage In usages
                list.Add(GetErrorFileName(usage1))
                list.Add(GetLogFileName(usage1))
            Next
            list.Add(System.IO.Path.GetTempPath() & "QDVErrors.txt")
            BatchFileName = LorsaTro.Common.CommonUtility.GetQdvTempFileName("txt", "QDVTempFiles", "QDVLog_", False)
            Using sw As StreamWriter = New StreamWriter(BatchFileName)
                For Each file1 In list
                    If File.Exists(file1) Then
                        sw.WriteLine($"*********   {file1}     *********")
                        sw.WriteLine(File.ReadAllText(file1))
                    End If
                Next
            End Using

            Process.Start(BatchFileName)
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub



    Private Sub DatabaseConvertor_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub


    Private Sub ReportGenerator_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)


    End Sub

    ''' <summary>
    ''' Builds the favorite list from the active estimate's FastOpenDbases text, mixed with the
    ''' user's own favorites when there are any. With one entry the frmFastAccess choice is used
    ''' without showing the dialog; with several the dialog must return OK. No active estimate, an
    ''' empty list or an error while building the list falls back to the full database dialog.
    ''' </summary>
    Private Sub OpenFavoriteDatabase_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        'Create a dialogue that returns a list of the database to open.

        'In a dialogue, an list of database is proposed

        If ActiveEstimate Is Nothing Then
            OpenAllDatabase(sender, e)
            Return
        End If
        Try
            Dim fullList As List(Of String) = FavoritesUtility.GetFavoriteDatabasesList(ActiveEstimate.GetInformationText(UCase("FastOpenDbases")))
            Dim MySetOptions = MyAPI.CommonSettings
            If MySetOptions.UserFavoriteDatabases.Count > 0 Then
                fullList = FavoritesUtility.GetMixedPreferentialList(fullList, MySetOptions.UserFavoriteDatabases)
            End If

            If fullList.Count > 0 Then
                Try
                    Dim fastAccess As frmFastAccess = New frmFastAccess(MyAPI, fullList)
                    If fullList.Count > 1 Then
                        If fastAccess.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                            Return
                        End If
                    End If


                    If fastAccess.DatabaseCanBeOpened Then
                        _waitBar.StartProcess(My.Resources.OpenDatabase, 100, True)

                        If fastAccess.TypeOfSelectedDatabase = QDAPI.Common.DatabaseType.ArticleDb Then
                            ' Article databases open in the article manager and group databases in
                            ' the set manager; any other type opens nothing.
                            clArticleManagement.OpenNewArticleManager(fastAccess.SelectedDatabaseInfo, MyAPI)

                        ElseIf fastAccess.TypeOfSelectedDatabase = QDAPI.Common.DatabaseType.GroupDb Then
                            clSetManagement.OpenNewGroupManager(fastAccess.SelectedDatabaseInfo, MyAPI, True)
                        End If
                    End If
                Catch ex As Exception
                    MyError(ex)
                Finally
                    _waitBar.StopAllProcesses()
                End Try
                Return
            End If
            OpenAllDatabase(sender, e)
        Catch ex As Exception
            OpenAllDatabase(sender, e)
        End Try


    End Sub


    ''' <summary>
    ''' Same behavior as the favorite database command.
    ''' </summary>
    Private Sub OpenChoiceDatabases_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        OpenFavoriteDatabase_Executed(sender, e)
    End Sub

    Private Sub OpenAllDatabase_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        OpenAllDatabase(sender, e)
    End Sub
    Private Sub OpenDatabasePaths_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

        OpenAllDatabase(sender, e, MelneRia.frmSelectDatabase.tabselect.DatabasesPaths)

    End Sub

    Private Sub FavoriteDatabases_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        OpenAllDatabase(sender, e, MelneRia.frmSelectDatabase.tabselect.FavoriteDatabases)

    End Sub
    Private Sub SetPrefixDefinitions_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        OpenAllDatabase(sender, e, MelneRia.frmSelectDatabase.tabselect.SetPrefixDef)
    End Sub

    ''' <summary>
    ''' Shows frmSelectDatabase on the requested tab, defaulting to all databases, and opens the
    ''' chosen article or group database once DatabaseCanBeOpened agrees. Errors go to
    ''' Utility.MyError and the waiting bar is stopped in Finally.
    ''' </summary>
    Private Sub OpenAllDatabase(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs,
                                Optional Tab As MelneRia.frmSelectDatabase.tabselect = MelneRia.frmSelectDatabase.tabselect.Alldatabases)
        Try
            Dim dialog As frmSelectDatabase
            dialog = New frmSelectDatabase(MyAPI, frmSelectDatabase.EAllowedDatabaseTypes.FreeGroupDatabase, True, Elegant.Ui.MainForm.MainWaitingBar, Mainform)
            ' Gets the active child only when it is an estimate window, otherwise Nothing.
            dialog.EstimateOptions = If(Mainform.ActiveMdiChild IsNot Nothing AndAlso TypeOf Mainform.ActiveMdiChild Is frmEstimate, Mainform.ActiveMdiChild, Nothing)

            dialog.TabToShow = Tab
            If (dialog.ShowDialog = System.Windows.Forms.DialogResult.OK) Then
                If dialog.DatabaseCanBeOpened(dialog.SelectedDatabase, "") Then
                    _waitBar.StartProcess(My.Resources.OpenDatabase, 100, True)
                    If dialog.TypeOfSelectedDatabase = QDAPI.Common.DatabaseType.ArticleDb Then
                        clArticleManagement.OpenNewArticleManager(dialog.SelectedDatabaseInfo, MyAPI)
                    ElseIf dialog.TypeOfSelectedDatabase = QDAPI.Common.DatabaseType.GroupDb Then
                        clSetManagement.OpenNewGroupManager(dialog.SelectedDatabaseInfo, MyAPI, True)
                    End If
                End If
            End If
            dialog.Dispose()

        Catch ex As Exception
            Utility.MyError(ex)
        Finally
            _waitBar.StopAllProcesses()
        End Try


    End Sub

    Private Sub Samples_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

        Try
            Dim filename As String
            Dim dialog As frmSamples
            dialog = New frmSamples(Mainform.CurrentQDVModule)
            dialog.ShowDialog()
            ' The sample dialog leaves its chosen file in TempFileName; an empty or Nothing name
            ' makes OpenFile do nothing.
            filename = dialog.TempFileName

            dialog.Dispose()

            OpenFile(filename)


        Catch ex As Exception
            Utility.MyError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' OpenFile decides by extension, so any supported file type passed on the command line is
    ''' opened.
    ''' </summary>
    Public Sub CallOpenFileForQDBAndGRPCommandLine(ByVal FileName As String)
        Call OpenFile(FileName)
    End Sub
    ''' <summary>
    ''' Dispatches by lower-cased extension: .qdv opens through OpenEstimate, then reads project
    ''' data and applies user column visibility; .qdb and .grp go to the article or set manager;
    ''' anything else warns. An estimate needing settings from a non-transparent parent may then
    ''' import them, be saved under a new name and closed. Returns the estimate window or Nothing.
    ''' </summary>
    Private Function OpenFile(ByVal FileName As String) As frmEstimate
        Dim ChildForm As frmEstimate = Nothing
        If Not FileName = "" Then
            If FileName.ToLower.EndsWith(".qdv") Then
                Try
                    ' The bar is started only for unprotected files; Finally stops one process
                    ' either way.
                    If Not MyAPI.IsFileProtected(FileName) Then
                        _waitBar.StartProcess(My.Resources.OpeningEstimate & " " & Path.GetFileName(FileName), 100, True)
                    End If
                    ChildForm = OpenEstimate(FileName, Nothing, 0)

                    If ChildForm IsNot Nothing Then

                        ChildForm.EstimateCalc.ReadProjectData(AlroNia.EstimateCalculation.CodePoint.OpenAQDVEstimate, False)
                        ' Loading legends if any
                        ChildForm.MatchingEstimate.ShowHideInUserColumns(ChildForm.MatchingEstimate.GetOverheadWorkbook)

                    End If

                Finally
                    _waitBar.StopProcess()
                End Try
            ElseIf FileName.ToLower.EndsWith(".qdb") OrElse FileName.ToLower.EndsWith(".grp") Then
                'Check if the path of the database is in the list of databases
                Dim databaseDirectory As String = Path.GetDirectoryName(FileName).ToLower & "\"
                Dim DirNo As Integer
                ' The loop leaves DirNo at the matching path index, or one past
                ' LastUsedDatabasePathNo when none matches, e.g. 5 configured paths without a
                ' match leave 6, which the branches below test.
                For DirNo = 1 To MyAPI.LastUsedDatabasePathNo
                    If MyAPI.GetDatabasePath(DirNo).ToLower = databaseDirectory Then
                        Exit For
                    End If
                Next

                ' Unknown folder: index 0 with the full path as name; known folder: that index
                ' with the bare file name. A Nothing manager returns before the file reaches the
                ' recent list.
                If FileName.ToLower.EndsWith(".qdb") Then

                    'Is the db not present in the list of paths ?
                    If DirNo > MyAPI.LastUsedDatabasePathNo Then
                        'Add the file  path to defined QDV paths
                        If clArticleManagement.OpenNewArticleManager(0, FileName, FileName, myAPI) Is Nothing Then
                            Return Nothing
                        End If
                    Else
                        'Add the file to the Non-defined QDV paths
                        If clArticleManagement.OpenNewArticleManager(DirNo, Path.GetFileName(FileName), FileName, myAPI) Is Nothing Then
                            Return Nothing
                        End If
                    End If

                ElseIf FileName.ToLower.EndsWith(".grp") Then

                    If DirNo > MyAPI.LastUsedDatabasePathNo Then
                        'Add the file  path to defined QDV paths
                        If clSetManagement.OpenNewGroupManager(0, FileName, FileName, myAPI, True, -1) Is Nothing Then
                            Return Nothing
                        End If
                    Else
                        'Add the file to the Non-defined QDV paths
                        If clSetManagement.OpenNewGroupManager(DirNo, Path.GetFileName(FileName), FileName, myAPI, True, -1) Is Nothing Then
                            Return Nothing
                        End If
                    End If
                End If
                If Not FileName.ToLower.Contains("\qdvtempfilesmain\") Then
                    myAPI.Mainform.AddRecentDocument(FileName, Nothing)
                End If
            Else
                msgbox(My.Resources.InvalidFile, MsgBoxStyle.Exclamation,
                           My.Resources.General_Warning)
            End If
        End If


        ' Only a freshly opened estimate flagged as needing settings from a non-transparent parent
        ' gets this offer. User events are suppressed during the import, and the previous
        ' suppression flag is restored in Finally.
        If Not IsNothing(ChildForm) AndAlso ChildForm.isChildInAjustableTransparencyAndNeedsSettings Then
            If msgbox(String.Format(My.Resources.FileIsFromAParentNonTransparent, vbCrLf),
                      MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.ImportWorkingEnvironmentNow) = MsgBoxResult.Yes Then
                Dim mustprevent As Boolean = ChildForm.PreventUserEventsFromBeingFired
                ChildForm.PreventUserEventsFromBeingFired = True
                Try

                    Dim loadSettingsFrm As New LoadSettings(ChildForm, True)
                    loadSettingsFrm.ShowDialog()

                    Dim loadSettingsSucceeded As Boolean = False
                    If Not IsNothing(loadSettingsFrm) Then
                        If loadSettingsFrm.loadSettingsSucceeded Then
                            loadSettingsSucceeded = True
                            loadSettingsFrm.Dispose()
                        End If
                        loadSettingsFrm.Dispose()
                    End If

                    ' After a successful import the estimate is flagged for name refresh, checks
                    ' workbook writing to WBS variables and reindexes; it is then saved under a
                    ' new name and closed, and Nothing is returned because the window is gone.
                    If loadSettingsSucceeded Then
                        ChildForm.MatchingEstimate.namesInBottomViewOfMinutesMightBeWrong = True


                        ChildForm.MatchingEstimate.CheckmustHandleWorkbookWrittingToWBSVariables()

                        ChildForm.JustReindex()
                        msgbox(String.Format(My.Resources.WorkingEnvironmentLoaded, vbCrLf),
                               MsgBoxStyle.Information, My.Resources.WorkingEnvironmentLoadedTitle)
                    Else
                        msgbox(String.Format(My.Resources.WorkingEnvironmentNotLoaded, vbCrLf),
                               MsgBoxStyle.Exclamation, My.Resources.WorkingEnvironmentNotLoadedTitle)
                    End If

                    ChildForm.MatchingEstimate.namesInBottomViewOfMinutesMightBeWrong = True

                    If loadSettingsSucceeded Then
                        ChildForm.SaveAs()
                        msgbox(String.Format(My.Resources.EstimateWillBeClosedNonTransparency, vbCrLf),
                               MsgBoxStyle.Information, My.Resources.EstimateWillNowClose)
                        Dim tryclose As Boolean = True
                        ' Close is retried, pumping messages each time, until the form no longer
                        ' appears among the main window's MDI children.
                        While tryclose
                            ChildForm.Close()
                            Windows.Forms.Application.DoEvents()
                            tryclose = False
                            For Each frmA As Form In CType(Mainform, Form).MdiChildren
                                If frmA Is ChildForm Then
                                    tryclose = True
                                End If
                            Next
                        End While
                        Return Nothing
                    End If
                Catch ex As Exception
                    MyError(ex)
                    If Not IsNothing(ChildForm) Then
                        ChildForm.Close()
                    End If
                    Return Nothing
                Finally
                    If Not IsNothing(ChildForm) Then
                        ChildForm.PreventUserEventsFromBeingFired = mustprevent
                    End If
                End Try
            End If
        End If

        Return ChildForm
    End Function
    ''' <summary>
    ''' The command data holds the file path. An existing file is checked for use and opened; a
    ''' missing one is removed from the recent list by a trimmed, case-insensitive match, the list
    ''' redrawn and the user told. Exit For is needed because the list is changed inside the For
    ''' Each.
    ''' </summary>
    Private Sub RecentDocuments_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        'Handle the click on one of the recent documents drop down list, and open the document.
        Dim fileName As String
        Dim fileExists As Boolean

        Try

            fileName = e.Command.Data
            fileExists = False
            Try
                If File.Exists(fileName) Then fileExists = True
            Catch
            End Try

            If fileExists Then
                MyAPI.CheckIfFileInUse(fileName, False)
                If Not fileName = "" Then
                    OpenFile(fileName)
                End If
            Else
                ' If the selected document no longer exist, remove it from the recent documents.
                For Each doc As String In MainForm.RecentDocuments.RecentDocumentsList
                    If doc.Trim.ToLower = fileName.Trim.ToLower Then
                        MainForm.RecentDocuments.RecentDocumentsList.Remove(doc)
                        MainForm.RecentDocuments.PopulateRecentDocumentsList()
                        msgbox(String.Format(My.Resources.FileNoLongerExists, fileName, vbCrLf),
                               MsgBoxStyle.Exclamation, My.Resources.FileNoLongerExistsTitle)
                        Exit For
                    End If
                Next doc
            End If

        Catch ex As Exception
            MyError(ex)
        End Try


    End Sub
    ''' <summary>
    ''' Stores the chosen folder as the start folder and runs the normal Open command, which then
    ''' begins there.
    ''' </summary>
    Private Sub RecentPlaces_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        'Handle the click on one of the recent places drop down list, and open the place.
        Try
            'Store arecently selected path as a initial path
            _initialDirectory = e.Command.Data.ToString
            Open_Executed(Nothing, Nothing)
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Activating an article manager window turns off the F7 and F8 shortcuts of the article and
    ''' set managers; nothing here turns them back on.
    ''' </summary>
    Private Sub MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            If mainform.ActiveMdiChild IsNot Nothing Then
                If TypeOf mainform.ActiveMdiChild Is frmArticleManager Then
                    clArticleManagement.AllowF7 = False
                    clArticleManagement.AllowF8 = False
                    clSetManagement.AllowF7F8 = False
                End If
            End If
        Catch ex As Exception
            MyError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' With an estimate window active, options open for that window and afterwards the window
    ''' checks whether its report needs repainting; otherwise options open without a window. The
    ''' first tab is always shown.
    ''' </summary>
    Private Sub Options_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        'Handle the click on one of the options commands, and show the options.

        Try
            Dim Options As frmOptions
            'If the current view is a VIEW  type, then the tabs available for the options panel can differ
            Dim ef As frmEstimate = Nothing
            If Not (mainform.ActiveMdiChild Is Nothing) Then
                If TypeOf mainform.ActiveMdiChild Is frmEstimate Then
                    ef = mainform.ActiveMdiChild
                    Dim es As QDAPI.Estimate = ef.MatchingEstimate

                    Options = New frmOptions(myAPI, mainform.ActiveMdiChild)
                Else
                    'If the current view is a VIEW  type, then the tabs available for the options panel can differ
                    Options = New frmOptions(MyAPI, Nothing)

                End If
            Else
                Options = New frmOptions(MyAPI, Nothing)
            End If
            Options.TabToShow = 0


            Options.ShowDialog()
            Options.Dispose()
            If Not (ef Is Nothing) Then
                ef.CheckRepaintReport()
            End If
        Catch ex As Exception
            MyError(ex)
        End Try

    End Sub
    Private Sub OpenQDVEvents_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub
    Private Sub OpenSetDatabaseEvents_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub
    Private Sub EventsManagement_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub

End Class
End Namespace
