' Implements the main form's handlers for ribbon toggles, MDI window layout, keyboard undo/redo,
' the update-policy combo box, the update launcher, help and the recent-documents pin lists. The
' update policy is held as a number from 0 to 3 in ComboBoxUpdateSelectedItem.
' ReadUpdateStatusFromRegistry and the combo's change handler set that number,
' WriteUpdateStatusToRegistry stores it, and UpdateComboBoxUpdate turns it back into combo text
' and button states. DontFireComboBoxUpdateEvent is shared state that stops the combo from
' reacting to its own programmatic text changes. CustomersManual is filled by UpdateComboBoxUpdate
' and read later by the custom help button.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports QDAPI
Imports QDAPI.Common
Imports QDAPI.CommonFunctions
Imports System.Windows.Forms
Imports LorsaTro.Common

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements QDAPI.ImacrosMDIMenus, QDAPI.IGuiInterface,
               LorsaTro.Common.IMyWWMainform
    Implements QDV.IProgressStatus

#Region "Declaration"

#End Region

#Region " Form Control event "
    ''' <summary>
    ''' Mirrors the interface's checked state onto the ribbon button, so a state change made
    ''' elsewhere shows on the ribbon.
    ''' </summary>
    Sub ToggleMapNegotiationOnMaterial(checked As Boolean) Implements IGuiInterface.ToggleMapNegotiationOnMaterial
        Me.ToggleButtonMapNegotiation.Pressed = checked
    End Sub

    Sub ToggleMapEfficiencyOnWorkforce(ByVal checked As Boolean) Implements IGuiInterface.ToggleMapEfficiencyOnWorkforce
        Me.ToggleButtonMapEfficiency.Pressed = checked
    End Sub

    Public Sub ToggleButtonTreeFieldIdentification(treeFieldIdentification As QDVDatabase.IndexFields)
        ' The Static array is built on the first call and reused afterwards, so it holds the same
        ' four button references for the form's lifetime.
        Static TreeFieldToggleButtons As ToggleButton() = {Me.ToggleButtonTreeFieldReference,
                                  Me.ToggleButtonTreeFieldFamily,
                                  Me.ToggleButtonTreeFieldUserDefinedField,
                                  Me.ToggleButtonTreeFieldManufacturer}

        For Each oToggleButtonTreeFieldIdentification As ToggleButton In TreeFieldToggleButtons
            ' A button matches when its Tag text equals the enum member's name. Only the first
            ' match is pressed, and the others are not released here. If no Tag matches, nothing
            ' changes.
            If oToggleButtonTreeFieldIdentification.Tag.ToString = treeFieldIdentification.ToString Then
                oToggleButtonTreeFieldIdentification.Pressed = True
                Exit For
            End If
        Next
    End Sub


#Region " Handle WINDOWS Arrangement Style "
    Private Sub WindowArrange_Executed(sender As Object, e As CommandExecutedEventArgs)

        ' The invoking button's Tag selects the MDI layout. A Tag outside these four values leaves
        ' the child windows as they are.
        Select Case DirectCast(e.Invoker, Button).Tag.ToString
            Case "Horizontal"
                Me.LayoutMdi(MdiLayout.TileHorizontal)
            Case "Vertical"
                Me.LayoutMdi(MdiLayout.TileVertical)
            Case "Cascade"
                Me.LayoutMdi(MdiLayout.Cascade)
            Case "ArrangeIcons"
                Me.LayoutMdi(MdiLayout.ArrangeIcons)
        End Select
    End Sub

#End Region
#Region "GRP Registration Image HTTP"

    Private Sub MainSiteUrl_Click(sender As Object, e As EventArgs) Handles MainSiteUrl.Click
        Process.Start("http://www.product-site.example")
    End Sub

#End Region

