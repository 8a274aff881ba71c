' Handles the estimate window's ribbon commands for in-row documents, technical documents, saving,
' printing and overhead spreading. Most handlers read the active tab code from WhereAmI and pass
' the work to the matching helper object: clBoq for A or B, clMinutes for M, clPlanner, clReports
' or clOverhead. Save and SaveAs share one path. An estimate whose file sits in the system temp
' folder has never been given a location, so Save forwards it to SaveAs. SaveAs picks a target
' file, may drop or rebuild the management link, writes SYS_ file variables, fires
' On_Save_Estimate_As, saves, and can downgrade the file and close the window.
Option Strict Off
Option Explicit On
Imports MelneRia
Imports Ixdaza.EditorConnector


Imports Elegant.Ui
Imports System.Windows.Forms
Imports clGuiWrapper = QDAPI.clGuiWrapper
Imports QDV_Editor
Imports My.Resources
Imports SDModuleCommonMsg = My.Resources.Resources
Imports System.Data.SQLite
Imports OutilsVecteurPlus
Imports PrintProperties.Print_API
Imports QDAPI
Imports System.Drawing.Printing
Imports Ixdaza.CommonApi

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
Inherits System.Windows.Forms.Form
Implements IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Dispatches on the tab code from WhereAmI. Tabs other than A, B and M fall through and
    ''' nothing happens.
    ''' </summary>
    Sub DeleteInrowWorkbook()
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "A" Or CurrentTab = "B" Then
            clBoq.DeleteInrowWorkbook()
        ElseIf CurrentTab = "M" Then
            clMinutes.DeleteInRowWorkbook()
        End If
    End Sub

    ''' <summary>
    ''' On tab M the document kind passed is "EmbeddedWord". Edit, import and export on that tab
    ''' pass the same literal, so a change here must be made in all four handlers.
    ''' </summary>
    Private Sub CreateInRowDocument_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "A" Or CurrentTab = "B" Then
            clBoq.EditInrowDocument() 'Because it inserts empty doc on virgin field
        ElseIf CurrentTab = "M" Then
            clMinutes.CreateInRowDocument("EmbeddedWord")
        End If
    End Sub
    Private Sub EditInRowDocument_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "A" Or CurrentTab = "B" Then
            clBoq.EditInrowDocument()
        ElseIf CurrentTab = "M" Then
            clMinutes.EditInrowDocument("EmbeddedWord")
        End If
    End Sub
    ''' <summary>
    ''' Delegates to the public DeleteInrowDocument so the ribbon command and other callers share
    ''' one tab dispatch.
    ''' </summary>
    Private Sub DeleteInRowDocument_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)

        DeleteInrowDocument()

    End Sub

    Sub DeleteInrowDocument()
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "A" Or CurrentTab = "B" Then
            clBoq.DeleteInrowDocument()
        ElseIf CurrentTab = "M" Then
            clMinutes.DeleteInrowDocument()
        End If
    End Sub
    Private Sub ImportInRowDocument_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "A" Or CurrentTab = "B" Then
            clBoq.ImportInrowDocument()
        ElseIf CurrentTab = "M" Then
            clMinutes.ImportInrowDocument("EmbeddedWord")
        End If
    End Sub
    Private Sub ExportInRowDocument_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "A" Or CurrentTab = "B" Then
            clBoq.ExportInrowDocument()
        ElseIf CurrentTab = "M" Then
            clMinutes.ExportInrowDocument("EmbeddedWord")
        End If
    End Sub
    ''' <summary>
    ''' The dialog is modal and is disposed as soon as it closes, because ShowDialog does not
    ''' dispose the form by itself.
    ''' </summary>
    Private Sub NewTechnicalDocument_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim frmTd As frmTechnicalDocuments = New frmTechnicalDocuments(Me)
        frmTd.ShowDialog()
        frmTd.Dispose()
    End Sub
    ''' <summary>
    ''' Runs on the current estimate with fixed arguments. No tab check is made here.
    ''' </summary>
    Private Sub MergeFields_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        LimitAmountOfVariablesTo256(MatchingEstimate, False, "", 0, False, True)
    End Sub
    Private Sub ShowTechnicalDocument_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub
    Private Sub RefreshTechnicalDocument_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
    End Sub
    ''' <summary>
    ''' Returns Save's result so the caller can tell whether the save actually completed.
    ''' </summary>
    Friend Function Save_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs) As Boolean

        Return Save()

    End Function

    ''' <summary>
    ''' Saves an estimate. Performs both the "Save" and "SaveAs" functions
    ''' </summary>
    Public Function Save() As Boolean Implements QDAPI.IMacrosFrmEstimate.Save
        ' Any exception is reported through MyError and becomes False. The Finally stops the main
        ' waiting bar on every exit, including the early hand-off to SaveAs.
        Try

            ' Lower-cased so the Contains test below ignores case. For example, a path under
            ' "...\TEMP\" still matches a temp path returned as "...\temp\".
            Dim TmpDir As String = System.IO.Path.GetTempPath().ToLower()

            'CASE OF THE FIRST SAVE OF AN ESTIMATE
            If MatchingEstimate.FullPathOnDisk.ToLower().Contains(TmpDir) Then
                ' A temp-folder estimate needs the file dialog. The waiting bar has not been
                ' started at this point; SaveAs starts its own.
                Return SaveAs()
            End If
            'NORMAL SAVE OF AN ESTIMATE (THE ESTIMATE NEEDS TO BE SAVED ON DISK, NOT JUST TO LORSATRO TO MAKE VERSIONING WORK)
            clGuiWrapper.MainWaitingBar.StartProcess(SDModuleCommonMsg.SaveEstimate, 100, True)
            ' Blobs are stored first so the file written by SaveEstimate contains them. If the
            ' save fails, management status and the undo stack are left untouched.
            StoreBlobs(False)
            If SaveEstimate() = False Then Return False

            'NOW ADAP MANAGEMENT STATUS
            EstimateCalc.WriteProjectData(AlroNia.EstimateCalculation.CodePoint.SaveAsSaveEstimateStatus, False)

            '''''''''''''''''''''''''
            'RE-INIT UNDO STACK
            '''''''''''''''''''''''''
            clUndo.InitUndoStack()

            ' The undo stack is reset only after a successful save and the management status
            ' update.
            Return True
        Catch ex As Exception
            MyError(ex)
            Return False
        Finally
            clGuiWrapper.MainWaitingBar.StopAllProcesses()
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the save succeeds and also when the user backs out: disconnected estimate,
    ''' cancelled dialog, empty name, Cancel on the PM question, or choosing to stop when the PM
    ''' connection fails. False means an error, unsaved changes before a downgrade, a refused
    ''' downgrade, or a user event that stopped the save.
    ''' </summary>
    Public Function SaveAs() As Boolean Implements QDAPI.IMacrosFrmEstimate.SaveAs
        ' A disconnected estimate only gets a warning, and the method reports True because nothing
        ' failed.
        If MatchingEstimate.DisconnectedFromPM Then
            MsgBox(SDModuleCommonMsg.EstimateCannotBeSavedAs, MsgBoxStyle.Exclamation, SDModuleCommonMsg.General_Warning)
            Return True
        End If

        Dim dlgSaveAs As New SaveFileDialog
        Dim StrResult As String = ""
        Try
            ' The global variables GLV_Force_File_Path and GLV_Force_File_Name can preset the
            ' dialog's folder and file name.
            Dim GlobVars As Dictionary(Of String, QDAPI.Estimate.GlobalVarInfo) = MatchingEstimate.GetGlobalVariables()
            dlgSaveAs.Title = SDModuleCommonMsg.MDI_EstimateSaveAs
            dlgSaveAs.Filter = SDModuleCommonMsg.EstimateSettings_Dlg_Filter1
            dlgSaveAs.Filter += "|" + SDModuleCommonMsg.EstimateSettings_Dlg_Filter1_2
            dlgSaveAs.Filter += "|" + SDModuleCommonMsg.EstimateSettings_Dlg_Filter1_3
            Dim TmpDir As String = System.IO.Path.GetTempPath().ToLower()
            ' The forced folder is used only if it is a non-empty string naming an existing
            ' directory. Otherwise MainSettings.DirEstimates is used. As a last resort the
            ' estimate's own folder is used, unless it is the temp folder; in that case no initial
            ' folder is set.
            If GlobVars.ContainsKey("GLV_Force_File_Path") AndAlso
               GlobVars("GLV_Force_File_Path").VarType = Estimate.EGlobalVarType.Vt_String AndAlso
               GlobVars("GLV_Force_File_Path").Value.ToString() <> "" AndAlso
               System.IO.Directory.Exists(GlobVars("GLV_Force_File_Path").Value.ToString()) = True Then

                dlgSaveAs.InitialDirectory = GlobVars("GLV_Force_File_Path").Value.ToString()
            ElseIf MyAPI.MainSettings.DirEstimates <> "" Then
                dlgSaveAs.InitialDirectory = MyAPI.MainSettings.DirEstimates
            Else
                If Not MatchingEstimate.FullPathOnDisk.ToLower().Contains(TmpDir) Then
                    dlgSaveAs.InitialDirectory = System.IO.Path.GetDirectoryName(MatchingEstimate.FullPathOnDisk)
                End If
            End If
            ' The forced name must be a non-empty string. Otherwise the current file name is
            ' proposed, except for temp files, which get no proposed name.
            If GlobVars.ContainsKey("GLV_Force_File_Name") AndAlso
               GlobVars("GLV_Force_File_Name").VarType = Estimate.EGlobalVarType.Vt_String AndAlso
               GlobVars("GLV_Force_File_Name").Value.ToString() <> "" Then

                dlgSaveAs.FileName = GlobVars("GLV_Force_File_Name").Value.ToString()
            Else
                If Not MatchingEstimate.FullPathOnDisk.ToLower().Contains(TmpDir) Then
                    dlgSaveAs.FileName = System.IO.Path.GetFileName(MatchingEstimate.FullPathOnDisk)
                End If
            End If
            dlgSaveAs.CheckPathExists = True
            ' Cancel and an empty file name both end the method with True and nothing saved.
            If dlgSaveAs.ShowDialog = Windows.Forms.DialogResult.Cancel Then Return True
            If dlgSaveAs.FileName = "" Then Return True
            StrResult = dlgSaveAs.FileName

            ' A value of 0 means the current format. Filter index 1 keeps 0, index 2 maps to
            ' 286.05, index 3 maps to 288.06, and any other index falls back to 0.
            Dim VersionToSaveTo As Decimal = 0D
            ' Saving to an older format is refused while the estimate has unsaved changes. The
            ' user must first save in the current format, and the method returns False.
            If dlgSaveAs.FilterIndex > 1 Then
                'CHECK THAT OPERATION IS SAFE
                'WARN USER, MACROS READ ON OLDER FORMAT COULD CAUSE DAMAGES
                If MatchingEstimate.MustBeSaved Then
                    MsgBox(SDModuleCommonMsg.SaveToCurrentFormatFirst, MsgBoxStyle.Exclamation,
                           SDModuleCommonMsg.SaveEstimateFirst)
                    Return False
                End If
                ' DefaultButton2 makes No the default, so pressing Enter declines the downgrade
                ' and returns False.
                If MsgBox(String.Format(SDModuleCommonMsg.WantToSaveToOlderFormat, vbCrLf), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, SDModuleCommonMsg.SaveToOlderFormat) <> MsgBoxResult.Yes Then Return False
                Select Case dlgSaveAs.FilterIndex
                    Case 2%
                        VersionToSaveTo = 286.05D
                    Case 3%
                        VersionToSaveTo = 288.06D
                    Case Else
                        VersionToSaveTo = 0
                End Select
            End If

            'IF REPORT WAS GENERATED AND THE ESTIMATE IS MANAGED BY A MANAGEMENT SYSTEM WE DISCONNECT THE LINK
            Dim ReportSetInProgress As Boolean = False
            ' With a progress statement above 0, the saved copy is detached. The management link
            ' is removed, project info is cleared to -1, the frozen flag is reset, the version
            ' date is set to OADate 1, other progress statements are removed and tab A's version
            ' button is reset. ReportSetInProgress later triggers the Gantt save, tab refresh and
            ' reindex.
            If MatchingEstimate.ProgressStatement > 0 Then
                EstimateCalc.RemoveManagementConnection()
                MatchingEstimate.StoreProjectInfo(-1, "", "")
                MatchingEstimate.VersionFrozen = False
                MatchingEstimate.WriteGlobalVariable("SYS_Version_Frozen", Estimate.EGlobalVarType.Vt_Integer, 0, Estimate.EGlobalVarAccess.Vc_Invisible, False, True)
                MatchingEstimate.WriteGlobalVariable("SYS_Date_Of_Current_Version", Estimate.EGlobalVarType.Vt_Date, Date.FromOADate(1), Estimate.EGlobalVarAccess.Vc_Invisible, False, True)
                MatchingEstimate.RemoveAllOtherProgressStatements()
                If MainForm IsNot Nothing Then MainForm.UpdateBtnVersion("A", 0)
                ' The user profile is rebuilt with the same ID and password-storing flag but bound
                ' to the now-detached estimate, then assigned back to it.
                clUserProfile = New QDAPI.UserProfile(clUserProfile.ProfileID, MatchingEstimate, True,
                                                      clUserProfile.StoreThisPassword)
                MatchingEstimate.UserProfile = clUserProfile
                ReportSetInProgress = True
            End If

            'SAVE THE MATCHING ESTIMATE
            'REMOVE THE PM LINK : WE DO IT BEFORE SAVING
            Dim ProjectId As Integer
            Dim ProjectName As String = ""
            Dim ProjClientName As String = ""
            Dim FilePath As String = ""
            Dim MgmtSessionMustBeRestarted As Boolean = False
            ' PM link handling applies only to current-format saves; a downgrade skips this block
            ' entirely. FilePath keeps the original location so the original file can be reopened
            ' after the save.
            If VersionToSaveTo <= 0 Then
                MatchingEstimate.GetProjectInfo(ProjectId, ProjectName, ProjClientName)
                FilePath = MatchingEstimate.FullPathOnDisk
                ' Acts only when the estimate is linked (ProjectId above -1) and the target
                ' differs from the current path. Saving over the same file keeps the link
                ' unchanged.
                If ProjectId > -1 And FilePath <> StrResult Then
                    ' If either the source or the target is in the temp folder, the link is
                    ' dropped silently without asking the user.
                    If StrResult.ToLower().Contains(TmpDir) Or FilePath.ToLower().Contains(TmpDir) Then
                        EstimateCalc.RemoveManagementConnection()
                        MatchingEstimate.StoreProjectInfo(-1, "", "")
                    Else
                        ' No is the default answer. Yes rebuilds the bridge and marks the session
                        ' for a restart after saving. No drops the link and the workflow and child
                        ' flags. Cancel stops with True.
                        Select Case MsgBox(String.Format(SDModuleCommonMsg.CurrentEstimateIsLinkedToPM, StrResult),
                                           MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question,
                                           SDModuleCommonMsg.General_Question, MsgBoxResult.No)
                            Case MsgBoxResult.Yes
                                MgmtSessionMustBeRestarted = True
                                EstimateCalc.RemoveManagementConnection()
                                EstimateCalc.InitializeMgmtBridge(True)

                                'MOVED THE BELOW, OTHERWISE IF USER DECIDED TO NOT CONNECT, STILL NOT ABLE TO SAVE
                                If EstimateCalc.Mgmt Is Nothing Then
                                    ' If the bridge could not be created, answering Yes stops the
                                    ' save with True. Answering No continues and saves without a
                                    ' connection.
                                    If MsgBox(SDModuleCommonMsg.ConnectionToPMNotPossible,
                                              MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
                                              SDModuleCommonMsg.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                                        Return True
                                    End If
                                End If
                            Case MsgBoxResult.Cancel
                                Return True
                            Case MsgBoxResult.No
                                EstimateCalc.RemoveManagementConnection()
                                MatchingEstimate.StoreProjectInfo(-1, "", "")
                                MatchingEstimate.WorkFlowControlled = False
                                MatchingEstimate.ChildIsRegistered = False
                        End Select
                    End If
                End If

            End If

            ' The waiting bar starts only after all dialogs and questions, so it never runs while
            ' the user is answering.
            clGuiWrapper.MainWaitingBar.StartProcess(SDModuleCommonMsg.SaveEstimateAs, 100, True)
            StoreBlobs(False)


            ' These SYS_ variables are written before saving so they are stored in the new file.
            ' SYS_Is_Temp_File is tested against the path before the save, so it is 1 when the
            ' estimate came from the temp folder.
            MatchingEstimate.WriteGlobalVariable("SYS_FilePath", Estimate.EGlobalVarType.Vt_String,
                                                 System.IO.Path.GetDirectoryName(StrResult),
                                                 Estimate.EGlobalVarAccess.Vc_Invisible, False, True)
            MatchingEstimate.WriteGlobalVariable("SYS_FileName", Estimate.EGlobalVarType.Vt_String,
                                                 System.IO.Path.GetFileName(StrResult),
                                                 Estimate.EGlobalVarAccess.Vc_Invisible, False, True)
            MatchingEstimate.WriteGlobalVariable("SYS_Is_Temp_File", Estimate.EGlobalVarType.Vt_Integer,
                                                 If(MatchingEstimate.FullPathOnDisk.ToLower().Contains(System.IO.Path.GetTempPath().ToLower()),
                                                    1, 0), Estimate.EGlobalVarAccess.Vc_Invisible, False, True)
            MatchingEstimate.WriteGlobalVariable("SYS_File_Creation_Date", Estimate.EGlobalVarType.Vt_Date, Date.Now(),
                                                 Estimate.EGlobalVarAccess.Vc_Invisible, False, True)

            ' When FireUserEvent returns True, the method stops with False before writing to disk.
            ' The SYS_ values written above remain in memory.
            If FireUserEvent("On_Save_Estimate_As") Then Return False
            If SaveEstimate(StrResult) = False Then Return False


            ' The file is added to the recent documents only after SaveEstimate reports success.
            MyAPI.Mainform.AddRecentDocument(StrResult)


            clUndo.InitUndoStack()

            ' The window title becomes the full target path; AdaptWindowsSelection then updates
            ' the parent's window list and title.
            Me.Text = StrResult

            'ADAPT MDI PARENT TITLE
            MDIChildHandler.AdaptWindowsSelection()

            '''''''''''''''''''''''''
            'SAVE TO OLDER VERSION
            '''''''''''''''''''''''''
            If VersionToSaveTo > 0 Then
                ' User events are suppressed during the downgrade. The previous flag is restored
                ' in the inner Finally, even when Return leaves early.
                Dim LastUserInputFlag As Boolean = PreventUserEventsFromBeingFired
                Try
                    PreventUserEventsFromBeingFired = True
                    Dim MacroContainer As Ixdaza.Macro.IMacroContainerMinimal = MacroOwner
                    ' If the downgrade succeeds, the estimate is saved again to the same path and
                    ' the window closes. The method then returns at once, skipping the management
                    ' and report steps below.
                    If QDAPI.Common.DowngradeToEstimateFileVersion(MatchingEstimate.EstimateConnection,
                                                                   VersionToSaveTo, MatchingEstimate,
                                                                   MacroContainer) = False Then

                        MsgBox(SDModuleCommonMsg.NotAbleToSaveToOldFormat, MsgBoxStyle.Critical,
                               SDModuleCommonMsg.CannotSaveToOldFormat)
                        Return False
                    Else
                        SaveEstimate(StrResult)
                        Close()
                        Return True
                    End If
                Finally
                    PreventUserEventsFromBeingFired = LastUserInputFlag
                End Try
            End If

            'AT LAST, IF INITIAL ESTIMATE WAS CONNECTED TO PM, LET'S RE-ESTABLISH CONNECTION
            'POSSIBLE IF THIS IS THE LAST WINDOW OF THIS ESTIMATE
            If MgmtSessionMustBeRestarted And Not EstimateCalc.Mgmt Is Nothing Then
                Dim TempEstim As Estimate = MyAPI.OpenEstimate(FilePath)
                TempEstim.StoreProjectInfo(-1, "", "")
                TempEstim.WorkFlowControlled = False
                TempEstim.ChildIsRegistered = False
                TempEstim.SaveEstimate(TempEstim.FullPathOnDisk, True)
                TempEstim.CloseEstimate()
                EstimateCalc.WriteProjectData(AlroNia.EstimateCalculation.CodePoint.ReinitializeMgmtSession,
                                              True)
            Else
                'ADAPT MANAGEMENT STATUS
                EstimateCalc.WriteProjectData(AlroNia.EstimateCalculation.CodePoint.SaveAsSaveEstimateStatus,
                                              False)
            End If

            ' These steps run only when the copy was detached from a progress statement earlier in
            ' this call.
            If ReportSetInProgress Then
                'NOTICE : THE STATEMENT CHANGE WAS NOT STORED IN THE REVERTER. SO IF A NEW VERSION IS CREATED, TAGS WILL BE UNIQUE PROGR_STATUS
                If MatchingEstimate.GanttFeature <> Estimate.EGantt.GantNot Then MatchingEstimate.SaveGantt()

                'DONT PRECISE NOT FROZEN, OTHERWISE TAGS POINT TO ACTUAL PROGR_STATUS (NOT THE UNIQUE STATUS WHEN REPORT WAS FROZEN)
                HideOrShowTabPages()
                Reindex(True)
            End If

            ' Every successful current-format Save As forces a report repaint.
            MatchingEstimate.MustRepaintReport = True
            CheckRepaintReport()

            Return True
        Catch ex As QDAPIException
            clGuiWrapper.MainWaitingBar.StopAllProcesses()
            If ex.ContainsErrorNumber(30030) Then
                MsgBox(String.Format(SDModuleCommonMsg.TheEstimateCouldNotBeSaved, StrResult),
                       MsgBoxStyle.Exclamation, SDModuleCommonMsg.General_Warning)
            Else
                MyError(ex)
            End If

            Return False
        Catch ex As Exception 'WE MUST HANDLE PROPERLY THE ERROR, OR MANAGEMENT CONNECTION WILL BREAK AFTER ERROR OCCURRENCE
            clGuiWrapper.MainWaitingBar.StopAllProcesses()
            MyError(ex)
            Return False
        Finally
            clGuiWrapper.MainWaitingBar.StopAllProcesses()
        End Try
    End Function

    Private Sub SaveAs_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        SaveAs()
    End Sub

    Private Sub Close_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Close()
    End Sub
    ''' <summary>
    ''' Print dispatch by tab. Tabs A and B open the BoQ print dialog. Tabs M, N, O, P2 and C2 open
    ''' the orientation dialog. Planner tabs and R delegate to their helper. Any other tab does
    ''' nothing.
    ''' </summary>
    Private Sub Print_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        Dim CurrentTab As String = WhereAmI()
        Select Case CurrentTab
            Case "A", "B"
                Dim frmPrBoq As frmPrintBoQ = New frmPrintBoQ(Me)
                frmPrBoq.ShowDialog()
                frmPrBoq.Dispose()
            Case "M", "N", "O", "P2", "C2"
                Dim FrmPrOrient As frmPrintOrientation = New frmPrintOrientation(Me)
                FrmPrOrient.ShowDialog()
                FrmPrOrient.Dispose()
            Case "P1", "PRC", "PR", "PSK"
                clPlanner.Print()
            Case "R"
                clReports.Print()
        End Select
    End Sub
    ''' <summary>
    ''' PDF export happens only on tab R; on any other tab the command does nothing.
    ''' </summary>
    Friend Sub PDFReport_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "R" Then clReports.ExportToPDF()
    End Sub
    ''' <summary>
    ''' Print preview is handled only on the planner tabs (P1, PRC, PR, PSK) and the report tab R.
    ''' </summary>
    Private Sub PrintPreview_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

        Dim CurrentTab As String = WhereAmI()
        Select Case CurrentTab
            Case "P1", "PRC", "PR", "PSK"
                clPlanner.PrintPreview()
            Case "R"
                clReports.PrintPreview()
        End Select

    End Sub
    ''' <summary>
    ''' Page setup follows the same tab split as print preview.
    ''' </summary>
    Private Sub PageSetup_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)

        Dim CurrentTab As String = WhereAmI()
        Select Case CurrentTab
            Case "P1", "PRC", "PR", "PSK"
                clPlanner.PageSetup()
            Case "R"
                clReports.PageSetup()
        End Select
    End Sub
    Private Sub InsertParent_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        InsertParent()
    End Sub
    ''' <summary>
    ''' Exposed through IMacrosFrmEstimate, but only tab O acts; other tabs ignore the call.
    ''' </summary>
    Public Sub InsertParent() Implements QDAPI.IMacrosFrmEstimate.InsertParent
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "O" Then clOverhead.CreateABranch()
    End Sub
    Private Sub DeleteParent_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        DeleteParent()
    End Sub
    ''' <summary>
    ''' Same rule as InsertParent: branch removal works only on tab O.
    ''' </summary>
    Public Sub DeleteParent() Implements QDAPI.IMacrosFrmEstimate.DeleteParent
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "O" Then clOverhead.RemoveBranch()
    End Sub
    ''' <summary>
    ''' Ignored while AdaptRibbonBusy is set, so the ribbon updating its own state does not re-apply
    ''' spreading. The handler acts only when Data is true, so switching the option off does
    ''' nothing.
    ''' </summary>
    Private Sub Manual_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "O" AndAlso CBool(e.Command.Data) Then SetSpreadingInCash("MANUAL")
    End Sub
    Private Sub ManualAided_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub

        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "O" AndAlso CBool(e.Command.Data) Then SetSpreadingInCash("AIDED")
    End Sub
    Private Sub AutomaticWithCurve_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "O" AndAlso CBool(e.Command.Data) Then SetSpreadingInCash("AUTOMATIC")
    End Sub
    Private Sub PropagateFormula_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        If MDIChildHandler.AdaptRibbonBusy Then Exit Sub
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "O" AndAlso CBool(e.Command.Data) Then SetSpreadingInCash("FORMULA")
    End Sub
    ''' <summary>
    ''' Receives MANUAL, AIDED, AUTOMATIC or FORMULA from the handlers above. Because it is public
    ''' and callable outside those handlers, it checks the tab again.
    ''' </summary>
    Public Sub SetSpreadingInCash(ByVal HowToSpread As String)
        Dim CurrentTab As String = WhereAmI()
        If CurrentTab = "O" Then clOverhead.AutoManualSpreading(HowToSpread)
    End Sub

    ''' <summary>
    ''' The curve name comes from the command data as a string. Unlike the spreading handlers, this
    ''' one has no AdaptRibbonBusy check.
    ''' </summary>
    Private Sub SelectCurve_DataChanged(ByVal sender As Object, ByVal e As Elegant.Ui.CommandDataEventArgs)
        SelectCurve(CStr(e.Command.Data))
    End Sub

    ''' <summary>
    ''' Callable directly with a curve name; it acts only when the current tab is O.
    ''' </summary>
    Public Sub SelectCurve(Curve As String)
        Dim CurrentTab As String = WhereAmI()
        'SELECT A CURVE
        If CurrentTab = "O" Then clOverhead.SelectCurveChanged(Curve)
    End Sub
    ''' <summary>
    ''' Forwards to RemoveCurve without any tab check at this level.
    ''' </summary>
    Private Sub RemoveCurve_Executed(ByVal sender As Object, ByVal e As Elegant.Ui.CommandExecutedEventArgs)
        RemoveCurve()
    End Sub

End Class
End Namespace
