' Lists the locally defined applications in a dialog and lets the user start, add, edit, rename or
' delete them, attach a template, produce a database SQL file, validate or repair templates, and
' run a few maintenance actions. The constructor sets the thread culture, loads the saved list
' settings and, when the startup folder holds matching marker files, overrides the remembered
' application and auto-start flag with enforced values. LoadPMapps fills the list and selects the
' remembered entry, and setEditButtons keeps the buttons in step with that selection. On Load the
' form may start an application at once and close. On close, SaveAppsSettings writes the current
' selection and auto-start choice back to the same XML file the constructor read.
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports ProMoPlus.Common
Imports System.IO
Imports System.Globalization
Imports System.Security

Public Class PMapps
    Implements IRepairTemplateClient

    ''' <summary>
    ''' Read only by AutoStartPMappName. When False, Load never starts an application by itself.
    ''' </summary>
    Private _allowAutoStart As Boolean
    ''' <summary>
    ''' Gates setEditButtons. When False, the enabled state of the selection-dependent buttons is
    ''' never changed after the designer defaults.
    ''' </summary>
    Private _allowDelete As Boolean
    ''' <summary>
    ''' True when the form only picks an application. StartPMapp then closes with OK without
    ''' launching anything, and Load skips auto-start.
    ''' </summary>
    Private _selectionMode As Boolean
    ''' <summary>
    ''' Loaded from PMAppsSettings.xml in the constructor and saved back to the same path in
    ''' SaveAppsSettings. LoadPMapps and AutoStartPMappName both depend on it, so it must be
    ''' assigned before either runs.
    ''' </summary>
    Private myPMSettings As PMAppsSettings

    Public Sub New(allowAutoStart As Boolean, allowEdit As Boolean, allowDelete As Boolean, Optional selectionMode As Boolean = False)
        Dim PMAdminLanguage As String = ""

        Try
            ' The culture is set before InitializeComponent so that localized designer resources
            ' and resource strings load in the configured language. If the setting is not a valid
            ' culture name, the error goes to HandleGeneralError and construction continues with
            ' the default culture.
            PMAdminLanguage = My.Settings.PMAdminLanguage
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo(PMAdminLanguage)
            Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo(PMAdminLanguage)
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, False, "")
        End Try

        ' The Me.InitializeComponent call is required for the Windows Form Designer.
        Me.InitializeComponent()

        Try
            Me.Text = String.Format("ProMo+ Administration {0}", PMApplication.VersionComplete)

            _allowAutoStart = allowAutoStart
            _allowDelete = allowDelete

            myPMSettings = PMAppsSettingsLoader.Deserialize(PMApplication.GetRootApplicationDataDir(True) & "\PMAppsSettings.xml")

            'check for enforcement of last PMapp and/or autostartNextTime or autostartLastPMapp
            'possible values read from last PMapp: name of PMapp
            If File.Exists(LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\" & "clickoncetargets.dat") Then
                ' Enforcement applies only when the first line of clickoncetargets.dat names this
                ' application's own startup folder, compared case-insensitively. A read error, an
                ' empty file or any other path leaves the local settings untouched.
                Dim enforcementAllowed As Boolean = True

                Dim myReader As StreamReader = Nothing
                Dim pathFromTargetsFile As String = ""
                Dim exceptionFound As Boolean = False
                Try
                    myReader = New StreamReader(LorsaTro.Common.CommonUtility.ApplicationStartupPath & "\" & "clickoncetargets.dat")
                    pathFromTargetsFile = myReader.ReadLine
                Catch
                    exceptionFound = True
                Finally
                    If Not IsNothing(myReader) Then
                        myReader.Close()
                    End If
                End Try

                ' OrElse short-circuits, so the ToLower call is never made on a Nothing value.
                If exceptionFound OrElse pathFromTargetsFile Is Nothing OrElse Not pathFromTargetsFile.ToLower = LorsaTro.Common.CommonUtility.ApplicationStartupPath().ToLower Then
                    enforcementAllowed = False
                End If

                If enforcementAllowed Then

                    Dim enforceLastPMapp As Boolean = False
                    Dim enforceAutoStartPMappNextTime As Boolean = False
                    Dim cdEnforcing As mdlClickOnceStuff.ServerSettings
                    cdEnforcing = mdlClickOnceStuff.DeserializeClickOnceEnforcing

                    If Not IsNothing(cdEnforcing) Then
                        If cdEnforcing.EnableClickOnce Then
                            For Each item As String In cdEnforcing.CheckedXMLItems
                                ' The markers are matched with a lowercase Contains, so any item
                                ' that includes the marker text counts. Because of the ElseIf, one
                                ' item sets at most one flag, but different items can set both.
                                If item.ToLower.Contains("~LastPMappName{#}[CHECKED]".ToLower) Then
                                    enforceLastPMapp = True
                                ElseIf item.ToLower.Contains("~AutoStartPMappNextTime{#}[CHECKED]".ToLower) Then
                                    enforceAutoStartPMappNextTime = True
                                End If
                            Next

                            'check if possible to enforce settings from config rather than local
                            If File.Exists(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\enforcexmlsettings.dat") Then
                                ' Enforced values are copied only when both enforcexmlsettings.dat
                                ' and enforcePMAppsSettings.dat exist. Only the flagged fields are
                                ' overwritten, and the rest of myPMSettings keeps its local
                                ' values.
                                If File.Exists(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\enforcePMAppsSettings.dat") Then
                                    Dim enforceAppsSettings As PMAppsSettings = PMAppsSettingsLoader.Deserialize(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\enforcePMAppsSettings.dat")
                                    If enforceLastPMapp Then
                                        myPMSettings.LastPMappName = enforceAppsSettings.LastPMappName
                                    End If
                                    If enforceAutoStartPMappNextTime Then
                                        myPMSettings.AutoStartPMappNextTime = enforceAppsSettings.AutoStartPMappNextTime
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            End If

            _selectionMode = selectionMode
            ' Run after any enforced override, so the enforced LastPMappName becomes the initial
            ' selection. The checkbox is set afterwards from the possibly enforced auto-start
            ' flag.
            Me.LoadPMapps()
            Me.chkAutoStart.Checked = myPMSettings.AutoStartPMappNextTime

            Me.btnAdd.Visible = allowEdit
            Me.btnEdit.Visible = allowEdit
            Me.btnRename.Visible = allowEdit
            Me.btnDelete.Visible = allowDelete
            Me.btnSelectPMTemplate.Visible = allowEdit
            Me.btnCreateSQLFile.Visible = allowEdit
            Me.btnOpenPMProfile.Visible = allowEdit
            Me.btnValidate.Visible = allowEdit
            Me.MNURepairTemplate.Visible = allowEdit
            Me.MNUImportUsersFromAD.Visible = allowEdit
            Me.MNUGlobalSettings.Visible = allowEdit
            Me.MNUCreateDatFiles.Visible = allowEdit

            ' Without edit rights the edit buttons are hidden, so the form shrinks to 35 pixels
            ' past btnClose and the list moves to line up with btnStart. The list's anchor is
            ' cleared while the form is resized, so the list is not stretched, and then restored.
            If Not allowEdit Then
                Dim myAnchor As AnchorStyles = Me.lstPMapps.Anchor
                Me.lstPMapps.Anchor = System.Windows.Forms.AnchorStyles.None
                Me.MinimumSize = New System.Drawing.Size(Me.btnClose.Right + 35, Me.Height)
                Me.Size = New System.Drawing.Size(Me.btnClose.Right + 35, Me.Height)
                Me.lstPMapps.Left = Me.btnStart.Left
                Me.lstPMapps.Anchor = myAnchor
            End If

            'disable some functionality which is not possible to use while application is ran in SelectPMapp mode (clickonce exe -s switch)
            Me.MNURepairTemplate.Enabled = Not selectionMode
            Me.MNUImportUsersFromAD.Enabled = Not selectionMode

        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates a new application from empty configs. editPMapp hands the chosen name back through
    ''' its ByRef argument, so an empty name means the dialog was cancelled and the follow-up
    ''' template and SQL prompts are skipped.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Try
            Dim connectionConfig As New PMConfig
            Dim licensingConfig As New PMConfig
            Dim domainSettings As New DomainSettings
            Dim PMappName As String = ""
            editPMapp(PMappName, connectionConfig, licensingConfig, True, False, domainSettings)
            If Not String.IsNullOrEmpty(PMappName) Then
                System.Windows.Forms.MessageBox.Show(String.Format(My.Resources.Resources.MsgBox_PMApplicationCreated, PMappName, vbCrLf), My.Resources.Resources.MsgBox_PMApplicationCreated_Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.Cursor = Cursors.WaitCursor
                selectPMTemplate(PMappName)
                ' Runs only after selectPMTemplate returns normally. If that step throws
                ' PMInvalidTemplateException, the SQL prompt is skipped and the template message
                ' is shown instead.
                createSQLFile(PMappName)
            End If
        Catch pex As PMValidationException
            MessageBox.Show(pex.Message)
        Catch ex As PMInvalidTemplateException
            MessageBox.Show(String.Format(My.Resources.Resources.MsgBoxInvalidPMTemplateExcelFile, ex.InvalidTemplateName), "ProMo+")
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        Finally
            ' The wait cursor is set only on the success path, so Finally resets it whether or not
            ' a prompt was reached.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim pmApp As New PMApplication(Me.SelectedPMappName, True)
            ' The current configs are passed back into the dialog. useMySettings is the inverse of
            ' ConnectionConfig_IsDefault, matching the inversion editPMapp applies when it saves.
            editPMapp(pmApp.PMappName, pmApp.AppSettings.ConnectionConfig, pmApp.AppSettings.LicensingConfig, False, Not pmApp.AppSettings.ConnectionConfig_IsDefault, pmApp.AppSettings.DomainSettings)

        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Shared by add and edit. Only an OK result creates or loads the application, stores the
    ''' settings and refreshes the list. The name and domain settings are read back from the dialog,
    ''' while the two config objects stored are the same instances that were passed in.
    ''' </summary>
    Private Sub editPMapp(ByRef appName As String, connectionConfig As PMConfig, licensingConfig As PMConfig, isNew As Boolean, useMySettings As Boolean, domainSettings As DomainSettings)
        Dim conDlg As New Connect(appName, connectionConfig, licensingConfig, isNew, useMySettings, domainSettings)

        If conDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            appName = conDlg.PMappName

            ' Runs on edit as well as add, and is followed by loading the application by name so
            ' its settings object can be filled in and saved.
            PMApplication.CreatePMApp(appName)
            Dim pmApp As New PMApplication(appName, True)

            With pmApp.AppSettings
                .ConnectionConfig_IsDefault = Not conDlg.UseMySettings
                .ConnectionConfig = connectionConfig
                .LicensingConfig = licensingConfig
                .DomainSettings = conDlg.DomainSettings
                Dim userTemplateFile As String = pmApp.UserTemplateFileName
                ' Warns when the application uses the default connection and neither the template
                ' dat file nor the user template file exists. The settings are still saved either
                ' way.
                If .ConnectionConfig_IsDefault AndAlso Not File.Exists(pmApp.TemplateDatFileName) AndAlso Not File.Exists(userTemplateFile) Then
                    MessageBox.Show("The Template is not available for your PM application. In order to download published PM Customization, set the option 'Use my settings' in Connection settings window (button Edit) and write connection settings for your PM server or ask your PM Administrator to provide you the Template with saved credentials to connect to your PM server.", "PM Template not exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            End With
            pmApp.SaveAppSettings()
            ' Setting LastPMappName before LoadPMapps makes the refreshed list select the
            ' application that was just created or edited.
            myPMSettings.LastPMappName = appName
            Me.LoadPMapps()
        End If
    End Sub

    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        Try
            If Not String.IsNullOrEmpty(Me.SelectedPMappName) Then
                Me.StartPMapp(Me.SelectedPMappName)
            End If

        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Called from the Start button, a double-click and auto-start on Load. In selection mode
    ''' nothing is launched, but the dialog still closes with OK, and SelectedPMappName holds the
    ''' chosen name.
    ''' </summary>
    Public Sub StartPMapp(appName As String)
        Try
            If Not _selectionMode Then
                Me.Cursor = Cursors.WaitCursor
                PMApplication.StartPMapp(appName, "")
            End If
            ' Closing here raises FormClosed, which saves the current selection as LastPMappName.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' BeginUpdate and EndUpdate wrap the refill so the list redraws once. EndUpdate sits in
    ''' Finally, so a failing GetPMApplicationList cannot leave the list frozen.
    ''' </summary>
    Private Sub LoadPMapps()
        Try
            lstPMapps.BeginUpdate()

            lstPMapps.Items.Clear()
            For Each PMapp As String In PMApplication.GetPMApplicationList
                lstPMapps.Items.Add(PMapp)
            Next
        Finally
            lstPMapps.EndUpdate()
        End Try

        'set selected
        If lstPMapps.Items.Contains(myPMSettings.LastPMappName) Then
            lstPMapps.SelectedItem = myPMSettings.LastPMappName
        ElseIf lstPMapps.Items.Count > 0 Then
            lstPMapps.SelectedIndex = 0
        End If

        setEditButtons()
    End Sub

    Private Sub lstPMapps_DoubleClick(sender As Object, e As EventArgs) Handles lstPMapps.DoubleClick
        ' Reuses the Start handler, which ignores an empty selection.
        btnStart_Click(Nothing, Nothing)
    End Sub

    Private Sub PMapps_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Auto-start happens in Load, before the form is shown, so a successful start closes
            ' the dialog without it ever appearing.
            If Not _selectionMode AndAlso Not String.IsNullOrEmpty(Me.AutoStartPMappName) Then
                Me.StartPMapp(Me.AutoStartPMappName)
            End If
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub

    Private Sub PMapps_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Runs on every close path, whether Start, Close, the menu or auto-start, so the last
            ' selection and the checkbox state are always persisted.
            SaveAppsSettings()
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Try
            If MessageBox.Show(String.Format(My.Resources.Resources.MsgBoxDeletePMapp, Me.SelectedPMappName), My.Resources.Resources.MsgBoxDeletePMappCaption, MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = Windows.Forms.DialogResult.OK Then
                PMApplication.DeletePMapp(Me.SelectedPMappName)
                Me.LoadPMapps()
            End If
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub

    Public ReadOnly Property SelectedPMappName As String
        Get
            ' Returns an empty string, never Nothing, when no item is selected.
            Return If(lstPMapps.SelectedItem Is Nothing, "", lstPMapps.SelectedItem.ToString)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when auto-start is not allowed or nothing qualifies. The remembered
    ''' application wins only if the checkbox flag is on and that name is still in the list.
    ''' Otherwise a list with exactly one entry starts that entry, which LoadPMapps has already
    ''' selected. For example, a list {A} with the flag off returns A, while {A, B} with the flag
    ''' off returns Nothing.
    ''' </summary>
    Public ReadOnly Property AutoStartPMappName As String
        Get
            Dim startPMapp As String = Nothing
            If _allowAutoStart Then
                If myPMSettings.AutoStartPMappNextTime AndAlso lstPMapps.Items.Contains(myPMSettings.LastPMappName) Then
                    startPMapp = myPMSettings.LastPMappName
                ElseIf lstPMapps.Items.Count = 1 Then
                    startPMapp = Me.SelectedPMappName
                End If
            End If
            Return startPMapp
        End Get
    End Property

    Private Sub lstPMapps_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstPMapps.SelectedIndexChanged
        setEditButtons()
    End Sub

    Private Sub btnRename_Click(sender As Object, e As EventArgs) Handles btnRename.Click
        ' Declared outside the Try so the already-exists handler can show the name the user typed.
        Dim PMappName As String = ""
        Try
            Dim oldName As String = Me.SelectedPMappName
            ' InputBox returns an empty string on Cancel. After Trim, that empty value and an
            ' unchanged name both skip the rename. The comparison is case-sensitive, so a
            ' case-only change is passed to RenamePMapp.
            PMappName = InputBox(String.Format(My.Resources.Resources.MsgBoxNewPMappName, Me.SelectedPMappName), My.Resources.Resources.MsgBoxNewPMappNameCaption, oldName).Trim
            If Not String.IsNullOrEmpty(PMappName) AndAlso (oldName <> PMappName) Then
                PMApplication.RenamePMapp(oldName, PMappName)
                Me.LoadPMapps()
            End If
        Catch ex As PMApplicationAlreadyExistsException
            MessageBox.Show(String.Format(My.Resources.Resources.MsgBoxPMappNameAlreadyExists, PMappName), "", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Every selection-dependent button follows whether any list item is selected.
    ''' </summary>
    Private Sub setEditButtons()
        If Not _allowDelete Then Exit Sub

        Dim isSelected As Boolean = (Me.lstPMapps.SelectedIndex > -1)
        Me.btnEdit.Enabled = isSelected
        Me.btnRename.Enabled = isSelected
        Me.btnDelete.Enabled = isSelected
        Me.btnStart.Enabled = isSelected
        Me.btnSelectPMTemplate.Enabled = isSelected
        Me.btnCreateSQLFile.Enabled = isSelected
        Me.btnOpenPMProfile.Enabled = isSelected
    End Sub

    Private Sub btnSelectPMTemplate_Click(sender As Object, e As EventArgs) Handles btnSelectPMTemplate.Click
        Try
            selectPMTemplate(Me.SelectedPMappName)
        Catch ex As PMInvalidTemplateException
            MessageBox.Show(String.Format(My.Resources.Resources.MsgBoxInvalidPMTemplateExcelFile, ex.InvalidTemplateName), "ProMo+")
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub

    Private Sub btnCreateSQLFile_Click(sender As Object, e As EventArgs) Handles btnCreateSQLFile.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim currentPMappName As String = Me.SelectedPMappName
            If currentPMappName IsNot Nothing Then createSQLFile(currentPMappName)
        Catch pex As PMValidationException
            MessageBox.Show(pex.Message)
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub btnOpenPMProfile_Click(sender As Object, e As EventArgs) Handles btnOpenPMProfile.Click
        Try
            openProfileFolder(Me.SelectedPMappName)
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub

    ''' <summary>
    ''' An empty name falls back to the current selection. Declining the Yes/No prompt or the file
    ''' dialog leaves the template unchanged. CheckIsPMTemplate runs before ChangeTemplate, and
    ''' callers catch PMInvalidTemplateException to show the file name.
    ''' </summary>
    Private Sub selectPMTemplate(PMappName As String)
        If String.IsNullOrEmpty(PMappName) Then PMappName = Me.SelectedPMappName
        Dim msgResult As DialogResult = MessageBox.Show(String.Format(My.Resources.Resources.MsgBox_AddTemplate, PMappName), My.Resources.Resources.SelectTEMPLATE, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If msgResult = DialogResult.Yes Then
            Dim OFDialog As New OpenFileDialog
            With OFDialog
                .Title = My.Resources.Resources.SelectTEMPLATE
                .Filter = My.Resources.Resources.DialogFilter_TemplateExcelFiles
                .CheckFileExists = True

                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    PMApplication.CheckIsPMTemplate(.FileName)
                    Dim pmApp As New PMApplication(PMappName, True)
                    pmApp.ChangeTemplate(.FileName)
                    MessageBox.Show(String.Format(My.Resources.Resources.MsgBox_PMTemplateSaved, pmApp.UserTemplateFileName), My.Resources.Resources.MsgBox_PMTemplateSaved_Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Works only when the application uses its own connection settings (not the default). The
    ''' descriptor must be initialized before CheckNotPassedValidations reads PMApp.PMDescriptor,
    ''' and the application is closed on both the pass and fail paths.
    ''' </summary>
    Private Sub createSQLFile(PMappName As String)
        If String.IsNullOrEmpty(PMappName) Then PMappName = Me.SelectedPMappName

        If Not String.IsNullOrEmpty(PMappName) Then
            Dim msgResult As DialogResult = MessageBox.Show(String.Format(My.Resources.Resources.MsgBox_CreateSQLFile, PMappName), My.Resources.Resources.MsgBox_CreateSQLFile_Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If msgResult = DialogResult.Yes Then
                Dim pmApp As New PMApplication(PMappName, True)
                If Not pmApp.AppSettings.ConnectionConfig_IsDefault Then
                    pmApp.InitializePMDescriptor(False)
                    ' True here means no validation failed. The OK message is suppressed because
                    ' the SQL-file message follows.
                    If CheckNotPassedValidations(pmApp, True) Then
                        Dim sqlFileName As String = pmApp.CreateSQLFile
                        pmApp.Close()
                        ' The stored remote database name and address are encrypted and are
                        ' decrypted only for this message. The profile folder is then opened so
                        ' the new file can be found.
                        MessageBox.Show(String.Format(My.Resources.Resources.MsgBox_SQLFileCreated, sqlFileName, Crypto.DecryptData(pmApp.AppSettings.ConnectionConfig.Remote_Database), Crypto.DecryptData(pmApp.AppSettings.ConnectionConfig.Remote_Address)), My.Resources.Resources.MsgBox_SQLFileCreated_Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        openProfileFolder(PMappName)
                    Else
                        pmApp.Close()
                    End If
                Else
                    MessageBox.Show("The SQL file for creation of your PM database can be created only with 'Use my settings' option in Connection settings. Go to 'Edit' function to set it.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        End If
    End Sub

    Private Sub openProfileFolder(PMappName As String)
        If String.IsNullOrEmpty(PMappName) Then PMappName = Me.SelectedPMappName

        ' Passing a directory path to Process.Start opens that folder in the shell.
        System.Diagnostics.Process.Start(PMApplication.GetPMappDirectory(PMappName))
    End Sub

    Private Sub btnValidate_Click(sender As Object, e As EventArgs) Handles btnValidate.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim currentPMappName As String = Me.SelectedPMappName
            If Not String.IsNullOrEmpty(currentPMappName) Then Me.ValidateTemplate(currentPMappName)
        Catch ex As Exception
            ' Errors appear as a plain message box with the exception text rather than going to
            ' HandleGeneralError.
            MessageBox.Show(ex.Message, "ProMo+")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub MNUFileClose_Click(sender As Object, e As EventArgs) Handles MNUFileClose.Click
        Me.Close()
    End Sub

    Private Sub MNURepairTemplate_Click(sender As Object, e As EventArgs) Handles MNURepairTemplate.Click
        Dim pmApp As PMApplication = Nothing
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim currentPMappName As String = Me.SelectedPMappName
            If Not String.IsNullOrEmpty(currentPMappName) Then
                pmApp = New PMApplication(currentPMappName, True)
                If File.Exists(pmApp.UserTemplateFileName) Then
                    ' Me is passed as the IRepairTemplateClient, so the repair can ask the user
                    ' through CanAddPMMenuSheetPrompt before adding the menu sheet.
                    pmApp.RepairTemplate(Nothing, Me)
                    MessageBox.Show(My.Resources.Resources.TemplateRepairSuccessful)
                    System.Diagnostics.Process.Start(PMApplication.GetPMappDirectory(currentPMappName))
                Else
                    MessageBox.Show("The Excel Template cannot be repaired, because it does not exist.", "Excel Template not exists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "ProMo+")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#Region "IRepairTemplateClient Members"

    Public Function CanAddPMMenuSheetPrompt() As Boolean Implements IRepairTemplateClient.CanAddPMMenuSheetPrompt
        ' Only a Yes answer returns True. Closing the box counts as No.
        Return MessageBox.Show(My.Resources.Resources.CanAddPMMenuSheet, Application.ProductName, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes
    End Function

#End Region

    Private Sub MNUOpenLogFiles_Click(sender As Object, e As EventArgs) Handles MNUOpenLogFiles.Click
        Try
            System.Diagnostics.Process.Start(PMApplication.GetRootApplicationDataDir(True))
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub

    Private Sub MNUImportUsersFromAD_Click(sender As Object, e As EventArgs) Handles MNUImportUsersFromAD.Click
        Try
            Dim currentPMappName As String = Me.SelectedPMappName
            If Not String.IsNullOrEmpty(currentPMappName) Then
                Dim OFDialog As New OpenFileDialog
                With OFDialog
                    .Title = "Select Excel file with list of AD logins"
                    .Filter = "Excel files (*.xlsx;*.xls)|*.xlsx;*.xls"
                    .CheckFileExists = True

                    If .ShowDialog = Windows.Forms.DialogResult.OK Then
                        Me.Cursor = Cursors.WaitCursor
                        Dim pmApp As New PMApplication(currentPMappName, True)
                        pmApp.ImportUsersFromAD(.FileName)

                        MessageBox.Show("Users were imported.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)

                        ' Opening the imported workbook has its own Try, so a failure there shows
                        ' only its message and is not reported as a failed import.
                        Try
                            System.Diagnostics.Process.Start(.FileName)
                        Catch ex As Exception
                            MessageBox.Show(ex.Message)
                        End Try
                    End If
                End With
            End If

        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Upgrades the template before initializing the descriptor and validating it. Close runs in
    ''' Finally, so the application is released even when the upgrade or validation throws.
    ''' </summary>
    Private Function ValidateTemplate(PMappName As String) As Boolean
        Dim pmApp As New PMApplication(PMappName, True)
        Dim checkPassed As Boolean
        Try
            pmApp.UpgradeTemplate()
            pmApp.InitializePMDescriptor(False)
            checkPassed = CheckNotPassedValidations(pmApp, False)
        Finally
            pmApp.Close()
        End Try
        Return checkPassed
    End Function

    ''' <summary>
    ''' Returns True when ValidateTemplate reports no problems and False otherwise. On failure the
    ''' dialog is built from PMApp.NotPassedValidationsList and opened modeless with Show, so this
    ''' method returns at once. supressOkmessage hides only the success message.
    ''' </summary>
    Private Function CheckNotPassedValidations(PMApp As PMApplication, supressOkmessage As Boolean) As Boolean
        Dim validationsResult As List(Of String) = PMApp.PMDescriptor.ValidateTemplate
        If validationsResult IsNot Nothing AndAlso validationsResult.Count > 0 Then
            Dim validationsDlg As New dlgPMValidations(PMApp.NotPassedValidationsList)
            validationsDlg.Show()
            Return False
        Else
            If Not supressOkmessage Then MessageBox.Show(My.Resources.Resources.TemplateValidationSuccesful, "ProMo+")
            Return True
        End If
    End Function

    Private Sub MNUUpgradePMDB_Click(sender As Object, e As EventArgs) Handles MNUUpgradePMDB.Click
        Try
            ' The default button is No (Button2), so pressing Enter cancels.
            If MessageBox.Show("This upgrade supports only upgrade from ProMo+ database version 3.50 to 3.51. It will be successful only in case you have valid connection settings configured for your PM application and this login has sufficient permissions to perform this database change." & vbCrLf & "Do you want to continue?", "ProMo+ database upgrade", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                Me.Cursor = Cursors.WaitCursor
                Dim sqlVer3_51 As String
                ' The XML literal with CDATA holds the multi-line script verbatim, and .Value
                ' returns its text. The script creates the access table only if it is missing,
                ' then updates the version row if it exists or inserts it otherwise, so running it
                ' again does no harm.
                Dim xe As XElement = <a><![CDATA[IF NOT EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[users_branch_access]') AND type in (N'U'))
BEGIN
	PRINT 'Create table users_branch_access'
	CREATE TABLE users_branch_access (
		uid int NOT NULL CONSTRAINT FK_users_branch_access_uid FOREIGN KEY REFERENCES users(id),
		bid nvarchar(50) NOT NULL,
		bu_id int null constraint FK_users_branch_access_bu_id foreign key references eucc_bu(id),
		PRIMARY KEY (uid,bid)
	)
END ELSE
	PRINT 'Table users_branch_access already exists'

declare @minPMverName varchar(20), @minPMver decimal(3,2)
SELECT @minPMverName = 'PROMOPLUS_VERSION', @minPMver = 3.51

IF EXISTS(SELECT * FROM settings WHERE variablename = @minPMverName) BEGIN
	UPDATE settings SET variablevalue = @minPMver WHERE variablename = @minPMverName
	PRINT 'UPDATE PROMOPLUS_VERSION = ' + convert(varchar(10),@minPMver)
END ELSE BEGIN
	INSERT settings (variablename, variablevalue, variabletext) VALUES (@minPMverName, @minPMver, '');
	PRINT 'INSERT PROMOPLUS_VERSION ' + convert(varchar(10),@minPMver)
END]]></a>
                sqlVer3_51 = xe.Value

                Dim currentPMappName As String = Me.SelectedPMappName
                If Not String.IsNullOrEmpty(currentPMappName) Then
                    Dim pmApp As New PMApplication(currentPMappName, True)
                    ' The whole script is sent as one ExecuteNonQuery call. Using disposes the
                    ' connection even if execution fails, and the outer handler then shows the
                    ' error.
                    Using cm As ConnectionManager = pmApp.CreatePMAppConnection
                        cm.OpenConnection()
                        cm.ExecuteNonQuery(sqlVer3_51)
                    End Using
                    pmApp.Close()
                    MessageBox.Show("The ProMo+ database has been successfully upgraded to version 3.51.", "ProMo+ database updgrade", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Captures the selection and checkbox at close time. Any enforced values applied in the
    ''' constructor are saved as well if the user left them as they were.
    ''' </summary>
    Private Sub SaveAppsSettings()
        myPMSettings.LastPMappName = Me.SelectedPMappName
        myPMSettings.AutoStartPMappNextTime = Me.chkAutoStart.Checked
        PMAppsSettingsLoader.Serialize(myPMSettings, PMApplication.GetRootApplicationDataDir(True) & "\PMAppsSettings.xml")
    End Sub

    Private Sub MNUGlobalSettings_Click(sender As Object, e As EventArgs) Handles MNUGlobalSettings.Click
        Try
            Dim gsDlg As New GlobalSettingsDialog(PMApplication.GetPMGlobalSettings)
            If gsDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                PMApplication.SavePMGlobalSettings(gsDlg.GlobalSettings)

                ' The list is re-read after the global settings are saved.
                LoadPMapps()
            End If
        Catch ex As SecurityException
            ' The user does not have the permissions required to read from the registry key.
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, False, "")
            MessageBox.Show("Requested registry access is not allowed, please run this application as Administrator.", ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As UnauthorizedAccessException
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, False, "")
            MessageBox.Show("Access to a path is denied, please run this application as Administrator.", ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub

    Private Sub MNUCreateDatFiles_Click(sender As Object, e As EventArgs) Handles MNUCreateDatFiles.Click
        Try
            Dim currentPMappName As String = Me.SelectedPMappName
            If Not String.IsNullOrEmpty(currentPMappName) Then
                Dim fbDialog As New FolderBrowserDialog
                With fbDialog
                    .Description = My.Resources.Resources.SelectDatFolder
                    ' The folder picker starts in the user's Documents folder. Cancelling exports
                    ' nothing.
                    .SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                    If .ShowDialog = System.Windows.Forms.DialogResult.OK Then
                        Dim exportPath As String = .SelectedPath
                        Dim pmApp As PMApplication = New PMApplication(currentPMappName, True)
                        pmApp.PublishTemplatesExtended("", exportPath)
                        pmApp.Close()
                        MessageBox.Show(String.Format(My.Resources.Resources.DatFilesExported, exportPath), "ProMo+", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End With
            End If
        Catch ex As Exception
            ProMoPlus.Common.CommonUtility.HandleGeneralError(ex, True, "")
        End Try
    End Sub
End Class
