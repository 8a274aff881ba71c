' Builds the report worksheet step by step from the EngineTimer tick, as a state machine held in
' EngineVars.State, so that a large report fills over many short ticks instead of one blocking
' call. LoadWBS creates the "Report" workbook, loads the profile from a blob or a file, recomputes
' the estimate and wires the view, then jumps straight to Initialized. Initialized copies the
' template rows and header and chooses FillingNormal, FillingOptions or FillingBottom. The filling
' states call FillInBooksNext once per tick until it returns a row, and FillingBottom ends in
' Ready. Repaginating reworks page breaks in 1000-row windows and then returns to
' EngineVars.OldFillState.
#Region "Imports"

Imports System.Data.SQLite
Imports System.IO
Imports System.Windows.Forms
Imports Elegant.Ui
Imports Quick_Devis.NET.clReportsSubTotals
Imports QDAPI
Imports AlroNia
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Calc
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Shapes

#End Region

#Region "Partial Namespace"
Namespace Quick_Devis.NET


#Region "clReports"
    Partial Public MustInherit Class clReports
        Inherits clReportsBase
        Implements ISpecialCommands

#Region "Constructors, variables & properties"

#End Region

#Region "Timer_Background"

        ''' <summary>
        ''' Fills progressively the reports.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Sub Timer_BackGround() Handles EngineTimer.Tick

            ' A busy parent multi-report skips this tick. The exit comes before the timer is
            ' disabled, so the timer keeps running and the same state is tried again on the next
            ' tick.
            If Me.ParentMultiReport IsNot Nothing AndAlso Me.ParentMultiReport.ProcessingBusy Then Exit Sub
            Try

                ' This flag lets other reports see that this one is working. The Finally at the
                ' end clears it on every exit, including the early ones just below.
                Me.ProcessingBusy = True
                If wbView Is Nothing OrElse wbView.IsDisposed OrElse wbView.IsEditing OrElse wbView.IsDragging OrElse IsScrolling Then Exit Sub
                ' With two or more workbooks open, the tick is skipped unless the workbook at
                ' index 1 is active. The same index names the report sheet when the display
                ' reference is built during repagination.
                If wbView.ActiveWorkbookSet.Workbooks.Count >= 2 AndAlso wbView.ActiveWorkbook IsNot wbView.ActiveWorkbookSet.Workbooks(1) Then
                    Exit Sub
                End If

                ' The timer stays off while a step runs. A message box pumps messages, and a
                ' running timer could tick again inside the same step. It is switched back on only
                ' by the block at the end of the Sub.
                EngineTimer.Enabled = False

                With EngineVars

                    ' This local is rebuilt on each tick. It carries a row from one state to the
                    ' next only within a single tick, through the TryAgain jumps.
                    Dim LastRowInExpanded As Integer
                    Dim MyRange As IRange