#End Region

    Private Sub Mainform_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Shortcuts are handled only when they are switched on and the Conversion module is not
        ' active. In every other case the keys pass through untouched.
        If Not (ShowShortcuts AndAlso _CurrentQDVModule <> EQDVModule.QDV_2_Conversion) Then
            Return
        End If

        ' KeyDown only marks Ctrl+Y and Ctrl+Z as handled. The command itself runs in KeyUp, so
        ' holding the keys down and getting auto-repeated KeyDown events does not repeat undo or
        ' redo.
        Select Case e.KeyCode
            Case Keys.Y
                If e.Control Then e.Handled = True
            Case Keys.Z
                If e.Control Then e.Handled = True
        End Select
    End Sub

    Private Sub Mainform_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If Not (ShowShortcuts AndAlso _CurrentQDVModule <> EQDVModule.QDV_2_Conversion) Then
            Return
        End If

        Select Case e.KeyCode
            Case Keys.Y
                If e.Control Then
                    ApplicationCommands.Redo.Execute(Nothing, Nothing)
                    e.Handled = True
                End If
            Case Keys.Z
                If e.Control Then
                    ApplicationCommands.Undo.Execute(Nothing, Nothing)
                    e.Handled = True
                End If
        End Select
    End Sub

    Private Sub Button29_Click(sender As Object, e As EventArgs) Handles ButtonUpdateNow.Click
        CheckUpdatesNow()
    End Sub

    ''' <summary>
    ''' Launches the external updater with a product switch, the UI language and /UI. For example,
    ''' the Projects licence with language code "fr" gives the arguments "/2 /fr /UI".
    ''' </summary>
    Private Sub CheckUpdatesNow()
        If IO.File.Exists(CommonUtility.ApplicationStartupPath() & "\CheckUpdates.exe") Then
            Dim productCode As String = ""
            Select Case Version
                Case LicenseVersion.QDV7Version
                    productCode = "/1"
                Case LicenseVersion.QDV7Projects
                    productCode = "/2"
                Case LicenseVersion.QDV7Devis
                    productCode = "/3"
                ' Any licence version not listed, including unexpected values, maps to product
                ' switch "/4".
                Case Else
                    productCode = "/4"
            End Select

            productCode = productCode & " /" & MyAPI.CommonSettings.UserInterfaceLanguageCode & " /UI"
            ' The session flag is set before launching, so it stays set even if the process start
            ' below throws.
            CommonFunctions.UpdateWasRequestedInThisSession = True
            Try
                ' Ends updater instances that are already running so that only the new one runs.
                ' At most ten are attempted: the counter reaches 11 on the eleventh process and
                ' the loop exits. Failures to kill or to enumerate are ignored.
                Dim processes() As Process = Diagnostics.Process.GetProcessesByName("checkupdates")
                Dim count As Integer = 0
                For Each proc As Process In processes

                    count += 1
                    If count > 10 Then Exit For
                    Try
                        proc.Kill()
                    Catch
                    End Try
                Next
            Catch
            End Try
            ' Lets pending UI messages run before the new process starts.
            Application.DoEvents()
            Diagnostics.Process.Start(CommonUtility.ApplicationStartupPath() & "\CheckUpdates.exe", productCode)
        Else
            Common.MsgBox(My.Resources.CannotFind & " " + CommonUtility.ApplicationStartupPath() & "\CheckUpdates.exe" & vbCrLf & vbCrLf & My.Resources.PleaseReinstall, MsgBoxStyle.Critical, My.Resources.CannotFind)
        End If
    End Sub

    Private Sub Button38_Click(sender As Object, e As EventArgs) Handles Button38.Click
        Diagnostics.Process.Start("http://www.bugtracker.example/btnet/default.aspx")
    End Sub

    Private Sub ComboBoxUpdate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxUpdate.SelectedIndexChanged
        ' Set while UpdateComboBoxUpdate rewrites the combo text. Without this guard, that rewrite
        ' would re-enter this handler and show the confirmation again.
        If DontFireComboBoxUpdateEvent Then Exit Sub
        Dim showDialog As MsgBoxResult = 0
        Dim newValue As Integer = 0
        Dim selectionText As String = ""
        selectionText = My.Resources.WantToContinueThisOption
        ' Maps the chosen text to the stored policy number: 1 official and beta, 2 manual only, 3
        ' no updates, and anything else 0 official only. Each choice asks for confirmation first.
        Select Case ComboBoxUpdate.Text
            Case My.Resources.DownloadPromptOfficialBeta
                showDialog = Common.MsgBox(My.Resources.WillDownloadOfficialAndBeta & vbCrLf & vbCrLf & selectionText, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Resources.InstallOfficialAndBeta)
                newValue = 1
            Case My.Resources.AllowOnlyManualInstall
                showDialog = Common.MsgBox(My.Resources.AutomaticDownloadDisabled & vbCrLf & vbCrLf & selectionText, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Resources.InstallUpdatesManually)
                newValue = 2
            Case My.Resources.DisableUpdates
                showDialog = Common.MsgBox(My.Resources.WontReceiveUpdateInfo & vbCrLf & vbCrLf & selectionText, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Resources.NeverUpdate)
                newValue = 3
            Case Else
                showDialog = Common.MsgBox(My.Resources.DownloadOfficialUpdates & vbCrLf & vbCrLf & selectionText, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, My.Resources.OnlyOfficialUpdates)
                newValue = 0
        End Select

        ' The number is saved only when OK is pressed. UpdateComboBoxUpdate runs either way, so a
        ' cancel puts the combo text back to the stored policy.
        If showDialog = vbOK Then
            ComboBoxUpdateSelectedItem = newValue
            WriteUpdateStatusToRegistry()
        End If
        UpdateComboBoxUpdate()
    End Sub

    ''' <summary>
    ''' Turns ComboBoxUpdateSelectedItem into combo text and button states. The beta link shows only
    ''' for policy 1, and Update now is disabled only for policy 3. Disable locks the combo.
    ''' </summary>
    Private Sub UpdateComboBoxUpdate(Optional Disable As Boolean = False)
        DontFireComboBoxUpdateEvent = True
        Select Case ComboBoxUpdateSelectedItem
            Case 1
                ComboBoxUpdate.Text = My.Resources.DownloadPromptOfficialBeta
                Button38.Visible = True 'beta link
                ButtonUpdateNow.Enabled = True

            Case 2
                ComboBoxUpdate.Text = My.Resources.AllowOnlyManualInstall
                Button38.Visible = False 'beta link
                ButtonUpdateNow.Enabled = True

            Case 3
                ComboBoxUpdate.Text = My.Resources.DisableUpdates
                Button38.Visible = False 'beta link
                ButtonUpdateNow.Enabled = False

            Case Else
                ComboBoxUpdate.Text = My.Resources.DownloadPromptOfficial
                Button38.Visible = False 'beta link
                ButtonUpdateNow.Enabled = True
        End Select
        DontFireComboBoxUpdateEvent = False
        If Disable Then
            ComboBoxUpdate.Enabled = False
        Else
            ComboBoxUpdate.Enabled = True
        End If


        Dim startupPath As String = CommonUtility.ApplicationStartupPath
        Dim manualFileName As String = "customers_manual.txt"
        ' Only the first line of the file is read. It names the customer manual, either as a link
        ' starting with "http" or as a file name relative to the startup folder.
        If File.Exists(startupPath & "\" & manualFileName) Then
            Using reader As New StreamReader(startupPath & "\" & manualFileName)
                CustomersManual = reader.ReadLine
            End Using
        End If
        ' When a manual is named, its button is shown and the standard help button shrinks to 435
        ' - 246 = 189 pixels to make room.
        If CustomersManual <> "" Then
            ButtonHelpPageMyHelp.Visible = True
            ButtonHelpPageHelp.Width = 435 - 246
        End If
        ' For a non-administrator on a terminal server or Citrix session, both update controls are
        ' disabled whatever Disable says.
        If CommonFunctions.IsRunningTSEOrCitrix AndAlso Not CommonFunctions.CurrentUserIsAdmin Then
            ComboBoxUpdate.Enabled = False
            ButtonUpdateNow.Enabled = False
        End If
    End Sub

    Private Sub ButtonHelpPageMyHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelpPageMyHelp.Click
        Dim startupPath As String = CommonUtility.ApplicationStartupPath
        Try
            ' Values starting with "http" go straight to the shell. Other values are opened only
            ' if the file exists under the startup folder, and nothing happens when it does not.
            If CustomersManual.StartsWith("http") Then
                Diagnostics.Process.Start(CustomersManual)
            Else
                If File.Exists(startupPath & "\" & CustomersManual) Then
                    Diagnostics.Process.Start(startupPath & "\" & CustomersManual)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the policy number as a keyword. These are the same four keywords
    ''' ReadUpdateStatusFromRegistry recognises, and any number outside 1 to 3 is written as the
    ''' official-only keyword.
    ''' </summary>
    Private Sub WriteUpdateStatusToRegistry()

        Dim stat As String = ""
        Select Case ComboBoxUpdateSelectedItem
            Case 1
                stat = "AUTOMATIC_OFFICIAL_AND_BETA"
            Case 2
                stat = "MANUAL_OFFICIAL_ONLY"
            Case 3
                stat = "NO_UPDATE_ALLOWED"
            Case Else
                stat = "AUTOMATIC_OFFICIAL_ONLY"
        End Select
        CommonUtility.AccessRegistry.WriteAKey("UpdateStatus", stat, CommonUtility.AccessRegistry.DataType.vbstring)
    End Sub

    Private Sub ReadUpdateStatusFromRegistry()
        ' The status from the file is trimmed and upper-cased before matching. A recognised
        ' keyword here wins over the registry and locks the combo, so the user cannot change a
        ' policy set this way.
        Dim theStatus As String = Trim(UCase(CommonUtility.AccessRegistry.ReadUpdateStatusFromFile))
        Select Case theStatus
            Case "AUTOMATIC_OFFICIAL_AND_BETA"
                ComboBoxUpdateSelectedItem = 1
                UpdateComboBoxUpdate(True)
                Exit Sub
            Case "MANUAL_OFFICIAL_ONLY"
                ComboBoxUpdateSelectedItem = 2
                UpdateComboBoxUpdate(True)
                Exit Sub
            Case "NO_UPDATE_ALLOWED"
                ComboBoxUpdateSelectedItem = 3
                UpdateComboBoxUpdate(True)
                Exit Sub
            Case "AUTOMATIC_OFFICIAL_ONLY"
                ComboBoxUpdateSelectedItem = 0
                UpdateComboBoxUpdate(True)
                Exit Sub
        End Select
        Dim result As Object = Nothing
        Dim disable As Boolean = False
        ' Falls back to the registry when the file gives no recognised keyword. Here the text is
        ' matched exactly, without trimming or case folding, and any other text becomes policy 0.
        ' When no value is found, the current ComboBoxUpdateSelectedItem is kept.
        result = CommonUtility.AccessRegistry.ReadAKeyCUandLM("UpdateStatus", disable)
        If Not IsNothing(result) Then
            theStatus = CStr(result)
            Select Case theStatus
                Case "AUTOMATIC_OFFICIAL_AND_BETA"
                    ComboBoxUpdateSelectedItem = 1
                Case "MANUAL_OFFICIAL_ONLY"
                    ComboBoxUpdateSelectedItem = 2
                Case "NO_UPDATE_ALLOWED"
                    ComboBoxUpdateSelectedItem = 3
                Case Else
                    ComboBoxUpdateSelectedItem = 0
            End Select
        End If

        ' Whether the combo is locked follows the disable variable as it stands after the registry
        ' read.
        If disable Then
            UpdateComboBoxUpdate(True)
        Else
            UpdateComboBoxUpdate(False)
        End If
    End Sub

    Private Function ReadUpdateAddressFromRegistry() As String
        ' An address from the file takes precedence. The registry is read only when the file gives
        ' an empty string, and a value that cannot be converted to a string gives "".
        Dim theAddress As String = CommonUtility.AccessRegistry.ReadUpdateAddressFromFile
        If theAddress = "" Then
            Dim reg As Object = Nothing
            Dim UpdateAddress As String = ""
            reg = CommonUtility.AccessRegistry.ReadAKeyLMQDV("SOFTWARE\QDV\MAIN", "UpdateAddress")
            If Not IsNothing(reg) Then
                Try
                    UpdateAddress = CType(reg, String)
                Catch
                End Try
                Return UpdateAddress
            End If
        End If
        Return theAddress
    End Function


#Region "Recent Documents Pin List"

    ''' <summary>
    ''' Add a recent document
    ''' (Do not record Temp Quotation(s))
    ''' </summary>
    ''' <param name="filePath">[string] path of the new document to add</param>
    ''' <param name="type">[string] type of the document</param>
    Public Sub AddRecentDocument(filePath As String, Optional type As String = Nothing) Implements IGuiInterface.AddRecentDocument
        ' In the Versions Management module, a path whose lower-cased form contains the
        ' lower-cased user temp folder is not recorded. Settings are saved in every case.
        Dim record As Boolean = True
        'remove quotation(s) in the user temp folder
        If _CurrentQDVModule = EQDVModule.QDV_1_Versions_Management Then
            Dim sTempPath As String = IO.Path.GetTempPath.ToLower
            If filePath.ToLower.Contains(sTempPath) Then record = False
        End If
        If record Then RecentDocuments.AddRecentDocument(filePath, type)
        SaveQDVSettings()
    End Sub

    Private Sub PinListRecentDocuments_ItemClick(sender As Object, e As PinItemEventArgs) Handles PinListRecentDocuments.ItemClick
        ' The backstage view is hidden before the command runs, so whatever the command opens is
        ' not covered by it.
        SampleBackstageView.Visible = False

        With PinListRecentDocuments.Command
            ' The pinned item's tooltip text is what the list's command receives as its data.
            .Data = e.PinItem.ButtonTooltipText
            .Execute()
        End With
    End Sub

    Private Sub PinListRecentPlaces_ItemClick(sender As Object, e As PinItemEventArgs) Handles PinListRecentPlaces.ItemClick
        SampleBackstageView.Visible = False

        With PinListRecentPlaces.Command
            .Data = e.PinItem.ButtonTooltipText
            .Execute()
        End With
    End Sub

    ''' <summary>
    ''' In Versions Management the icon comes from the file extension, compared in lower case, and
    ''' the SQL variants share the icons of their plain counterparts. The other modules use one icon
    ''' each, whatever the file.
    ''' </summary>
    Private Function getRecentDocumentImage(filePath As String, type As String) As Image
        Dim image As Image

        Select Case _CurrentQDVModule
            Case EQDVModule.QDV_1_Versions_Management
                Select Case IO.Path.GetExtension(filePath).ToLower
                    Case ".qdv"
                        image = My.Resources.logoqdv
                    Case ".qdb"
                        image = My.Resources.logoqdb
                    Case ".sqlqdb"
                        image = My.Resources.logoqdb
                    Case ".grp"
                        image = My.Resources.logogrp
                    Case ".sqlgrp"
                        image = My.Resources.logogrp
                    Case Else
                        image = My.Resources.artDBlocal
                End Select
            Case EQDVModule.QDV_2_Conversion
                image = My.Resources.Excel_32
            Case EQDVModule.QDV_4_Projects_Management
                image = My.Resources.logo_lorsatro_devis_16_true
            Case Else
                image = My.Resources.artDBlocal
        End Select

        Return image
    End Function

    Private Sub BackstageViewButtonBrowser_Click(sender As Object, e As EventArgs) Handles BackstageViewButtonBrowser.Click
        Dim theProcess As New Process()
        Dim QDVSearchExe As String = ""
        ' With a debugger attached, a fixed install path is used, and only for two particular user
        ' names. Every other user gets an empty path and the error message below. Without a
        ' debugger, the executable is expected beside the application.
        If Debugger.IsAttached Then
            If Environment.UserName = "jdoe" Then
                If File.Exists("C:\program files\QDV 7\QDV7 Search.exe") Then
                    QDVSearchExe = "C:\program files\QDV 7\QDV7 Search.exe"
                End If
            ElseIf Environment.UserName = "asmith" Then
                If File.Exists("C:\program files\QDV 7\QDV7 Search.exe") Then
                    QDVSearchExe = "C:\program files\QDV 7\QDV7 Search.exe"
                End If
            End If
        Else
            QDVSearchExe = Application.StartupPath & "\QDV7 Search.exe"
        End If

        If QDVSearchExe = "" Then
            Common.MsgBox("Cannot find 'QD7 Search.exe'!", MsgBoxStyle.Critical, "")
            Exit Sub
        End If

        If File.Exists(QDVSearchExe) Then
            theProcess.StartInfo.FileName = QDVSearchExe
            ' The NOSPLASHSCREEN argument is passed, and the working directory is the application
            ' folder.
            theProcess.StartInfo.Arguments = "NOSPLASHSCREEN"
            theProcess.StartInfo.WorkingDirectory = Application.StartupPath
            theProcess.Start()
        Else
            Common.MsgBox("Cannot find: " + QDVSearchExe + "!", MsgBoxStyle.Critical, "")
        End If

    End Sub

    Private Sub ButtonHelpPageHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelpPageHelp.Click, MainRibbon.HelpButtonClick
        ' Conversion and Projects Management each have a help topic. Versions Management and any
        ' other module get no topic, so the table of contents or the help index page opens
        ' instead.
        Dim activeModule = Me.CurrentQDVModule
        Dim helpTopic As String = ""
        Select Case activeModule
            Case EQDVModule.QDV_2_Conversion
                helpTopic = "Conversion"
            Case EQDVModule.QDV_4_Projects_Management
                helpTopic = "Projects_Management"
            Case EQDVModule.QDV_1_Versions_Management
        End Select

        Dim usedLanguage = Me.GetUsedLanguage
        ' The help file name carries the language code, with an empty code meaning English. For
        ' example, "fr-FR" gives "DocQDV7FR.chm", while English, Dutch and German all give
        ' "DocQDV7EN.chm".
        Dim ChmFile As String = "DocQDV7" & If(usedLanguage = "", "EN", usedLanguage) & ".chm"
        If File.Exists(CommonUtility.ApplicationStartupPath & "\" & ChmFile) Then
            If helpTopic = "" Then
                Help.ShowHelp(Me, ChmFile, HelpNavigator.TableOfContents, Nothing)
            Else
                Help.ShowHelp(Me, ChmFile, HelpNavigator.Topic, helpTopic & ".htm")
            End If
        Else
            ' When no local help file exists, the online help is opened instead, with a language
            ' folder added only when the code is not empty and the topic page appended as a query.
            If helpTopic = "" Then
                Help.ShowHelp(Me, "http://www.help-site.example/qdv7helper/" & If(usedLanguage = "", "", usedLanguage & "/") & "HTML/index.html")
            Else
                Help.ShowHelp(Me, "http://www.help-site.example/qdv7helper/" & If(usedLanguage = "", "", usedLanguage & "/") & "HTML/index.html" & If(helpTopic <> "", "?", "") & helpTopic & ".htm")
            End If
        End If
    End Sub

    Private Function GetUsedLanguage() As String
        ' Takes the first two letters of the upper-cased interface language. English, Dutch and
        ' German become "" so they fall back to the default help. French and any other code, such
        ' as "ES", are returned unchanged.
        Dim usedLanguage = MyAPI.CommonSettings.UserInterfaceLanguageCode.ToUpper
        usedLanguage = usedLanguage.Substring(0, 2)

        Select Case usedLanguage
            Case "EN"
                usedLanguage = ""
            Case "FR"
                'usedLanguage continues to be equal to "FR"
            Case "NL"
                usedLanguage = ""
            Case "DE"
                usedLanguage = ""
        End Select

        Return usedLanguage
    End Function

    Private Sub Button42_Click(sender As Object, e As EventArgs) Handles Button42.Click
        ShowWhatsNew()
    End Sub


#End Region


    ''' <summary>
    ''' Setting this property updates the status label and calls Refresh, so the new text is painted
    ''' at once even while long synchronous work keeps the message loop busy.
    ''' </summary>
    Public WriteOnly Property ProgressStatus As String Implements QDV.IProgressStatus.ProgressStatus
        Set(value As String)
            ProgressStatusLabel.Text = value
            Me.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Used when there is no licence. The help panel is made visible but disabled, and the
    ''' backstage view and the whole ribbon are disabled, so no menu can be used.
    ''' </summary>
    Private Sub LockAllMenusNoLicense()
        PanelHelpPage.Visible = True
        SampleBackstageView.Enabled = False
        PanelHelpPage.Enabled = False
        MainRibbon.BackstageViewVisible = True
        MainRibbon.Enabled = False
    End Sub

End Class
