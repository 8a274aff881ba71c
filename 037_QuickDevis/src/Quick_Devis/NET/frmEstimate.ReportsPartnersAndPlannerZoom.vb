' Ribbon command handlers for the estimate form cover parent-file creation, imports, the
' management and contract databases, reports and analytics, partner-application commands, progress
' versions and planner zoom. Most handlers first call WhereAmI and act only for certain view
' codes, then delegate to helpers such as clPartnerApplications, clMinutes, clPlanner or Sharing.
' The report handlers read a 24-character branch ID from the active row of wbViewBoQ.
' SelectVersionIfAny turns a version choice into a map from version number to that branch's
' identifier in each version. Dialogs are shown modally and disposed after closing.
Imports Elegant.Ui
Imports Quick_Devis.NET
Imports QDAPI
Imports MelneRia
Imports LorsaTroAPI
Imports AlroNia
Imports LorsaTroCalcLib
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Data
Imports LorsaTro.WorkbookView
Imports LorsaTroGroupManager
Imports SyveVik
Imports LorsaTro.Data

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements IEstimateOptions
    Implements QDAPI.IMacrosFrmEstimate
    Implements QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Asks for a destination path and lets a user event cancel the operation. It then remembers
    ''' the chosen folder and has Sharing.CreateFileForParent write the file from the current
    ''' estimate. The waiting bar is stopped on success, on a False result and in the catch block,
    ''' so an exception never leaves it running.
    ''' </summary>
    Private Sub CreateFileForParent_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Dim MySaveDlg As New SaveFileDialog
            Dim fs As String = ""

            With MySaveDlg
                .Title = My.Resources.MDI_EstimateSaveAs
                .Filter = My.Resources.EstimateSettings_Dlg_Filter1

                ' Set initial Directory only if we did defined one before (or selected one before for other Estimate files)
                If MyAPI.MainSettings.DirConsolidatedEstimates <> "" Then
                    .InitialDirectory = MyAPI.MainSettings.DirConsolidatedEstimates
                Else
                    ' Falls back to the folder of the estimate's own file when no
                    ' consolidated-estimates folder has been stored yet.
                    .InitialDirectory = IO.Path.GetDirectoryName(MatchingEstimate.FullPathOnDisk)
                End If
                .CheckPathExists = True
                Dim Res As DialogResult = .ShowDialog()

                ' FileName is read before Dispose so the path is kept. A cancelled dialog or an
                ' empty name leaves before any user event fires or any setting changes.
                fs = .FileName
                .Dispose()
                If Res <> System.Windows.Forms.DialogResult.OK Or fs = "" Then Exit Sub
            End With
            ' A True result from FireUserEvent means the named user event vetoed the operation. It
            ' comes before the waiting bar starts, so nothing has to be stopped on this exit.
            If FireUserEvent("On_Before_Create_File_For_Parent") Then Exit Sub

            ' The waiting bar is started only once a path is confirmed and not vetoed, with 100 as
            ' its step total.
            clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.CreateEstimateForParent, 100, True, False)

            ' update .InitialDirectory for next time
            MyAPI.MainSettings.DirConsolidatedEstimates = IO.Path.GetDirectoryName(fs)

            ' The folder stored just above stays saved even when CreateFileForParent returns
            ' False. Only a True result shows the confirmation message containing the path.
            If Sharing.CreateFileForParent(MatchingEstimate, fs, False, False) Then
                clGuiWrapper.MainWaitingBar.StopAllProcesses()
                MsgBox(String.Format(My.Resources.FileForParentCreated, fs), MsgBoxStyle.Information, My.Resources.General_Information, Nothing)
            Else
                clGuiWrapper.MainWaitingBar.StopAllProcesses()
            End If

        Catch ex As Exception
            clGuiWrapper.MainWaitingBar.StopAllProcesses()
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the import dialog modally, owned by this form, then repaints the current view whether
    ''' or not anything was imported. Errors from either step go to MyError.
    ''' </summary>
    Private Sub ImportDataFrom_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

        Try
            Dim frm As New frmImportSharedEstimate(Me)
            frm.ShowDialog(Me)
            frm.Dispose()

            ' refresh view
            RepaintCurrentView(False, False, True)

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub


    ''' <summary>
    ''' Shows the settings loader modally and then sets the bottom-view flag and runs the WBS check
    ''' unconditionally, even if the dialog was closed without loading anything. There is no Try
    ''' block here, so exceptions leave this handler.
    ''' </summary>
    Private Sub ImportSettings_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim LoadDefaultSettings As New LoadSettings(Me, False)
        LoadDefaultSettings.ShowDialog()
        If Not IsNothing(LoadDefaultSettings) Then LoadDefaultSettings.Dispose()

        ' when called outside of Applyreferentialupdates and loops (TaskManagerBottom) we must enforce Bottom View reconstruction
        MatchingEstimate.namesInBottomViewOfMinutesMightBeWrong = True
        MatchingEstimate.CheckmustHandleWorkbookWrittingToWBSVariables()
    End Sub

    ''' <summary>
    ''' Delegates entirely to EstimateCalc.WriteProjectData with the BuildManagementDatabase code
    ''' point and no extra object. Exceptions escape this handler uncaught.
    ''' </summary>
    Private Sub UpdateManagementDatabase_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        ' By default we try to update the contract database but if it fails we try to create one structure
        EstimateCalc.WriteProjectData(AlroNia.EstimateCalculation.CodePoint.BuildManagementDatabase, False, Nothing)
    End Sub

    ''' <summary>
    ''' The Using block disposes the contract-database dialog even if ShowDialog throws. The view is
    ''' repainted only after a normal close.
    ''' </summary>
    Private Sub BuildContractDatabase_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Try
            Using frm As New frmContractDatabase(MatchingEstimate, MyAPI.MainWaitingBar)
                frm.ShowDialog()
            End Using
            ' refresh view
            RepaintCurrentView(False, False, True)

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when this form has no MDI children; otherwise the click does nothing. The designer
    ''' is launched blank with an empty second argument.
    ''' </summary>
    Private Sub ButtonReportDesigner_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        If Me.MdiChildren.Count = 0 Then
            ' only if no estimate is opened
            Dim FastReportDesigner As New StimulsoftReportDesigner
            FastReportDesigner.LaunchBlankReportDesigner(MyApi, "")
        End If
    End Sub

    ''' <summary>
    ''' Opens the analytics reports dialog for the current estimate, with Nothing as its second
    ''' argument.
    ''' </summary>
    Private Sub ButtonReportingEngine_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim AnalyticsDashBoard As New QDVAnalytics.frmAnalyticsReports(MyApi, Nothing, MatchingEstimate)
        AnalyticsDashBoard.ShowDialog()
        If Not IsNothing(AnalyticsDashBoard) Then AnalyticsDashBoard.Dispose()
    End Sub

    ''' <summary>
    ''' Works only in views "A" and "B". It derives a branch ID and a label from the active row,
    ''' initializes clOverhead and opens the reports dialog. When no ID is found both strings stay
    ''' empty.
    ''' </summary>
    Private Sub ButtonViewReports_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(True, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            Dim CurrentHexID As String = ""
            Dim VersionOrProgressName As String = ""

            ' WhereAmI is called again with the same arguments, and the Select relies on it
            ' returning the same code as the check above.
            Select Case WhereAmI(True, False)
                Case "A"
                    ' In view "A" the ID comes from column 220 of the active row, and rows 0 and 1
                    ' are skipped. When the ID equals the fixed value that SelectVersionIfAny
                    ' treats as the entire estimate, the column 0 name is not read and stays
                    ' empty.
                    Dim CurrentRow As Integer = wbViewBoQ.ActiveCell.Row
                    If CurrentRow >= 2 Then
                        CurrentHexID = wbViewBoQ.ActiveWorksheet.Cells(CurrentRow, 220).Text
                        If CurrentHexID <> "001000000000000000000000" Then
                            VersionOrProgressName = wbViewBoQ.ActiveWorksheet.Cells(CurrentRow, 0).Text.Trim
                        End If
                    End If

                Case "B"
                    ' In view "B" the scan walks up from the active row to row 12 and stops at the
                    ' first column 0 text that is exactly 24 characters long. That text is the ID,
                    ' and its label comes from column 26. Example: active row 20 with such a text
                    ' only at row 15 checks rows 20 down to 15 and stops at 15. An active row
                    ' below 12 yields no ID.
                    Dim CurrentRow As Integer = wbViewBoQ.ActiveCell.Row
                    If CurrentRow >= 12 Then
                        For i As Integer = CurrentRow To 12 Step -1
                            If wbViewBoQ.ActiveWorksheet.Cells(i, 0).Text.Length = 24 Then
                                CurrentHexID = wbViewBoQ.ActiveWorksheet.Cells(i, 0).Text
                                If CurrentHexID <> "001000000000000000000000" Then
                                    VersionOrProgressName = wbViewBoQ.ActiveWorksheet.Cells(i, 26).Text.Trim
                                End If
                                Exit For
                            End If
                        Next
                    End If
            End Select

            ' clOverhead is initialized before the dialog is built. The dialog receives the
            ' estimate, the ID, the label and the API.
            clOverhead.Initialize(False)
            Dim frm As New QDVAnalytics.frmReports(MatchingEstimate, CurrentHexID, VersionOrProgressName, MyApi)
            frm.ShowDialog(Me)
            If Not IsNothing(frm) Then frm.Dispose()

        End If
    End Sub

    ' old one
    Private Sub ButtonCreateDataSource_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

        ' Detects the branch ID the same way as ButtonViewReports but reads no label here. The
        ' label is filled in later through the ByRef argument of SelectVersionIfAny.
        Dim whereruning As String = WhereAmI(True, False)
        If whereruning = "A" OrElse whereruning = "B" Then

            Dim CurrentHexID As String = ""
            Dim VersionOrProgressName As String

            Select Case WhereAmI(True, False)
                Case "A"
                    Dim CurrentRow As Integer = wbViewBoQ.ActiveCell.Row
                    If CurrentRow >= 2 Then
                        CurrentHexID = wbViewBoQ.ActiveWorksheet.Cells(CurrentRow, 220).Text
                    End If

                Case "B"
                    Dim CurrentRow As Integer = wbViewBoQ.ActiveCell.Row
                    If CurrentRow >= 12 Then
                        For i As Integer = CurrentRow To 12 Step -1
                            If wbViewBoQ.ActiveWorksheet.Cells(i, 0).Text.Length = 24 Then
                                CurrentHexID = wbViewBoQ.ActiveWorksheet.Cells(i, 0).Text
                                Exit For
                            End If
                        Next
                    End If
            End Select

            ' Cleared before the ByRef call. SelectVersionIfAny always overwrites it, either with
            ' the current-version text or with the text of the chosen versions.
            VersionOrProgressName = ""
            ' A Nothing or empty result covers a cancelled choice and a branch missing from every
            ' chosen version, and either way the analytics dialog is not opened.
            Dim VersionsSelection As Dictionary(Of Integer, String) = SelectVersionIfAny(CurrentHexID, VersionOrProgressName, False)
            If IsNothing(VersionsSelection) OrElse VersionsSelection.Count = 0 Then Exit Sub
            ' Only the first key, a version number, is passed on, and it is 0 when the estimate
            ' has a single version. The ID passed is CurrentHexID, which SelectVersionIfAny blanks
            ' if it was not exactly 24 characters.
            Dim SelectedVersion As Integer = VersionsSelection.Keys(0)

            clOverhead.Initialize(False)
            Dim newanalytique As New QDVAnalytics.frmAnalytics(MatchingEstimate, CurrentHexID, SelectedVersion, VersionOrProgressName, MyApi)
            newanalytique.ShowDialog(Me)
            If Not IsNothing(newanalytique) Then newanalytique.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' Returns a map from version number to the branch identifier in that version, or Nothing when
    ''' there is nothing to analyse. Both ByRef arguments may be rewritten for the caller.
    ''' EnableCheckBoxes is only forwarded to the selection dialog.
    ''' </summary>
    Private Function SelectVersionIfAny(ByRef CurrentHexID As String, ByRef VersionOrProgressName As String, ByVal EnableCheckBoxes As Boolean) As Dictionary(Of Integer, String)
        SelectVersionIfAny = Nothing
        ' initialize values
        If CurrentHexID.Length <> 24 Then CurrentHexID = ""
        ' The label defaults to the current-active-version text. The earlier length check has
        ' already blanked any ID that is not exactly 24 characters.
        VersionOrProgressName = My.Resources.CurrentActiveVersion

        Dim HexIDInOtherVersions As New Dictionary(Of Integer, String)

        ' first extract versions from current estimate file
        Dim Versions As Dictionary(Of String, Integer) = MatchingEstimate.GetCollectionOfVersions()

        ' propose to select a version if there is one
        Dim MessageShown As Boolean = False

        ' The user is asked only when the estimate has more than one version. A single version
        ' skips the dialog entirely.
        If Versions.Count > 1 Then
            Dim VersionsFrm As New QDVAnalytics.frmSelectVersion(MatchingEstimate, EnableCheckBoxes)
            VersionsFrm.ShowDialog()

            If Not IsNothing(VersionsFrm) Then
                ' An empty selection returns Nothing, which both callers treat as a reason to
                ' stop.
                If VersionsFrm._MultipleSelectedVersions.Count <= 0 Then
                    VersionsFrm.Dispose()
                    SelectVersionIfAny = Nothing
                Else
                    Dim VersionsToAnalyse As List(Of Integer) = VersionsFrm._MultipleSelectedVersions

                    ' A real branch (a non-empty ID other than the fixed value) must be translated
                    ' into each chosen version. Otherwise every chosen version maps to an empty
                    ' string.
                    If CurrentHexID <> "" AndAlso CurrentHexID <> "001000000000000000000000" Then
                        ' a specific branch is selected, make sure it will be present in the version selected
                        Dim CurrentGuid As String = MatchingEstimate.GetGuidFromHexIndex(CurrentHexID)
                        ' An ID that has no GUID in this estimate aborts with a beep and returns
                        ' Nothing.
                        If CurrentGuid = "" Then
                            Beep()
                            VersionsFrm.Dispose()
                            SelectVersionIfAny = Nothing
                            Exit Function
                        End If
                        For Each Version As Integer In VersionsToAnalyse
                            If CurrentHexID <> "" AndAlso CurrentHexID <> "001000000000000000000000" Then
                                ' Versions that lack the branch are left out of the map. Example:
                                ' choosing versions 1, 2 and 3 with the branch only in 1 and 3
                                ' gives {1: guid1, 3: guid3} and one information message. With a
                                ' single chosen version that lacks it, the mismatch warning
                                ' appears and Nothing is returned.
                                Dim CorrespondingGuid As String = MatchingEstimate.GetCorrespondingGuidInVersion(CurrentGuid, Version)
                                If CorrespondingGuid = "" Then
                                    ' convert to branch #0
                                    If VersionsToAnalyse.Count = 1 Then
                                        MsgBox(String.Format(My.Resources.CurrentSelectedBanchDoesntMatch, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.NoCorrespondingBranch, Nothing)
                                    ElseIf Not MessageShown Then
                                        ' only show once
                                        MsgBox(My.Resources.NoticeThatBranchIsNotInAllVersions, MsgBoxStyle.Information, My.Resources.NoCorrespondingBranch, Nothing)
                                        ' to ensure we won't show again this message
                                        MessageShown = True
                                    End If
                                Else
                                    HexIDInOtherVersions.Add(Version, CorrespondingGuid)
                                End If
                            End If
                        Next
                        ' Returns Nothing when none of the chosen versions contains the branch.
                        If HexIDInOtherVersions.Count = 0 Then
                            ' if specific branch not in one single select version => exit we will analyse nothing
                            VersionsFrm.Dispose()
                            SelectVersionIfAny = Nothing
                            Exit Function
                        End If
                    Else
                        ' entire estimate is selected (branch #0)
                        For Each Version As Integer In VersionsToAnalyse
                            ' An empty string marks the whole estimate for that version.
                            HexIDInOtherVersions.Add(Version, "")
                        Next
                    End If
                    ' The dialog's text description replaces the default label only when the
                    ' selection succeeds.
                    VersionOrProgressName = VersionsFrm._SelectedAsText
                    VersionsFrm.Dispose()
                    SelectVersionIfAny = HexIDInOtherVersions
                End If
            Else
                SelectVersionIfAny = Nothing
            End If

        Else
            ' only one version
            HexIDInOtherVersions.Add(0, CurrentHexID)
            ' The only version uses key 0, and its value is the possibly blanked hex ID itself,
            ' not a GUID as in the multi-version path.
            SelectVersionIfAny = HexIDInOtherVersions
            Exit Function
        End If
    End Function


    ''' <summary>
    ''' From here on, each partner-application handler forwards to clPartnerApplications only when
    ''' WhereAmI(False, False) returns an allowed view code. Any other view ignores the command
    ''' without a message. This group accepts "A" or "B".
    ''' </summary>
    Private Sub EditUnderTruePlanning_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.EditUnderTruePlanning()
        End If
    End Sub

    Private Sub DeleteTPViewerInfo_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.DeleteTPViewerInfo()
        End If
    End Sub

    Private Sub ImplementTopDownColumn_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.ImplementTopDownColumn()
        End If
    End Sub

    Private Sub ImportFromTruePlanning_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.ImportFromTruePlanning()
        End If
    End Sub

    Private Sub ExportToTruePlanning_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.ExportToTruePlanning()
        End If
    End Sub

    ''' <summary>
    ''' Reimport goes through the shared file reader with True instead of the dedicated import
    ''' method used above.
    ''' </summary>
    Private Sub ReimportTruePlanning_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.ReadTruePlanningFile(True)
        End If
    End Sub

    ''' <summary>
    ''' This import and its settings command run only in view "M".
    ''' </summary>
    Private Sub ImportFromRapsodie_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "M" Then
            clPartnerApplications.ImportFromRapsodie()
        End If
    End Sub

    Private Sub SettingsRapsodie_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "M" Then
            clPartnerApplications.SettingsRapsodie()
        End If
    End Sub

    Private Sub ImportFromSpigao_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.ImportFromSpigao()
        End If
    End Sub

    Private Sub ExportToSpigao_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.ExportToSpigao()
        End If
    End Sub

    Private Sub DownloadAndInstallSpigao_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.DownloadAndInstallSpigao()
        End If
    End Sub

    Private Sub UserSettingsSpigao_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.UserSettingsSpigao()
        End If
    End Sub

    Private Sub ImportLocalSpigaoProject_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.ImportLocalSpigaoProject()
        End If
    End Sub

    ''' <summary>
    ''' These four commands accept "M" as well as "A" and "B".
    ''' </summary>
    Private Sub ViewSelectionInSPIGAOBOQ_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" OrElse whereruning = "M" Then
            clPartnerApplications.ViewSelectionInSPIGAO()
        End If
    End Sub

    Private Sub AboutSPIGAO_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" OrElse whereruning = "M" Then
            clPartnerApplications.AboutSPIGAO()
        End If
    End Sub

    Private Sub View360SPIGAO_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" OrElse whereruning = "M" Then
            clPartnerApplications.View360SPIGAO()
        End If
    End Sub

    Private Sub OpenFolderSPIGAO_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" OrElse whereruning = "M" Then
            clPartnerApplications.OpenFolderSPIGAO()
        End If
    End Sub

    Private Sub ImportFromVecteurPlus_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.ImportFromVecteurPlus()
        End If
    End Sub

    Private Sub ExportToVecteurPlus_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.ExportToVecteurPlus()
        End If
    End Sub

    Private Sub VecteurPlusWebSite_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "A" OrElse whereruning = "B" Then
            clPartnerApplications.VecteurPlusWebSite()
        End If
    End Sub

    ''' <summary>
    ''' These import and settings pairs run only in view "M".
    ''' </summary>
    Private Sub ImportFromElecCalc_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "M" Then
            clPartnerApplications.ImportFromElecCalc()
        End If
    End Sub

    Private Sub SettingsElecCalc_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "M" Then
            clPartnerApplications.SettingsElecCalc()
        End If
    End Sub

    Private Sub ImportFromAutoCad_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "M" Then
            clPartnerApplications.ImportFromAutoCad()
        End If
    End Sub

    Private Sub SettingsAutoCad_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "M" Then
            clPartnerApplications.SettingsAutocad()
        End If
    End Sub


    Private Sub ImportFromXLPro3_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "M" Then
            clPartnerApplications.ImportFromXLPro3()
        End If
    End Sub

    Private Sub SettingsXLPro3_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "M" Then
            clPartnerApplications.SettingsXLPro3()
        End If
    End Sub

    ''' <summary>
    ''' Minutes commands are delegated to clMinutes and only in view "M".
    ''' </summary>
    Private Sub EditSelection_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "M" Then
            clMinutes.EditSelection()
        End If
    End Sub

    Private Sub AdjustQuantities_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "M" Then
            clMinutes.AdjustQuantities()
        End If
    End Sub


    ''' <summary>
    ''' Records VersionFrozen before the versions dialog runs. If the dialog changed it and the
    ''' estimate has a connection, the user profile is rebuilt with the same profile ID and
    ''' stored-password flag.
    ''' </summary>
    Private Sub SelectProgressVersion_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim OldValue As Boolean = MatchingEstimate.VersionFrozen

        Dim CreateNewVersion As New frmVersions(Me, False)
        CreateNewVersion.ShowDialog()
        CreateNewVersion.Dispose()

        If OldValue <> MatchingEstimate.VersionFrozen Then
            If Not IsNothing(MatchingEstimate.EstimateConnection) Then
                ' The new UserProfile replaces clUserProfile, and MatchingEstimate.UserProfile is
                ' pointed at the same instance so the form and the estimate share it.
                clUserProfile = New UserProfile(clUserProfile.ProfileID, MatchingEstimate, True, clUserProfile.StoreThisPassword)
                MatchingEstimate.UserProfile = clUserProfile
            End If
        End If
    End Sub



    ''' <summary>
    ''' Returns early while MDIChildHandler.AdaptRibbonBusy is True, and reacts only in the planner
    ''' views "P1", "PRC", "PR" and "PSK". The command's Data goes through CBool and is passed
    ''' unchanged.
    ''' </summary>
    Private Sub SetZoomToGranularity_DataChanged(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub

        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "P1" OrElse whereruning = "PRC" OrElse whereruning = "PR" OrElse whereruning = "PSK" Then
            clPlanner.SetZoomToGranularity(CBool(e.Command.Data))
        End If
    End Sub

    ''' <summary>
    ''' Inverts the toggle value, so turning minute zoom on (True) calls SetZoomToGranularity(False)
    ''' and turning it off calls it with True. Both toggles drive the same planner setting.
    ''' </summary>
    Private Sub SetZoomToMinute_DataChanged(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub

        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "P1" OrElse whereruning = "PRC" OrElse whereruning = "PR" OrElse whereruning = "PSK" Then
            clPlanner.SetZoomToGranularity(Not CBool(e.Command.Data))
        End If
    End Sub

    ''' <summary>
    ''' The zoom and centering commands forward the original sender and event args to the planner
    ''' handler of the same name, in the same four planner views. Unlike the two data-changed
    ''' handlers, they do not check AdaptRibbonBusy.
    ''' </summary>
    Private Sub ZoomIn_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "P1" OrElse whereruning = "PRC" OrElse whereruning = "PR" OrElse whereruning = "PSK" Then
            clPlanner.ZoomIn_Executed(sender, e)
        End If
    End Sub

    Private Sub ZoomOut_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "P1" OrElse whereruning = "PRC" OrElse whereruning = "PR" OrElse whereruning = "PSK" Then
            clPlanner.ZoomOut_Executed(sender, e)
        End If
    End Sub

    Private Sub ZoomToFit_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "P1" OrElse whereruning = "PRC" OrElse whereruning = "PR" OrElse whereruning = "PSK" Then
            clPlanner.ZoomToFit_Executed(sender, e)
        End If
    End Sub

    Private Sub CenterToday_Executed(ByVal sender As System.Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim whereruning As String = WhereAmI(False, False)
        If whereruning = "P1" OrElse whereruning = "PRC" OrElse whereruning = "PR" OrElse whereruning = "PSK" Then
            clPlanner.CenterToday_Executed(sender, e)
        End If
    End Sub

End Class
End Namespace
