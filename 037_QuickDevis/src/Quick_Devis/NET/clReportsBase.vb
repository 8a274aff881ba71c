' Builds and manages one part of an estimate report shown in a spreadsheet view. It keeps the
' part's settings in step with the estimate form's ribbon, loads report profiles and switches the
' part to another report class when a profile or the chosen report type needs one. It exports a
' finished workbook, either from the window or, through the shared GetReport, without any window.
' Parts live inside a clMultiReports and are identified there by Guid, and changes to common
' settings are pushed to the other parts through that object. Command handlers are stored in two
' tables, and these must be filled before the part subscribes to the ribbon commands; most editing
' commands are empty overridables that subclasses fill in.
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Drawing
Imports MelneRia
Imports LorsaTro.Common
Imports System.Drawing.Imaging
Imports System.Math
Imports GemBox.Spreadsheet
Imports Ixdaza.Macro
Imports Ixdaza.CommonApi
Imports Elegant.Ui

Namespace Quick_Devis.NET
Partial Public MustInherit Class clReportsBase
    ''' <summary>
    ''' Nesting depth for Unprotect/Protect pairs. Only the outermost Unprotect lifts sheet
    ''' protection and only the matching last Protect restores it. For example, Unprotect, Unprotect
    ''' (counter 2), Protect (1, sheets stay unprotected), Protect (0, sheets protected again).
    ''' </summary>
    Protected ProtectCounter As Integer = 0
    ''' <summary>
    ''' Settings of this part. The toggles read and change them, AdaptRibbon copies them to the
    ''' form, and SaveProfile persists them.
    ''' </summary>
    Friend ReportSettings As clReportSettings
    ''' <summary>
    ''' Container of every part in the report window; other parts are reached through it by this
    ''' part's Guid.
    ''' </summary>
    Friend MultiReport As clMultiReports
    ''' <summary>
    ''' Key of this part inside MultiReport, passed to SynchronizeCommonSettings, ChangeReport and
    ''' SynchronizeThisPartWithOthers.
    ''' </summary>
    Friend Guid As String = ""
    ''' <summary>
    ''' View whose selection, command manager and workbook set are used by Copy, Protect/Unprotect
    ''' and AdaptRibbon; Protect and AdaptRibbon do nothing while it is Nothing.
    ''' </summary>
    Friend wbView As MelneRia.MyWorkbookView
    Protected Friend estimate As QDAPI.Estimate
    ''' <summary>
    ''' Set by ReportType_DataChanged before ReFill when the type changes but the same report class
    ''' is kept.
    ''' </summary>
    Protected WantedReportType As clReportSettings.ReportTypes
    ''' <summary>
    ''' Becomes True once the password is accepted in StartEditEndEdit, so later switches into edit
    ''' mode do not ask again; it is reset to False on a Reload-type change in
    ''' ReportType_DataChanged.
    ''' </summary>
    Protected ReportEditable As Boolean = False                                         'boolean indicating if we can edit the report.
    ''' <summary>
    ''' AdaptRibbonDelayed only enables this timer, and its tick disables it before calling
    ''' AdaptRibbon. Several delayed requests made before the tick therefore lead to a single ribbon
    ''' update.
    ''' </summary>
    Protected WithEvents RibbonDelayTimer As New Timer
    ''' <summary>
    ''' NoHeader and None share MainReport's value, so comparing against any of the three gives the
    ''' same result.
    ''' </summary>
    Public Enum EHeader
        MainReport
        FirstHeader
        NextHeader
        BottomHeader
        OptionHeader
        WBSBottomHeader
        NoHeader = MainReport
        None = MainReport
    End Enum
    Protected _Header As EHeader = EHeader.MainReport
    Public ReadOnly Property Header() As EHeader
        Get
            Return _Header
        End Get
    End Property
    ''' <summary>
    ''' False for MainReport and its two aliases; the header kinds send AdaptRibbon into the
    ''' context-based branch instead of AdaptRibbonMain.
    ''' </summary>
    Public ReadOnly Property IsHeader() As Boolean
        Get
            Return Header <> EHeader.MainReport
        End Get
    End Property

    Protected MustOverride ReadOnly Property LastUsedReportProfile() As String
    ''' <summary>
    ''' Builds the report content. Every path in this file that creates a new part, except the
    ''' overhead and pivot paths that load through a profile, calls it right after the part is made
    ''' current.
    ''' </summary>
    Friend MustOverride Sub Initialize()

    ''' <summary>
    ''' Does nothing without an estimate form. Entering edit mode may ask for the password; leaving
    ''' it closes the multi-report window. Either way, worksheet headings in every part follow the
    ''' mode and the ribbon is refreshed.
    ''' </summary>
    Public Overridable Sub StartEditEndEdit(ByVal EditMode As Boolean)
        If Not Me.frmEstimate Is Nothing Then
            ' The password is only asked for when switching into edit mode on a locked report that
            ' has a password and has not already been unlocked during this session.
            If EditMode AndAlso Not ReportEditable AndAlso ReportSettings.ReportLocked AndAlso ReportSettings.ReportPassWord <> "" Then
                Dim PassWordForm As New frmPassword(ReportSettings.ReportPassWord)
                If PassWordForm.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                    ' On cancel the mode is left unchanged, and the ribbon is refreshed on the
                    ' timer's next tick so its toggle shows the real state again.
                    AdaptRibbonDelayed()
                    Exit Sub
                End If
                ReportEditable = True
            End If
            Me.frmEstimate.EditEnabled = EditMode
            For Each PartInfo As clMultiReports.PartInfo In MultiReport.Reports.Values
                ' Row and column headings are shown in every part of the multi-report, not just
                ' this one, while editing.
                PartInfo.Report.ExpandedWorksheet.WindowInfo.DisplayHeadings = EditMode
            Next
            If Not EditMode Then
                Me.frmEstimate.CloseMultiReportsWindow()
            End If
            AdaptRibbon()
        End If
    End Sub

    ''' <summary>
    ''' Empties the clipboard and then runs SpreadsheetGear's copy command on the current selection
    ''' through the view's command manager. Any exception is passed to MyError.
    ''' </summary>
    Friend Sub Copy()
        Dim data As New DataObject
        Try
            Clipboard.Clear()
            ' get a Copy command for the selected range
            Dim Copy As New SpreadsheetGear.Commands.CommandRange.Copy(wbView.RangeSelection)
            ' execute new Command
            wbView.ActiveCommandManager.Execute(Copy)
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Counterpart of Unprotect. The counter is clamped at 0, so extra calls never push it
    ''' negative, and sheets are protected again once it reaches 0.
    ''' </summary>
    Friend Sub Protect()
        ProtectCounter -= 1
        If ProtectCounter < 0 Then
            ProtectCounter = 0
        End If
        If ProtectCounter = 0 Then
            ' Only runs when the view's workbook set has at least two workbooks, because the
            ' sheets handled are those of the workbook at index 1.
            If Not wbView Is Nothing AndAlso Not wbView.ActiveWorkbookSet Is Nothing AndAlso wbView.ActiveWorkbookSet.Workbooks.Count >= 2 Then
                Dim wb As IWorkbook = wbView.ActiveWorkbookSet.Workbooks(1)
                For Each ws As IWorksheet In wb.Worksheets
                    ws.Protect("")
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unprotects the sheets only when no outer Unprotect is active, then increases the depth so
    ''' that the matching Protect call can restore protection.
    ''' </summary>
    Friend Sub Unprotect()
        If ProtectCounter = 0 Then
            If Not wbView Is Nothing AndAlso Not wbView.ActiveWorkbookSet Is Nothing AndAlso wbView.ActiveWorkbookSet.Workbooks.Count >= 2 Then
                Dim wb As IWorkbook = wbView.ActiveWorkbookSet.Workbooks(1)
                For Each ws As IWorksheet In wb.Worksheets
                    ws.Unprotect("")
                Next
            End If
        End If
        ProtectCounter += 1
    End Sub

    Friend MustOverride Sub SaveProfileOrMultiProfile(Optional ByVal filename As String = "")
    ''' <summary>
    ''' Opens the page settings dialog for the estimate form. Only on OK are the shared settings
    ''' synchronized to the other parts with a repaginate action; the result is True exactly when OK
    ''' was chosen.
    ''' </summary>
    Friend Function PageSetup() As Boolean
        Dim NewForm As New frmPageSettings(Me.frmEstimate)
        Dim Response As DialogResult = NewForm.ShowDialog()
        If Response = System.Windows.Forms.DialogResult.OK Then
            MultiReport.SynchronizeCommonSettings(Guid, clMultiReports.ActionWhenChanged.Repaginate)
        End If
        NewForm.Dispose()
        Return (Response = System.Windows.Forms.DialogResult.OK)
    End Function
    ''' <summary>
    ''' Nothing happens when the value is unchanged. Turning all rows on also turns the first-row
    ''' option on, then the profile is saved and the report refilled.
    ''' </summary>
    Friend Sub ShowAllLines(ByVal show As Boolean)
        If ReportSettings.ReportShowAllRows <> show Then
            ReportSettings.ReportShowAllRows = show
            If show Then
                ReportSettings.ReportShowFirstRow = True
            End If
            SaveProfile()
            ReFill()
        End If
    End Sub
    ''' <summary>
    ''' Counterpart of ShowAllLines: turning the first row on turns all rows off. Example: with
    ''' AllRows True, ShowFirstRow(True) leaves FirstRow True and AllRows False.
    ''' </summary>
    Friend Sub ShowFirstRow(ByVal show As Boolean)
        If ReportSettings.ReportShowFirstRow <> show Then
            ReportSettings.ReportShowFirstRow = show
            If show Then
                ReportSettings.ReportShowAllRows = False
            End If
            SaveProfile()
            ReFill()
        End If
    End Sub
    Friend Sub ShowTotals(ByVal show As Boolean)
        If ReportSettings.ReportShowTotals <> show Then
            ReportSettings.ReportShowTotals = show
            SaveProfile()
            ReFill()
        End If
    End Sub
    ''' <summary>
    ''' Gridlines are changed between Unprotect and Protect so AdaptGridlines can alter protected
    ''' sheets. No profile save or refill is needed, only a ribbon update.
    ''' </summary>
    Friend Sub ShowGridlines(ByVal show As Boolean)
        If ReportSettings.ReportGridLines <> show Then
            Unprotect()
            ReportSettings.ReportGridLines = show
            AdaptGridlines()
            Protect()
            AdaptRibbon()
        End If
    End Sub

    Friend Sub AdaptRibbonDelayed()
        RibbonDelayTimer.Enabled = True
    End Sub
    Friend Sub RibbonDelayTimer_Tick() Handles RibbonDelayTimer.Tick
        RibbonDelayTimer.Enabled = False
        AdaptRibbon()
    End Sub
    ''' <summary>
    ''' Mirrors this part's settings into the estimate form's current settings and updates the
    ''' ribbon for either the main report or a header part. It ends by filling the hide-totals
    ''' control.
    ''' </summary>
    Friend Sub AdaptRibbon()
        ' Only the part that is the form's current report may drive the ribbon; other parts in a
        ' multi-report skip it.
        If Not wbView Is Nothing AndAlso Not Me.frmEstimate Is Nothing AndAlso Me.frmEstimate.clReports Is Me Then
            ' The ribbon is touched only when running as an SDI Excel host with a ribbon, or when
            ' this estimate form is the active MDI child of the main form.
            If QDAPI.Common.UsageOfAPI = QDAPI.Common.Usage.APIExcel_SDI_With_Ribbon OrElse (Not Mainform Is Nothing AndAlso Mainform.ActiveMdiChild Is Me.frmEstimate) Then
                ' Runs only when the form reports its current tab as "R"; in any other tab the
                ' ribbon is left untouched.
                If Me.frmEstimate.WhereAmI(False, False) = "R" Then
                    Me.frmEstimate.CurrentSettings.Gridlines = ReportSettings.ReportGridLines
                    Me.frmEstimate.CurrentSettings.FreezePanes = ReportSettings.ReportFreezeRow <> 0 Or ReportSettings.ReportFreezeColumn <> 0
                    Me.frmEstimate.CurrentSettings.ReportDetailedRows = ReportSettings.ReportDetailedRows
                    Me.frmEstimate.CurrentSettings.ReportDatabaseOfEstimate = ReportSettings.ReportDatabaseOfEstimate
                    Me.frmEstimate.CurrentSettings.ReportOverheadCostsMinute = ReportSettings.ReportOverheadCostsMinute
                    Me.frmEstimate.CurrentSettings.ReportPricesOnDetailedRows = ReportSettings.ReportPricesOnDetailedRows
                    Me.frmEstimate.CurrentSettings.ReportDetailsOfOptions = ReportSettings.ReportDetailsOfOptions
                    Me.frmEstimate.CurrentSettings.ReportGroupsContents = ReportSettings.ReportGroupsContents
                    Me.frmEstimate.CurrentSettings.ReportExpandAllSets = ReportSettings.ReportExpandAllSets
                    Me.frmEstimate.CurrentSettings.ReportHideGroupDetailPrices = ReportSettings.ReportHideGroupDetailPrices
                    ' GroupDetails is the inverse of ReportGroupsContents;
                    ' ReportGroupsContents_DataChanged inverts again when the GroupDetails command
                    ' raises the change.
                    Me.frmEstimate.CurrentSettings.GroupDetails = Not ReportSettings.ReportGroupsContents
                    Me.frmEstimate.CurrentSettings.ReportContractingFactors = ReportSettings.ReportContractingFactors
                    Me.frmEstimate.CurrentSettings.ReportTotalIncludingVAT = ReportSettings.ReportTotalIncludingVAT
                    Me.frmEstimate.CurrentSettings.ReportTotalExcludingVAT = ReportSettings.ReportTotalExcludingVAT
                    Me.frmEstimate.CurrentSettings.ReportCoreEstimate = ReportSettings.ReportCoreEstimate
                    Me.frmEstimate.CurrentSettings.ReportBottomAreaOfWBS = ReportSettings.ReportBottomAreaOfWBS
                    Me.frmEstimate.CurrentSettings.ReportOptionalArea = ReportSettings.ReportOptionalArea
                    Me.frmEstimate.CurrentSettings.ReportCurrenciesOnTotals = ReportSettings.ReportCurrenciesOnTotals
                    Me.frmEstimate.CurrentSettings.ReportPricesPerUnit = ReportSettings.ReportPricesPerUnit
                    Me.frmEstimate.CurrentSettings.ReportReferencesInColumnItem = ReportSettings.ReportReferencesInColumnItem
                    Me.frmEstimate.CurrentSettings.TakeAllRowsRegardlessTheirQuantities = ReportSettings.TakeAllRowsRegardlessTheirQuantities
                    Me.frmEstimate.CurrentSettings.ReportNonSignificantZerosInReferences = ReportSettings.ReportNonSignificantZerosInReferences
                    Me.frmEstimate.CurrentSettings.ReportGridLines = ReportSettings.ReportGridLines
                    Me.frmEstimate.CurrentSettings.ReportColorMakers = ReportSettings.ReportColorMakers
                    Me.frmEstimate.CurrentSettings.ReportColorGroups = ReportSettings.ReportColorGroups
                    Me.frmEstimate.CurrentSettings.ReportColorBase = ReportSettings.ReportColorBase
                    Me.frmEstimate.CurrentSettings.ReportShowAllRows = ReportSettings.ReportShowAllRows
                    Me.frmEstimate.CurrentSettings.ReportNoHeadersInExport = ReportSettings.ReportNoHeadersInExport
                    Me.frmEstimate.CurrentSettings.ShowAllRows = ReportSettings.ReportShowAllRows
                    Me.frmEstimate.CurrentSettings.ShowFirstRow = ReportSettings.ReportShowFirstRow
                    Me.frmEstimate.CurrentSettings.ShowTotalRow = ReportSettings.ReportShowTotals
                    Me.frmEstimate.CurrentSettings.ReportGlobalTotalRows = ReportSettings.ReportGlobalTotalRows
                    Me.frmEstimate.CurrentSettings.ReportShowTotalsInBranch = ReportSettings.ReportShowTotalsInBranch
                    Me.frmEstimate.CurrentSettings.ReportSubTotalsTitleColor = ReportSettings.ReportSubTotalsTitleColor
                    Me.frmEstimate.CurrentSettings.ReportDescriptionsOnSubTotals = ReportSettings.ReportDescriptionsOnSubTotals
                    Me.frmEstimate.CurrentSettings.ReportItemsOnSubTotals = ReportSettings.ReportItemsOnSubTotals
                    Me.frmEstimate.CurrentSettings.ReportIgnoreBOQStructure = ReportSettings.ReportIgnoreBOQStructure
                    Me.frmEstimate.CurrentSettings.ReportAccurateSellingPrices = ReportSettings.ReportAccurateSellingPrices
                    Me.frmEstimate.CurrentSettings.ReportSortAndGroupRows = ReportSettings.ReportSortAndGroupRows
                    Me.frmEstimate.CurrentSettings.ReportCoCWithDatabase = ReportSettings.ReportCoCWithDatabase
                    Me.frmEstimate.CurrentSettings.ReportCoCWithTable = ReportSettings.ReportCoCWithTable
                    Me.frmEstimate.CurrentSettings.ReportPageBreakBeforeOptions = ReportSettings.ReportPageBreakBeforeOptions
                    Me.frmEstimate.CurrentSettings.ReportLocked = ReportSettings.ReportLocked

                    'to prevent flickering we only (dis/en)able settings which are currently really used
                    'so we put them in buffer and only within the select case do the 'adaptribbon' call
                    Select Case Header
                        Case EHeader.MainReport
                            ' Starts from the user profile's ProfileInfo list, and the entries
                            ' added below are passed with it to AdaptRibbonMain.
                            Dim buffer As List(Of String) = estimate.UserProfile.ProfileInfo
                            If Not (estimate.UserProfile.GetTabProfile("R", False).Editable) Then
                                buffer.Add("EditReport")
                            End If
                            ' Outside edit mode, each feature the report settings do not allow
                            ' adds its name to the list.
                            If Not (Me.frmEstimate.EditEnabled) Then
                                buffer.Add("EditMode")
                                If Not ReportSettings.ReportAllowShowHide Then buffer.Add("ShowHide")
                                If Not ReportSettings.ReportAllowLanguages Then buffer.Add("Languages")
                                If Not ReportSettings.ReportAllowMiscellaneous Then buffer.Add("Miscellaneous")
                                If Not ReportSettings.ReportAllowExportAllColumns Then buffer.Add("ExportAllColumns")
                                If Not ReportSettings.ReportAllowExportFormulas Then buffer.Add("ExportFormulas")
                            End If
                            AdaptRibbonMain(buffer)
                        ' Header parts use the generic ribbon update with a context derived from
                        ' the report type and the current selection as both ranges. Types not
                        ' listed fall back to the plain Report context.
                        Case Else
                            Dim Selection As IRange = wbView.RangeSelection
                            Dim ReportContext As QDAPI.Common.Context
                            Select Case ReportSettings.ReportType
                                Case clReportSettings.ReportTypes.WBS
                                    ReportContext = QDAPI.Common.Context.ReportWBS
                                Case clReportSettings.ReportTypes.Minutes
                                    ReportContext = QDAPI.Common.Context.ReportMinutes
                                Case clReportSettings.ReportTypes.Nomenclatures
                                    ReportContext = QDAPI.Common.Context.ReportNomenclatures
                                Case clReportSettings.ReportTypes.Overhead
                                    ReportContext = QDAPI.Common.Context.ReportOverhead
                                Case clReportSettings.ReportTypes.Pivot
                                    ReportContext = QDAPI.Common.Context.ReportPivot
                                Case clReportSettings.ReportTypes.CallOffContract
                                    ReportContext = QDAPI.Common.Context.ReportCallOffContract
                                Case Else
                                    ReportContext = QDAPI.Common.Context.Report
                            End Select
                            Me.frmEstimate.AdaptRibbon(Selection, Selection, ReportContext, Nothing, QDAPI.Common.Context.BOQ, Nothing, "")
                    End Select

                    Me.frmEstimate.FillHideTotals(ReportSettings.ReportHideTotals)
                End If
            End If
        End If
    End Sub

    Protected MustOverride Sub AdaptRibbonMain(ByVal ProfileInfo As List(Of String))
    ''' <summary>
    ''' Rebuilds the report from the profile. ReFillBase calls it with KeepCurrentReportType False
    ''' when no new report object was needed.
    ''' </summary>
    Friend MustOverride Function ReFill(Optional ByVal ProfileFile As String = "", Optional ByVal KeepCurrentReportType As Boolean = True, Optional ByVal Complete As Boolean = False) As Boolean

    ''' <summary>
    ''' Builds an export workbook from a profile without a report window. If no estimate is given,
    ''' the file is opened here and closed again in Finally. The result is Nothing when the profile
    ''' type is undefined or unsupported, when a multi-profile has no parts or cannot be loaded as
    ''' any known profile, or when the profile proves invalid.
    ''' </summary>
    Public Shared Function GetReport(ByVal MyAPI As QDAPI.Common, ByVal es As QDAPI.Estimate, ByVal EstimateFile As String, ByVal Profile As String, Optional ProfileInfo As Dictionary(Of String, Object) = Nothing, Optional ByVal IExportType As QDAPI.IExportType = QDAPI.IExportType.Normal, Optional ByRef UseXLS As Boolean = False) As IWorkbook
        Dim es2 As QDAPI.Estimate = Nothing
        Dim ClosenEst As Boolean = False
        ' ClosenEst records that the estimate was opened here and must be initialized before use.
        ' The Finally block closes it by testing es again.
        If IsNothing(es) Then
            es2 = MyAPI.OpenEstimate(EstimateFile, True, "")
            ClosenEst = True
        Else
            es2 = es
            ClosenEst = False
        End If
        Dim MultiReport As New clMultiReports(es2)
        Dim ReportSettings As New clReportSettings(es2, Nothing, clReportSettings.ReportTypes.NotDefined, Profile, ProfileInfo, True)
        Dim Report As clReportsBase = Nothing
        Dim ReturnExportWorkbook As SpreadsheetGear.IWorkbook = Nothing
        Try
            If ClosenEst Then es2.Initialize(False)
            ' A multi-profile type may be a real multi-report or a single overhead or pivot
            ' profile. If LoadMultiReportProfile fails, it is tried as each of those in turn.
            If ReportSettings.ReportType = clReportSettings.ReportTypes.MultiProfile Then
                If MultiReport.LoadMultiReportProfile(Profile, ProfileInfo) Then
                    ' The first part of the multi-report provides the export; a profile with zero
                    ' parts yields Nothing, and Finally still runs.
                    If MultiReport.NrParts = 0 Then
                        Return Nothing
                    Else
                        Report = MultiReport.Reports.Values(0).Report
                    End If
                    MultiReport.InitializeReports()
                Else
                    If clReportSettingsOverhead.Deserialize(Profile) IsNot Nothing Then
                        Report = New clReportsOverhead(MultiReport, es2, Profile, ProfileInfo)
                    ElseIf clReportSettingsPivot.Deserialize(Profile, es2) IsNot Nothing Then
                        Report = New clReportsPivot(MultiReport, es2, Profile, ProfileInfo)
                    Else
                        Return Nothing
                    End If
                End If
            Else
                Select Case ReportSettings.ReportType
                    Case clReportSettings.ReportTypes.Minutes
                        ' Minutes profiles are built by the WBS report class, like WBS and
                        ' call-off contract profiles.
                        Report = New clReportsWBS(MultiReport, es2, Profile, ProfileInfo)
                    Case clReportSettings.ReportTypes.NotDefined
                        Return Nothing
                    Case clReportSettings.ReportTypes.Nomenclatures
                        Report = New clReportsNomen(MultiReport, es2, Profile, ProfileInfo)
                    Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract
                        Report = New clReportsWBS(MultiReport, es2, Profile, ProfileInfo)
                    Case Else
                        Return Nothing
                End Select

                'see if MultiReport already is an output report
                MultiReport.EnsureCurrentReport(Report)

                Report.Initialize()
            End If
            ' Busy-waits while pumping the message loop until the multi-report says the report is
            ' ready. The caller is blocked until then, and other UI events can run during the
            ' wait.
            While Not MultiReport.IsReportReady
                System.Windows.Forms.Application.DoEvents()
            End While

            If MultiReport.InvalidProfile Then
                Return Nothing
            End If

            ' Maps the export kind to GetExportWorkbook flags: NoPagesNoFooters gives Full=True,
            ' Formulas=False; Normal gives False, False; WithFormulas gives False, True. The base
            ' GetExportWorkbook returns Nothing, so classes that do not override it export
            ' nothing.
            Select Case IExportType
                Case QDAPI.IExportType.NoPagesNoFooters
                    ReturnExportWorkbook = Report.GetExportWorkbook(True, False, UseXLS)
                Case QDAPI.IExportType.Normal
                    ReturnExportWorkbook = Report.GetExportWorkbook(False, False, UseXLS)
                Case QDAPI.IExportType.WithFormulas
                    ReturnExportWorkbook = Report.GetExportWorkbook(False, True, UseXLS)
            End Select
        Finally
            ' Runs on every return from the Try, including the early Nothing returns, so reports
            ' are always closed.
            If Not MultiReport Is Nothing Then MultiReport.CloseAllReports()
            If IsNothing(es) Then es2.CloseEstimate()
        End Try
        Return ReturnExportWorkbook
    End Function

    ''' <summary>
    ''' Loads ProfileFile into the report window. With Complete True (a full load from the ribbon),
    ''' the current profiles are saved and every report is closed before the new one is built. With
    ''' Complete False (called from the multi-report), only this part is replaced or refilled.
    ''' Returns True when a new report or multi-report was set up here or the part was refilled,
    ''' and False when not initialized, when the profile is refused or invalid, or when the
    ''' password prompt is cancelled.
    ''' </summary>
    Friend Function ReFillBase(ByVal ProfileFile As String, ByVal Complete As Boolean) As Boolean
        If Not Initialized Then Return False
        If ProfileFile <> "" Then
            ' Printer settings held by the form are dropped before any profile is loaded.
            Me.frmEstimate.CurrentPrinterSettings = Nothing
            ' A full load first saves the current profile(s) and closes every part, so the new
            ' profile starts from an empty multi-report.
            If Complete Then
                SaveProfileOrMultiProfile()
                MultiReport.CloseAllReports()
            End If
            ' This local ReportSettings, read from the file, shadows the field; comparisons with
            ' the current part use Me.ReportSettings.
            Dim ReportSettings As New clReportSettings(estimate, Nothing, clReportSettings.ReportTypes.NotDefined, ProfileFile, Nothing, True)
            If ReportSettings.ReportType = clReportSettings.ReportTypes.MultiProfile Then
                ' Inside a multi-report, a part may not itself be a multi-report, overhead or
                ' pivot profile. A warning names which one was found, and nothing is loaded.
                If Not Complete Then
                    If clMultiReportSettings.Deserialize(ProfileFile) Is Nothing Then
                        If clReportSettingsOverhead.Deserialize(ProfileFile) IsNot Nothing Then
                            MsgBox(My.Resources.OverheadReportInMultiReport, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        ElseIf clReportSettingsPivot.Deserialize(ProfileFile, estimate) IsNot Nothing Then
                            MsgBox(My.Resources.PivotReportInMultiReport, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        End If
                    Else
                        MsgBox(My.Resources.MultiReportInMultiReport, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    End If
                    Return False
                End If
                ' A valid multi-report profile replaces everything; otherwise the file is tried as
                ' a single overhead or pivot profile.
                If MultiReport.LoadMultiReportProfile(ProfileFile, Nothing) Then
                    MultiReport.InitializeReports()
                    Return True
                Else
                    Dim Report As clReportsBase = Nothing
                    If clReportSettingsOverhead.Deserialize(ProfileFile) IsNot Nothing Then
                        Report = New clReportsOverhead(Me.frmEstimate, ProfileFile)
                    ElseIf clReportSettingsPivot.Deserialize(ProfileFile, estimate) IsNot Nothing Then
                        Report = New clReportsPivot(Me.frmEstimate, ProfileFile)
                    Else
                        MsgBox(My.Resources.LoadedProfileIsInvalid, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        ' On an invalid profile the form reinitializes its report before returning
                        ' False.
                        Me.frmEstimate.ReInitReport()
                        Return False
                    End If
                    MultiReport.EnsureCurrentReport(Report)
                    Me.frmEstimate.SetReportAsActiveReport(Report)
                    Return True
                End If
            ElseIf Complete Then
                ' A full load of a single-part profile always creates a new report object of the
                ' matching class, even when the type is unchanged.
                Dim Rep As clReports = Nothing
                Select Case ReportSettings.ReportType
                    Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract, clReportSettings.ReportTypes.Minutes
                        Rep = New clReportsWBS(Me.frmEstimate, ReportSettings.ReportType, ProfileFile)
                    Case clReportSettings.ReportTypes.Nomenclatures
                        Rep = New clReportsNomen(Me.frmEstimate, ReportSettings.ReportType, ProfileFile)
                    Case Else
                        MsgBox(My.Resources.LoadedProfileIsInvalid, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Me.frmEstimate.ReInitReport()
                        Return False
                End Select
                MultiReport.EnsureCurrentReport(Rep)
                Me.frmEstimate.SetReportAsActiveReport(Rep)
                Rep.Initialize()
                Return True
            End If

            'prevent lockout when report type changed while protected report
            If ReportSettings.ReportLocked AndAlso ReportSettings.ReportPassWord <> "" Then
                Dim PassWordForm As New frmPassword(ReportSettings.ReportPassWord)
                ' Cancelling the password of the newly loaded profile aborts the load before any
                ' part is replaced.
                If PassWordForm.ShowDialog = System.Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If
            End If

            'see if reporttypes are compatible
            If ReportSettings.ReportType <> Me.ReportSettings.ReportType Then
                ' The current part is saved, then replaced inside the multi-report under the same
                ' Guid. The common settings are then synchronized from it before it is
                ' initialized.
                SaveProfile()
                Dim Rep As clReports = Nothing
                Select Case ReportSettings.ReportType
                    Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract, clReportSettings.ReportTypes.Minutes
                        Rep = New clReportsWBS(Me.frmEstimate, ReportSettings.ReportType, ProfileFile)
                    Case clReportSettings.ReportTypes.Nomenclatures
                        Rep = New clReportsNomen(Me.frmEstimate, ReportSettings.ReportType, ProfileFile)
                    Case Else
                        MsgBox(My.Resources.LoadedProfileIsInvalid, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Return False
                End Select
                MultiReport.ChangeReport(Guid, Rep)
                MultiReport.SynchronizeThisPartWithOthers(Guid)
                Me.frmEstimate.SetReportAsActiveReport(Rep)
                Rep.Initialize()
                Return True
            End If
        End If
        ' Reached when no profile file was given or the profile's type matches this part. The
        ' existing object is refilled with KeepCurrentReportType False.
        Return ReFill(ProfileFile, False, Complete)

    End Function

    ''' <summary>
    ''' GetWorkbookWithFormulas decides through UseXLS whether the file is old-format XLS or XLSX.
    ''' The temp file extension and the SaveAs format are both chosen from that flag, and the file
    ''' is then opened with Process.Start.
    ''' </summary>
    Friend Sub ExportToExcelWithFormulas()
        Dim UseXLS As Boolean = False
        Dim book As IWorkbook = GetWorkbookWithFormulas(UseXLS)
        If Not book Is Nothing Then
            Dim tmp As String = CommonUtility.GetIxdazaTempFileName(If(UseXLS, "xls", "xlsx"), "IXDAZATempFiles", "IXDAZA_Report_", True)
            book.SaveAs(tmp, If(UseXLS, FileFormat.Excel8, FileFormat.OpenXMLWorkbook))
            Process.Start(tmp)
        End If
    End Sub

    Friend Overridable Sub LoadDefaultReport(ByVal complete As Boolean)

    End Sub

    ''' <summary>
    ''' Deletes every shape on the sheet.
    ''' </summary>
    Protected Sub RemoveShapes(ByVal wsheet As IWorksheet)
        For Each shape As IShape In wsheet.Shapes
            shape.Delete()
        Next
    End Sub
    ''' <summary>
    ''' Deletes shapes except pictures and charts.
    ''' </summary>
    Protected Sub RemoveShapesButPics(ByVal wsheet As IWorksheet)
        For Each shape As IShape In wsheet.Shapes
            If shape.Type <> ShapeType.Picture AndAlso shape.Type <> ShapeType.Chart Then
                shape.Delete()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns True at once when the printer offers the report's paper size. Otherwise it proposes
    ''' another size, and on acceptance applies it to every part.
    ''' </summary>
    Friend Function IsPaperSizeSupportedForPrinter(ByVal PrinterName As String) As Boolean
        'See if the report's papersize is available in the selected printer 
        'currently we are using the Microsoft way:

        Dim MyPrinterPaperSets As Dictionary(Of System.Drawing.Printing.PaperKind, System.Drawing.Printing.PaperSize) = PrinterCache.GetPaperSizesReduced(PrinterName)
        ' Printer paper sets come from PrinterCache and are keyed by PaperKind, so a match on the
        ' key is enough.
        For Each Key As System.Drawing.Printing.PaperKind In MyPrinterPaperSets.Keys
            If Key = ReportSettings.PaperSize Then
                Return True
            End If
        Next
        Dim PaperSize As PaperSize = ReportSettings.PaperSize
        Dim NewPrinterDefaultSize As System.Drawing.Printing.PaperKind = PrinterCache.GetDefaultPaperKind(PrinterName)
        ' Fallback order when the printer's default is not in its own set: A4, then Letter, then
        ' the first available size. With an empty set the default is proposed unchanged.
        If Not MyPrinterPaperSets.ContainsKey(NewPrinterDefaultSize) Then
            If MyPrinterPaperSets.ContainsKey(System.Drawing.Printing.PaperKind.A4) Then
                NewPrinterDefaultSize = System.Drawing.Printing.PaperKind.A4
            ElseIf MyPrinterPaperSets.ContainsKey(System.Drawing.Printing.PaperKind.Letter) Then
                NewPrinterDefaultSize = System.Drawing.Printing.PaperKind.Letter
            ElseIf MyPrinterPaperSets.Count > 0 Then
                NewPrinterDefaultSize = MyPrinterPaperSets.Keys(0)
            End If
        End If
        If MsgBox(String.Format(My.Resources.PrinterDoesNotSupportPapersize, PaperSize.ToString, vbCrLf, NewPrinterDefaultSize.ToString), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
            ' Printer and paper size are written to every part, not just this one, and each part
            ' is saved and refilled in turn.
            For Each PartInfo As clMultiReports.PartInfo In MultiReport.Reports.Values
                PartInfo.Report.ReportSettings.PrinterName = PrinterName
                PartInfo.Report.ReportSettings.PaperSize = NewPrinterDefaultSize
                PartInfo.Report.SaveProfile()
                PartInfo.Report.ReFill()
            Next
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Fills the six header/footer sections from the settings, replacing &amp;P with the page,
    ''' &amp;N with the total pages, &amp;F with the file name and &amp;S with the scenario.
    ''' Example: "Page &amp;P of &amp;N" with Page 3 and TotalPages 10 becomes "Page 3 of 10".
    ''' </summary>
    Friend Sub SetHeaderAndFooter(ByRef GemBoxSheet As ExcelWorksheet, ByVal Page As Integer, ByVal TotalPages As Integer, ByVal FileName As String, ByVal Scenario As String)
        GemBoxSheet.HeadersFooters.DefaultPage.Header.CenterSection.Content = ReportSettings.CenterHeader.Replace("&P", Page.ToString).Replace("&N", TotalPages.ToString).Replace("&F", FileName).Replace("&S", Scenario)
        GemBoxSheet.HeadersFooters.DefaultPage.Footer.CenterSection.Content = ReportSettings.CenterFooter.Replace("&P", Page.ToString).Replace("&N", TotalPages.ToString).Replace("&F", FileName).Replace("&S", Scenario)
        GemBoxSheet.HeadersFooters.DefaultPage.Header.LeftSection.Content = ReportSettings.LeftHeader.Replace("&P", Page.ToString).Replace("&N", TotalPages.ToString).Replace("&F", FileName).Replace("&S", Scenario)
        GemBoxSheet.HeadersFooters.DefaultPage.Footer.LeftSection.Content = ReportSettings.LeftFooter.Replace("&P", Page.ToString).Replace("&N", TotalPages.ToString).Replace("&F", FileName).Replace("&S", Scenario)
        GemBoxSheet.HeadersFooters.DefaultPage.Header.RightSection.Content = ReportSettings.RightHeader.Replace("&P", Page.ToString).Replace("&N", TotalPages.ToString).Replace("&F", FileName).Replace("&S", Scenario)
        GemBoxSheet.HeadersFooters.DefaultPage.Footer.RightSection.Content = ReportSettings.RightFooter.Replace("&P", Page.ToString).Replace("&N", TotalPages.ToString).Replace("&F", FileName).Replace("&S", Scenario)

    End Sub
    ''' <summary>
    ''' Like SetHeaderAndFooter, but only &amp;F and &amp;S are replaced; &amp;P and &amp;N stay in
    ''' the text.
    ''' </summary>
    Friend Sub SetHeaderAndFooterFileNameOnly(ByRef GemBoxSheet As ExcelWorksheet, ByVal FileName As String, ByVal Scenario As String)
        GemBoxSheet.HeadersFooters.DefaultPage.Header.CenterSection.Content = ReportSettings.CenterHeader.Replace("&F", FileName).Replace("&S", Scenario)
        GemBoxSheet.HeadersFooters.DefaultPage.Footer.CenterSection.Content = ReportSettings.CenterFooter.Replace("&F", FileName).Replace("&S", Scenario)
        GemBoxSheet.HeadersFooters.DefaultPage.Header.LeftSection.Content = ReportSettings.LeftHeader.Replace("&F", FileName).Replace("&S", Scenario)
        GemBoxSheet.HeadersFooters.DefaultPage.Footer.LeftSection.Content = ReportSettings.LeftFooter.Replace("&F", FileName).Replace("&S", Scenario)
        GemBoxSheet.HeadersFooters.DefaultPage.Header.RightSection.Content = ReportSettings.RightHeader.Replace("&F", FileName).Replace("&S", Scenario)
        GemBoxSheet.HeadersFooters.DefaultPage.Footer.RightSection.Content = ReportSettings.RightFooter.Replace("&F", FileName).Replace("&S", Scenario)

    End Sub
    ''' <summary>
    ''' Copies the six section texts of the sheet back into the report settings unchanged.
    ''' </summary>
    Friend Sub StoreHeadersAndFootersToReportSettings(ByRef GemBoxSheet As ExcelWorksheet)
        ReportSettings.CenterHeader = GemBoxSheet.HeadersFooters.DefaultPage.Header.CenterSection.Content
        ReportSettings.CenterFooter = GemBoxSheet.HeadersFooters.DefaultPage.Footer.CenterSection.Content
        ReportSettings.LeftHeader = GemBoxSheet.HeadersFooters.DefaultPage.Header.LeftSection.Content
        ReportSettings.LeftFooter = GemBoxSheet.HeadersFooters.DefaultPage.Footer.LeftSection.Content
        ReportSettings.RightHeader = GemBoxSheet.HeadersFooters.DefaultPage.Header.RightSection.Content
        ReportSettings.RightFooter = GemBoxSheet.HeadersFooters.DefaultPage.Footer.RightSection.Content

    End Sub


#Region "Commandprocessors"
    'complex commands
    Friend Overridable Sub SaveProfile(Optional ByVal filename As String = "")
        ' Base version only records a new file name; overrides extend it to write the profile.
        If filename <> "" Then ReportSettings.OriginalFileName = filename
    End Sub
    ''' <summary>
    ''' The members from here to the end of the region do nothing, or return False or Nothing, in
    ''' this class. The report subclasses override the ones they support, and calls on a class that
    ''' does not override them have no effect.
    ''' </summary>
    Friend Overridable Sub InsertGeneral()

    End Sub
    Friend Overridable Sub DeleteGeneral()

    End Sub

    Friend Overridable Sub InsertColumns(Optional ByVal ColumnID As String = "")

    End Sub
    Friend Overridable Sub DeleteColumns()

    End Sub
    Friend Overridable Sub BackgroundColor(ByVal color As System.Drawing.Color)

    End Sub

    Friend Overridable Sub ColorChanged(ByVal color As System.Drawing.Color)

    End Sub

    Friend Overridable Sub HorAlign(ByVal HorAlign As SpreadsheetGear.HAlign)

    End Sub

    Friend Overridable Sub Font(ByVal tag As String, ByVal checked As Boolean)

    End Sub

    Friend Overridable Sub FontSizeChanged(ByVal Fontsize As Integer)

    End Sub

    Friend Overridable Sub FontNameChanged(ByVal Fontname As String)

    End Sub

    Friend Overridable Sub ColumnWidth()

    End Sub

    Friend Overridable Sub ColumnWidth(ByVal Width As Double)

    End Sub
    Friend Overridable Sub AutofitColumnwidth()

    End Sub
    Friend Overridable Sub DefaultWidth()

    End Sub
    Friend Overridable Sub DefaultWidth(ByVal Width As Double)

    End Sub
    Friend Overridable Sub HideColumns()

    End Sub
    Friend Overridable Sub UnHideColumns()

    End Sub
    Friend Overridable Sub FormatCells(ByVal category As MelneRia.FormatCells.CategoryFlags)

    End Sub
    Friend Overridable Sub Print(Optional ByVal CurrentPage As Integer = -1)

    End Sub
    Friend Overridable Sub ExportToPDF()

    End Sub
    Friend Overridable Sub PrintPreview()

    End Sub

    Friend Overridable Sub FreezePanes(Optional ByVal AdaptReportSettings As Boolean = True)

    End Sub

    Friend Overridable Sub FreezeLeftColumns()

    End Sub

    Friend Overridable Sub FreezeTopRows()

    End Sub

    Friend Overridable Sub Spacing(ByVal Space As Integer)

    End Sub
    Friend Overridable Sub AdaptGridlines()

    End Sub
    Public Overridable Sub InsertColumnsWithBreakdown()

    End Sub
    Public Overridable Sub DeleteSelectedFields()

    End Sub
    Friend Overridable Sub PasteName()

    End Sub
    Friend Overridable Sub ManageNames()

    End Sub


    'simple commands
    Public Overridable Sub ConnectToGUI()
    End Sub
    Friend Overridable Sub dispose()

    End Sub
    Friend Overridable Sub EndEditBOQ(ByVal Row As Integer, ByVal Column As Integer, ByRef Entry As String, ByRef Cancel As Boolean, Optional ByVal DoNotAlterUndoRedoStack As Boolean = False, Optional ByVal UndoText As String = "")

    End Sub
    Friend Overridable Sub RangeSelectionChanged()

    End Sub

    Friend Overridable Sub ScrollPositionChanged()

    End Sub
    Friend Overridable Sub Scrollpos(ByVal e As System.Windows.Forms.ScrollEventArgs)

    End Sub
    Friend Overridable Sub ColumnsLeft(ByVal range As IRange, ByVal NoUndoHandling As Boolean)

    End Sub

    Friend Overridable Sub ColumnsRight(ByVal range As IRange, ByVal NoUndoHandling As Boolean)

    End Sub
    Friend Overridable Sub CloseView(Optional ByVal LeaveEditingMode As Boolean = True)

    End Sub

    Friend Overridable Sub RangeChanged(ByVal range As IRange)

    End Sub


    ''' <summary>
    ''' Returning False tells the caller the drop was not handled.
    ''' </summary>
    Friend Overridable Function DragDrop(ByVal sender As MyWorkbookView, ByVal data As System.Windows.Forms.IDataObject, ByVal range As IRange) As Boolean
        Return False
    End Function

    Friend Overridable Sub Zoom(RealFactor As Integer)

    End Sub
    Friend Overridable Function GetExportWorkbook(ByVal Full As Boolean, ByVal WithFormulas As Boolean, ByRef UseXLS As Boolean) As IWorkbook
        Return Nothing
    End Function
    Friend Overridable Sub MoveToEnd()

    End Sub
    Public Overridable Sub DisConnectFromGui()

    End Sub

    Friend Overridable Sub ColumnProperties()

    End Sub
    Friend Overridable Sub InsertColumnsFromWBS()

    End Sub
    Friend Overridable Sub NativeColumnTitles(ByVal Multilang As Boolean, ByVal RepaintReport As Boolean, ByVal SelectionOnly As Boolean, Optional MaxCol1 As Integer = 0, Optional ExpWorksheet As IWorksheet = Nothing)

    End Sub

    Friend Overridable Sub AdaptMnemonicsInHeaders()

    End Sub

    ''' <summary>
    ''' ExportToExcelWithFormulas does nothing while this returns Nothing.
    ''' </summary>
    Protected Overridable Function GetWorkbookWithFormulas(ByRef UseXls As Boolean) As IWorkbook
        Return Nothing
    End Function
    Friend Overridable Sub AdaptDisplayReference()

    End Sub
    Friend Overridable Sub SelectCurrentPrintObject()

    End Sub
    Friend Overridable Sub HandleMouseDownForOutlines(sender As Object, e As MouseEventArgs)

    End Sub

#End Region

#Region "eventtables and handlers"
    ''' <summary>
    ''' Only stores the API object, which supplies the main settings and recent-profile files used
    ''' by the load and save handlers.
    ''' </summary>
    Public Sub New(ByVal MyAPI As QDAPI.Common)
        Me.MyAPI = MyAPI
    End Sub

    ''' <summary>
    ''' Clears and refills both handler tables. While subscribed, the tables should not be refilled
    ''' before UnSubscribeCommandEvents runs, since unsubscribing removes exactly the delegates
    ''' found in the tables.
    ''' </summary>
    Protected Overridable Sub InitializeEventTables()
        ExecuteHandlers.Clear()
        DataChangedHandlers.Clear()
        ExecuteHandlers.Add(ApplicationCommands.ReportLoad, AddressOf ReportLoad_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ReportLoadStandard, AddressOf ReportLoadStandard_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ReportLoadRecent, AddressOf ReportLoadRecent_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ReportLoadDefault, AddressOf ReportLoadDefault_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ReportSave, AddressOf ReportSave_Executed)
        ExecuteHandlers.Add(ApplicationCommands.ReportSecurity, AddressOf ReportSecurity_Executed)
        DataChangedHandlers.Add(ApplicationCommands.ReportLockReport, AddressOf ReportLockReport_DataChanged)
        DataChangedHandlers.Add(ApplicationCommands.ReportUnlockReport, AddressOf ReportUnLockReport_DataChanged)
        ExecuteHandlers.Add(ApplicationCommands.ReportAllowance, AddressOf ReportAllowance_Executed)
        DataChangedHandlers.Add(ApplicationCommands.ReportType, AddressOf ReportType_DataChanged)
        ExecuteHandlers.Add(ApplicationCommands.ReportSetLanguage, AddressOf ReportSetLanguage_Executed)
        DataChangedHandlers.Add(ApplicationCommands.ReportAccurateSellingPrices, AddressOf ReportAccurateSellingPrices_DataChanged)
    End Sub


    Protected Initialized As Boolean = False                                                    'reports must be initialized before subscribing
    Private ExecuteHandlers As New Dictionary(Of Command, CommandExecutedEventHandler)
    Private DataChangedHandlers As New Dictionary(Of Command, CommandDataEventHandler)
    Private Subscribed As Boolean = False
    Protected MyAPI As QDAPI.Common
    ''' <summary>
    ''' Attaches every table entry to its command. The Subscribed flag makes repeated calls harmless
    ''' and keeps each handler from being added twice.
    ''' </summary>
    Public Overridable Sub SubscribeCommandEvents()
        If Subscribed Then Exit Sub
        For Each Command As Command In ExecuteHandlers.Keys
            AddHandler Command.Executed, ExecuteHandlers(Command)
        Next
        For Each Command As Command In DataChangedHandlers.Keys
            AddHandler Command.DataChanged, DataChangedHandlers(Command)
        Next
        Subscribed = True
    End Sub
    ''' <summary>
    ''' Removes the same delegates that SubscribeCommandEvents added. Does nothing when not
    ''' subscribed.
    ''' </summary>
    Public Overridable Sub UnSubscribeCommandEvents()
        If Not Subscribed Then Exit Sub
        For Each Command As Command In ExecuteHandlers.Keys
            RemoveHandler Command.Executed, ExecuteHandlers(Command)
        Next
        For Each Command As Command In DataChangedHandlers.Keys
            RemoveHandler Command.DataChanged, DataChangedHandlers(Command)
        Next
        Subscribed = False
    End Sub


    ''' <summary>
    ''' Lets the user pick a .pfl file, starting in the stored profile folder. On a successful load
    ''' it remembers the folder and records the file as recently used.
    ''' </summary>
    Friend Sub ReportLoad_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        'load profile
        Dim LoadForm As New OpenFileDialog
        LoadForm.Title = My.Resources.LoadReportProfile
        Dim allfilter As String = My.Resources.ReportProfiles & " (*.pfl)|*.pfl"
        LoadForm.Filter = allfilter
        If MyAPI.MainSettings.DirProfiles <> "" Then LoadForm.InitialDirectory = MyAPI.MainSettings.DirProfiles
        LoadForm.ShowDialog()
        Dim filename As String = LoadForm.FileName
        LoadForm.Dispose()
        ' A cancelled dialog leaves FileName empty, and nothing is loaded.
        If filename <> "" Then
            Dim Complete As Boolean = sender IsNot Nothing 'if called from ribbon, complete=true (load full). if called from MultiReport Complete = false (just switch form (multiprofile/normal)
            If ReFillBase(filename, Complete) Then
                If IO.Path.GetDirectoryName(filename) <> "" Then MyAPI.MainSettings.DirProfiles = IO.Path.GetDirectoryName(filename)
                Dim tempRecentProfiles As New clRecentProfiles(MyAPI, "RecentReportProfiles.dat")
                tempRecentProfiles.ProfileUsed(filename)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same flow as ReportLoad_Executed, but the file is chosen from the preferred-profiles list
    ''' and the profile folder is not updated.
    ''' </summary>
    Friend Sub ReportLoadStandard_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        Dim tempPreferedProfiles As New clRecentProfiles(MyAPI, "PreferReportProfiles.dat")
        Dim filename As String = tempPreferedProfiles.SelectProfile(estimate.MyAPI)
        If filename <> "" Then
            Dim Complete As Boolean = sender IsNot Nothing 'if called from ribbon, complete=true (load full). if called from MultiReport Complete = false (just switch form (multiprofile/normal)
            If ReFillBase(filename, Complete) Then
                Dim tempRecentProfiles As New clRecentProfiles(MyAPI, "RecentReportProfiles.dat")
                tempRecentProfiles.ProfileUsed(filename)
            End If
        End If
    End Sub
    Friend Sub ReportLoadRecent_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        Dim tempRecentProfiles As New clRecentProfiles(MyAPI, "RecentReportProfiles.dat")
        Dim filename As String = tempRecentProfiles.SelectProfile(estimate.MyAPI)
        If filename <> "" Then
            Dim Complete As Boolean = sender IsNot Nothing 'if called from ribbon, complete=true (load full). if called from MultiReport Complete = false (just switch form (multiprofile/normal)
            Dim ReturnSuccess As Boolean = ReFillBase(filename, Complete)
        End If
    End Sub
    ''' <summary>
    ''' LoadDefaultReport is empty in this class, so only subclasses that override it load anything.
    ''' </summary>
    Private Sub ReportLoadDefault_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        LoadDefaultReport(True)
    End Sub

    ''' <summary>
    ''' Saves the current profile under a chosen file name, records it as recent, updates the form
    ''' caption and then reloads it as a full load.
    ''' </summary>
    Friend Sub ReportSave_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        Dim SaveForm As New SaveFileDialog
        SaveForm.Title = My.Resources.SaveReportProfile
        Dim allfilter As String = My.Resources.ReportProfiles & " (*.pfl)|*.pfl"
        SaveForm.Filter = allfilter
        SaveForm.CheckPathExists = True
        If MyAPI.MainSettings.DirProfiles <> "" Then SaveForm.InitialDirectory = MyAPI.MainSettings.DirProfiles
        SaveForm.ShowDialog()
        Dim filename As String = SaveForm.FileName
        SaveForm.Dispose()
        If SaveForm.FileName <> "" Then
            If IO.Path.GetDirectoryName(SaveForm.FileName) <> "" Then MyAPI.MainSettings.DirProfiles = IO.Path.GetDirectoryName(SaveForm.FileName)
            ' Without a sender only this part's profile is saved; from the ribbon the profile or
            ' multi-profile is saved.
            If sender Is Nothing Then
                SaveProfile(SaveForm.FileName)
            Else
                SaveProfileOrMultiProfile(SaveForm.FileName)
            End If
            Dim tempRecentProfiles As New clRecentProfiles(MyAPI, "RecentReportProfiles.dat")
            tempRecentProfiles.ProfileUsed(SaveForm.FileName)
            Me.frmEstimate.AdaptCaptionWithProfileFileName(filename)
            ' Reloading the file just written rebuilds the window from disk, with the saved file
            ' as its source.
            ReFillBase(filename, True)

        End If
    End Sub
    Private Sub ReportSecurity_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        MsgBox("Not supported so far!", MsgBoxStyle.Exclamation, "")
    End Sub


    ''' <summary>
    ''' Skipped while MDIChildHandler.AdaptRibbonBusy is set, so data changes raised in that state
    ''' do not open the lock form. The delayed ribbon update runs whether or not the form was
    ''' confirmed.
    ''' </summary>
    Private Sub ReportLockReport_DataChanged(sender As Object, e As CommandDataEventArgs)
        If Not MDIChildHandler.AdaptRibbonBusy Then
            Dim MyLockForm As New frmLockProfile(Me, True)
            If MyLockForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then AdaptRibbon()
            MyLockForm.Dispose()
            AdaptRibbonDelayed()
        End If
    End Sub
    ''' <summary>
    ''' Unlocking clears the lock flag and synchronizes the common settings to the other parts with
    ''' no refill. A delayed ribbon update follows in all cases.
    ''' </summary>
    Private Sub ReportUnLockReport_DataChanged(sender As Object, e As CommandDataEventArgs)
        If Not MDIChildHandler.AdaptRibbonBusy Then
            If ReportSettings.ReportLocked Then
                ReportSettings.ReportLocked = False
                MultiReport.SynchronizeCommonSettings(Guid, clMultiReports.ActionWhenChanged.None)
                AdaptRibbon()
            End If
            AdaptRibbonDelayed()
        End If
    End Sub

    ''' <summary>
    ''' The lock form opens in locked or unlocked mode depending on the current lock flag. OK
    ''' refreshes the ribbon at once; cancel refreshes it on the next timer tick.
    ''' </summary>
    Private Sub ReportAllowance_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim MyLockForm As New frmLockProfile(Me, Me.ReportSettings.ReportLocked)
        If MyLockForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            AdaptRibbon()
        Else
            AdaptRibbonDelayed()
        End If
        MyLockForm.Dispose()
    End Sub

    ''' <summary>
    ''' Decides how to move from the current type to the one chosen in the ribbon. Same type:
    ''' nothing. Between WBS, Minutes and CallOffContract: the same object is reloaded. Any move to
    ''' or from Nomenclatures, Overhead or Pivot: a new report object.
    ''' </summary>
    Protected Sub ReportType_DataChanged(sender As Object, e As CommandDataEventArgs)
        If Not MDIChildHandler.AdaptRibbonBusy Then
            ' The command's data is looked up in ReportTypesList to get the report type.
            Dim NewReportType As clReportSettings.ReportTypes = ReportSettings.ReportTypesList(e.Command.Data)
            Dim refreshhow As String = ""

            ' Example: current WBS and new Minutes gives "Reload"; current Nomenclatures and new
            ' WBS gives "NewClass". A pair not covered leaves refreshhow empty, and nothing
            ' happens.
            Select Case Me.ReportSettings.ReportType
                Case clReportSettings.ReportTypes.WBS
                    Select Case NewReportType
                        Case clReportSettings.ReportTypes.WBS
                            refreshhow = "NoChange"
                        Case clReportSettings.ReportTypes.Minutes, clReportSettings.ReportTypes.CallOffContract
                            refreshhow = "Reload"
                        Case clReportSettings.ReportTypes.Nomenclatures, clReportSettings.ReportTypes.Overhead, clReportSettings.ReportTypes.Pivot
                            refreshhow = "NewClass"
                    End Select
                Case clReportSettings.ReportTypes.CallOffContract
                    Select Case NewReportType
                        Case clReportSettings.ReportTypes.CallOffContract
                            refreshhow = "NoChange"
                        Case clReportSettings.ReportTypes.Minutes, clReportSettings.ReportTypes.WBS
                            refreshhow = "Reload"
                        Case clReportSettings.ReportTypes.Nomenclatures, clReportSettings.ReportTypes.Overhead, clReportSettings.ReportTypes.Pivot
                            refreshhow = "NewClass"
                    End Select
                Case clReportSettings.ReportTypes.Minutes
                    Select Case NewReportType
                        Case clReportSettings.ReportTypes.CallOffContract, clReportSettings.ReportTypes.WBS
                            refreshhow = "Reload"
                        Case clReportSettings.ReportTypes.Minutes
                            refreshhow = "NoChange"
                        Case clReportSettings.ReportTypes.Nomenclatures, clReportSettings.ReportTypes.Overhead, clReportSettings.ReportTypes.Pivot
                            refreshhow = "NewClass"
                    End Select
                Case clReportSettings.ReportTypes.Nomenclatures
                    If NewReportType = clReportSettings.ReportTypes.Nomenclatures Then
                        refreshhow = "NoChange"
                    Else
                        refreshhow = "NewClass"
                    End If
                Case clReportSettings.ReportTypes.Overhead
                    If NewReportType = clReportSettings.ReportTypes.Overhead Then
                        refreshhow = "NoChange"
                    Else
                        refreshhow = "NewClass"
                    End If
                Case clReportSettings.ReportTypes.Pivot
                    If NewReportType = clReportSettings.ReportTypes.Pivot Then
                        refreshhow = "NoChange"
                    Else
                        refreshhow = "NewClass"
                    End If
            End Select

            If refreshhow = "NoChange" Then
            ElseIf refreshhow = "Refill" Then
                ReportSettings.ReportType = NewReportType
                SaveProfile()
                Me.WantedReportType = NewReportType
                ReFill()
            ElseIf refreshhow = "Reload" Then
                ' The reload keeps this object but saves first, leaves edit mode and refills with
                ' the wanted type.
                SaveProfile()
                Me.WantedReportType = NewReportType
                ReportEditable = False  'must go back to non-editable mode, otherwise you end with different settings than stored in profile
                StartEditEndEdit(False)
                ReFill()
            ElseIf refreshhow = "NewClass" Then
                ' The new part replaces this one under the same Guid in the multi-report and is
                ' initialized only after it is active and in place.
                SaveProfile()
                Dim rep As clReportsBase = Nothing
                Select Case NewReportType
                    Case clReportSettings.ReportTypes.Minutes, clReportSettings.ReportTypes.CallOffContract, clReportSettings.ReportTypes.WBS
                        rep = New clReportsWBS(Me.frmEstimate, NewReportType, "")
                    Case clReportSettings.ReportTypes.Nomenclatures
                        rep = New clReportsNomen(Me.frmEstimate, NewReportType, "")
                    Case clReportSettings.ReportTypes.Overhead
                        rep = New clReportsOverhead(Me.frmEstimate)
                    Case clReportSettings.ReportTypes.Pivot
                        rep = New clReportsPivot(Me.frmEstimate)
                End Select
                Me.frmEstimate.EditEnabled = False 'when reportype is changed editing is disabled
                Me.frmEstimate.SetReportAsActiveReport(rep)

                MultiReport.ChangeReport(Guid, rep)
                rep.Initialize()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the language picker at the mouse position. On OK it stores the language in the
    ''' settings and in the estimate's shared global variable SYS_LANG_REPORT, then refills all
    ''' parts through the common-settings synchronization.
    ''' </summary>
    Private Sub ReportSetLanguage_Executed(ByVal sender As Object, ByVal e As CommandExecutedEventArgs)
        Dim SelectLanguage As New frmLanguageSelector(Cursor.Position, estimate)
        SelectLanguage.Language = ReportSettings.ReportLanguage
        If SelectLanguage.ShowDialog() = DialogResult.OK Then
            ReportSettings.ReportLanguage = SelectLanguage.Language
            estimate.WriteGlobalVariable("SYS_LANG_REPORT", QDAPI.Estimate.EGlobalVarType.str, ReportSettings.ReportLanguage, QDAPI.Estimate.EGlobalVarAccess.Shared, False, True, False, False)
            MultiReport.SynchronizeCommonSettings(Guid, clMultiReports.ActionWhenChanged.Refill)
        End If
        SelectLanguage.Dispose()
    End Sub


    ''' <summary>
    ''' Accepts both the group-contents command and the inverse GroupDetails command. When the
    ''' sender is GroupDetails, its value is flipped before use.
    ''' </summary>
    Friend Sub ReportGroupsContents_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
        If Not MDIChildHandler.AdaptRibbonBusy Then
            Dim Groupcontents As Boolean = e.Command.Data
            If sender Is ApplicationCommands.GroupDetails Then Groupcontents = Not Groupcontents
            ' Expanding group contents asks for confirmation, except on Minutes reports. Answering
            ' No keeps the old value, and a delayed ribbon update follows.
            If Groupcontents AndAlso ReportSettings.ReportType <> clReportSettings.ReportTypes.Minutes Then
                If MsgBox(String.Format(My.Resources.ExpandingGroupsAndRounding, vbCrLf & vbCrLf), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.ExpandGroups, MsgBoxResult.Yes) = MsgBoxResult.No Then
                    AdaptRibbonDelayed()
                    Exit Sub
                End If
            End If
            ReportSettings.ReportGroupsContents = Groupcontents
            SaveProfile()
            ReFill()
        End If
    End Sub
    ''' <summary>
    ''' Stores the new expand-all-sets value, saves the profile and refills the report.
    ''' </summary>
    Friend Sub ReportExpandAllSets_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
        If Not MDIChildHandler.AdaptRibbonBusy Then
            Dim Settostring As Boolean = e.Command.Data
            ReportSettings.ReportExpandAllSets = Settostring
            SaveProfile()
            ReFill()
        End If
    End Sub

    ''' <summary>
    ''' Same save-and-refill flow for hiding group detail prices.
    ''' </summary>
    Friend Sub ReportHideGroupDetailPrices_DataChanged(ByVal sender As Object, ByVal e As CommandDataEventArgs)
        If Not MDIChildHandler.AdaptRibbonBusy Then
            ReportSettings.ReportHideGroupDetailPrices = e.Command.Data
            SaveProfile()
            ReFill()
        End If
    End Sub
    ''' <summary>
    ''' Only stores the flag in the settings; unlike the handlers above, it neither saves the
    ''' profile nor refills the report.
    ''' </summary>
    Private Sub ReportAccurateSellingPrices_DataChanged(sender As Object, e As CommandDataEventArgs)
        If Not MDIChildHandler.AdaptRibbonBusy Then
            ReportSettings.ReportAccurateSellingPrices = e.Command.Data
        End If
    End Sub


#End Region

End Class
End Namespace