' A state that finishes without waiting for a tick sets the next state and jumps back here, so
' that state runs in the same tick.
TryAgain:

                    Select Case .State
                        Case EFillState.LoadWBS
                            Dim FileName As String = ""
                            Dim fileBlob As Byte() = Nothing
                            ' The profile source is picked in order. A given blob comes first.
                            ' Next comes a given file path, which replaces the last-used profile
                            ' in the user folder. The file is used only if it exists.
                            ' PrefixSettings keeps the given path so it still reaches LoadSettings
                            ' after the field is cleared.
                            Dim SpecificReportProfileAsked As String = MyAPI.GetUserPath() & LastUsedReportProfile
                            Dim PrefixSettings As String = GivenProfileFile
                            If GivenProfileFile <> "" Then
                                SpecificReportProfileAsked = GivenProfileFile
                            End If
                            If GivenProfileBlob IsNot Nothing Then
                                fileBlob = GivenProfileBlob
                            ElseIf System.IO.File.Exists(SpecificReportProfileAsked) Then
                                FileName = SpecificReportProfileAsked
                            End If

                            ' The given profile is cleared right after it is read, so a later
                            ' reload falls back to the last-used profile.
                            GivenProfileFile = ""
                            GivenProfileBlob = Nothing
                            Dim ExpandedReport As IWorkbook = Nothing
                            ExpandedReport = wbView.ActiveWorkbookSet.Workbooks.Add

                            ExpandedReport.FullName = "Report"
                            ExpandedReport.WindowInfo.DisplayVerticalScrollBar = False
                            ExpandedReport.WindowInfo.DisplayWorkbookTabs = False
                            ExpandedReport.Worksheets(0).Name = "Report"
                            wbView.ActiveWorkbook = ExpandedReport
                            ExpandedWorksheet = wbView.ActiveWorkbook.Worksheets(0)
                            ' Row and column headings show only when a form is attached and
                            ' editing is enabled on it.
                            ExpandedWorksheet.WindowInfo.DisplayHeadings = Not (frmEstimate Is Nothing) AndAlso frmEstimate.EditEnabled
                            ExpandedWorksheet.Outline.SummaryRow = SummaryRow.Above
                            ExpandedWorksheet.WindowInfo.DisplayOutline = False
                            DetailedValues = ExpandedWorksheet
                            ' The detailed-cells range spans rows 0 to 65535 and columns 0 to 1000
                            ' of the new sheet.
                            CellsImageDetailed = ExpandedWorksheet.Range(0, 0, 65535, 1000)

                            Dim PrfWb As IWorkbook = Nothing

                            ' The profile is opened when a blob was given, or when a non-empty
                            ' file name points to an existing file. Otherwise the default template
                            ' is built.
                            If fileBlob IsNot Nothing OrElse FileName <> "" And System.IO.File.Exists(FileName) Then
                                Try
                                    If fileBlob IsNot Nothing Then
                                        PrfWb = wbView.ActiveWorkbookSet.Workbooks.OpenFromMemory(fileBlob)
                                    Else
                                        PrfWb = wbView.ActiveWorkbookSet.Workbooks.Open(FileName)
                                    End If

                                    PrfWb.FullName = "ReportProfile"

                                    If PrfWb.Names("SYS_Lang_UI") Is Nothing Then
                                        PrfWb.Names.Add("SYS_Lang_UI", "=EN")
                                    End If

                                    If PrfWb.Names("SYS_LANG_REPORT") Is Nothing Then
                                        PrfWb.Names.Add("SYS_LANG_REPORT", "=EN")
                                    End If

                                    ' The page-break helper is built from the workbook set after
                                    ' the profile has been opened. Its HeaderSheet gives the zoom,
                                    ' and its SettingsSheet feeds LoadSettings.
                                    Me.clPageBreak = New clPageBreak(wbView.ActiveWorkbookSet)
                                    Me.Zoom(Me.clPageBreak.HeaderSheet.WindowInfo.Zoom)

                                    ReportSettings.LoadSettings(Me.clPageBreak.SettingsSheet, clReportSettings.ReportTypes.NotDefined, False, PrefixSettings)

                                Catch errFileTryCatch As Exception
                                    ' Without a form there is no user to warn, so the default
                                    ' report is loaded. The Sub then exits before the timer
                                    ' re-enable at its end.
                                    If frmEstimate Is Nothing Then
                                        Me.LoadDefaultReport(True)
                                        Exit Sub
                                    End If
                                    MsgBox(My.Resources.LastUserReportIsWrong & vbCrLf & vbCrLf _
                                           & My.Resources.DefaultProfileLoaded & vbCrLf & vbCrLf _
                                           & errFileTryCatch.Message, MsgBoxStyle.Critical, "", CType(0, MsgBoxResult))
                                    ' Only a profile that came from a file is deleted, so it does
                                    ' not fail again on the next load. An error during the delete
                                    ' is ignored.
                                    Try
                                        If FileName <> "" Then
                                            System.IO.File.Delete(FileName)
                                        End If
                                    Catch
                                    End Try
                                    ' Clearing PrfWb skips the global-variable step further down,
                                    ' because the default template is used instead.
                                    PrfWb = Nothing
                                    ReportSettings.InitSettings(True)
                                    Me.CreateDefaultTemplate()
                                End Try
                            Else
                                ReportSettings.InitSettings(True)
                                Me.CreateDefaultTemplate()
                            End If

                            ' The estimate is recomputed only when ProgressStatement is 0. A full
                            ' compute runs when accurate selling prices are asked for or when some
                            ' fields depend on report calculations. Otherwise only costs are
                            ' computed. The call goes through the form when one exists, and
                            ' through a standalone EstimateCalculation when it does not.
                            If estimate.ProgressStatement = 0 Then
                                estimate.MustRepaintReport = False
                                If ReportSettings.ReportAccurateSellingPrices OrElse estimate.GetFieldsDependingOnCalcReports.Count > 0 Then
                                    If Me.frmEstimate IsNot Nothing Then
                                        frmEstimate.ComputeAll(False, False, True, Nothing)
                                    Else
                                        Dim estimateCalc As New AlroNia.EstimateCalculation(estimate, Nothing, Nothing, Nothing, Nothing)
                                        estimateCalc.ComputeAll(False, False, "", 0, Nothing)
                                    End If
                                Else
                                    If Me.frmEstimate IsNot Nothing Then
                                        frmEstimate.ComputeCosts()
                                    Else
                                        Dim estimateCalc As New AlroNia.EstimateCalculation(estimate, Nothing, Nothing, Nothing, Nothing)
                                        estimateCalc.ComputeCosts()
                                    End If
                                End If
                                estimate.ComputeTasksForReports(False)
                                estimate.FillProgressGuids(True)
                                estimate.MustRepaintReport = False
                            End If

                            ' A full rebuild recalculates every workbook in the set after the
                            ' estimate and the profile have been loaded.
                            wbView.ActiveWorkbookSet.CalculateFullRebuild()

                            ' Global variables and the report language are written only into a
                            ' profile that loaded correctly.
                            If PrfWb IsNot Nothing Then
                                WriteReportNameToGlobalVariables()
                                estimate.FillWorkBookWithGlobalVariables(PrfWb)
                                PrfWb.Names.Add("SYS_LANG_REPORT", "=""" & ReportSettings.ReportLanguage & """")
                            End If

                            ' The waiting bar started here is stopped in the Finally of
                            ' Initialized, which this state always reaches through the jump below.
                            If frmEstimate IsNot Nothing Then clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.LoadReport, 100, True, False)
                            ' The view's edit, drag-and-drop and format-painting behavior is
                            ' routed to this report's own handlers. Drags show a vertical-resize
                            ' cursor, and typed dates are stored as OLE Automation date numbers.
                            Dim vb As New MyWorkbookView.ViewBehavior
                            vb.OwnEdit = True
                            vb.OnDragableObject = AddressOf Me.OnDragableObject
                            vb.OnDropableDestination = AddressOf Me.OnDropableDestination
                            vb.GetDragObject = AddressOf Me.GetDragObject
                            vb.DragCursor = Cursors.SizeNS
                            vb.ConvertDateEntriesToOADate = True
                            vb.AllowFormatPainting = True
                            wbView.SetBehavior(vb)
                            Protect()
                            AdaptDisplayReference()

                            Me.commandLauncher = New clCommandLauncherSpecial(Nothing, Me)
                            Me.commandLauncher.Workbookset = wbView.ActiveWorkbookSet

                            Me.AdaptRibbon()

                            ' Loading is done. The state moves to Initialized and runs in the same
                            ' tick.
                            Initialized = True
                            EngineVars.State = EFillState.Initialized
                            GoTo TryAgain


                        Case EFillState.Initialized

                            ' The stopwatch restarts each time the sheet is rebuilt. The current
                            ' selection is saved so the Finally can restore it.
                            stopWatch = Stopwatch.StartNew
                            Dim rng As IRange = wbView.RangeSelection
                            Try
                                ' BeginUpdate is paired with the EndUpdate in the Finally, so
                                ' screen updates resume even after an error.
                                wbView.BeginUpdate()
                                Unprotect()

                                ' The sheet is wiped before refilling. Pictures and used rows are
                                ' removed, and so is every defined name in the workbook.
                                Me.clPageBreak.RemovePictures(0, ExpandedWorksheet.UsedRange.RowCount, 0, 0)
                                ExpandedWorksheet.UsedRange.EntireRow.Delete()

                                For Each name As IName In ExpandedWorksheet.Workbook.Names
                                    name.Delete()
                                Next


                                AdaptGridlines()
                                AdaptFreezePanes(True)

                                ' Freezing waits until enough rows exist. It is applied in
                                ' FillingNormal or Ready once the fill passes ReportFreezeRow, and
                                ' only when that setting is above 0.
                                .MustFreezePanes = ReportSettings.ReportFreezeRow > 0

                                ' LastColumn is the hidden sheet's first used column plus its
                                ' column count minus 1. A used range that starts at column 0 and
                                ' spans 30 columns gives 29.
                                Dim LastColumn As Integer = Me.clPageBreak.HiddenSheet.UsedRange.Column + Me.clPageBreak.HiddenSheet.UsedRange.ColumnCount - 1
                                ExpandedWorksheet.Cells(0, 0, 0, LastColumn).EntireColumn.Hidden = False
                                ExpandedWorksheet.Cells(0, 0, 0, LastColumn).EntireColumn.ColumnWidth = 10
                                ' The template block is rows 0 to 9 of the hidden sheet, copied in
                                ' full and then copied again for row-0 formats. A1 rows "1:10" are
                                ' indices 0 to 9, and columns A:Z are indices 0 to 25. Both are
                                ' then hidden, so the visible report starts at column AA.
                                ExpandedWorksheet.Cells(0, 26, 9, 1000).Value = ""
                                Me.clPageBreak.HiddenSheet.Cells(0, 0, 9, LastColumn).Copy(ExpandedWorksheet.Cells(0, 0, 9, LastColumn), PasteType.All, PasteOperation.None, False, False)
                                Me.clPageBreak.HiddenSheet.Cells(0, 0, 0, LastColumn).Copy(ExpandedWorksheet.Cells(0, 0, 0, LastColumn), PasteType.Formats, PasteOperation.None, False, False)
                                ExpandedWorksheet.Cells("1:10").EntireRow.Hidden = True
                                ExpandedWorksheet.Cells("A:Z").EntireColumn.Hidden = True
                                FillColumnTables()
                                InitFieldTables()
                                AdaptMnemonicsInHeaders()

                                ' Filling starts at row 10, just below the hidden template rows.
                                ' InsertAHeader returns the number of rows it added. PagerNext
                                ' receives the last written row and returns the next free row,
                                ' which becomes LastRowInExpanded.
                                LastRowInExpanded = 10
                                LastRowInExpanded += Me.clPageBreak.InsertAHeader(ExpandedWorksheet, 10, clPageBreak.HeaderType.MainHeader, LastColumn)
                                ApplyAutomaticPageBreaks(ExpandedWorksheet, True, True)
                                LastRowInExpanded = Me.clPageBreak.PagerNext(LastRowInExpanded - 1, clPageBreak.ETypeOfRows.MainHeader, ReportSettings)
                                ' Hidden-sheet rows 10 and 11 are pasted into a four-row block
                                ' starting at LastRowInExpanded, and the first two rows of it are
                                ' hidden. The <START_REPORT> marker goes in column 10 of the first
                                ' hidden row, and body filling begins three rows below it.
                                Me.clPageBreak.HiddenSheet.Cells(10, 0, 11, LastColumn).Copy(ExpandedWorksheet.Cells(LastRowInExpanded, 0, LastRowInExpanded + 3, LastColumn), PasteType.All, PasteOperation.None, False, False)
                                ExpandedWorksheet.Cells(LastRowInExpanded, 0, LastRowInExpanded + 1, LastColumn).EntireRow.Hidden = True

                                Me.FirstRowInExpanded = LastRowInExpanded
                                ExpandedWorksheet.Cells(LastRowInExpanded, 10).Value = "<START_REPORT>"

                                ' Call-off contracts and core-estimate reports fill the main body
                                ' over the next ticks. Other types skip the body, moving two rows
                                ' down to the bottom area and then to the options or bottom step.
                                If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract OrElse ReportSettings.ReportCoreEstimate Then
                                    FillInBooksInit(False, LastRowInExpanded + 3)
                                    .State = EFillState.FillingNormal
                                Else
                                    LastRowInExpanded += 2
                                    ' For WBS or CoC reports a free bottom area is inserted. Other
                                    ' reports get the WBS-bottom header followed by a pager step.
                                    If ReportSettings.ReportBottomAreaOfWBS AndAlso ReportSettings.ReportTypeIsWBSOrCoC Then
                                        InsertFreeArea(LastRowInExpanded)
                                    Else
                                        LastRowInExpanded += Me.clPageBreak.InsertAHeader(ExpandedWorksheet, LastRowInExpanded, clPageBreak.HeaderType.WBSBottom, LastColumn)
                                        LastRowInExpanded = Me.clPageBreak.PagerNext(LastRowInExpanded - 1, clPageBreak.ETypeOfRows.FreeArea, ReportSettings)
                                    End If


                                    ' The options area repeats the hidden-row block with a
                                    ' <START_OPTION_AREA> marker and fills three rows below it on
                                    ' later ticks. With no options the state moves to
                                    ' FillingBottom at once, and the Finally runs before the jump.
                                    If OptionsAvailable() Then
                                        Me.clPageBreak.HiddenSheet.Cells(10, 0, 11, LastColumn).Copy(ExpandedWorksheet.Cells(LastRowInExpanded, 0, LastRowInExpanded + 3, LastColumn), PasteType.All, PasteOperation.None, False, False)

                                        ExpandedWorksheet.Cells(LastRowInExpanded, 0, LastRowInExpanded + 1, LastColumn).EntireRow.Hidden = True

                                        FillInBooksInit(True, LastRowInExpanded + 3)
                                        ExpandedWorksheet.Cells(LastRowInExpanded, 10).Value = "<START_OPTION_AREA>"

                                        .State = EFillState.FillingOptions

                                    Else
                                        .State = EFillState.FillingBottom
                                        GoTo TryAgain
                                    End If
                                End If

                            Catch ex As Exception
                                ' Any error during setup falls back to the default report. The
                                ' message shows only when a form is attached.
                                If frmEstimate IsNot Nothing Then MsgBox(My.Resources.ErrorHappenedDuringLoadingOfReport, MsgBoxStyle.Information, My.Resources.General_Information, CType(0, MsgBoxResult))
                                Me.LoadDefaultReport(True)
                            Finally
                                ' The screen refresh, selection restore, EndUpdate, re-protection
                                ' and stopping of the waiting bar run on every exit, including the
                                ' jump to FillingBottom.
                                wbView.Refresh()
                                wbView.RangeSelection = rng
                                wbView.EndUpdate()
                                Protect()
                                If frmEstimate IsNot Nothing Then clGuiWrapper.MainWaitingBar.StopProcess()
                            End Try


                        Case EFillState.FillingNormal
                            Dim FillBottomNow As Boolean = False
                            Try
                                Unprotect()

                                ' Each tick fills one more chunk. A return of -1 leaves the state
                                ' unchanged so the next tick continues. Any other value is the row
                                ' where the body ended, where the grand totals, the bottom area
                                ' and then the options or bottom are placed.
                                LastRowInExpanded = FillInBooksNext()
                                If LastRowInExpanded <> -1 Then

                                    Dim LastColumn As Integer = Me.clPageBreak.HiddenSheet.UsedRange.Column + Me.clPageBreak.HiddenSheet.UsedRange.ColumnCount - 1
                                    FillGrandTotals(LastRowInExpanded)

                                    If ReportSettings.ReportBottomAreaOfWBS AndAlso ReportSettings.ReportTypeIsWBSOrCoC Then
                                        InsertFreeArea(LastRowInExpanded)
                                    Else
                                        LastRowInExpanded += Me.clPageBreak.InsertAHeader(ExpandedWorksheet, LastRowInExpanded, clPageBreak.HeaderType.WBSBottom, LastColumn)
                                        LastRowInExpanded = Me.clPageBreak.PagerNext(LastRowInExpanded - 1, clPageBreak.ETypeOfRows.FreeArea, ReportSettings)

                                    End If

                                    If OptionsAvailable() Then

                                        Me.clPageBreak.HiddenSheet.Cells(10, 0, 11, LastColumn).Copy(ExpandedWorksheet.Cells(LastRowInExpanded, 0, LastRowInExpanded + 3, LastColumn), PasteType.All, PasteOperation.None, False, False)

                                        ExpandedWorksheet.Cells(LastRowInExpanded, 0, LastRowInExpanded + 1, LastColumn).EntireRow.Hidden = True

                                        FillInBooksInit(True, LastRowInExpanded + 3)
                                        ExpandedWorksheet.Cells(LastRowInExpanded, 10).Value = "<START_OPTION_AREA>"

                                        .State = EFillState.FillingOptions

                                    Else
                                        .State = EFillState.FillingBottom
                                        ' The jump to the bottom step is held back by a flag until
                                        ' after the Finally has re-protected the sheet.
                                        FillBottomNow = True
                                    End If
                                End If

                                ' This only fires on the tick that ends the body, because
                                ' LastRowInExpanded is -1 on earlier ticks. Until then the Ready
                                ' state applies any pending freeze.
                                If .MustFreezePanes AndAlso LastRowInExpanded > ReportSettings.ReportFreezeRow Then
                                    AdaptFreezePanes(False)
                                    .MustFreezePanes = False
                                End If

                            Catch ex As Exception
                                If frmEstimate IsNot Nothing Then MsgBox(My.Resources.ErrorHappenedDuringLoadingOfReport, MsgBoxStyle.Information, My.Resources.General_Information, CType(0, MsgBoxResult))
                                Me.LoadDefaultReport(True)
                            Finally
                                Protect()
                            End Try
                            If FillBottomNow Then GoTo TryAgain


                        Case EFillState.FillingOptions
                            Try
                                Unprotect()

                                LastRowInExpanded = FillInBooksNext()
                                If LastRowInExpanded <> -1 Then
                                    ' When the options finish, the entire row at the returned
                                    ' index is deleted before the bottom pages are added in the
                                    ' same tick.
                                    ExpandedWorksheet.Cells(LastRowInExpanded, 0).EntireRow.Delete()
                                    .State = EFillState.FillingBottom
                                    GoTo TryAgain
                                End If

                            Catch ex As Exception
                                If frmEstimate IsNot Nothing Then MsgBox(My.Resources.ErrorHappenedDuringLoadingOfReport, MsgBoxStyle.Information, My.Resources.General_Information, CType(0, MsgBoxResult))
                                Me.LoadDefaultReport(True)
                            Finally
                                Protect()
                            End Try


                        ' This state relies on LastRowInExpanded set earlier in the same tick.
                        ' That holds because each transition into it in this Sub jumps immediately
                        ' after setting the state.
                        Case EFillState.FillingBottom
                            Try
                                Unprotect()

                                Dim LastColumn As Integer = Me.clPageBreak.HiddenSheet.UsedRange.Column + Me.clPageBreak.HiddenSheet.UsedRange.ColumnCount - 1
                                LastRowInExpanded += Me.clPageBreak.InsertAHeader(ExpandedWorksheet, LastRowInExpanded, clPageBreak.HeaderType.BottomPages, LastColumn)
                                LastRowInExpanded = Me.clPageBreak.PagerNext(LastRowInExpanded - 1, clPageBreak.ETypeOfRows.Bottom, ReportSettings)

                                .BottomMustBeReplaced = False

                                MyRange = ExpandedWorksheet.UsedRange
                                ' Everything in the used range below the bottom pages is deleted.
                                ' With used rows 0 to 520 and LastRowInExpanded at 500, rows 500
                                ' to 520 go. Subtract gives Nothing when no rows are left, and
                                ' then nothing is deleted.
                                MyRange = CType(MyRange.Subtract(ExpandedWorksheet.Cells(0, 0, LastRowInExpanded - 1, 0).EntireRow), IRange)
                                If MyRange IsNot Nothing Then
                                    MyRange.EntireRow.Delete()
                                End If

                                ReplaceFormulasWithValues()

                                ' Ready plus a CurrentRowInexpanded of -1 mark the fill as
                                ' complete. Repaginating reads that -1 to clamp its window to the
                                ' end of the sheet.
                                .State = EFillState.Ready

                                FillVarsBase.CurrentRowInexpanded = -1
                                AdaptDisplayReference()
                                DisposePager()

                                Dim iPane As Integer = wbView.ActiveWorksheetWindowInfo.Panes.Count - 1
                                Dim ExpandedScrollRow As Integer = wbView.ActiveWorksheetWindowInfo.Panes(iPane).ScrollRow

                                FillVarsBase.ExpectedRows = ExpandedWorksheet.UsedRange.RowCount - 1
                                ' The vertical scrollbar is reset only when this report is the one
                                ' the form currently shows, and it keeps the current scroll row.
                                If Me.frmEstimate IsNot Nothing AndAlso Me.frmEstimate.clReports Is Me Then frmEstimate.VScrollInit(ExpandedWorksheet.UsedRange.RowCount - 1, 10, 20, 1, ExpandedScrollRow)
                                AdaptPagingLabel()

                            Catch ex As Exception
                                If frmEstimate IsNot Nothing Then MsgBox(My.Resources.ErrorHappenedDuringLoadingOfReport, MsgBoxStyle.Information, My.Resources.General_Information, CType(0, MsgBoxResult))
                                Me.LoadDefaultReport(True)
                            Finally
                                Protect()
                            End Try


                        Case EFillState.Repaginating

                            Dim rng As IRange = wbView.RangeSelection

                            Try
                                wbView.BeginUpdate()
                                wbView.ActiveWorkbookSet.Calculation = Calculation.Manual
                                Dim EndPageRow As Integer
                                Dim LastRowUpdate As Boolean = False
                                Unprotect()

                                ' One pass handles a window of 1000 rows, starting at no less than
                                ' MinimumRow plus 3. While the fill is still running, the window
                                ' stops three rows before its cursor. For example, start 200 and
                                ' cursor 900 give 1200, which is clamped to 897 and flags the last
                                ' pass.
                                EndPageRow = EngineVars.CurrentRepaginateRow + 1000
                                If EndPageRow < EngineVars.MinimumRow + 3 Then
                                    EndPageRow = EngineVars.MinimumRow + 3
                                End If

                                If FillVarsBase.CurrentRowInexpanded = -1 Then
                                    If EndPageRow >= ExpandedWorksheet.UsedRange.RowCount - 1 Then
                                        EndPageRow = ExpandedWorksheet.UsedRange.RowCount - 1
                                        LastRowUpdate = True
                                    End If
                                Else
                                    If EndPageRow >= FillVarsBase.CurrentRowInexpanded - 3 Then
                                        EndPageRow = FillVarsBase.CurrentRowInexpanded - 3
                                        LastRowUpdate = True
                                    End If
                                End If

                                Dim jt As Integer = EngineVars.CurrentRepaginateRow
                                ' On the first pass the starting row itself is skipped when
                                ' removing page breaks.
                                If EngineVars.CurrentRepaginateRow = EngineVars.StartRepaginateRow Then jt += 1

                                ' Removing the inserted page-break rows shrinks the sheet. The
                                ' fill cursor and the insertion point move up by the same count so
                                ' filling still writes in the right place.
                                Dim NbRemoveInserced As Integer = Me.clPageBreak.RemoveAllPageBreaks(ExpandedWorksheet, MaxCol, False, False, True, jt, EndPageRow, False)

                                If FillVarsBase.CurrentRowInexpanded <> -1 Then
                                    FillVarsBase.CurrentRowInexpanded -= NbRemoveInserced
                                    FillVarsBase.InsertionPoint -= NbRemoveInserced
                                End If

                                If ReportSettings.ReportType <> clReportSettings.ReportTypes.CallOffContract OrElse LastRowUpdate Then
                                    ' PagerNext re-inserts breaks up to EndPageRow and returns the
                                    ' next row, and the fill cursor moves by the rows it added.
                                    ' EndPageRow 1200 with a return of 1215 shifts it by 14.
                                    ' Call-off contracts skip this until the last pass and just
                                    ' advance the window.
                                    Dim jt2 As Integer = Me.clPageBreak.PagerNext(EndPageRow, If(LastRowUpdate, clPageBreak.ETypeOfRows.Bottom, clPageBreak.ETypeOfRows.FreeArea), ReportSettings)
                                    If FillVarsBase.CurrentRowInexpanded <> -1 Then
                                        FillVarsBase.CurrentRowInexpanded += jt2 - EndPageRow - 1
                                        FillVarsBase.InsertionPoint += jt2 - EndPageRow - 1
                                    End If
                                    EngineVars.CurrentRepaginateRow = jt2
                                Else
                                    EngineVars.CurrentRepaginateRow = EndPageRow + 1
                                End If

                                Dim DisplayReference As String = ""
                                ' The displayed range runs from column AA, past the hidden
                                ' template columns, to MaxCol and down to the row reached so far.
                                DisplayReference &= wbView.ActiveWorkbookSet.Workbooks(1).Worksheets(0).Name & "!AA1:" & QDAPI.Common.GetColumnAsLetters(MaxCol) & EngineVars.CurrentRepaginateRow

                                Dim iPane As Integer = wbView.ActiveWorksheetWindowInfo.Panes.Count - 1
                                Dim ExpandedScrollRow As Integer = wbView.ActiveWorksheetWindowInfo.Panes(iPane).ScrollRow
                                ' The display range is widened only on the last pass, while still
                                ' within 2000 rows of MinimumRow, or when the user has scrolled
                                ' within 200 rows of the end of the current display. This limits
                                ' redraws during long repaginations.
                                If LastRowUpdate OrElse EngineVars.CurrentRepaginateRow < EngineVars.MinimumRow + 2000 OrElse ExpandedScrollRow > ExpandedWorksheet.Cells(wbView.DisplayReference.Replace("Report!", "")).RowCount - 200 Then
                                    wbView.DisplayReference = DisplayReference
                                End If
                                If Me.frmEstimate IsNot Nothing AndAlso Me.frmEstimate.clReports Is Me Then frmEstimate.VScrollInit(FillVarsBase.ExpectedRows, 10, 20, 1, ExpandedScrollRow)
                                ' The page total is estimated from the pages made so far, scaled
                                ' by expected rows over rows processed. Ten pages by row 2000 of
                                ' 8000 expected rows gives 40.
                                If uCPager IsNot Nothing AndAlso uCPager.IsDisposed = False Then uCPager.Adapt(Me.clPageBreak.NewPageIndex, Me.clPageBreak.NewPageIndex * FillVarsBase.ExpectedRows / EngineVars.CurrentRepaginateRow)
                                AdaptPagingLabelText("Paging " & MultiReport.GetCurrentPageIndex & " / ?")

                                ' On the last pass calculation returns to automatic and the state
                                ' goes back to the one saved before repagination. From Ready,
                                ' pending bottom pages are replaced, and a positive returned row
                                ' starts a new repagination from there. Otherwise the pager is
                                ' disposed and the scroll and paging labels are rebuilt.
                                If LastRowUpdate Then
                                    wbView.ActiveWorkbookSet.Calculate()
                                    wbView.ActiveWorkbookSet.Calculation = Calculation.Automatic
                                    .State = EngineVars.OldFillState
                                    If EngineVars.OldFillState = EFillState.Ready Then

                                        If EngineVars.BottomMustBeReplaced Then
                                            Dim rr As Integer = Me.clPageBreak.ReplaceBottomPages
                                            EngineVars.BottomMustBeReplaced = False

                                            If rr > 0 Then
                                                Repaginate(False, rr)
                                            End If
                                        Else
                                            DisposePager()
                                            FillVarsBase.ExpectedRows = ExpandedWorksheet.UsedRange.RowCount - 1
                                            If Me.frmEstimate IsNot Nothing AndAlso Me.frmEstimate.clReports Is Me Then frmEstimate.VScrollInit(ExpandedWorksheet.UsedRange.RowCount - 1, 10, 20, 1, ExpandedScrollRow)
                                            AdaptPagingLabel()

                                        End If
                                    End If
                                    EngineVars.OldFillState = EFillState.Ready
                                End If

                            Catch ex As Exception
                                MyError(ex, True)
                            Finally
                                ' The selection is restored while the class state is Busy and then
                                ' set back to Idle.
                                State = ClassState.Busy
                                Dim LastScroll As IRange = wbView.RangeSelection
                                wbView.RangeSelection = rng
                                State = ClassState.Idle
                                wbView.EndUpdate()
                                Protect()
                            End Try


                        Case EFillState.Ready
                            ' A freeze deferred during filling is applied on the first Ready tick
                            ' and then cleared.
                            If .MustFreezePanes Then
                                AdaptFreezePanes(False)
                                .MustFreezePanes = False
                            End If

                        Case EFillState.Idle

                    End Select
                End With

                ' Every state but Idle keeps the timer running at 10 ms, Ready included. Idle lets
                ' the timer stop until something enables it again.
                If EngineVars.State <> EFillState.Idle Then
                    EngineTimer.Interval = 10
                    EngineTimer.Enabled = True
                End If

            Finally
                Me.ProcessingBusy = False
            End Try


        End Sub

        ''' <summary>
        ''' The shared paging label on the main form is updated only when this report's form is
        ''' alive, is an MDI child, is the active child, and a main form exists. A report working in
        ''' the background therefore leaves another window's label alone.
        ''' </summary>
        Protected Sub AdaptPagingLabelText(textToShow As String)
            If Me.frmEstimate IsNot Nothing AndAlso Not Me.frmEstimate.IsDisposed AndAlso Me.frmEstimate.MdiParent IsNot Nothing AndAlso Me.frmEstimate.MdiParent.ActiveMdiChild Is Me.frmEstimate AndAlso Mainform IsNot Nothing Then
                Mainform.PagingLabel.Text = textToShow
            End If
        End Sub

#End Region

    End Class
#End Region

End Namespace

#End Region
