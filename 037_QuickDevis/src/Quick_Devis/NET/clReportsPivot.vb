' Shows an estimate as a pivot-style report in a SpreadsheetGear workbook view, built from a pivot
' template and kept in a serialized profile file. Until the report is generated, the view holds a
' placeholder workbook with a single button. Clicking the button starts a short timer, which
' recalculates the estimate and then builds the real workbook through the summary form. Loading
' and saving go through PivotSettings: the template and the report settings are saved together
' into the profile, which defaults to a last-used file under the user path. Printing, preview and
' PDF export first copy the ReportSettings page options onto the active sheet.
Imports MelneRia

Namespace Quick_Devis.NET
Public Class clReportsPivot
    Inherits clReportsBase
    ''' <summary>
    ''' Created lazily the first time a report is built or edit mode is entered; attached only while
    ''' the estimate form is in edit mode.
    ''' </summary>
    Private MyContextMenuHeader As frmContextMenuReportPivot
    Friend PivotSettings As clReportSettingsPivot
    ''' <summary>
    ''' Only used when there is no estimate form, and passed on to clReportSettings in LoadTemplate.
    ''' </summary>
    Private ProfileInfo As Dictionary(Of String, Object) = Nothing
    Friend PivotTemplate As QDAPI.PivotTemplate
    ''' <summary>
    ''' Defers report generation by 100 ms after a button click; its Tag carries the clicked shape
    ''' name, which the Tick handler checks.
    ''' </summary>
    Private DelayTimer As New Timer
    Private AdaptDispRefBusy As Boolean = False

    ''' <summary>
    ''' Builds a view with empty report settings and no template loaded; Initialized stays False
    ''' until Initialize is called.
    ''' </summary>
    Sub New(frmestimate As frmEstimate)
        MyBase.New(frmestimate.MyAPI)
        Me.frmEstimate = frmestimate
        estimate = frmestimate.MatchingEstimate
        MultiReport = frmestimate.clMultiReports
        InitializeEventTables()
        NewWbView()
        ReportSettings = New clReportSettings(frmestimate, Me, clReportSettings.ReportTypes.Pivot, "", False)
    End Sub

    ''' <summary>
    ''' Loads the given profile straight away and marks the report as initialized, but it does not
    ''' build the report until the button is clicked.
    ''' </summary>
    Sub New(frmestimate As frmEstimate, ProfileFile As String)
        MyBase.New(frmestimate.MyAPI)
        Me.frmEstimate = frmestimate
        estimate = frmestimate.MatchingEstimate
        MultiReport = frmestimate.clMultiReports
        InitializeEventTables()
        NewWbView()
        LoadTemplate(ProfileFile)
        Initialized = True
    End Sub

    ''' <summary>
    ''' Form-less path: frmEstimate stays Nothing, so LoadTemplate picks the estimate-based
    ''' clReportSettings overload, and the report is generated at once without recalculating first.
    ''' </summary>
    Friend Sub New(MultiReport As clMultiReports, estimate As QDAPI.Estimate, ProfileFile As String, Optional ProfileInfo As Dictionary(Of String, Object) = Nothing)
        MyBase.New(estimate.MyAPI)
        Me.estimate = estimate
        Me.MultiReport = MultiReport
        Me.ProfileInfo = ProfileInfo
        NewWbView()
        LoadTemplate(ProfileFile)
        CreateReport()
    End Sub

    ''' <summary>
    ''' Does nothing before initialization or without a form; otherwise copies the font and colours
    ''' of the current selection into the form settings so the ribbon shows them.
    ''' </summary>
    Protected Overrides Sub AdaptRibbonMain(ProfileInfo As List(Of String))
        If Initialized AndAlso frmEstimate IsNot Nothing Then
            With frmEstimate
                .CurrentSettings.EditMode = .EditEnabled
                If wbView.RangeSelection IsNot Nothing Then
                    Dim rsource As SpreadsheetGear.IRange = wbView.RangeSelection
                    If rsource IsNot Nothing Then
                        .CurrentSettings.FontName = rsource.Font.Name
                        ' Font size is cast to Integer, so a fractional size such as 10.5 is
                        ' rounded when it reaches the settings.
                        .CurrentSettings.FontSize = CInt(rsource.Font.Size)
                        .CurrentSettings.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(rsource.Interior.Color)
                        .CurrentSettings.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(rsource.Font.Color)
                        .AdaptRibbon(rsource, rsource, Nothing, Nothing, QDAPI.Common.Context.EstimateEstimateT, ProfileInfo, "")
                    End If
                End If
            End With
            If MyContextMenuHeader IsNot Nothing Then
                MyContextMenuHeader.EnableAccordingToRibbon()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaving editing mode runs StartEditEndEdit(False), which detaches the header context menu
    ''' before the command events are dropped.
    ''' </summary>
    Friend Overrides Sub CloseView(Optional ByVal LeaveEditingMode As Boolean = True)
        If LeaveEditingMode Then
            StartEditEndEdit(False)
        End If
        UnSubscribeCommandEvents()
    End Sub

    Friend Overrides Sub LoadDefaultReport(complete As Boolean)
        CreateDefaultTemplate()
        ShowDummyReport()
    End Sub

    ''' <summary>
    ''' Replaces the view content with a blank workbook holding a "CreateReport" button at B2;
    ''' wbView_ShapeAction matches that shape name to trigger the real build.
    ''' </summary>
    Private Sub ShowDummyReport()
        wbView.ContextMenuStrip = Nothing
        Dim wb As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(System.Windows.Forms.Application.CurrentCulture)
        wbView.ActiveWorkbook = wb
        wbView.BackgroundCalculation = False
        Dim shp As SpreadsheetGear.Shapes.IShape = Utility.InsertControl(wbView.ActiveWorksheet.Cells("B2"), SpreadsheetGear.Shapes.FormControlType.Button)
        shp.TextFrame.Characters.Text = My.Resources.Resources.CreateReport
        shp.Name = "CreateReport"
        ' Headings are shown only in edit mode; without a form they stay hidden.
        wbView.ActiveWorksheetWindowInfo.DisplayHeadings = (frmEstimate IsNot Nothing AndAlso frmEstimate.EditEnabled)
    End Sub

    ''' <summary>
    ''' Returns True only when an existing profile loads without an exception; a missing or
    ''' unreadable file falls back to the default template and returns False.
    ''' </summary>
    Friend Overrides Function ReFill(Optional ByVal ProfileFile As String = "", Optional ByVal KeepCurrentReportType As Boolean = True, Optional ByVal Complete As Boolean = False) As Boolean
        If ProfileFile = "" Then
            ProfileFile = MyAPI.GetUserPath & LastUsedReportProfile
        End If
        If System.IO.File.Exists(ProfileFile) Then
            Try
                LoadTemplate(ProfileFile)
                ReFill = True
            Catch ex As Exception
                CreateDefaultTemplate()
            End Try
        Else
            CreateDefaultTemplate()
        End If
    End Function

    Friend Overrides Sub SaveProfile(Optional ByVal filename As String = "")
        ' Ends edit mode first so the saved state is not taken mid-edit; nothing is saved before
        ' initialization or without a form.
        If Initialized AndAlso frmEstimate IsNot Nothing Then
            StartEditEndEdit(False)
            MyBase.SaveProfile(filename)
            If filename = "" Then filename = MyAPI.GetUserPath & LastUsedReportProfile
            ' The report settings go into the sheet at index 4 of a fresh workbook, whose OpenXML
            ' bytes are then stored on PivotSettings along with the current template before the
            ' whole profile is serialized.
            Dim ProfInfo As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(System.Windows.Forms.Application.CurrentCulture)
            ProfInfo.Worksheets.Add()
            ProfInfo.Worksheets.Add()
            ProfInfo.Worksheets.Add()
            ProfInfo.Worksheets.Add()
            ReportSettings.SaveSettings(ProfInfo.Worksheets(4))
            PivotSettings.ReportSettings = ProfInfo.SaveToMemory(SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            wbView.ActiveWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.CSV)
            PivotSettings.PivotTemplate = PivotTemplate
            PivotSettings.Serialize(filename)
        End If
    End Sub

    Friend Overrides Sub SaveProfileOrMultiProfile(Optional ByVal filename As String = "")
        SaveProfile(filename)
    End Sub

    Protected Overrides ReadOnly Property LastUsedReportProfile As String
        Get
            Return "LastUsedReportProfilePivot.pfl"
        End Get
    End Property

    ''' <summary>
    ''' Initialized is held False while the profile loads, so the Initialized checks in
    ''' AdaptRibbonMain and SaveProfile skip work until the template, ReportSettings and events are
    ''' ready.
    ''' </summary>
    Friend Overrides Sub Initialize()
        Initialized = False
        Dim ProfileFile As String = MyAPI.GetUserPath & LastUsedReportProfile
        If System.IO.File.Exists(ProfileFile) Then
            ' A corrupt last-used profile does not block startup; it is replaced in memory by a
            ' freshly built default template.
            Try
                LoadTemplate(ProfileFile)
            Catch ex As Exception
                CreateDefaultTemplate()
            End Try
        Else
            CreateDefaultTemplate()
        End If
        SubscribeCommandEvents()
        Initialized = True
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' Any file other than the last-used profile is passed to clReportSettings as an alternate
    ''' profile, so the settings know they came from a named profile. The view is reset to the
    ''' placeholder, so the report must be built again afterwards.
    ''' </summary>
    Private Sub LoadTemplate(filename As Object)
        PivotSettings = clReportSettingsPivot.Deserialize(CStr(filename), estimate)
        Dim LastUsedProfileFullName As String = MyAPI.GetUserPath & LastUsedReportProfile
        Dim AlternateProfile As String = ""
        If filename <> LastUsedProfileFullName Then
            AlternateProfile = CStr(filename)
        End If
        If frmEstimate IsNot Nothing Then
            ReportSettings = New clReportSettings(frmEstimate, Me, clReportSettings.ReportTypes.Pivot, PivotSettings.ReportSettings, False, AlternateProfile)
        Else
            ReportSettings = New clReportSettings(estimate, Me, clReportSettings.ReportTypes.Pivot, PivotSettings.ReportSettings, ProfileInfo, False, AlternateProfile)
        End If
        PivotTemplate = PivotSettings.PivotTemplate
        ShowDummyReport()
    End Sub

    ''' <summary>
    ''' Turns off the explorers, the designer and the edit commands so users cannot change the
    ''' generated workbook through the view's own tools.
    ''' </summary>
    Private Sub NewWbView()
        wbView = New MyWorkbookView
        wbView.BackgroundCalculation = False
        wbView.AllowChartExplorer = False
        wbView.AllowEditCommands = False
        wbView.AllowRangeExplorer = False
        wbView.AllowShapeExplorer = False
        wbView.AllowWorkbookDesigner = False
        wbView.AllowWorkbookExplorer = False
        wbView.ExtraColor = Color.LightSteelBlue
        If frmEstimate IsNot Nothing Then
            wbView.FormulaBar = frmEstimate.FormulaBar2
        End If
        AddHandler wbView.ShapeAction, AddressOf wbView_ShapeAction
        AddHandler DelayTimer.Tick, AddressOf Delaytimer_Tick
        ShowDummyReport()
    End Sub

    ''' <summary>
    ''' Starting a timer instead of building at once lets the shape click event finish before the
    ''' view's workbook is swapped out.
    ''' </summary>
    Private Sub wbView_ShapeAction(sender As Object, e As SpreadsheetGear.Windows.Forms.ShapeActionEventArgs)
        DelayTimer.Interval = 100
        DelayTimer.Tag = e.Shape.Name
        DelayTimer.Start()
    End Sub

    ''' <summary>
    ''' The timer is disabled first so it fires only once per start. Callers that start it without
    ''' setting Tag rebuild only if Tag still holds "CreateReport" from an earlier click.
    ''' </summary>
    Private Sub Delaytimer_Tick()
        DelayTimer.Enabled = False
        If DelayTimer.Tag = "CreateReport" Then
            CalculateFirst()
            CreateReport()
        End If
    End Sub

    ''' <summary>
    ''' The summary form turns the template into a workbook. When it returns Nothing, the current
    ''' view, normally the placeholder, is left unchanged.
    ''' </summary>
    Private Sub CreateReport()
        Dim frm As New IxbeTec.frmSumEstimates(estimate)
        Dim wb As SpreadsheetGear.IWorkbook = frm.GetWorkbook(PivotTemplate)
        frm.Dispose()
        If wb Is Nothing Then
            Exit Sub
        Else
            ' FullName is set to the estimate's file path, so the workbook is named after the
            ' estimate.
            wb.FullName = estimate.FullPathOnDisk
            wbView.ActiveWorkbook = wb
            wbView.BackgroundCalculation = False
            ' Protecting with an empty password keeps the generated cells read-only in the view;
            ' export and PDF paths unprotect their copies with the same empty password.
            wbView.ActiveWorksheet.Protect("")
            If MyContextMenuHeader Is Nothing Then
                MyContextMenuHeader = New frmContextMenuReportPivot(Me)
            End If
            If frmEstimate IsNot Nothing AndAlso frmEstimate.EditEnabled Then
                MyContextMenuHeader.AttachContextMenu()
            End If

            wbView.ActiveWorksheetWindowInfo.DisplayHeadings = (frmEstimate IsNot Nothing AndAlso frmEstimate.EditEnabled)
        End If
    End Sub

    ''' <summary>
    ''' The order matters: settings and dropdowns must exist before CalculateFirst reads
    ''' ReportSettings, and the estimate is computed before the default template is derived from it
    ''' and then adapted by the summary form.
    ''' </summary>
    Private Sub CreateDefaultTemplate()
        PivotSettings = New clReportSettingsPivot
        ReportSettings = New clReportSettings(frmEstimate, Me, clReportSettings.ReportTypes.Pivot, "", False)
        ReportSettings.LoadDropdowns()
        CalculateFirst()
        Dim frm As New IxbeTec.frmPivotTemplate(estimate, Nothing)
        PivotTemplate = frm.CreateDefaultTemplate
        frm.Dispose()
        Dim frm1 As New IxbeTec.frmSumEstimates(estimate)
        PivotTemplate = frm1.AdaptDefaultTemplate(PivotTemplate)
        frm1.Dispose()
    End Sub

    Friend Overrides Sub RangeSelectionChanged()
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' Works on a copy made by saving to OpenXML bytes and reopening them in a new workbook set
    ''' using the application culture, so unprotecting and heading changes do not touch the
    ''' displayed workbook.
    ''' </summary>
    Friend Overrides Function GetExportWorkbook(Full As Boolean, WithFormulas As Boolean, ByRef UseXLS As Boolean) As SpreadsheetGear.IWorkbook
        SetPageSetup()
        Dim wbSet As SpreadsheetGear.IWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(New System.Globalization.CultureInfo(My.Application.Culture.Name))
        Dim sm As Byte() = wbView.ActiveWorkbook.SaveToMemory(SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        Dim wb1 As SpreadsheetGear.IWorkbook = wbSet.Workbooks.OpenFromMemory(sm)
        wb1.WindowInfo.DisplayHorizontalScrollBar = True
        wb1.WindowInfo.DisplayVerticalScrollBar = True
        For Each ws As SpreadsheetGear.IWorksheet In wb1.Worksheets
            If ws.ProtectContents Then
                ws.Unprotect("")
            End If
            ws.WindowInfo.DisplayHeadings = (frmEstimate IsNot Nothing AndAlso frmEstimate.EditEnabled)
        Next
        Return wb1
    End Function

    ''' <summary>
    ''' RealFactor is applied as the sheet zoom percentage and mirrored to the form slider; without
    ''' a form or active sheet, nothing changes.
    ''' </summary>
    Friend Overrides Sub Zoom(RealFactor As Integer)
        If frmEstimate IsNot Nothing AndAlso wbView.ActiveWorksheet IsNot Nothing Then
            wbView.ActiveWorksheetWindowInfo.Zoom = RealFactor
            frmEstimate.SetSliderValue(RealFactor, True)
        End If
    End Sub

    ''' <summary>
    ''' Skipped entirely when the estimate is a progress statement (ProgressStatement non-zero).
    ''' Otherwise a full computation runs when accurate selling prices are requested or fields
    ''' depend on report calculations; else only costs are computed. Tasks are computed for reports
    ''' in both cases.
    ''' </summary>
    Private Sub CalculateFirst()
        If estimate.ProgressStatement <> 0 Then Exit Sub
        ' MustRepaintReport is cleared before and after, since the computations may set it again
        ' while they run.
        estimate.MustRepaintReport = False
        If ReportSettings.ReportAccurateSellingPrices OrElse estimate.GetFieldsDependingOnCalcReports.Count > 0 Then
            ' With a form the form's compute methods are used; without one a standalone
            ' EstimateCalculation does the same work on the estimate.
            If frmEstimate IsNot Nothing Then
                frmEstimate.ComputeAll(False, False, True, Nothing)
            Else
                Dim calc As New AlroNia.EstimateCalculation(estimate, Nothing, Nothing, Nothing, Nothing)
                calc.ComputeAll(False, False, "", 0, Nothing)
            End If
        Else
            If frmEstimate IsNot Nothing Then
                frmEstimate.ComputeCosts()
            Else
                Dim calc As New AlroNia.EstimateCalculation(estimate, Nothing, Nothing, Nothing, Nothing)
                calc.ComputeCosts()
            End If
        End If
        estimate.ComputeTasksForReports(False)
        estimate.MustRepaintReport = False
    End Sub

    Protected Overrides Function GetWorkbookWithFormulas(ByRef UseXls As Boolean) As SpreadsheetGear.IWorkbook
        Return GetExportWorkbook(False, True, UseXls)
    End Function

    ''' <summary>
    ''' The waiting bar is sized to 10000 steps here, matching the 100 to 9500 progress points that
    ''' ExportToPDFProcess reports, and is always stopped even if export fails.
    ''' </summary>
    Friend Overrides Sub ExportToPDF()
        Try
            QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.BuildingPDFFile, 10000, False, False)
            SetPageSetup()
            ExportToPDFProcess()
        Finally
            QDAPI.clGuiWrapper.MainWaitingBar.StopAllProcesses()
        End Try
    End Sub

    ''' <summary>
    ''' FitToPagesWide 1 with FitToPagesTall 0 scales the sheet to one page across and lets its
    ''' height run over as many pages as needed. Print titles are cleared so no rows or columns
    ''' repeat on each page.
    ''' </summary>
    Friend Sub SetPageSetup()
        With wbView.ActiveWorksheet.PageSetup
            .FitToPages = True
            .FitToPagesWide = 1
            .FitToPagesTall = 0
            .PaperSize = DirectCast(ReportSettings.PaperSize, SpreadsheetGear.PaperSize)
            .Orientation = If(ReportSettings.Landscape, SpreadsheetGear.PageOrientation.Landscape, SpreadsheetGear.PageOrientation.Portrait)
            .CenterHeader = ReportSettings.CenterHeader
            .CenterFooter = ReportSettings.CenterFooter
            .LeftHeader = ReportSettings.LeftHeader
            .LeftFooter = ReportSettings.LeftFooter
            .RightHeader = ReportSettings.RightHeader
            .RightFooter = ReportSettings.RightFooter
            .TopMargin = ReportSettings.TopMargin
            .BottomMargin = ReportSettings.BottomMargin
            .LeftMargin = ReportSettings.LeftMargin
            .RightMargin = ReportSettings.RightMargin
            .HeaderMargin = ReportSettings.HeaderMargin
            .FooterMargin = ReportSettings.FooterMargin
            .CenterHorizontally = ReportSettings.CenterHorizontally
            .CenterVertically = ReportSettings.CenterVertically
            .BlackAndWhite = ReportSettings.BlackAndWhite
            .PrintTitleColumns = ""
            .PrintTitleRows = ""
        End With
    End Sub

    Friend Overrides Sub PrintPreview()
        SetPageSetup()
        Dim frm As New frmPrintPreviewOvh(Me)
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' The default CurrentPage of -1 means there is no current page, which the print settings
    ''' dialog receives as HasCurrentPage False.
    ''' </summary>
    Friend Overrides Sub Print(Optional CurrentPage As Integer = -1)
        SetPageSetup()
        Dim HasCurrentPage As Boolean = True
        If CurrentPage = -1 Then HasCurrentPage = False
        Dim frm As New frmPrintSettings(frmEstimate, CurrentPage, HasCurrentPage, False)
        If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            MultiReport.SetPageSetup(False)
            Dim copies As Integer = frm.Copies
            Dim printobj As New Elegant.Ui.MainForm.PrintObject
            printobj.WorkSheet = wbView.ActiveWorksheet
            Dim doc As System.Drawing.Printing.PrintDocument = frmEstimate.MainForm.CreatePrintDocument(printobj)
            ' Saved printer settings are reused only when the same printer is picked again;
            ' otherwise the new printer name is set and its settings are kept on the form for next
            ' time.
            If frmEstimate.CurrentPrinterSettings IsNot Nothing AndAlso frmEstimate.CurrentPrinterSettings.PrinterName = frm.PrinterName Then
                doc.PrinterSettings = frmEstimate.CurrentPrinterSettings
            Else
                doc.PrinterSettings.PrinterName = frm.PrinterName
                frmEstimate.CurrentPrinterSettings = doc.PrinterSettings
            End If
            ' CShort throws an OverflowException when the copy count is above 32767.
            doc.PrinterSettings.Copies = CShort(copies)
            frm.Dispose()
            ' StandardPrintController prints without the default printing status dialog, leaving
            ' progress to the waiting bar.
            doc.PrintController = New System.Drawing.Printing.StandardPrintController
            Try
                QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.PreparingPrintDocumentPleseWait, 100, True, False)
                doc.Print()
            Finally
                QDAPI.clGuiWrapper.MainWaitingBar.StopAllProcesses()
            End Try
        Else
            frm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Pipeline: export copy, then clean temp folder, then strip page breaks and shapes, then save
    ''' as xlsx, then GemBox renders the first worksheet to Page1.pdf, then merge, then write the
    ''' temp PDF and open it. Any exception ends in a single information message.
    ''' </summary>
    Friend Sub ExportToPDFProcess()
        Try
            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.BuildingPDFFile, 100)
            Dim wb As SpreadsheetGear.IWorkbook = GetExportWorkbook(True, False, Nothing)
            If wb Is Nothing Then Exit Sub
            Dim FolderPath As String = System.IO.Path.GetTempPath & "PDFMergerForQDV"
            Dim tempProgName As String = estimate.MyAPI.GetQdvTempFileName(".xlsx", "QDVtemp_", False)
            ' A leftover folder from an earlier export is cleared first; if clearing reports an
            ' error, export stops with a message naming the folder.
            If System.IO.Directory.Exists(FolderPath) Then
                Dim msg As String = ""
                LorsaTro.Common.CommonUtility.DeleteNonEmptyDirectory(FolderPath, True, "*.*", msg)
                If msg <> "" Then
                    MdlCommonQDV.MsgBox(My.Resources.Resources.CannotClearTempDir & " " & FolderPath & vbCrLf & vbCrLf & msg, MsgBoxStyle.Critical, "")
                    Exit Sub
                End If
            Else
                System.IO.Directory.CreateDirectory(FolderPath)
            End If
            Dim fileName As String = estimate.MyAPI.GetQdvTempFileName(".pdf", "QDVtemp_", False)
            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.TransferingData & ".", 500)
            For Each sht As SpreadsheetGear.IWorksheet In wb.Worksheets
                sht.Unprotect("")
                ' Clears the row page break on the first UsedRange.RowCount rows of each sheet so
                ' the PDF paging is not driven by manual breaks.
                For i As Integer = 0 To sht.UsedRange.RowCount - 1
                    sht.Range(i, 0).EntireRow.PageBreak = False   '=====پاک شودسهوی بریک صفحه اشتباه 
                Next
                ' Shapes other than pictures are removed, so no buttons end up in the PDF.
                RemoveShapesButPics(sht)
            Next
            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.TransferingData & "..", 800)
            wb.SaveAs(tempProgName, SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            GemBox.Spreadsheet.SpreadsheetInfo.SetLicense("YOUR-GEMBOX-SPREADSHEET-LICENSE-KEY")
            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.TransferingData & "...", 1100)
            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.StartPagingProcess, 2000)
            Dim ef As GemBox.Spreadsheet.ExcelFile
            Dim ws As GemBox.Spreadsheet.ExcelWorksheet
            Dim ProfName As String = estimate.FullPathOnDisk
            ' Keeps only the part after the last backslash, so a path ending in "\Job.qdv" gives
            ' "Job.qdv" for the header and footer.
            ProfName = ProfName.Substring(ProfName.LastIndexOf("\") + 1)
            Dim ScenarioName As String = estimate.GetCurrentScenarioName
            ef = GemBox.Spreadsheet.ExcelFile.Load(tempProgName, GemBox.Spreadsheet.LoadOptions.XlsxDefault)
            ' Only worksheet 0 gets the header and footer, and only one PDF page file is produced,
            ' so the merge list holds a single file.
            ws = ef.Worksheets(0)
            SetHeaderAndFooterFileNameOnly(ws, ProfName, ScenarioName)
            ef.Save(FolderPath & "\Page1.pdf", GemBox.Spreadsheet.SaveOptions.PdfDefault)
            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.MergingAllPages, 8500)
            Dim fileList As New List(Of Byte())
            fileList.Add(System.IO.File.ReadAllBytes(FolderPath & "\Page1.pdf"))
            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.MergingAllPages, 8700)
            System.IO.File.WriteAllBytes(fileName, SmartSoft.PdfLibrary.PdfMerger.MergeFiles(fileList))
            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.Resources.PDFDocumentBuilt, 9500)
            ' Opens the finished PDF through the shell with its default application.
            System.Diagnostics.Process.Start(fileName)
            If System.IO.Directory.Exists(FolderPath) Then
                LorsaTro.Common.CommonUtility.DeleteNonEmptyDirectory(FolderPath, True, "*.*", Nothing)
            End If
        Catch ex As Exception
            MdlCommonQDV.MsgBox(My.Resources.Resources.NotPossibleToCreatePDFReport, MsgBoxStyle.Information, My.Resources.Resources.General_Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Aligns the template's fields with the estimate, confirms this to the user, then starts the
    ''' delay timer to rebuild the report.
    ''' </summary>
    Public Sub SynchronizeFields()
        If PivotTemplate IsNot Nothing Then
            PivotTemplate.SynchronizeWithEstimate(Me.estimate, True)
            MdlCommonQDV.MsgBox(My.Resources.Resources.FieldsAreSynchronized, MsgBoxStyle.Information, My.Resources.Resources.General_Information)
            DelayTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' The pivot template form edits the current template object directly, and the timer then
    ''' schedules a rebuild.
    ''' </summary>
    Public Sub ConfigureAvailableColumns()
        Dim frm As New IxbeTec.frmPivotTemplate(estimate, PivotTemplate)
        frm.ShowDialog()
        frm.Dispose()
        DelayTimer.Start()
    End Sub


    ''' <summary>
    ''' Unlike CreateReport, the adapted workbook is shown without setting its FullName or attaching
    ''' the context menu.
    ''' </summary>
    Public Sub ConfigureReport()
        Dim frm As New IxbeTec.frmSumEstimates(estimate)
        Dim wb As SpreadsheetGear.IWorkbook = frm.AdaptInGrid(PivotTemplate)
        frm.Dispose()
        If wb Is Nothing Then
            Exit Sub
        Else
            wbView.ActiveWorkbook = wb
            wbView.BackgroundCalculation = False
            wbView.ActiveWorksheet.Protect("")
        End If
    End Sub

    ''' <summary>
    ''' Headings follow the form's edit state. The header context menu is created on first use,
    ''' attached in edit mode and detached otherwise.
    ''' </summary>
    Public Overrides Sub StartEditEndEdit(EditMode As Boolean)
        MyBase.StartEditEndEdit(EditMode)
        wbView.ActiveWorksheetWindowInfo.DisplayHeadings = frmEstimate.EditEnabled
        If frmEstimate.EditEnabled Then
            If MyContextMenuHeader Is Nothing Then
                MyContextMenuHeader = New frmContextMenuReportPivot(Me)
            End If
            MyContextMenuHeader.AttachContextMenu()
        Else
            If MyContextMenuHeader IsNot Nothing Then
                MyContextMenuHeader.DetachContextMenu()
            End If
        End If
    End Sub

End Class
End Namespace
