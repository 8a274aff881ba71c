' Rebuilds the estimate window's spreadsheet views and the estimate's shared state, either from a
' fresh start or by reusing a work breakdown (WBS) workbook that is already loaded. It first
' resets each grid view onto a new workbook set in the application culture, then picks the WBS
' workbook: the loaded one, a copy of the default template, or the estimate's stored one. Next it
' sets up the overhead workbook inside a transaction and writes the SYS_ global variables. Last,
' it fills the BoQ views and tree, restores the last glossary and applies profile-based
' permissions. The estimate's record and report flags are saved on entry and put back at the end
' unless the call forces the BoQ.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports Elegant.Ui
Imports GemBox.Spreadsheet
Imports PrintProperties
Imports Elegant.Ui.Visual
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports QDAPI
Imports QDAPI.Estimate
Imports QDAPI.LocaliseUserSettingsAPI
Imports Qdv.MacroApi
Imports QDV_API
Imports QDVUserAPI
Imports LorsaTro.Common.CommonUtility
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports qd = QDAPI
Imports Ixdaza.Macro
Imports Dispatcher


Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' With forceBoq set, the BoQ workbook set already shown in wbViewBoQ is kept and reindexed
    ''' instead of being closed and reloaded; every other view is rebuilt either way.
    ''' </summary>
    Public Sub InitializeFromScratch(Optional ByVal forceBoq As Boolean = False, Optional ByVal forceOverhead As Boolean = False)
        Logger.LogEventToAzure("in InitializeFromScratch", Nothing, Nothing)
        ' These three flags are read before any work, because the rebuild changes the estimate;
        ' the Finally block restores them only when forceBoq is False.
        Dim SaveMustRecord As Boolean = MatchingEstimate.mustrecord
        Dim SaveMustRepaintReport As Boolean = MatchingEstimate.MustRepaintReport
        Dim SaveMustRecalcReport As Boolean = MatchingEstimate.MustRecalcReport

        Try
            InitializeGlobalOptions()

            Logger.LogEventToAzure("after InitializeGlobalOptions", Nothing, Nothing)
            ProtectCounter = 0
            ' The cache path with ".qdx" replaced by ".xlsx", so "C:\cache\job.qdx" becomes
            ' "C:\cache\job.xlsx"; Replace swaps every occurrence, not just the extension.
            Dim vBoQPath As String = MatchingEstimate.FullPathInCache.Replace(".qdx", ".xlsx")
            ' Removing a stale file first matters because the File.Copy call in the template
            ' branch has no overwrite flag and would throw if the target existed.
            If File.Exists(vBoQPath) Then File.Delete(vBoQPath)

            Dim wbWBS As SpreadsheetGear.IWorkbook = MatchingEstimate.GetWBSWorkbook()
            ' The forced path later adopts wbWBS.WorkbookSet, so forcing is dropped when the
            ' estimate holds no WBS workbook.
            If wbWBS Is Nothing And forceBoq Then forceBoq = False

            Dim BV9Defaults As Boolean
            ' FromTaskManagement is held True until the global variables are written, then
            ' restored; it is set True again only around clBoq.Initialize.
            BV9Defaults = FromTaskManagement
            FromTaskManagement = True

            ' Every view rebuilt below gets its own new workbook set in this culture, with
            ' background calculation off and A1 references.
            Dim culture As New CultureInfo(My.Application.Culture.Name)
            If TaxLabelSmall = "" Then
                TaxLabel = WriteLocalizedStringToMultiLanguage(My.Resources.Resources.BoQXLS_VAT,
                                    TaxLabel, MyAPI.CommonSettings.UserInterfaceLanguageCode, True)

                MatchingEstimate.SetInformation("TaxLabel", 0, TaxLabel, False, True)
                TaxLabelSmall = GetLocalizedStringFromMultiLanguage(TaxLabel, MyAPI.CommonSettings.UserInterfaceLanguageCode, False)

            End If
            ' Unforced, the BoQ view's workbooks are closed and replaced by an empty set; forced,
            ' the current set is kept and is switched to the estimate's WBS set only if it holds
            ' no workbook.
            If Not forceBoq Then
                wbViewBoQ.ActiveWorkbookSet.Workbooks.Close()
                wbViewBoQ.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(culture)
                wbViewBoQ.BackgroundCalculation = False
                wbViewBoQ.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1
            Else
                If wbViewBoQ.ActiveWorkbookSet.Workbooks.Count = 0 Then
                    wbViewBoQ.ActiveWorkbookSet = wbWBS.WorkbookSet
                    wbViewBoQ.BackgroundCalculation = False
                End If
            End If
            Logger.LogEventToAzure("after Not forceBoq", Nothing, Nothing)
            ' The same close, recreate and configure sequence is applied to the minutes,
            ' nomenclature, WBS minutes and Gantt views and to each of their bottom panes.
            wbViewMinutes.ActiveWorkbookSet.Workbooks.Close()
            wbViewMinutes.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(culture)
            wbViewMinutes.BackgroundCalculation = False
            wbViewMinutes.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1

            wbViewNomen.ActiveWorkbookSet.Workbooks.Close()
            wbViewNomen.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(culture)
            wbViewNomen.BackgroundCalculation = False
            wbViewNomen.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1

            wbViewWBSMinutes.ActiveWorkbookSet.Workbooks.Close()
            wbViewWBSMinutes.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(culture)
            wbViewWBSMinutes.BackgroundCalculation = False
            wbViewWBSMinutes.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1

            wbViewGantt.ActiveWorkbookSet.Workbooks.Close()
            wbViewGantt.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(culture)
            wbViewGantt.BackgroundCalculation = False
            wbViewGantt.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1

            wbViewMinutesBottom.ActiveWorkbookSet.Workbooks.Close()
            wbViewMinutesBottom.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(culture)
            wbViewMinutesBottom.BackgroundCalculation = False
            wbViewMinutesBottom.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1

            wbViewNomenBottom.ActiveWorkbookSet.Workbooks.Close()
            wbViewNomenBottom.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(culture)
            wbViewNomenBottom.BackgroundCalculation = False
            wbViewNomenBottom.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1

            wbViewWBSMinutesBottom.ActiveWorkbookSet.Workbooks.Close()
            wbViewWBSMinutesBottom.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(culture)
            wbViewWBSMinutesBottom.BackgroundCalculation = False
            wbViewWBSMinutesBottom.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1

            wbViewGanttBottom.ActiveWorkbookSet.Workbooks.Close()
            wbViewGanttBottom.ActiveWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(culture)
            wbViewGanttBottom.BackgroundCalculation = False
            wbViewGanttBottom.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1

            ' The resources view keeps its current workbook set; only its calculation mode and
            ' reference style are reset.
            wbViewResources.BackgroundCalculation = False
            wbViewResources.ActiveWorkbookSet.ReferenceStyle = SpreadsheetGear.ReferenceStyle.A1

            Dim vMustFillWBS As Boolean = False
            Dim wb As SpreadsheetGear.IWorkbook
            Dim vBoQIsCopied As Boolean = False
            ' Three ways to obtain wb: reuse the first workbook of the forced BoQ set after
            ' reindexing; copy the default template when the estimate has no WBS; or attach the
            ' view to the estimate's own WBS set.
            If forceBoq And wbViewBoQ.ActiveWorkbookSet.Workbooks.Count > 0 Then
                clBoq.ReIndexWbs(Nothing)
                MatchingEstimate.MustReindex = False
                wb = wbViewBoQ.ActiveWorkbookSet.Workbooks(0)
                vBoQIsCopied = True
            ElseIf wbWBS Is Nothing Then
                vMustFillWBS = True
                ' The template is copied next to the cache file, so it is opened from vBoQPath and
                ' never changed in the startup folder.
                File.Copy(LorsaTro.Common.CommonUtility.ApplicationStartupPath() & "\defaultboq.xlsx", vBoQPath)
                wb = wbViewBoQ.ActiveWorkbookSet.Workbooks.Open(vBoQPath)
                If wb.Names("SYS_Lang_UI") Is Nothing Then
                    ' The name holds a quoted text formula, so language code fr becomes ="fr"; an
                    ' existing name is left as it is.
                    wb.Names.Add("SYS_Lang_UI", "=""" & MyAPI.CommonSettings.UserInterfaceLanguageCode & """")
                End If
                MatchingEstimate.SetWBSWorkbook(wb)
                ' InitWBS runs only after SetWBSWorkbook, so it works on the template that has
                ' just been registered.
                EstimateCalc.InitWBS()
            Else
                wbViewBoQ.ActiveWorkbookSet = wbWBS.WorkbookSet
                wbViewBoQ.BackgroundCalculation = False
                wb = wbViewBoQ.ActiveWorkbookSet.Workbooks(0)
            End If
            Logger.LogEventToAzure("after forceBoq = true", Nothing, Nothing)


            wb.FullName = "WBS"
            wbViewBoQ.ActiveWorkbook = wb
            ' Worksheets(1) is the second sheet (zero-based), read through the raw cell values
            ' interface.
            Dim vw As SpreadsheetGear.Advanced.Cells.IValues = wb.Worksheets(1)

            Dim vFound As Boolean = False
            ' Checks rows 0 to 11 of zero-based column 25; one non-empty cell is enough to leave
            ' the block as it is.
            For r As Integer = 0 To 11
                If vw(r, 25) IsNot Nothing Then
                    vFound = True
                    Exit For
                End If
            Next
            If Not vFound Then
                For r As Integer = 0 To 11
                    ' When all twelve cells are empty they get 1 to 12: row 0 gets 1 and row 11
                    ' gets 12.
                    vw.SetNumber(r, 25, r + 1)
                Next
            End If

            Try
                ' Registers the MultiLang and Num2Words objects on the customer BoQ collection;
                ' any exception here is ignored and the rebuild goes on.
                MatchingEstimate.GetCustomerBoQs(False, -1).Add(New QDAPI.MultiLang(MyAPI))
                MatchingEstimate.GetCustomerBoQs(False, -1).Add(New QDAPI.Num2Words(MyAPI))
            Catch ex2 As Exception
            End Try
            Try
                ' Initialization and the overhead setup share one transaction, and the Finally
                ' block commits it even if a step throws, because that exception is swallowed.
                MatchingEstimate.BeginTransaction("frmEstimate1", False)
                MatchingEstimate.Initialize(False)

                MatchingEstimate.GetOverheadWorkbook().WorkbookSet.Add(New QDAPI.MultiLang(MyAPI))
                MatchingEstimate.GetOverheadWorkbook().WorkbookSet.Add(New QDAPI.Num2Words(MyAPI))
                MatchingEstimate.GetOverheadWorkbook().WorkbookSet.Add(New QDAPI.SpreadCashOnRow(MatchingEstimate))
                MatchingEstimate.GetOverheadWorkbook().WorkbookSet.Add(ConsolidateCashFlow.ConsolidateCashFlowSingleton)


                ' A full rebuild recalculates the overhead workbook after the four objects are
                ' added, so its formulas can use them.
                MatchingEstimate.GetOverheadWorkbook().WorkbookSet.CalculateFullRebuild()
            Catch ex3 As Exception
            Finally
                MatchingEstimate.CommitTransaction(False, True)
            End Try

            Logger.LogEventToAzure("before globalvars", Nothing, Nothing)

            ' This snapshot is taken before any write below, so each ContainsKey test sees only
            ' variables that existed before this call.
            Dim dGlobalVars As Dictionary(Of String, GlobalVarInfo) = MatchingEstimate.GetGlobalVariables(-1)
            MatchingEstimate.WriteGlobalVariable("SYS_Lang_UI", QDAPI.Estimate.EGlobalVarType.QDVText, MyAPI.CommonSettings.UserInterfaceLanguageCode, QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            MatchingEstimate.DeleteGlobalVariable("SYS_Lang_Settings")
            MatchingEstimate.WriteGlobalVariable("SYS_FilePath", QDAPI.Estimate.EGlobalVarType.QDVText, System.IO.Path.GetDirectoryName(MatchingEstimate.FullPathOnDisk), QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            MatchingEstimate.WriteGlobalVariable("SYS_FileName", QDAPI.Estimate.EGlobalVarType.QDVText, System.IO.Path.GetFileName(MatchingEstimate.FullPathOnDisk), QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            ' 1 when the on-disk path contains the temp folder path, compared in lowercase,
            ' otherwise 0.
            MatchingEstimate.WriteGlobalVariable("SYS_Is_Temp_File", QDAPI.Estimate.EGlobalVarType.QDVInteger, If(MatchingEstimate.FullPathOnDisk.ToLower.Contains(System.IO.Path.GetTempPath.ToLower()), 1, 0), QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)

            MatchingEstimate.WriteGlobalVariable("SYS_UserName", QDAPI.Estimate.EGlobalVarType.QDVText, Environment.UserName, QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            ' For a transparent estimate with a user path, an existing parents' user name is kept
            ' and "<Unknown>" is written only when none exists; in every other case it is reset to
            ' empty.
            If MatchingEstimate.UserPath <> "" AndAlso MatchingEstimate.Transparency Then
                If Not dGlobalVars.ContainsKey("SYS_UserNameOfParents") Then
                    MatchingEstimate.WriteGlobalVariable("SYS_UserNameOfParents", QDAPI.Estimate.EGlobalVarType.QDVText, "<Unknown>", QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
                End If
            Else
                MatchingEstimate.WriteGlobalVariable("SYS_UserNameOfParents", QDAPI.Estimate.EGlobalVarType.QDVText, "", QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            End If
            ' Trailing backslashes are trimmed and the last segment removed, so
            ' "D:\Shared\Parent\Child\" gives "D:\Shared\Parent"; a path with no backslash, or an
            ' empty one, is kept unchanged.
            Dim s As String = MatchingEstimate.UserPath.TrimEnd("\"c)
            If s.Contains("\") Then s = s.Substring(0, s.LastIndexOf("\"))
            MatchingEstimate.WriteGlobalVariable("SYS_NameOfParents", QDAPI.Estimate.EGlobalVarType.QDVText, s, QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            ' An existing child name is written back with its own value; a missing one is created
            ' empty.
            If Not dGlobalVars.ContainsKey("SYS_NameOfChild") Then
                MatchingEstimate.WriteGlobalVariable("SYS_NameOfChild", QDAPI.Estimate.EGlobalVarType.QDVText, "", QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            Else
                Dim t As String = CStr(dGlobalVars("SYS_NameOfChild").Value)
                MatchingEstimate.WriteGlobalVariable("SYS_NameOfChild", QDAPI.Estimate.EGlobalVarType.QDVText, t, QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            End If
            ' OrElse keeps CDate from running when the variable is missing; otherwise the stored
            ' date is replaced only when it is older than the file's creation time.
            If Not dGlobalVars.ContainsKey("SYS_File_Creation_Date") OrElse CDate(dGlobalVars("SYS_File_Creation_Date").Value) < System.IO.File.GetCreationTime(MatchingEstimate.FullPathOnDisk) Then
                MatchingEstimate.WriteGlobalVariable("SYS_File_Creation_Date", QDAPI.Estimate.EGlobalVarType.QDVDateTime, System.IO.File.GetCreationTime(MatchingEstimate.FullPathOnDisk), QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            End If

            MatchingEstimate.WriteGlobalVariable("SYS_ProfileID", QDAPI.Estimate.EGlobalVarType.QDVText, clUserProfile.ProfileID.ToString, QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            ' Only the exact profile ID "Admin" maps to ADMIN; every other ID maps to USER.
            If clUserProfile.ProfileID = "Admin" Then
                MatchingEstimate.WriteGlobalVariable("SYS_ProfileType", QDAPI.Estimate.EGlobalVarType.QDVText, "ADMIN", QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            Else
                MatchingEstimate.WriteGlobalVariable("SYS_ProfileType", QDAPI.Estimate.EGlobalVarType.QDVText, "USER", QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            End If
            FromTaskManagement = BV9Defaults
            ' At least ten path variables are always written; the name is zero-padded, so path 3
            ' becomes SYS_PathToDatabases_03.
            For iPath As Integer = 1 To Math.Max(MyAPI.LastUsedDatabasePathNo, 10)
                Dim pPath = New QdvDatabasePath(iPath, MyAPI.GetDatabasePath(iPath, False, False))
                MatchingEstimate.WriteGlobalVariable($"SYS_PathToDatabases_{Format(iPath, "00")}", QDAPI.Estimate.EGlobalVarType.QDVText, pPath.FriendlyName, QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            Next

            ' These three variables are created only when absent, so values already in the
            ' estimate survive the rebuild; merging is read-only and the status bar label private.
            If Not dGlobalVars.ContainsKey("SYS_Prevent_From_Merging") Then
                MatchingEstimate.WriteGlobalVariable("SYS_Prevent_From_Merging", QDAPI.Estimate.EGlobalVarType.QDVInteger, 0, QDAPI.Estimate.EGlobalVarAccess.QDVReadonly, False, True, False, False)
            End If

            If Not dGlobalVars.ContainsKey("SYS_Status_Bar_Custom_Label") Then
                MatchingEstimate.WriteGlobalVariable("SYS_Status_Bar_Custom_Label", QDAPI.Estimate.EGlobalVarType.QDVText, "", QDAPI.Estimate.EGlobalVarAccess.QDVPrivate, False, True, False, False)
            End If

            If Not dGlobalVars.ContainsKey("SYS_Active_Scenario_Name") Then
                MatchingEstimate.WriteGlobalVariable("SYS_Active_Scenario_Name", QDAPI.Estimate.EGlobalVarType.QDVText, "", QDAPI.Estimate.EGlobalVarAccess.QDVPublic, False, True, False, False)
            End If

            ' FromTaskManagement is forced True only while clBoq.Initialize runs, then given back
            ' its earlier value.
            BV9Defaults = FromTaskManagement
            FromTaskManagement = True
            clBoq.Initialize()
            FromTaskManagement = BV9Defaults
            clUndo.Initialize()
            Logger.LogEventToAzure("clUndo.Initialize", Nothing, Nothing)


            ' A stored WBS reused without forcing keeps its content and only has its display
            ' adapted; a forced or new template BoQ is filled fully, the tree rebuilt and the BoQ
            ' reinitialised.
            If wbWBS IsNot Nothing And Not forceBoq And Not vMustFillWBS Then
                clBoq.FillInBooksDummy(ShowDescriptionTree)
                clBoq.AdaptValues("")
                clBoq.SetCalculationOptions(-1)
                clBoq.AdaptSpacing()
                clBoq.AdaptFreezePanes()
                clBoq.AdaptGridlines()
            Else
                clBoq.FillInBooks("", 2, 13, 10, False, False)
                ReBuildTheTreeViewOnly(False, TreeView1, ShowDescriptionTree, New List(Of String))
                clBoq.ReInit()
            End If

            ' Options are moved and user columns loaded only for a BoQ that was forced or freshly
            ' created from the template.
            If forceBoq Or vMustFillWBS Then
                clBoq.MoveAllOptions()
                EstimateCalc.LoadUserColsInBoQ(True)
            End If

            If MatchingEstimate.MustInitAfterSharing Then
                clBoq.InitAfterSharing()
            End If
            clBoq.AdaptDisplayReference()
            Logger.LogEventToAzure("before ViewTreeView2", Nothing, Nothing)
            ' Selecting the first root node assumes the rebuilt tree holds at least one node.
            TreeView1.SelectedNode = TreeView1.Nodes(0)

            Dim CountryPath As String = MyAPI.GetUserPath()
            If Not MyAPI.MainSettings.LatestUsedGlossary = "" Then
                ' The glossary path is the user path and stored file name joined directly, with no
                ' separator added.
                If IO.File.Exists(String.Concat(CountryPath, MyAPI.MainSettings.LatestUsedGlossary)) Then
                    EstimateHandler.AssignBuffer(String.Concat(CountryPath, MyAPI.MainSettings.LatestUsedGlossary))
                Else
                    ' A glossary file that no longer exists is removed from the settings, so later
                    ' starts stop looking for it.
                    MyAPI.MainSettings.LatestUsedGlossary = ""
                End If
            End If
            Logger.LogEventToAzure("after MyAPI.MainSettings.LatestUsedGlossary", Nothing, Nothing)

            ' Dragging onto the tree follows the RowsAllowed right of profile tab "B".
            TreeView1.AllowDrop = clUserProfile.GetTabProfile("B", False).RowsAllowed

            ' Task entries in context menus are enabled only when the estimate has no user path.
            EnableTasksInContextMenus(MatchingEstimate.UserPath = "")

            clBoq.InsertTopDownFormulas()
            ' Runs only when the forced path reused the loaded BoQ; any error from it is ignored.
            If vBoQIsCopied Then
                Try
                    clBoq.AdaptHasWBSVariablesInExpanded("")
                Catch
                End Try
            End If

            vBoQIsCopied = False

            AdaptOverheadForFreeEdition()

        Catch ex As Exception
            ' Any failure above is routed to MyError, and the saved flags are still handled in
            ' Finally.
            MyError(ex, True)

        Finally
            ' In forced mode the flags are not restored, so values set during the rebuild stay in
            ' effect.
            If Not forceBoq Then
                MatchingEstimate.mustrecord = SaveMustRecord
                MatchingEstimate.MustRepaintReport = SaveMustRepaintReport
                MatchingEstimate.MustRecalcReport = SaveMustRecalcReport
            End If
        End Try

    End Sub

End Class
End Namespace
