' Menu handlers for row and task editing, a full rebuild of the estimate screen, persistence of UI
' state, and export of the current tab to Excel. ReIndexAll calls JustReindex, which cleans the
' database in one transaction and then always calls Reindex. Reindex disposes and recreates every
' tab controller, reloads user settings and restores collapsed branches. It may then call
' RepairIncorrectlyImportedWbsFields, which can call Reindex(False) once more. Collapsed branches
' and custom colours are stored as comma-separated strings through
' MatchingEstimate.SetInformation. ExportToExcel picks a workbook from the tab code returned by
' WhereAmI, saves it to a temporary or chosen file and opens or reports it.
Imports System.Linq
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports QDAPI
Imports QDAPI.clSegment
Imports System.IO
Imports QDAPI.clSegment.SegmentComparison
Imports MelneRia
Imports QDAPI.Common
Imports QDAPI.clTableName
Imports QDAPI.clDBCommon
Imports QDAPI.clTranslations
Imports MelneRia.MyWorkbookView
Imports Elegant
Imports Elegant.Ui

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Only tabs "A" and "B" insert a row; "O" and every other tab code fall through and do
    ''' nothing.
    ''' </summary>
    Private Sub InsertRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertRowsToolStripMenuItem.Click
        Dim Tab As String = WhereAmI(False, False)
        Select Case Tab
            Case "A", "B"
                clBoq.InsertRow(Nothing, False, Nothing) 'Tab = A or B

            Case "O"
        End Select
    End Sub

    ''' <summary>
    ''' As with insertion, only tabs "A" and "B" delete rows; any other tab code is ignored.
    ''' </summary>
    Private Sub RemoveRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveRowsToolStripMenuItem.Click
        Dim Tab As String = WhereAmI(False, False)
        Select Case Tab
            Case "A", "B"
                clBoq.DeleteRows(Nothing, Nothing, False)

            Case "O"
        End Select
    End Sub

    ''' <summary>
    ''' Adapt the direct reference
    ''' </summary>
    Friend Sub AdaptDisplayReference(Optional ByVal tabindex As Integer = 9, Optional ByVal reference As String = "")
        ' The default tabindex of 9 changes no entry and only rebuilds the combined reference; a
        ' value below 9 first replaces that sheet's entry.
        If tabindex < 9 Then displayreference(tabindex) = reference

        Dim fullreference As String = ""
        Dim rngSel As IRange
        ' Entry i is paired with worksheet i, so displayreference cannot have more entries than
        ' the BoQ workbook has sheets. With two sheets and a comma separator the result is
        ' "Sheet1!A1,Sheet2!B3,", and the trim then removes the trailing separator.
        For i As Integer = 0 To UBound(displayreference)
            fullreference &= wbViewBoQ.ActiveWorkbook.Worksheets(i).Name & "!" & displayreference(i) & ListSeparator
        Next
        fullreference = fullreference.TrimEnd(ListSeparator)

        ' The current selection is captured and reassigned so that setting DisplayReference leaves
        ' the user's selection as it was.
        rngSel = wbViewBoQ.RangeSelection
        wbViewBoQ.DisplayReference = fullreference
        wbViewBoQ.RangeSelection = rngSel
    End Sub

    ''' <summary>
    ''' Returns False only when an overhead workbook is open and clOverhead refuses to close its
    ''' view; in that case the planner is not saved and branches are not stored. CloseView is
    ''' reached only when the overhead workbook and clOverhead both exist.
    ''' </summary>
    Friend Function StoreBlobs(Optional ByVal FinalClosing As Boolean = False) As Boolean
        If wbViewOverhead.ActiveWorkbook IsNot Nothing And clOverhead IsNot Nothing AndAlso clOverhead.CloseView(FinalClosing) = False Then
            Return False
        End If

        If clPlanner IsNot Nothing Then clPlanner.Save(True)
        StoreCollapsedBranches()
        Return True
    End Function

    ''' <summary>
    ''' Store the collapsed branches in DB
    ''' </summary>
    Private Sub StoreCollapsedBranches()
        ' Indices are joined with commas, e.g. "1", "1.2", "3" gives "1,1.2,3"; an empty list
        ' stores "". TreeView1 and TreeView3 are kept under separate information keys.
        Dim Cbranches As List(Of String)
        Cbranches = GetCollapsedTaskIndices(TreeView1)
        Dim bstring As String = ""
        For Each brIndex As String In Cbranches
            If bstring = "" Then
                bstring &= brIndex
            Else
                bstring &= "," & brIndex
            End If
        Next
        MatchingEstimate.SetInformation("CollapsedBranches", 0, bstring, False, False)

        Cbranches = GetCollapsedTreeView3Branches()
        bstring = ""
        For Each brIndex As String In Cbranches
            If bstring = "" Then
                bstring &= brIndex
            Else
                bstring &= "," & brIndex
            End If
        Next
        MatchingEstimate.SetInformation("CollapsedTreeview3Branches", 0, bstring, False, False)
    End Sub

    Friend Function GetCustomColorBackground() As System.Drawing.Color()
        ' Each comma-separated entry is parsed as a packed ARGB integer, e.g. "-16777216,-1" gives
        ' opaque black then white. Non-numeric entries keep the default Color value, and an empty
        ' string yields a one-element array.
        Dim List As String() = CustomColorBackground.Split(","c)
        Dim Codes(UBound(List)) As System.Drawing.Color
        For i As Integer = 0 To UBound(List)
            If IsNumeric(List(i)) Then Codes(i) = System.Drawing.Color.FromArgb(CInt(List(i)))
        Next
        Return Codes
    End Function

    ''' <summary>
    ''' Writes the inverse of GetCustomColorBackground: each colour's ToArgb value followed by a
    ''' comma, with the trailing comma trimmed. An empty array stores "". The field and the estimate
    ''' information are both updated, so a later Get returns the same colours.
    ''' </summary>
    Friend Sub SetCustomColorBackground(ByVal customcolor() As System.Drawing.Color)
        Dim Codes As String = ""
        For i As Integer = 0 To UBound(customcolor)
            Codes &= customcolor(i).ToArgb.ToString & ","
        Next
        Codes = Codes.Trim(","c)
        CustomColorBackground = Codes
        MatchingEstimate.SetInformation("CustomColorBackground", 0, Codes, True, True)
    End Sub

    ''' <summary>
    ''' Same parsing as the background list, applied to the foreground setting.
    ''' </summary>
    Friend Function GetCustomColorForeground() As System.Drawing.Color()
        Dim List As String() = CustomColorForeground.Split(","c)
        Dim Codes(UBound(List)) As System.Drawing.Color
        For i As Integer = 0 To UBound(List)
            If IsNumeric(List(i)) Then Codes(i) = System.Drawing.Color.FromArgb(CInt(List(i)))
        Next
        Return Codes
    End Function

    ''' <summary>
    ''' Mirrors SetCustomColorBackground for the foreground string and its information key.
    ''' </summary>
    Friend Sub SetCustomColorForeground(ByVal customcolor() As System.Drawing.Color)
        Dim Codes As String = ""
        For i As Integer = 0 To UBound(customcolor)
            Codes &= customcolor(i).ToArgb.ToString & ","
        Next
        Codes = Codes.Trim(","c)
        CustomColorForeground = Codes
        MatchingEstimate.SetInformation("CustomColorForeground", 0, Codes, True, True)
    End Sub

    ''' <summary>
    ''' Nothing happens unless the user answers Yes.
    ''' </summary>
    Public Sub ClearEstimate() Implements IMacrosFrmEstimate.ClearEstimate
        If MsgBox(My.Resources.Resources.DoYouReallyWantToRemoveAllTasks, MsgBoxStyle.YesNo, My.Resources.Resources.General_Confirmation, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
            ' The WBS flag is read before the estimate is cleared, so the decision to warn and
            ' close the form depends on the state the estimate had before clearing.
            Dim DisplayWBSColumns As Boolean = MatchingEstimate.WBSFeature
            MatchingEstimate.ClearEstimate(True, False)
            Reindex(True)
            If DisplayWBSColumns Then
                MsgBox(My.Resources.Resources.EstimateNeedsToBeClosed, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the screen first, then returns the ComputeAll result. ErrorGlobalVars is passed
    ''' through by reference so the caller receives any errors it collects.
    ''' </summary>
    Public Function ReIndexAll(ByVal ForcedSynchroWithPM As Boolean, Optional ByRef ErrorGlobalVars As List(Of String) = Nothing) As Integer Implements IMacrosFrmEstimate.ReIndexAll
        JustReindex()
        'TASK 13168 replace sync with PM right here, for macro
        Return ComputeAll(True, ForcedSynchroWithPM, True, ErrorGlobalVars)
    End Function

    Public Sub JustReindex()
        Try
            ' All cleanup steps share one transaction. An exception anywhere rolls back every step
            ' and is reported through MyError. Reindex still runs afterwards in both cases because
            ' it sits outside the Try.
            MatchingEstimate.BeginTransaction("frmEstimate2", False)

            'Fix upgrade bug
            MatchingEstimate.FixDowngradeBugFor719to718()
            ' These flags are raised here and left for later computation and display code to act
            ' on.
            MatchingEstimate.MustComputeAllWBSVariablesWorkbooks = True
            MatchingEstimate.CleanUp(True)

            MatchingEstimate.CleanUpOrphanedSubtableEntries()
            MatchingEstimate.CleanUpRow0()
            MatchingEstimate.CleanUpOptionalTasks()
            MatchingEstimate.ConformOverheadSheetsToEstimate()
            MatchingEstimate.CleanupQEvalWBS()
            MatchingEstimate.MakeLineNumbersConsistent()
            MatchingEstimate.MustReloadOverheadCosts = True

            ' The Gantt is saved and flagged for refresh only when the Gantt feature is enabled.
            If MatchingEstimate.GanttFeature <> QDAPI.Estimate.EGantt.NONE Then
                MatchingEstimate.SaveGantt(True)
                MatchingEstimate.MustReFreshGantt = True
            End If

            MatchingEstimate.AdaptPositionOfFields() 'TASK 14069
            MatchingEstimate.AnalyzeEstimate()

            MatchingEstimate.EnsureBoQGuids()
            MatchingEstimate.EnsureMinuteGuids()
            MatchingEstimate.ImplementFormulasForNestedOutlines()
            MatchingEstimate.CommitTransaction(False, False)
        Catch ex As Exception
            MatchingEstimate.RollbackTransaction(False)
            MyError(ex, True)
        End Try
        Reindex(True)
    End Sub

    Friend Sub Reindex(Optional ByVal repairWbsFields As Boolean = True)
        ' waitingBarStarted lets the Finally block stop the waiting bar only if it is still
        ' running after an early exit or exception. It is reset after the normal stop so the bar
        ' is not stopped twice. TreeView1 stays hidden during the rebuild and is shown again in
        ' Finally.
        Dim waitingBarStarted As Boolean = False
        Try
            Me.TreeView1.Visible = False
            If MatchingEstimate.CheckDatabaseIntegrity() = False Then MatchingEstimate.RepairDatabaseIndices()

            ' Settings and collapsed branches are saved before the controllers are disposed. The
            ' new UserSettings object and CollapseBranchesAsBefore then run after the rebuild.
            Me.UserSettings.Save_settings(Me)

            StoreCollapsedBranches()
            ' These windows are disposed and set to Nothing, so the next summary request builds a
            ' new frmSummary instead of calling Adapt on a disposed one.
            If frmSum IsNot Nothing Then
                frmSum.Dispose()
                frmSum = Nothing
            End If
            If FormulaEditor IsNot Nothing Then
                FormulaEditor.Dispose()
                FormulaEditor = Nothing
            End If

            'CHANGE OF USER PROFILE!!! => need to create a new Userprofile object (the estimate is not reloaded so the synchro with the PM is not done
            clUserProfile = New UserProfile(clUserProfile.ProfileID, MatchingEstimate, True, clUserProfile.StoreThisPassword)
            MatchingEstimate.UserProfile = clUserProfile
            clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.ReindexBusy, 100, True, False)
            waitingBarStarted = True
            ' When LeaveTab fails, Finally still stops the waiting bar and shows the tree again,
            ' and ReindexBusy has not yet been set.
            If LeaveTab("") = False Then Exit Sub 'if it's not possible to create successfully a file with PBS, there is a pb and you are not allowed to accurately validate the hour numbers
            ' ReindexBusy stays True only while the controllers are recreated and is cleared just
            ' before InitializeFromScratch.
            ReindexBusy = True
            ' Each old controller is disposed before it is replaced. clUndo and clOverhead are
            ' created before EstimateCalc, which receives the new clUndo and binds to the new
            ' clOverhead.RefreshHandling.
            clUndo = New clUndo(Me)
            If clBoq IsNot Nothing Then clBoq.dispose()
            clBoq = New clBoq(Me)
            clControls = New MelneRia.clControls()
            If clMinutes IsNot Nothing Then clMinutes.dispose()
            clMinutes = New clMinutes(Me)
            If clNomen IsNot Nothing Then clNomen.dispose()
            clNomen = New clNomen(Me, wbViewNomen)
            If clOverhead IsNot Nothing Then clOverhead.dispose()
            clOverhead = New clOverhead(Me)
            If clPlanner IsNot Nothing Then clPlanner.Dispose()
            clPlanner = New clPlanner(Me)
            TabControlPlanner.SelectedTab = TabRightPlanner
            clGantt = Nothing
            PlannerTab = TabRightPlanner
            If clWBS IsNot Nothing Then clWBS.dispose()
            clWBS = New clWBS(Me)
            LeftTabControl.SelectedTab = TabLeftBoQ
            clWBSMinutes = Nothing
            WBSView = 1
            clPartnerApplications = New clPartnerApplications(Me, MyAPI)
            clMultiReports = New clMultiReports(Me)
            ' The old report controller is unsubscribed and disposed; CreateMatchingReportClass
            ' builds its replacement and subscribes it again.
            clReports.UnSubscribeCommandEvents()
            clReports.dispose()

            CreateMatchingReportClass()

            wbViewBoQ.BringToFront()
            If EstimateCalc IsNot Nothing Then
                EstimateCalc.Dispose()
            End If
            ' The callback passed to EstimateCalc re-enters Reindex(True), so a recalculation can
            ' trigger a full rebuild.
            EstimateCalc = New AlroNia.EstimateCalculation(MatchingEstimate, Sub()
                                                                                           Reindex(True)
                                                                                       End Sub,
                                                                     clUndo,
                                                                     AddressOf clOverhead.RefreshHandling,
                                                                     AddressOf ShowMissinglist)
            AddHandler EstimateCalc.CalculationException, AddressOf SetCursorOnErrorPositionInMinutes
            CloseBookmarksWindwow()
            CloseMissingListWindow()
            CloseAllVersionsWindow()
            ReindexBusy = False
            InitializeFromScratch(True, False)
            clUndo.RefreshRibbon()
            TabControl1_SelectedIndexChanged(Nothing, Nothing)
            ' User settings are recreated from the estimate after initialization. A non-empty
            ' TaskIndex then reselects the previously selected task in the tree.
            Me.UserSettings = New UserSettings(MatchingEstimate, "")
            MyUserSettings = Me.UserSettings.hu
            HideOrShowTabPages()

            InitializeSecondWindow()

            CollapseBranchesAsBefore()

            If MyUserSettings.TaskIndex <> "" Then
                TreeViewAdapt(MyUserSettings.TaskIndex, "", 0, False, False)
            End If

            clGuiWrapper.MainWaitingBar.StopProcess()
            waitingBarStarted = False

            ' Callers pass False to skip this step, which is how
            ' RepairIncorrectlyImportedWbsFields avoids calling itself again through Reindex.
            If repairWbsFields Then
                RepairIncorrectlyImportedWbsFields()
            End If
        Finally
            If waitingBarStarted Then clGuiWrapper.MainWaitingBar.StopProcess()
            Me.TreeView1.Visible = True
        End Try
    End Sub

    ''' <summary>
    ''' Only the first field that could not be repaired is reported. An Admin profile is warned once
    ''' per field, using an information key built from the field's numeric ID; every other profile
    ''' is warned each time. If any field was returned, repaired or not, the screen is rebuilt with
    ''' Reindex(False), so this method runs at most once per outer Reindex.
    ''' </summary>
    Private Sub RepairIncorrectlyImportedWbsFields()
        'catch fields that were wrongly upgraded in beta version (they recreated one MIN field on your back)
        MatchingEstimate.WbsFieldsRepository.Reload()
        Dim repairedFields = MatchingEstimate.WbsFieldsRepository.RepairIncorrectlyImportedFields()
        Dim message = repairedFields.FirstOrDefault(Function(f) Not f.IsRepaired)

        If message IsNot Nothing Then
            Dim key = "AdminWasWarnedAboutWrongWbsField_" & message.FieldNumericID.ToString

            Dim adminHasBeenWarned As Boolean = False
            Try
                ' Any exception while reading the flag, such as a missing key, leaves it False, so
                ' the warning is shown.
                adminHasBeenWarned = (MatchingEstimate.GetInformationValue(key, False) = 1)
            Catch ex As Exception
            End Try

            If MatchingEstimate.UserProfile.ProfileID <> "Admin" OrElse adminHasBeenWarned = False Then
                Dim title As String = ""
                ' Only an OK answer marks the Admin as warned and opens the field manager. The
                ' Admin gets the manager with False as its first argument; other profiles get
                ' True.
                If MsgBox(My.Resources.WbsFieldsWereIncorrectlyUpgradedInOlderBeta & vbCrLf & vbCrLf & message.RepairText, MsgBoxStyle.Exclamation, title, MsgBoxResult.Ignore) = MsgBoxResult.Ok Then
                    If MatchingEstimate.UserProfile.ProfileID = "Admin" Then
                        MatchingEstimate.SetInformation(key, 1, "", False, True)

                        EditEnabled = True
                        Dim managerHelper As New MelneRia.WbsFieldManager(MyAPI, MatchingEstimate.WbsFieldsRepository, MatchingEstimate)
                        managerHelper.ShowDialog(False, message.FieldNumericID)
                    Else
                        Dim managerHelper As New MelneRia.WbsFieldManager(MyAPI, MatchingEstimate.WbsFieldsRepository, MatchingEstimate)
                        managerHelper.ShowDialog(True, message.FieldNumericID)
                    End If
                End If
            End If
        End If

        If repairedFields.Count > 0 Then
            Reindex(False)
        End If
    End Sub

    Private Sub CreateMatchingReportClass()
        ' A multi-report profile takes precedence; otherwise a single report is built from the
        ' last report type.
        If MyAPI.MainSettings.LastReportIsMultiReport Then
            clMultiReports.LoadMultiReportProfile("", Nothing)
        Else
            Dim newReport As clReportsBase = Nothing
            Dim ReportType As QDVSettingsMain.ELastReportType = MyAPI.MainSettings.LastReportType
            ' A LastReportTypeNum other than -1 overrides LastReportType. Any value not listed
            ' below falls back to a WBS report.
            If MyAPI.MainSettings.LastReportTypeNum <> -1 Then ReportType = CType(MyAPI.MainSettings.LastReportTypeNum, QDVSettingsMain.ELastReportType)
            Select Case ReportType
                Case QDVSettingsMain.ELastReportType.WBS_MINUTES
                    newReport = New clReportsWBS(Me, clReportSettings.ReportTypes.Minutes, "")
                Case QDVSettingsMain.ELastReportType.CallOff
                    newReport = New clReportsWBS(Me, clReportSettings.ReportTypes.CallOffContract, "")
                Case QDVSettingsMain.ELastReportType.Nomen
                    newReport = New clReportsNomen(Me, clReportSettings.ReportTypes.Nomenclatures, "")
                Case QDVSettingsMain.ELastReportType.Overhead
                    newReport = New clReportsOverhead(Me)
                Case QDVSettingsMain.ELastReportType.Pivot
                    newReport = New clReportsPivot(Me)
                Case Else
                    newReport = New clReportsWBS(Me, clReportSettings.ReportTypes.WBS, "") '20130806 order of Report types in LastReportType as in ribbon... => with Optional : WBS(2), WBS_MINUTES(2), CallOff (7), Nomen (3), Overhead (5), Pivot (6)
            End Select
            ' The new report is registered with clMultiReports, made active, and then has its
            ' command events subscribed, replacing the subscription removed during Reindex.
            If newReport IsNot Nothing Then
                clMultiReports.EnsureCurrentReport(newReport)
                SetReportAsActiveReport(newReport)
                clReports.SubscribeCommandEvents()
            End If
        End If
    End Sub

    ''' <summary>
    ''' With Full the live workbook of the tab is saved and its view settings are restored
    ''' afterwards; otherwise a separate export workbook is saved and then closed. The tab code from
    ''' WhereAmI picks the source, and an unlisted code exports nothing.
    ''' </summary>
    Friend Sub ExportToExcel(ByVal Full As Boolean, Optional SaveAs As Boolean = False)
        Dim wb As IWorkbook = Nothing
        Dim Name As String = ""
        Dim displayheading As Boolean = False
        Dim useLatestExcelFormat As Boolean = False
        Dim isInflatableExport As Boolean = False

        Select Case WhereAmI(False, False)
            Case "A"
                clBoq.GetWorksheet0("", Nothing)
                clBoq.GetWorksheet1("", Nothing)
                ' Both BoQ worksheets are refreshed before use. Only the BoQ tabs ask for the
                ' latest Excel format when storing.
                wb = If(Full, wbViewBoQ.ActiveWorkbook, clBoq.GetExportWorkbook)
                If Full = False Then wb.ActiveWorksheet.Name = TabPage1.Text
                Name = "WBS"
                displayheading = wbViewBoQ.ActiveWorksheet.WindowInfo.DisplayHeadings
                useLatestExcelFormat = True
            Case "B"
                clBoq.GetWorksheet0("", Nothing)
                clBoq.GetWorksheet1("", Nothing)
                wb = If(Full, wbViewBoQ.ActiveWorkbook, clBoq.GetExportWorkbook)
                If Full = False Then wb.ActiveWorksheet.Name = TabPage2.Text
                Name = "WBS"
                displayheading = wbViewBoQ.ActiveWorksheet.WindowInfo.DisplayHeadings
                useLatestExcelFormat = True
            Case "C2"
                wb = If(Full, wbViewWBSMinutes.ActiveWorkbook, clWBSMinutes.GetExportWorkbook)
                wb.ActiveWorksheet.Name = TabPage3.Text
                Name = "WBSMinutes"
                displayheading = False
            Case "M"
                ' A minutes export can return Nothing, in which case the export stops silently.
                wb = clMinutes.GetExportWorkbook(Not Full)
                If wb Is Nothing Then Exit Sub
                wb.ActiveWorksheet.Name = TabPage3.Text
                Name = "Minutes"
                displayheading = False
            Case "D"
                wb = clMinutes.GetExportWorkbook(Not Full)
                If wb Is Nothing Then Exit Sub
                wb.ActiveWorksheet.Name = TabPage9.Text
                Name = "Minutes"
                displayheading = False
            Case "H"
                wb = clMinutes.GetExportWorkbook(Not Full)
                If wb Is Nothing Then Exit Sub
                wb.ActiveWorksheet.Name = TabPage10.Text
                Name = "Minutes"
                displayheading = False
            Case "N"
                wb = If(Full, wbViewNomen.ActiveWorkbook, clNomen.GetExportWorkbook)
                wb.ActiveWorksheet.Name = TabPage4.Text
                Name = "Nomenclatures"
                displayheading = False
            Case "P2"
                wb = If(Full, wbViewGantt.ActiveWorkbook, clGantt.GetExportWorkbook)
                wb.ActiveWorksheet.Name = TabPage7.Text
                Name = "Gantt"
                displayheading = False
            Case "R"
                ' isInflatableExport is passed to the report export call, and when True it later
                ' selects the xls extension.
                wb = clReports.GetExportWorkbook(Full, False, isInflatableExport)
                Name = "Report"
                displayheading = wbViewReports.ActiveWorksheet.WindowInfo.DisplayHeadings
        End Select

        If wb IsNot Nothing Then
            If Full Then
                UnprotectBOQ()
            End If
            ' The scroll-bar state is saved so that Full exports can restore it. Tabs and the
            ' vertical scroll bar are forced on for the saved file.
            Dim DisplayVerticalScrollBar As Boolean = wb.WindowInfo.DisplayVerticalScrollBar
            wb.WindowInfo.DisplayWorkbookTabs = True
            wb.WindowInfo.DisplayVerticalScrollBar = True

            ' Headings are switched on for every sheet except on the report tab.
            If WhereAmI(False, False) <> "R" Then
                'For report the headings have been taken into account when cheating the rowheight
                For Each sheet As IWorksheet In wb.Worksheets
                    sheet.WindowInfo.DisplayHeadings = True
                Next
            End If

            Dim temp = ""
            ' An ExcelVersion of 11 or an inflatable report gives an .xls temporary file;
            ' everything else gives .xlsx.
            If MainForm.ExcelVersion = 11 OrElse isInflatableExport Then
                temp = MyAPI.GetQdvTempFileName("xls", "QDVtemp_", True)
            Else
                temp = MyAPI.GetQdvTempFileName("xlsx", "QDVtemp_", True)
            End If

            ' When the user confirms a name, any existing file is deleted and becomes the target.
            ' Cancelling clears SaveAs, so the temporary file is opened instead. A default name is
            ' proposed only when DirProfiles is set, e.g. "C:\Jobs\Site.qdv" gives "Site.xlsx".
            If SaveAs Then
                Dim dialog As New SaveFileDialog()
                dialog.Title = My.Resources.Resources.SaveReportProfile
                dialog.Filter = My.Resources.Resources.ExcelFiles
                dialog.CheckPathExists = True
                If MatchingEstimate.MyAPI.MainSettings.DirProfiles <> "" Then

                    dialog.RestoreDirectory = True
                    dialog.FileName = Replace(Path.GetFileName(clReports.estimate.FullPathOnDisk), ".qdv", ".xlsx")
                End If

                If (dialog.ShowDialog() = DialogResult.OK) And dialog.FileName <> "" Then
                    File.Delete(dialog.FileName)
                    temp = dialog.FileName
                Else
                    SaveAs = False
                End If
            End If

            Utility.StoreWorkbookWithoutLocalFormulas(temp, wb, useLatestExcelFormat)

            wb.FullName = Name
            ' A Full export restores the headings, tabs and scroll bar it changed and protects the
            ' BoQ again. On the report tab the workbook is closed in both modes.
            If Full Then
                If displayheading = False Then
                    For Each sheet As IWorksheet In wb.Worksheets
                        sheet.WindowInfo.DisplayHeadings = False
                    Next
                End If
                wb.WindowInfo.DisplayWorkbookTabs = False
                wb.WindowInfo.DisplayVerticalScrollBar = DisplayVerticalScrollBar
                ProtectBOQ()
                If WhereAmI(False, False) = "R" Then
                    wb.Close()
                End If
            Else
                wb.Close()
            End If

            ' After Save As the user only sees a confirmation with the path; otherwise the saved
            ' file is opened with the application associated with its extension.
            If SaveAs And temp <> "" Then
                MsgBox(String.Format(My.Resources.Resources.FilePDFSaved, temp), MsgBoxStyle.Information, My.Resources.Resources.General_Information, CType(0, MsgBoxResult))
            Else
                Process.Start(temp)
            End If
        End If
    End Sub

    Private Sub WorkbookView1_MyDoubleClick(sender As MelneRia.MyWorkbookView, e As MelneRia.MyWorkbookView.myEventParams) Handles wbViewBoQ.MyDoubleClick, wbViewGantt.MyDoubleClick, wbViewNomen.MyDoubleClick, wbViewWBSMinutes.MyDoubleClick
        ' Only a double-click in wbViewBoQ triggers an action; the other names do nothing.
        Select Case sender.Name
            Case "wbViewBoQ"
                clBoq.DoubleClick()
            Case "wbViewMinutes"
            Case "wbViewNomen"
            Case "wbViewOverhead"
        End Select
    End Sub

    Private Sub CutATaskOrABranchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CutATaskOrABranchToolStripMenuItem.Click, CutATaskOrABranchToolStripMenuItem1.Click
        DeleteTheTaskOrBranch(Nothing, False, "CUT")
    End Sub

    Private Sub CopyATaskOrABranchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyATaskOrABranchToolStripMenuItem.Click, CopyATaskOrABranchToolStripMenuItem1.Click
        CopyBranch()
    End Sub

    Private Sub PasteATaskOrABranchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteATaskOrABranchToolStripMenuItem.Click, PasteATaskOrABranchToolStripMenuItem1.Click
        ' When pasting on the same level is allowed the user chooses the level, and the default
        ' button is Cancel, which pastes nothing. Otherwise the branch is always pasted one level
        ' down.
        If clBoq.PasteOnSameLevelAllowed() Then
            Select Case MsgBox(My.Resources.Resources.Estimate_Msg_SameLevel, MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton3, My.Resources.Resources.General_Question, MsgBoxResult.Yes)
                Case MsgBoxResult.Cancel
                Case MsgBoxResult.Yes
                    PasteABranchSameLevel()
                Case MsgBoxResult.No
                    PasteAbranchNextLevel()
            End Select
        Else
            PasteAbranchNextLevel()
        End If
    End Sub

    Private Sub NewTaskToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NewTaskToolStripMenuItem.Click, NewTaskToolStripMenuItem1.Click
        CreateNewTask(Nothing, False)
    End Sub

    Private Sub NewSubTaskToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NewSubTaskToolStripMenuItem.Click, NewSubTaskToolStripMenuItem1.Click
        CreateNewSubTask(Nothing, False)
    End Sub

    Private Sub RemoveTaskOrBranchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveTaskOrBranchToolStripMenuItem.Click, RemoveTaskOrBranchToolStripMenuItem1.Click
        DeleteTheTaskOrBranch(Nothing, False, "DELETE")
    End Sub

    Private Sub RenumberAllTasksToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RenumberAllTasksToolStripMenuItem.Click, RenumberAllTasksToolStripMenuItem1.Click
        RenumberBOQ(Nothing)
    End Sub

    Private Sub SummaryToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SummaryToolStripMenuItem.Click, SummaryToolStripMenuItem2.Click
        ' A single summary window is reused and adapted to the selection. Reindex disposes it and
        ' clears the reference, which makes this create a new one.
        If frmSum Is Nothing Then
            frmSum = New frmSummary(Me, frmSummary.type.Selection)
            frmSum.Show(Me)
        Else
            frmSum.Adapt(frmSummary.type.Selection)
        End If
    End Sub

End Class
End Namespace
