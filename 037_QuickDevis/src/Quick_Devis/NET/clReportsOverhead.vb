' Shows an estimate's overhead workbook as a report inside a SpreadsheetGear workbook view, and
' saves and reloads it as a profile file. LoadTemplate inflates the saved report workbook and
' computes a fresh overhead workbook through CalculateFirst. It then refills every native sheet
' from its matching source sheet as formatted values, and carries names and page setup across
' through NamesMapping. CreateDefaultTemplate builds the report straight from the computed
' workbook instead. StartEditEndEdit swaps command subscriptions with the estimate form and
' unprotects only non-native sheets, while SaveProfile stores settings and the compressed
' workbook. NewWbView must run before any template is loaded, because loading replaces the view's
' workbook set.
Imports SpreadsheetGear
Imports System.Drawing.Printing
Imports System.IO
Imports SpreadsheetGear.Shapes
Imports QDAPI
Imports MelneRia
Imports AlroNia
Imports CommonResources = My.Resources.Resources

Namespace Quick_Devis.NET
Public Class clReportsOverhead
    Inherits clReportsBase

    ''' <summary>
    ''' Every Protect and Unprotect call in this class uses this value, including those on native
    ''' sheets read back from a saved profile, so it has to match the value those sheets were
    ''' protected with when the profile was written.
    ''' </summary>
    Private Const SheetProtectionPwd As String = "<sheet-protection-password>"

    ''' <summary>
    ''' Non-null only while edit mode is connected. StartEditEndEdit tests it instead of a separate
    ''' flag, so entering or leaving edit mode twice in a row does the connect or disconnect work
    ''' once.
    ''' </summary>
    Private MyGuiConnector As clGuiConnectorOverheadReport
    ''' <summary>
    ''' Created on first entry into edit mode with the connector of that moment. It is disposed and
    ''' cleared when edit mode ends, so a later entry builds a new one.
    ''' </summary>
    Private MyContextMenuHeader As frmContextMenuReportOverhead
    ''' <summary>
    ''' Serialized profile content: native and hidden sheet names, report settings bytes and the
    ''' compressed report workbook. LoadTemplate or CreateDefaultTemplate must set it before
    ''' UnProtectSheets or SaveProfile run, since both read it without a null check.
    ''' </summary>
    Friend OverheadSettings As clReportSettingsOverhead
    ''' <summary>
    ''' Only the multi-report constructor sets this. LoadTemplate passes it to clReportSettings in
    ''' the branch taken when there is no frmEstimate.
    ''' </summary>
    Private ProfileInfo As Dictionary(Of String, Object) = Nothing
    ''' <summary>
    ''' Ici, la key c'est le NOM dans le ModuleLine (Material, Workforce, Timeframe, Planner, SubTask) et la value, ce qui doit être fixé dans le rapport
    ''' </summary>
    ''' <remarks></remarks>
    Friend NamesMapping As New Dictionary(Of String, String)
    ''' <summary>
    ''' Sheets whose contents are regenerated from the overhead workbook on each load. LoadTemplate
    ''' replaces the list object, and clShowHide reads it through GetNotAllowedSheets at call time,
    ''' so it sees the current list.
    ''' </summary>
    Friend NativeSheets As New List(Of String)
    ''' <summary>
    ''' Native sheets kept hidden in the report. LoadTemplate applies them on each load, and the
    ''' list is empty after CreateDefaultTemplate because AdaptOverheadworkbook deletes non-visible
    ''' sheets first.
    ''' </summary>
    Friend HiddenSheets As New List(Of String)
    ''' <summary>
    ''' Created lazily, with identical arguments, wherever it is first needed: edit toggle, load,
    ''' range change or outline click.
    ''' </summary>
    Private clShowHide As clShowHide
    Private IsDummyReport As Boolean = False
    ''' <summary>
    ''' Workbook produced by CalculateFirst: either the estimate's overhead workbook itself, or a
    ''' copy of it carrying a dummy sheet when sheet show/hide fails. LoadTemplate copies cell
    ''' contents, names and page setup from it.
    ''' </summary>
    Friend OverheadWorkbookOrCopy As IWorkbook

    ''' <summary>
    ''' Builds default report settings but loads no template and leaves Initialized False.
    ''' AdaptRibbonMain and SaveProfile therefore do nothing until Initialize runs.
    ''' </summary>
    Public Sub New(frmestimate As frmEstimate)
        MyBase.New(frmestimate.MyAPI)

        ' Assigned before NewWbView, which reads frmEstimate to attach the formula bar; with
        ' frmEstimate still Nothing the view would get no formula bar.
        Me.frmEstimate = frmestimate
        Estimate = frmestimate.MatchingEstimate
        MultiReport = frmestimate.clMultiReports

        InitializeEventTables()

        NewWbView()

        'Initialisation des réglages du rapport avec les réglages par défaut
        ReportSettings = New clReportSettings(frmestimate, Me, clReportSettings.ReportTypes.Overhead, "", False)
    End Sub

    ''' <summary>
    ''' Loads the given profile right away and marks the report initialized, unlike the one-argument
    ''' constructor.
    ''' </summary>
    Public Sub New(frmestimate As frmEstimate, ProfileFile As String)
        MyBase.New(frmestimate.MyAPI)

        Me.frmEstimate = frmestimate
        Estimate = frmestimate.MatchingEstimate
        MultiReport = frmestimate.clMultiReports

        InitializeEventTables()

        NewWbView()

        ' LoadTemplate assigns a new workbook set to wbView, so the view created just above must
        ' already exist.
        LoadTemplate(ProfileFile)

        Initialized = True

    End Sub

    ''' <summary>
    ''' constructeur de la multi-report
    ''' </summary>
    Friend Sub New(MultiReport As clMultiReports, estimate As Estimate, ProfileFile As String, Optional ProfileInfo As Dictionary(Of String, Object) = Nothing)
        ' Multi-report path: this constructor never assigns frmEstimate and does not call
        ' InitializeEventTables or set Initialized. With frmEstimate left Nothing, LoadTemplate
        ' takes its estimate-based branch, the view gets no formula bar, and SaveProfile and Zoom
        ' return early.
        MyBase.New(estimate.MyAPI)
        Me.estimate = estimate
        Me.MultiReport = MultiReport
        Me.ProfileInfo = ProfileInfo

        NewWbView()

        LoadTemplate(ProfileFile)
    End Sub

    ''' <summary>
    ''' The branch is chosen from frmEstimate.EditEnabled, which is read without a null check; the
    ''' EditMode argument is only forwarded to the base class.
    ''' </summary>
    Public Overrides Sub StartEditEndEdit(EditMode As Boolean)
        MyBase.StartEditEndEdit(EditMode)

        If clShowHide Is Nothing Then clShowHide = New clShowHide(clShowHide.EWhichSheet.Report, wbView, estimate, Nothing, Nothing, Nothing, AddressOf GetNotAllowedSheets)

        If frmEstimate.EditEnabled = True Then
            ' Entering edit mode moves command handling from the estimate form to this report. The
            ' else branch moves it back in reverse order.
            If MyGuiConnector Is Nothing Then
                frmEstimate.UnSubscribeCommandsEvents()
                SubscribeCommandEvents()
                MyGuiConnector = New clGuiConnectorOverheadReport(estimate.MyAPI, frmEstimate.MdiParent, Me, wbView, frmEstimate.clUndo)
                MyGuiConnector.ConnectAll(True)
                If MyContextMenuHeader Is Nothing Then MyContextMenuHeader = New frmContextMenuReportOverhead(MyGuiConnector, Me)
                MyContextMenuHeader.AttachContextMenu()

                ' The active sheet is remembered because each visible sheet is selected in turn to
                ' change its headings; the original sheet is reselected after the loop.
                Dim CurrentWks As IWorksheet = wbView.ActiveWorksheet
                For Each SH As IWorksheet In wbView.ActiveWorkbook.Worksheets
                    If SH.Visible = SheetVisibility.Visible Then
                        SH.Select()
                        SH.WindowInfo.DisplayHeadings = True
                    End If
                Next

                If CurrentWks IsNot Nothing Then CurrentWks.Select()
                clShowHide.ShowHideInUserColumns1(True, True, Nothing)

                ' Only non-native sheets are unprotected (see UnProtectSheets), so regenerated
                ' overhead content stays locked even while editing.
                UnProtectSheets()
            End If

        Else
            ' Leaving edit mode undoes the entry steps. It disconnects and disposes the GUI
            ' helpers, hands commands back to the estimate form, hides headings and protects every
            ' sheet again, user-added ones included.
            If MyGuiConnector IsNot Nothing Then
                MyGuiConnector.DisConnectAll()
                MyGuiConnector = Nothing
                If MyContextMenuHeader IsNot Nothing Then
                    MyContextMenuHeader.DetachContextMenu()
                    MyContextMenuHeader.Dispose()
                    MyContextMenuHeader = Nothing
                End If

                UnSubscribeCommandEvents()
                frmEstimate.SubscribeCommandsEvents()

                Dim CurrentWks As IWorksheet = wbView.ActiveWorksheet
                For Each SH As IWorksheet In wbView.ActiveWorkbook.Worksheets
                    If SH.Visible = SheetVisibility.Visible Then
                        SH.Select()
                        SH.WindowInfo.DisplayHeadings = False
                    End If
                Next

                If CurrentWks IsNot Nothing Then CurrentWks.Select()
                ProtectSheets()
                clShowHide.ShowHideInUserColumns1(False, False, Nothing)

            End If
        End If

        ' Runs in both branches and also when no switch happened. The visible-area rules in
        ' AdaptDisplayReference differ between edit and read mode.
        AdaptDisplayReference()

    End Sub

    Private Sub ProtectSheets()
        For Each Wks As IWorksheet In wbView.ActiveWorkbook.Worksheets
            ' Every sheet, native or not, gets protected with the shared value.
            Wks.Protect(SheetProtectionPwd)
        Next
    End Sub

    Private Sub UnProtectSheets()
        For Each Wks As IWorksheet In wbView.ActiveWorkbook.Worksheets
            ' Native sheets are skipped so their regenerated values cannot be edited; only sheets
            ' added by the user become editable.
            If OverheadSettings.NativeSheets.Contains(Wks.Name) = False Then
                Wks.Unprotect(SheetProtectionPwd)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Permet de finer l'apparence du ruban
    ''' </summary>
    Protected Overrides Sub AdaptRibbonMain(ProfileInfo As List(Of String))

        ' Skipped while Initialized is False, and for multi-report instances that have no form.
        If Initialized = False Then Exit Sub
        If frmEstimate Is Nothing Then Exit Sub
        'Utilisé ici pour le PageBreak Desperate
        frmEstimate.CurrentSettings.EditMode = frmEstimate.EditEnabled

        ' The context passed to the ribbon selects which commands are enabled. Native sheets get
        ' TimeFrameM in edit mode or TimeFrameWWPrevious otherwise; other sheets get WBS or
        ' SUBTASK_CURRENTS. With no selection the context stays PageLayout and the ribbon is not
        ' adapted, but the context menu still follows it.
        Dim EditContext As QDAPI.Common.Context = QDAPI.Common.Context.PageLayout
        If wbView.RangeSelection IsNot Nothing Then
            Dim rng As IRange = wbView.RangeSelection
            If rng IsNot Nothing Then
                ' Font, size and colors of the selection are copied into the form's current
                ' settings before AdaptRibbon is called with that selection.
                frmEstimate.CurrentSettings.FontName = rng.Font.Name
                frmEstimate.CurrentSettings.FontSize = CInt(rng.Font.Size)
                frmEstimate.CurrentSettings.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(rng.Interior.Color)
                frmEstimate.CurrentSettings.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(rng.Font.Color)

                If OverheadSettings IsNot Nothing AndAlso OverheadSettings.NativeSheets.Contains(wbView.ActiveWorksheet.Name) Then

                    If frmEstimate.EditEnabled Then
                        EditContext = QDAPI.Common.Context.TimeFrameM
                    Else
                        EditContext = QDAPI.Common.Context.TimeFrameWWPrevious 'la seule chose qui reste enabled
                    End If

                Else
                    If frmEstimate.EditEnabled Then
                        EditContext = QDAPI.Common.Context.WBS
                    Else
                        EditContext = QDAPI.Common.Context.SUBTASK_CURRENTS
                    End If

                End If
                frmEstimate.AdaptRibbon(rng, rng, EditContext, Nothing, QDAPI.Common.Context.Report_Overhead, ProfileInfo, "")

            End If

        End If
        If MyContextMenuHeader IsNot Nothing Then MyContextMenuHeader.EnableAccordingToRibbon(EditContext)

    End Sub

    Friend Overrides Sub CloseView(Optional LeaveEditingMode As Boolean = True)
        ' StartEditEndEdit picks its branch from frmEstimate.EditEnabled rather than from its
        ' argument. This call therefore connects or disconnects according to the form's current
        ' state before this report's command handlers are removed.
        If LeaveEditingMode Then StartEditEndEdit(False)
        UnSubscribeCommandEvents()
    End Sub

    Friend Overrides Sub LoadDefaultReport(complete As Boolean)

        ' The default template is built first, so the base load runs against a fresh
        ' OverheadSettings, ReportSettings and view workbook set.
        CreateDefaultTemplate()
        MyBase.LoadDefaultReport(complete)

    End Sub

    Friend Overrides Function ReFill(Optional ProfileFile As String = "", Optional KeepCurrentReportType As Boolean = True, Optional Complete As Boolean = False) As Boolean
        ' An empty argument means the last-used profile under the user path, for example that path
        ' followed by LastUsedReportProfileOverhead.pfl. The result is True only when LoadTemplate
        ' completes. A missing file, or one that throws while loading, falls back to the default
        ' template and leaves the result at False.
        If ProfileFile = "" Then ProfileFile = MyAPI.GetUserPath() & LastUsedReportProfile
        If File.Exists(ProfileFile) Then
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

    Friend Overrides Sub SaveProfile(Optional filename As String = "")
        If Initialized = False Then Exit Sub
        If frmEstimate Is Nothing Then Exit Sub

        ' An explicit file name always saves; the last-used profile is written only when
        ' IsDummyReport is False.
        If filename <> "" OrElse IsDummyReport = False Then
            ' Runs the edit toggle according to frmEstimate.EditEnabled before the base save and
            ' before the workbook bytes are taken.
            StartEditEndEdit(False)

            MyBase.SaveProfile(filename)


            If filename = "" Then filename = MyAPI.GetUserPath() & LastUsedReportProfile
            ' Report settings go into a separate scratch workbook. The four added sheets make
            ' index 4 addressable for SaveSettings, and the workbook is stored as xlsx bytes that
            ' LoadTemplate later hands back to clReportSettings.
            Dim WBook As IWorkbook = Factory.GetWorkbook(System.Windows.Forms.Application.CurrentCulture)
            WBook.Worksheets.Add()
            WBook.Worksheets.Add()
            WBook.Worksheets.Add()
            WBook.Worksheets.Add()
            ReportSettings.SaveSettings(WBook.Worksheets(4))

            OverheadSettings.ReportSettings = WBook.SaveToMemory(FileFormat.OpenXMLWorkbook)

            ' The report is kept as Excel8 bytes compressed with CompressByteArray; LoadTemplate
            ' reverses this with InflateByteArray and OpenFromMemory.
            Dim bytes() As Byte = wbView.ActiveWorkbook.SaveToMemory(FileFormat.Excel8)
            OverheadSettings.Report = MyAPI.CompressByteArray(bytes, "MyName")

            OverheadSettings.Serialize(filename)
        End If
    End Sub

    Friend Overrides Sub SaveProfileOrMultiProfile(Optional filename As String = "")
        SaveProfile(filename)
    End Sub

    ''' <summary>
    ''' File name appended to the user path for the last-used profile. LoadTemplate also compares
    ''' against it, so loading that default file passes an empty profile name.
    ''' </summary>
    Protected Overrides ReadOnly Property LastUsedReportProfile As String
        Get
            Return "LastUsedReportProfileOverhead.pfl"
        End Get
    End Property

    Friend Overrides Sub Initialize()

        ' Kept False while loading, so AdaptRibbonMain, SaveProfile and RangeChanged skip their
        ' work until the template and command subscriptions are in place.
        Initialized = False
        Dim filename As String = MyAPI.GetUserPath() & LastUsedReportProfile
        If File.Exists(filename) Then
            ' Any exception while reading the last-used profile falls back to the default
            ' template, as in ReFill.
            Try
                LoadTemplate(filename)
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
    ''' Masks hidden data for non-admin users when the ImportantDataVisible flag is set: cells in
    ''' hidden columns get =NA(), and on user sheets so do cells in hidden rows. Sheets tagged
    ''' SUMMARY, CASHDATA, CUSTOM COLUMNS or NAMES in IV2 are left untouched. Other generated sheets
    ''' only have their hidden columns masked, and only up to the estimate's last column.
    ''' </summary>
    Private Sub WriteNaToHiddenRowsAndColumns(wSheet As IWorksheet)

        If estimate.UserProfile.Admin = False AndAlso estimate.SecurityOptions.GetFlag(clSecurityOptions.FL.ImportantDataVisible) Then

            Dim UsedRange As IRange = wSheet.UsedRange

            Dim IsVarSheet As Boolean = Estimate.IsUserSheet(wSheet)
            Dim AllowRows As Boolean = False
            Dim AllowColumns As Boolean = False

            If IsVarSheet Then
                AllowRows = True
                AllowColumns = True
            Else
                ' IV2 holds the sheet's entity tag; LoadTemplate and AdaptDisplayReference read
                ' the same cell.
                Dim Entity As String = wSheet.Cells("IV2").Text
                If Entity = "SUMMARY" OrElse Entity = "CASHDATA" OrElse Entity = "CUSTOM COLUMNS" OrElse Entity = "NAMES" Then

                Else
                    Dim LastColumn As Integer = estimate.GetLastColumn(wSheet)
                    Dim ColumnsRange As IRange = wSheet.Cells(0, 0, 0, LastColumn).EntireColumn
                    ' Limiting the range to columns 0..LastColumn leaves hidden columns beyond the
                    ' last data column unmasked. For example, a LastColumn of 9 restricts masking
                    ' to A:J.
                    UsedRange = UsedRange.Intersect(ColumnsRange)
                    AllowColumns = True
                End If
            End If

            If AllowColumns Then

                For Each Rng As IRange In UsedRange.Cells.Columns

                    If Rng.Hidden Then
                        For Each RC As IRange In Rng.Cells
                            ' A cell in a hidden column that is not merged across columns is
                            ' masked directly.
                            If RC.MergeArea.ColumnCount = 1 Then
                                RC.Formula = "=NA()"
                            Else
                                ' For a horizontal merge, only its first column writes, and only
                                ' when every column of the merge is hidden. With B2:D2 merged and
                                ' only C hidden, nothing is written because B and D are visible.
                                If RC.Column = RC.MergeArea.Column Then
                                    'bien vérifier que toutes les cellules du merge sont hidden
                                    Dim AllHidden As Boolean = True
                                    For Each RCMerge As IRange In RC.MergeArea.Columns
                                        If RCMerge.Hidden = False Then
                                            AllHidden = False
                                            Exit For
                                        End If
                                    Next
                                    If AllHidden Then
                                        RC.Formula = "=NA()"
                                    End If

                                End If

                            End If

                        Next

                    End If
                Next

            End If

            ' The same rules apply to hidden rows, on user sheets only: a vertical merge is masked
            ' through its top cell when all of its rows are hidden.
            If AllowRows Then
                For Each Rng As IRange In UsedRange.Cells.Rows
                    If Rng.Hidden Then
                        For Each RC As IRange In Rng.Cells
                            If RC.MergeArea.RowCount = 1 Then
                                RC.Formula = "=NA()"
                            Else
                                If RC.Row = RC.MergeArea.Row Then
                                    'bien vérifier que toutes les cellules du merge sont hidden
                                    Dim AllHidden As Boolean = True
                                    For Each RCMerge As IRange In RC.MergeArea.Rows
                                        If RCMerge.Hidden = False Then
                                            AllHidden = False
                                            Exit For
                                        End If
                                    Next
                                    If AllHidden Then
                                        RC.Formula = "=NA()"
                                    End If

                                End If
                            End If

                        Next
                    End If
                Next

            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the report from a profile. The saved layout and user sheets come from the profile
    ''' workbook, while each existing native sheet's content is replaced with current values from
    ''' the freshly computed overhead workbook. Initialize and ReFill wrap this call in Try and fall
    ''' back to the default template on any exception.
    ''' </summary>
    Private Sub LoadTemplate(filename As Object)

        OverheadSettings = clReportSettingsOverhead.Deserialize(CStr(filename))

        Dim DefaultFileName As String = MyAPI.GetUserPath() & LastUsedReportProfile
        Dim ProfName As String = ""
        ' Loading the last-used profile path gives an empty profile name; any other path is passed
        ' as the name.
        If filename <> DefaultFileName Then ProfName = CStr(filename)

        If frmEstimate IsNot Nothing Then
            ' With a form, the settings are built from it; the multi-report path has none and uses
            ' the estimate and ProfileInfo instead.
            ReportSettings = New clReportSettings(frmEstimate, Me, clReportSettings.ReportTypes.Overhead, OverheadSettings.ReportSettings, False, ProfName)
        Else
            ReportSettings = New clReportSettings(estimate, Me, clReportSettings.ReportTypes.Overhead, OverheadSettings.ReportSettings, ProfileInfo, False, ProfName)
        End If

        ' Reverses what SaveProfile stored: the compressed Excel8 bytes are inflated and opened in
        ' a new workbook set that becomes the view's set.
        Dim bytes() As Byte = MyAPI.InflateByteArray(OverheadSettings.Report)
        Dim WBSet As IWorkbookSet = Factory.GetWorkbookSet(System.Windows.Forms.Application.CurrentCulture)
        Dim WBook = WBSet.Workbooks.OpenFromMemory(bytes)
        wbView.ActiveWorkbookSet = WBSet
        wbView.BackgroundCalculation = False
        Try
            ' Custom worksheet functions are added to the set before the full rebuild so formulas
            ' using them can evaluate. Any error here is ignored and loading continues.
            wbView.ActiveWorkbookSet.Add(New QDAPI.MultiLang(estimate.MyAPI))
            wbView.ActiveWorkbookSet.Add(New QDAPI.Num2Words(estimate.MyAPI))
            wbView.ActiveWorkbookSet.Add(New QDAPI.GetVariableFromProgress(estimate))
            wbView.ActiveWorkbookSet.Add(New QDAPI.GetVariableFromVersion(estimate))
            wbView.ActiveWorkbookSet.Add(New QDAPI.GetVersionID(estimate))

            wbView.ActiveWorkbookSet.CalculateFullRebuild()

        Catch ex As Exception
            ' Ne pas traiter cette problématique ici
        End Try

        Try
            WBook.FullName = estimate.FullPathOnDisk
        Catch ex As Exception
            'A voir plus tard
        End Try

        ' The overhead workbook is computed after the saved workbook is open, and it serves as the
        ' source for the native sheets refilled below.
        OverheadWorkbookOrCopy = CalculateFirst()


        wbView.BeginUpdate()

        NamesMapping.Clear()
        NativeSheets = OverheadSettings.NativeSheets.ToList
        ' Profiles without a HiddenSheets list derive it from native sheets that are hidden in the
        ' saved workbook. The result is written back to OverheadSettings so the next save stores
        ' it.
        If OverheadSettings.HiddenSheets IsNot Nothing Then
            HiddenSheets = OverheadSettings.HiddenSheets.ToList
        Else
            HiddenSheets = New List(Of String)
            For Each HdnSheet As String In NativeSheets
                If WBook.Worksheets(HdnSheet) IsNot Nothing Then
                    If WBook.Worksheets(HdnSheet).Visible = SheetVisibility.Hidden Then HiddenSheets.Add(HdnSheet)
                End If
            Next
            OverheadSettings.HiddenSheets = HiddenSheets.ToArray
        End If

        ' Native sheets are unprotected only long enough to set their visibility from
        ' HiddenSheets, then protected again.
        For Each shName As String In NativeSheets
            If WBook.Worksheets(shName) IsNot Nothing Then
                WBook.Worksheets(shName).Unprotect(SheetProtectionPwd)
                If HiddenSheets.Contains(shName) Then
                    WBook.Worksheets(shName).Visible = SheetVisibility.Hidden
                Else
                    WBook.Worksheets(shName).Visible = SheetVisibility.Visible
                End If
                WBook.Worksheets(shName).Protect(SheetProtectionPwd)
            End If
        Next

        'Suppression de la feuille dummy
        If WBook.Worksheets(CommonResources.DummySheet) IsNot Nothing Then
            ' A dummy sheet saved in the profile is removed before refilling; a failure to delete
            ' it is ignored.
            Try
                WBook.Worksheets(CommonResources.DummySheet).Delete()
            Catch ex As Exception
                'A voir aussi
            End Try
        End If

        ' Refill pass: each native sheet that still exists is unprotected, filled and protected
        ' again at the end of its iteration.
        For Each shName As String In NativeSheets
            If WBook.Worksheets(shName) IsNot Nothing Then

                WBook.Worksheets(shName).Unprotect(SheetProtectionPwd)

                ' Sheets recognised by clOverhead.IsUserSheet match a source sheet of the same
                ' name, so their mapping is identity.
                If clOverhead.IsUserSheet(WBook.Worksheets(shName)) Then
                    WBook.Worksheets(shName).Cells.Clear()
                    If OverheadWorkbookOrCopy.Worksheets(shName) IsNot Nothing Then
                        Dim UsedRange As String = OverheadWorkbookOrCopy.Worksheets(shName).UsedRange.Address
                        ' Copying all cells first brings formats, merges and formulas across.
                        ' Pasting the source used range as values over the same address then turns
                        ' those cells into current results, and every cell is locked afterwards.
                        OverheadWorkbookOrCopy.Worksheets(shName).Cells.Copy(WBook.Worksheets(shName).Cells)
                        OverheadWorkbookOrCopy.Worksheets(shName).UsedRange.Copy(WBook.Worksheets(shName).Cells(UsedRange), PasteType.Values)
                        WBook.Worksheets(shName).Cells.Locked = True
                        WBook.Worksheets(shName).Outline.SummaryRow = OverheadWorkbookOrCopy.Worksheets(shName).Outline.SummaryRow
                        WBook.Worksheets(shName).Outline.SummaryColumn = OverheadWorkbookOrCopy.Worksheets(shName).Outline.SummaryColumn
                        NamesMapping.Add(shName, shName)

                        WriteNaToHiddenRowsAndColumns(WBook.Worksheets(shName))
                    End If

                    ' The sheet is masked and very hidden when its source no longer exists, or
                    ' when a non-admin user faces a source sheet that is not visible. With
                    ' ImportantDataVisible set, its used range becomes =NA() first.
                    If OverheadWorkbookOrCopy.Worksheets(shName) Is Nothing OrElse (estimate.UserProfile.Admin = False AndAlso OverheadWorkbookOrCopy.Worksheets(shName).Visible <> SheetVisibility.Visible) Then
                        If estimate.SecurityOptions.GetFlag(clSecurityOptions.FL.ImportantDataVisible) Then
                            WBook.Worksheets(shName).UsedRange.Cells.Formula = "=NA()"
                        End If

                        ' Setting VeryHidden can fail; the fallback adds a dummy sheet and
                        ' very-hides every other visible sheet of the report.
                        Try
                            WBook.Worksheets(shName).Visible = SheetVisibility.VeryHidden
                        Catch ex As Exception
                            'Fait pour le cas où l'utilisateur avait une access denied
                            AddDummySheetAndHideAllOtherSheets(WBook)
                        End Try
                    End If

                Else
                    ' Generated sheets are matched by the tags in IV2, IV3 and IV4, and LIST BOX
                    ' sheets also by IV5 and IV6, so a sheet renamed in the report still finds its
                    ' source. The first matching source sheet wins.
                    Dim Entity As String = WBook.Worksheets(shName).Cells("IV2").Text
                    Dim SubEntity As String = WBook.Worksheets(shName).Cells("IV3").Text
                    Dim FieldID As String = WBook.Worksheets(shName).Cells("IV4").Text
                    Dim FieldID2 As String = WBook.Worksheets(shName).Cells("IV5").Text
                    Dim FieldID3 As String = WBook.Worksheets(shName).Cells("IV6").Text
                    Dim FieldFound As Boolean = False
                    Dim RefWks As IWorksheet = Nothing
                    For Each WksRef As IWorksheet In OverheadWorkbookOrCopy.Worksheets
                        RefWks = WksRef
                        If RefWks.Cells("IV2").Text = Entity AndAlso RefWks.Cells("IV3").Text = SubEntity AndAlso RefWks.Cells("IV4").Text = FieldID Then
                            If Entity <> "LIST BOX" OrElse (RefWks.Cells("IV5").Text = FieldID2 AndAlso RefWks.Cells("IV6").Text = FieldID3) Then
                                Dim UsedRange As String = RefWks.UsedRange.Address
                                RefWks.Cells.Copy(WBook.Worksheets(shName).Cells)
                                RefWks.UsedRange.Copy(WBook.Worksheets(shName).Cells(UsedRange), PasteType.Values)
                                WBook.Worksheets(shName).Cells.Locked = True
                                ' On MATERIAL, WORKFORCE, TIMEFRAMEM and TIMEFRAMEW sheets, cell
                                ' IJ1 is unlocked again after the sheet-wide lock.
                                If Entity = "MATERIAL" OrElse Entity = "WORKFORCE" OrElse Entity = "TIMEFRAMEM" OrElse Entity = "TIMEFRAMEW" Then WBook.Worksheets(shName).Cells("IJ1").Locked = False
                                WBook.Worksheets(shName).Outline.SummaryRow = RefWks.Outline.SummaryRow
                                WBook.Worksheets(shName).Outline.SummaryColumn = RefWks.Outline.SummaryColumn
                                ' Maps the source sheet name to the report sheet name; the name
                                ' and page-setup passes below translate references through this
                                ' map. Dictionary.Add throws if two report sheets map from the
                                ' same source sheet.
                                NamesMapping.Add(RefWks.Name, shName)
                                WriteNaToHiddenRowsAndColumns(WBook.Worksheets(shName))
                                FieldFound = True
                                Exit For
                            End If
                        End If
                    Next
                    ' RefWks is only read after a match, because OrElse stops at FieldFound =
                    ' False; after a match it is the matched source sheet.
                    If FieldFound = False OrElse (estimate.UserProfile.Admin = False AndAlso RefWks.Visible <> SheetVisibility.Visible) Then
                        ' Writing =NA() over the used range also overwrites the IV2 to IV6 tags,
                        ' so they are written back to let later loads match the sheet again.
                        If estimate.SecurityOptions.GetFlag(clSecurityOptions.FL.ImportantDataVisible) Then
                            WBook.Worksheets(shName).UsedRange.Cells.Formula = "=NA()"
                            WBook.Worksheets(shName).Cells("IV2").Value = Entity
                            WBook.Worksheets(shName).Cells("IV3").Value = SubEntity
                            WBook.Worksheets(shName).Cells("IV4").Value = FieldID
                            WBook.Worksheets(shName).Cells("IV5").Value = FieldID2
                            WBook.Worksheets(shName).Cells("IV6").Value = FieldID3
                        End If
                        Try
                            WBook.Worksheets(shName).Visible = SheetVisibility.VeryHidden
                        Catch ex As Exception
                            'Fait pour le cas où l'utilisateur avait une access denied
                            AddDummySheetAndHideAllOtherSheets(WBook)
                        End Try
                    End If

                End If
                WBook.Worksheets(shName).Protect(SheetProtectionPwd)
            End If
        Next

        ' Copies defined names from the overhead workbook into the report, rewriting the sheet
        ' part of each reference through NamesMapping. Only visible names that refer to a range on
        ' a mapped sheet are copied.
        For Each Nm As IName In OverheadWorkbookOrCopy.Names
            If Nm.Visible AndAlso Nm.RefersToRange IsNot Nothing Then
                Dim wks As IWorksheet = Nm.RefersToRange.Worksheet
                If NamesMapping.ContainsKey(wks.Name) Then
                    Dim R As String = Nm.RefersTo
                    ' A reference already in quoted form has its escaped sheet name replaced by
                    ' the escaped new name; an unquoted one gains quotes. With Material mapped to
                    ' "Mat 2", =Material!$A$1 becomes ='Mat 2'!$A$1. With Mat's mapped to X,
                    ' ='Mat''s'!$B$2 becomes ='X'!$B$2.
                    If (R.StartsWith("='")) Then
                        R = R.Replace(wks.Name.Replace("'", "''"), NamesMapping(wks.Name).Replace("'", "''"))
                    Else
                        R = R.Replace(wks.Name, "'" & NamesMapping(wks.Name).Replace("'", "''") & "'")
                    End If
                    ' A name such as Sheet1!Total is sheet-scoped: the part before '!', quotes
                    ' trimmed, is the source sheet, and the name is added to the mapped report
                    ' sheet. Scopes with no mapping are skipped; names without '!' are added at
                    ' workbook level.
                    If Nm.Name.Contains("!") Then
                        Dim Worksheet As String = Nm.Name.Substring(0, Nm.Name.IndexOf("!")).Trim("'"c)
                        Dim Named As String = Nm.Name.Substring(Nm.Name.IndexOf("!") + 1)
                        If NamesMapping.ContainsKey(Worksheet) Then
                            WBook.Worksheets(NamesMapping(Worksheet)).Names.Add(Named, R)

                        End If
                    Else
                        WBook.Names.Add(Nm.Name, R)
                    End If

                End If
            End If

        Next

        'Il faut copier les variables dans le PageSetup
        For Each shName As String In NamesMapping.Keys
            ' Print area and print titles are copied from each source sheet to its mapped report
            ' sheet.
            Dim OldSheet As IWorksheet = OverheadWorkbookOrCopy.Worksheets(shName)
            Dim NewSheet As IWorksheet = WBook.Worksheets(NamesMapping(shName))
            NewSheet.PageSetup.PrintArea = OldSheet.PageSetup.PrintArea
            NewSheet.PageSetup.PrintTitleColumns = OldSheet.PageSetup.PrintTitleColumns
            NewSheet.PageSetup.PrintTitleRows = OldSheet.PageSetup.PrintTitleRows
        Next

        'LorsaTro 8.3
        EstimateCalculation.RefreshAllCashCurves(WBook, 0)

        'newgraphic 7.4
        If clShowHide Is Nothing Then clShowHide = New clShowHide(clShowHide.EWhichSheet.Report, wbView, estimate, Nothing, Nothing, Nothing, AddressOf GetNotAllowedSheets)
        ' Show/hide of user columns follows edit mode; multi-report instances without a form
        ' always take the read-only branch.
        If frmEstimate IsNot Nothing AndAlso frmEstimate.EditEnabled Then
            clShowHide.ShowHideInUserColumns1(True, True, Nothing)
        Else
            clShowHide.ShowHideInUserColumns1(False, False, Nothing)
        End If
        wbView.EndUpdate()

    End Sub

    ''' <summary>
    ''' Creates the report's view with explorers, the designer and built-in edit commands disabled,
    ''' background calculation off, and format painting enabled through a view behavior.
    ''' </summary>
    Private Sub NewWbView()
        wbView = New MyWorkbookView()
        wbView.BackgroundCalculation = False
        wbView.AllowChartExplorer = False
        wbView.AllowEditCommands = False
        wbView.AllowRangeExplorer = False
        wbView.AllowShapeExplorer = False
        wbView.AllowWorkbookDesigner = False
        wbView.AllowWorkbookExplorer = False
        wbView.ExtraColor = Drawing.Color.LightSteelBlue
        If frmEstimate IsNot Nothing Then wbView.FormulaBar = frmEstimate.FormulaBar2
        wbView.ContextMenuStrip = Nothing
        Dim b As New MyWorkbookView.ViewBehavior()
        b.AllowFormatPainting = True
        wbView.SetBehavior(b)

    End Sub

    ''' <summary>
    ''' Builds a report straight from the computed overhead workbook with empty settings. The
    ''' workbook is copied through Excel8 bytes into a new workbook set, so the changes made by
    ''' AdaptOverheadworkbook leave the workbook returned by CalculateFirst unchanged.
    ''' </summary>
    Private Sub CreateDefaultTemplate()
        OverheadSettings = New clReportSettingsOverhead
        ReportSettings = New clReportSettings(frmEstimate, Me, clReportSettings.ReportTypes.Overhead, "", False)
        ReportSettings.LoadDropdowns()

        'Initialiser les propriétés dans OverheadSettings
        OverheadWorkbookOrCopy = CalculateFirst()


        Dim bytes() As Byte = OverheadWorkbookOrCopy.SaveToMemory(FileFormat.Excel8)
        Dim WBSet As IWorkbookSet = Factory.GetWorkbookSet(System.Windows.Forms.Application.CurrentCulture)
        Dim WBook = WBSet.Workbooks.OpenFromMemory(bytes)
        AdaptOverheadworkbook(WBook)

        If wbView Is Nothing Then
            NewWbView()
        End If

        Try
            wbView.EndUpdate()
        Catch ex As Exception
        End Try

        wbView.ActiveWorkbookSet = WBSet
        wbView.BackgroundCalculation = False
        ' Clears any display reference left from a previous template before the new set's
        ' functions are added and calculated.
        wbView.DisplayReference = ""

        Try
            wbView.ActiveWorkbookSet.Add(New QDAPI.MultiLang(estimate.MyAPI))
            wbView.ActiveWorkbookSet.Add(New QDAPI.Num2Words(estimate.MyAPI))
            wbView.ActiveWorkbookSet.Add(New QDAPI.GetVariableFromProgress(estimate))
            wbView.ActiveWorkbookSet.Add(New QDAPI.GetVariableFromVersion(estimate))
            wbView.ActiveWorkbookSet.Add(New QDAPI.GetVersionID(estimate))

            wbView.ActiveWorkbookSet.CalculateFullRebuild()
        Catch ex As Exception
            'on ne traite pas d'erreur
        End Try

    End Sub

    ''' <summary>
    ''' Turns the copied overhead workbook into a static default template. Each sheet is reduced to
    ''' values, non-visible sheets are deleted, and each remaining visible sheet except a dummy
    ''' sheet at index 0 becomes native with an identity name mapping. HiddenSheets is therefore
    ''' empty for a default template.
    ''' </summary>
    Private Sub AdaptOverheadworkbook(wbook As IWorkbook)

        For Each wks As IWorksheet In wbook.Worksheets
            wks.Unprotect(SheetProtectionPwd)
            ' Pasting the used range as values onto itself replaces formulas with their results;
            ' the sheet is unprotected around the paste.
            wks.UsedRange.Copy(wks.UsedRange, PasteType.Values)
            wks.Protect(SheetProtectionPwd)
        Next

        For Each wks As IWorksheet In wbook.Worksheets
            If wks.Visible <> SheetVisibility.Visible Then
                wks.Unprotect(SheetProtectionPwd)
                wks.Delete()
            End If
        Next

        NamesMapping.Clear()
        NativeSheets.Clear()
        HiddenSheets.Clear()
        For Each wks As IWorksheet In wbook.Worksheets
            If wks.Index = 0 AndAlso wks.Name = CommonResources.DummySheet Then
            Else
                If wks.Visible = SheetVisibility.Visible Then
                    NativeSheets.Add(wks.Name)
                    NamesMapping.Add(wks.Name, wks.Name)
                End If
            End If
        Next

        OverheadSettings.NativeSheets = NativeSheets.ToArray
        OverheadSettings.HiddenSheets = HiddenSheets.ToArray

    End Sub

    ''' <summary>
    ''' Guards AdaptDisplayReference against re-entry and makes RangeChanged return early while it
    ''' runs, so the row and column hiding done there starts no show/hide work.
    ''' </summary>
    Private AdaptDispRefBusy As Boolean = False
    ''' <summary>
    ''' Adapte et cache les colonnes et les lignes du classeur, Pour le rapport Overhead (Custom column)
    ''' </summary>
    Friend Overrides Sub AdaptDisplayReference()

        'FIX 3762
        If AdaptDispRefBusy = False Then
            Try
                AdaptDispRefBusy = True

                ' Each visible sheet is handled by its IV2 tag. Sheets protected on entry are
                ' unprotected for the changes and protected again afterwards, and display
                ' references are collected into DispReference, joined by ListSeparator.
                wbView.DisplayReference = ""
                Dim DispReference As Object = ""

                Dim maxrows As Integer = wbView.ActiveWorkbookSet.MaxRows
                Dim maxcolumns As Integer = wbView.ActiveWorkbookSet.MaxColumns

                For Each wks As IWorksheet In wbView.ActiveWorkbook.Worksheets
                    If wks.Visible = SheetVisibility.Visible Then
                        Dim EntityProtected As Boolean = False
                        If wks.ProtectContents Then
                            EntityProtected = True
                            wks.Unprotect(SheetProtectionPwd)
                        End If
                        Select Case wks.Cells("IV2").Text
                            ' SUMMARY keeps columns A to Q and rows 1 to 39: columns from R on and
                            ' rows from 40 on are hidden, and L to Q are explicitly shown again.
                            Case "SUMMARY"
                                wks.Cells(0, 17, 0, maxcolumns - 1).EntireColumn.Hidden = True
                                wks.Cells(39, 0, maxrows - 1, 0).EntireRow.Hidden = True
                                wks.Cells(0, 11, 0, 16).EntireColumn.Hidden = False

                                DispReference = DispReference & QDAPI.Common.ListSeparator & wks.Name & "!A1:Q38"
                            Case "CURRENCIES", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "FAMILIES", "PLANNER", "MANUFACTURERS", "SUPPLIERS", "USER DEFINED FIELDS", "CUSTOM COLUMNS", "LIST BOX", "WBS"
                                ' Grid sheets are cut to the estimate's last row and column, which
                                ' also become the print area. A last column of 5 and last row of
                                ' 20 give print area R1C1:R21C6, with columns from G and rows from
                                ' 22 hidden. When either value is 0, the sheet is left as it is.
                                Dim maxcol As Integer = estimate.GetLastColumn(wks)
                                Dim MaxR As Integer = estimate.GetLastRow(wks)
                                If maxcol > 0 AndAlso MaxR > 0 Then
                                    DispReference = DispReference & QDAPI.Common.ListSeparator & wks.Range(0, 0, MaxR, maxcol).GetAddress(True, True, referenceStyle:=ReferenceStyle.R1C1)

                                    wks.PageSetup.PrintArea = wks.Range(0, 0, MaxR, maxcol).GetAddress(True, True, referenceStyle:=ReferenceStyle.R1C1)

                                    wks.Cells(0, maxcol + 1, 0, maxcolumns - 1).EntireColumn.Hidden = True
                                    wks.Cells(MaxR + 1, 0, maxrows - 1, 0).EntireRow.Hidden = True
                                End If
                            Case "CASHDATA"
                                ' Trouver le nombre de colonnes
                                Dim footercol As Integer = CInt(wks.Cells(1, 8).Value)
                                ' The column count comes from I2, or from B2 when I2 yields 0 (an
                                ' empty cell converts to 0). The print area covers the used rows
                                ' up to that column, later columns are hidden, and rows are not
                                ' hidden.
                                If footercol = 0 Then footercol = CInt(wks.Cells(1, 1).Value)

                                DispReference = DispReference & QDAPI.Common.ListSeparator & wks.Cells(0, 0, wks.UsedRange.RowCount - 1, footercol).GetAddress(True, True, referenceStyle:=ReferenceStyle.R1C1)
                                wks.PageSetup.PrintArea = wks.Cells(0, 0, wks.UsedRange.RowCount - 1, footercol).GetAddress(True, True, referenceStyle:=ReferenceStyle.R1C1)
                                wks.Cells(0, footercol + 1, 0, maxcolumns - 1).EntireColumn.Hidden = True

                            Case Else
                                ' Other sheets use the sheet-level name QDV_System_VisibleArea,
                                ' but only outside edit mode. Rows above, columns left of, and
                                ' rows and columns past the area are hidden, with the far edge
                                ' capped to the xls grid of 65536 rows and 256 columns. An area
                                ' B3:D10 hides rows 1 to 2, column A, rows from 11 and columns
                                ' from E.
                                Dim PArea As IName = wks.Names("QDV_System_VisibleArea")
                                'il se peut que la plaque PDF soit visible
                                If PArea IsNot Nothing AndAlso PArea.RefersToRange IsNot Nothing AndAlso frmEstimate.EditEnabled = False Then
                                    DispReference = DispReference & QDAPI.Common.ListSeparator & PArea.RefersTo.TrimStart("="c)
                                    If PArea.RefersToRange.Row > 0 Then
                                        wks.Cells(0, 0, PArea.RefersToRange.Row - 1, 0).EntireRow.Hidden = True
                                    End If
                                    If PArea.RefersToRange.Column > 0 Then
                                        wks.Cells(0, 0, 0, PArea.RefersToRange.Column - 1).EntireColumn.Hidden = True
                                    End If
                                    Dim Drow As Integer = PArea.RefersToRange.Row + PArea.RefersToRange.RowCount - 1
                                    Dim DCol As Integer = PArea.RefersToRange.Column + PArea.RefersToRange.ColumnCount - 1
                                    If Drow > 65535 Then Drow = 65535
                                    If DCol > 255 Then DCol = 255
                                    If Drow < maxrows - 1 Then wks.Cells(Drow + 1, 0, maxrows - 1, 0).EntireRow.Hidden = True
                                    If DCol < maxcolumns - 1 Then wks.Cells(0, DCol + 1, 0, maxcolumns - 1).EntireColumn.Hidden = True
                                Else
                                    ' Without that name, or in edit mode, everything beyond the
                                    ' xls-sized grid is hidden, from row 65537 and column 257 on.
                                    wks.Cells(65536, 0, maxrows - 1, 0).EntireRow.Hidden = True
                                    wks.Cells(0, 256, 0, maxcolumns - 1).EntireColumn.Hidden = True
                                    DispReference = DispReference & QDAPI.Common.ListSeparator & wks.Cells(0, 0, maxrows - 1, maxcolumns - 1).GetAddress(True, True, referenceStyle:=ReferenceStyle.R1C1)
                                End If

                        End Select
                        If EntityProtected Then wks.Protect(SheetProtectionPwd)
                    End If
                Next

                DispReference = DispReference.TrimStart(QDAPI.Common.ListSeparator)
            Catch ex As Exception
                ' Errors are reported through MyError, and Finally clears the busy flag so later
                ' calls are not blocked.
                MyError(ex, True)
            Finally
                AdaptDispRefBusy = False
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Only non-native sheets are passed to the main form as the current print object, prefixed
    ''' with the Reportsheet resource and followed by a closing quote.
    ''' </summary>
    Friend Overrides Sub SelectCurrentPrintObject()
        If OverheadSettings IsNot Nothing AndAlso OverheadSettings.NativeSheets IsNot Nothing Then
            If Not OverheadSettings.NativeSheets.Contains(wbView.ActiveWorksheet.Name) Then
                If MainForm IsNot Nothing Then MainForm.SelectCurrentPrintObject(CommonResources.Reportsheet & wbView.ActiveWorksheet.Name & "'")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Format painter: after a painter cell click, a format-only PasteSpecial is applied to the new
    ''' selection and the ribbon is refreshed again.
    ''' </summary>
    Friend Overrides Sub RangeSelectionChanged()
        AdaptRibbon()
        If Elegant.Ui.MainForm.FormatPainterCellClicked Then Elegant.Ui.MainForm.FormatPainterActive = False

        If CBool(Elegant.Ui.ApplicationCommands.FormatPainter.Data) AndAlso Elegant.Ui.MainForm.FormatPainterCellClicked Then
            MyGuiConnector.PasteSpecial(wbView.RangeSelection, PasteType.Formats, PasteOperation.None, False, False)
            AdaptRibbon()
        End If
    End Sub

    Friend Overrides Sub RangeChanged(range As IRange)
        ' Ignored during loading and while AdaptDisplayReference is hiding rows and columns;
        ' otherwise it refreshes user-column show/hide for the current mode.
        If Initialized = False OrElse AdaptDispRefBusy Then Exit Sub

        If clShowHide Is Nothing Then clShowHide = New clShowHide(clShowHide.EWhichSheet.Report, wbView, estimate, Nothing, Nothing, Nothing, AddressOf GetNotAllowedSheets)
        If frmEstimate IsNot Nothing AndAlso frmEstimate.EditEnabled Then
            clShowHide.ShowHideInUserColumns1(True, True, Nothing)
        Else
            clShowHide.ShowHideInUserColumns1(False, False, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' On retire toutes les feuilles cachées et aussi celles qui ne sont pas dans la liste, on Cache la feuille "hidden" (non native)
    ''' </summary>
    Friend Overrides Function GetExportWorkbook(Full As Boolean, WithFormulas As Boolean, ByRef UseXLS As Boolean) As IWorkbook

        ' Builds a detached export copy of the current report, and UseXLS is always set True.
        ' WithFormulas forces a full export, so GetWorkbookWithFormulas (Full False, WithFormulas
        ' True) keeps hidden rows and columns.
        UseXLS = True

        If WithFormulas Then Full = True

        ' The export set adds SpreadCashOnRow, ConsolidateCashFlow and GetDataFromMinute on top of
        ' the view's functions before the copy is opened and fully calculated.
        Dim WbSet As IWorkbookSet = Factory.GetWorkbookSet(System.Windows.Forms.Application.CurrentCulture)
        WbSet.Add(New QDAPI.MultiLang(estimate.MyAPI))
        WbSet.Add(New QDAPI.Num2Words(estimate.MyAPI))
        WbSet.Add(New QDAPI.SpreadCashOnRow(estimate))
        WbSet.Add(QDAPI.ConsolidateCashFlow.ConsolidateCashFlowSingleton)
        WbSet.Add(New QDAPI.GetDataFromMinute(estimate, True))
        WbSet.Add(New QDAPI.GetVariableFromProgress(estimate))
        WbSet.Add(New QDAPI.GetVariableFromVersion(estimate))

        Dim bytes() As Byte = wbView.ActiveWorkbook.SaveToMemory(FileFormat.Excel8)
        Dim newWBook As IWorkbook = WbSet.Workbooks.OpenFromMemory(bytes)

        WbSet.CalculateFull()

        newWBook.WindowInfo.DisplayHorizontalScrollBar = True
        newWBook.WindowInfo.DisplayVerticalScrollBar = True
        For Each wks As IWorksheet In newWBook.Worksheets

            ' Sheets are unprotected so values, rows and columns can be changed; headings are
            ' shown only when the form is in edit mode.
            If wks.ProtectContents Then wks.Unprotect(SheetProtectionPwd)

            wks.WindowInfo.DisplayHeadings = (frmEstimate IsNot Nothing AndAlso frmEstimate.EditEnabled)

            'newgraphic 141
            If WithFormulas = False Then
                ' A values-only export replaces each sheet's formulas with their calculated
                ' results.
                wks.UsedRange.Copy(wks.UsedRange, PasteType.Values)
            End If

            If Full = False Then

                'newgraphic 139
                MelneRia.Utility.RemoveHiddenRows(wks)
                MelneRia.Utility.RemoveHiddenColumns(wks)
                Dim MaxColumn As Integer = wks.UsedRange.Column + wks.UsedRange.ColumnCount - 1
                Dim MaxRow As Integer = wks.UsedRange.Row + wks.UsedRange.RowCount - 1

                For Each Shpe As IShape In wks.Shapes
                    If Shpe.BottomRightCell IsNot Nothing Then
                        If Shpe.BottomRightCell.Column > MaxColumn Then MaxColumn = Shpe.BottomRightCell.Column
                        If Shpe.BottomRightCell.Row > MaxRow Then MaxRow = Shpe.BottomRightCell.Row
                    End If
                Next

                wks.Cells(0, MaxColumn + 1, 0, wks.WorkbookSet.MaxColumns - 1).EntireColumn.Hidden = True
                wks.Cells(MaxRow + 1, 0, wks.WorkbookSet.MaxRows - 1, 0).EntireRow.Hidden = True
                ' Resets selection, freeze panes and scroll position so the exported sheet opens
                ' at A1.
                wks.Cells("A1").Select()
                wks.WindowInfo.FreezePanes = False
                wks.WindowInfo.ScrollRow = 0
                wks.WindowInfo.ScrollColumn = 0
                wks.Cells("A1").Select()
            End If

            ' Cells whose font color equals their fill color have their content cleared, so text
            ' that cannot be seen on screen is not exported.
            For Each cell As IRange In wks.UsedRange.Cells
                If cell.Interior.Color = cell.Font.Color Then cell.ClearContents()
            Next

        Next

        Return newWBook
    End Function

    Friend Overrides Sub Zoom(RealFactor As Integer)
        ' Without a form the zoom is ignored; otherwise it is applied to the active sheet and the
        ' form's slider is set to match.
        If frmEstimate Is Nothing Then Exit Sub
        If wbView.ActiveWorksheet Is Nothing Then Exit Sub
        wbView.ActiveWorksheetWindowInfo.Zoom = RealFactor

        frmEstimate.SetSliderValue(RealFactor, True)

    End Sub

    ''' <summary>
    ''' Fabrique le WorkbookSet en calculant les cashflow et forecats
    ''' </summary>
    Private Function CalculateFirst() As IWorkbook

        ' Returns the estimate's overhead workbook after bringing it up to date, or a copy of it
        ' when sheet show/hide fails.
        Dim wbook = estimate.GetOverheadWorkbook

        'newreport3 prb cash
        If estimate.ProgressStatement = 0 Then
            ' Recalculation runs only when ProgressStatement is 0. MustRepaintReport is cleared
            ' before and after so the computation does not repaint the report being built.
            estimate.MustRepaintReport = False 'Eviter le RepaintEstimate car on y est déjà.
            If frmEstimate IsNot Nothing Then
                frmEstimate.ComputeAll(False, False, True, Nothing)
            Else
                Dim EstCalc As New EstimateCalculation(estimate, Nothing, Nothing, Nothing, Nothing)
                EstCalc.ComputeAll(False, False, "", 0, Nothing)
            End If
            ' Cash is refreshed separately only when the estimate flags it.
            If estimate.MustRefreshCash Then
                Dim EstCalc As New EstimateCalculation(estimate, Nothing, Nothing, Nothing, Nothing)
                EstCalc.RefreshCash()
            End If
            estimate.ComputeTasksForReports(False)
            estimate.MustRepaintReport = False 'Idem, inutile
        End If

        ' Localization and mnemonic-based names are applied before HideShowSheetsAndColumns is
        ' tried.
        OverheadUtilities.Localize(estimate, wbook)
        OverheadUtilities.AdaptNamesAccordingToMnemonics(estimate)
        ' When show/hide returns False, the workbook is copied through Excel8 bytes into a new set
        ' and reduced to a dummy sheet, so the estimate's own workbook keeps its sheets visible.
        If OverheadUtilities.HideShowSheetsAndColumns(estimate) = False Then

            Dim bytes() As Byte = wbook.SaveToMemory(FileFormat.Excel8)
            Dim WbSet As IWorkbookSet = Factory.GetWorkbookSet(System.Windows.Forms.Application.CurrentCulture)
            wbook = WbSet.Workbooks.OpenFromMemory(bytes)
            AddDummySheetAndHideAllOtherSheets(wbook)
        End If


        Return wbook
    End Function

    ''' <summary>
    ''' Inserts a sheet at position 0 and very-hides every other visible sheet, leaving the new
    ''' sheet as the only visible one. If naming it throws, for example because a sheet of that name
    ''' exists, the error is ignored and the sheet keeps its default name. LoadTemplate removes a
    ''' saved dummy sheet, and AdaptOverheadworkbook skips one at index 0.
    ''' </summary>
    Private Sub AddDummySheetAndHideAllOtherSheets(Workbook As IWorkbook)
        Dim Wks As IWorksheet = Workbook.Worksheets.AddBefore(Workbook.Worksheets(0))
        'Warning ici si screen management est absent cela crash avec adjustment, a surveiller
        Try
            Wks.Name = CommonResources.DummySheet
        Catch ex As Exception

        End Try
        For Each Wks2 As IWorksheet In Workbook.Worksheets
            If Wks2.Visible = SheetVisibility.Visible AndAlso Wks2 IsNot Wks Then
                Wks2.Visible = SheetVisibility.VeryHidden
            End If
        Next
    End Sub

    Protected Overrides Function GetWorkbookWithFormulas(ByRef UseXls As Boolean) As IWorkbook
        ' WithFormulas True forces Full inside GetExportWorkbook, so hidden rows and columns are
        ' kept.
        Return GetExportWorkbook(False, True, UseXls)
    End Function

    Friend Overrides Sub ExportToPDF()
        Try
            ' The waiting bar's range of 10000 is the scale for the progress values from 100 to
            ' 9500 reported by ExportToPDFProcess; Finally stops it even when the export fails.
            clGuiWrapper.MainWaitingBar.StartProcess(CommonResources.BuildingPDFFile, 10000, False, False)

            ExportToPDFProcess()

        Finally
            clGuiWrapper.MainWaitingBar.StopAllProcesses()
        End Try
    End Sub

    Friend Overrides Sub PrintPreview()
        Dim newForm As New frmPrintPreviewOvh(Me)
        newForm.ShowDialog()
        newForm.Dispose()
    End Sub

    Friend Overrides Sub Print(Optional CurrentPage As Integer = -1)
        Dim ForThisPage As Boolean = True
        ' A value of -1 means the whole report rather than a single page.
        If CurrentPage = -1 Then ForThisPage = False
        Dim PrintDialog = New frmPrintSettings(frmEstimate, CurrentPage, ForThisPage, False)
        If PrintDialog.ShowDialog() = DialogResult.OK Then
            MultiReport.SetPageSetup(False)
            Dim Copies As Integer = PrintDialog.Copies
            Dim P As New Elegant.Ui.MainForm.PrintObject
            P.WorkSheet = wbView.ActiveWorksheet
            Dim doc As PrintDocument = frmEstimate.MainForm.CreatePrintDocument(P)
            ' Printer settings cached on the form are reused when the same printer is picked; a
            ' different printer gets new settings, which are then cached for the next print.
            If frmEstimate.CurrentPrinterSettings IsNot Nothing AndAlso frmEstimate.CurrentPrinterSettings.PrinterName = PrintDialog.PrinterName Then
                doc.PrinterSettings = frmEstimate.CurrentPrinterSettings
            Else
                doc.PrinterSettings.PrinterName = PrintDialog.PrinterName
                frmEstimate.CurrentPrinterSettings = doc.PrinterSettings
            End If
            doc.PrinterSettings.Copies = CShort(Copies)
            PrintDialog.Dispose()
            ' StandardPrintController prints without the default status dialog; the waiting bar is
            ' shown instead.
            doc.PrintController = New StandardPrintController
            Try
                clGuiWrapper.MainWaitingBar.StartProcess(CommonResources.PreparingPrintDocumentPleseWait, 100, True, False)
                doc.Print()
            Finally
                clGuiWrapper.MainWaitingBar.StopAllProcesses()
            End Try

        Else
            PrintDialog.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Exports the active sheet to PDF. A full, values-only copy is saved as a temporary xlsx,
    ''' loaded with GemBox and rendered once per print-area range; the parts are merged into one
    ''' file that is then opened. Any exception ends in an informational message.
    ''' </summary>
    Friend Sub ExportToPDFProcess()
        Try

            clGuiWrapper.MainWaitingBar.UpdateProgress(CommonResources.BuildingPDFFile, 100)
            Dim Wbook As IWorkbook = GetExportWorkbook(True, False, False)
            If Wbook Is Nothing Then Exit Sub

            ' A fixed folder under the temp path is emptied or created; if it cannot be emptied,
            ' the export stops after a message.
            Dim OutputDirectory As String = Path.GetTempPath() & "PDFMergerForQDV"
            Dim tempxlsxFilename As String = estimate.MyAPI.GetQdvTempFileName(".xlsx", "QDVtemp_", False)

            If Directory.Exists(OutputDirectory) Then
                Dim sError = ""
                LorsaTro.Common.CommonUtility.DeleteNonEmptyDirectory(OutputDirectory, True, "*.*", sError)
                If sError <> "" Then
                    MsgBox(CommonResources.CannotClearTempDir & " " &
                              OutputDirectory & vbCrLf & vbCrLf & sError,
                              MsgBoxStyle.Critical, "")
                    Exit Sub
                End If
            Else
                Directory.CreateDirectory(OutputDirectory)
            End If

            Dim pdfFinalFilename = estimate.MyAPI.GetQdvTempFileName(".pdf", "QDVtemp_", False)

            clGuiWrapper.MainWaitingBar.UpdateProgress(CommonResources.TransferingData & ".", 500)
            For Each Wks As IWorksheet In Wbook.Worksheets
                ' Page breaks on used rows are cleared, and shapes other than pictures are
                ' removed, before the xlsx is written.
                Wks.Unprotect("")
                For Ctr As Integer = 0 To Wks.UsedRange.RowCount - 1
                    Wks.Range(Ctr, 0).EntireRow.PageBreak = PageBreak.None
                Next
                RemoveShapesButPics(Wks)
            Next
            clGuiWrapper.MainWaitingBar.UpdateProgress(CommonResources.TransferingData & "..", 800)
            Wbook.SaveAs(tempxlsxFilename, FileFormat.OpenXMLWorkbook)
            GemBox.Spreadsheet.SpreadsheetInfo.SetLicense("YOUR-GEMBOX-SPREADSHEET-LICENSE-KEY")

            clGuiWrapper.MainWaitingBar.UpdateProgress(CommonResources.TransferingData & "...", 1100)

            clGuiWrapper.MainWaitingBar.UpdateProgress(CommonResources.StartPagingProcess, 2000)
            Dim EstFilename = estimate.FullPathOnDisk
            ' Keeps only the file name after the last backslash for the headers and footers.
            EstFilename = EstFilename.Substring(EstFilename.LastIndexOf("\") + 1)
            Dim Version As String = estimate.GetCurrentScenarioName
            Dim Ef As GemBox.Spreadsheet.ExcelFile = GemBox.Spreadsheet.ExcelFile.Load(tempxlsxFilename)
            Dim PdfList As New List(Of Byte())
            For Each Ws As GemBox.Spreadsheet.ExcelWorksheet In Ef.Worksheets
                ' Only the sheet that is active in the export workbook is rendered, and
                ' StoreHeadersAndFootersToReportSettings is called with it before headers and
                ' footers are set.
                If Ws.Name = Wbook.ActiveWorksheet.Name Then
                    StoreHeadersAndFootersToReportSettings(Ws)
                    Dim printScope As String = Wbook.ActiveWorksheet.PageSetup.PrintArea
                    If printScope <> "" Then
                        ' A print area such as "$A$1:$F$40,$H$1:$K$20", with ',' as list
                        ' separator, yields two PDFs, and SetHeaderAndFooter receives 1 and 2 with
                        ' a count of 2. Each range has '$' removed and is split on ':', and a
                        ' single cell such as "B2" becomes a one-cell range.
                        Dim printScopeArray() As String = printScope.Split(QDAPI.Common.ListSeparator)
                        Dim ExcelPagingRange As GemBox.Spreadsheet.CellRange = Nothing
                        For x As Integer = 0 To printScopeArray.Count - 1
                            Dim printScopeRange As String = printScopeArray(x)
                            If printScopeArray.Count > 1 Then
                                SetHeaderAndFooter(Ws, x + 1, printScopeArray.Count, EstFilename, Version)
                            Else
                                SetHeaderAndFooterFileNameOnly(Ws, EstFilename, Version)
                            End If
                            Dim SplitString = printScopeRange.Replace("$", "").Split(":"c)
                            If SplitString.Count = 2 Then
                                ExcelPagingRange = Ws.Cells.GetSubrange(SplitString(0), SplitString(1))
                            Else
                                ExcelPagingRange = Ws.Cells.GetSubrange(SplitString(0), SplitString(0))
                            End If

                            Ws.NamedRanges.SetPrintArea(ExcelPagingRange)
                            ' Every part is written to the same Page1.pdf and read back at once,
                            ' so each pass overwrites the file only after its bytes are kept in
                            ' PdfList.
                            Ef.Save(OutputDirectory & "\Page1.pdf", GemBox.Spreadsheet.SaveOptions.PdfDefault)
                            PdfList.Add(File.ReadAllBytes(OutputDirectory & "\Page1.pdf"))
                        Next
                    Else
                        SetHeaderAndFooterFileNameOnly(Ws, EstFilename, Version)
                        Ef.Save(OutputDirectory & "\Page1.pdf", GemBox.Spreadsheet.SaveOptions.PdfDefault)
                        PdfList.Add(File.ReadAllBytes(OutputDirectory & "\Page1.pdf"))
                    End If
                End If
            Next

            clGuiWrapper.MainWaitingBar.UpdateProgress(CommonResources.MergingAllPages, 8700)
            ' Parts are merged in list order into the final temp PDF, which is opened through the
            ' shell before the temp folder is removed.
            File.WriteAllBytes(pdfFinalFilename, SmartSoft.PdfLibrary.PdfMerger.MergeFiles(PdfList))
            clGuiWrapper.MainWaitingBar.UpdateProgress(CommonResources.PDFDocumentBuilt, 9500)
            Process.Start(pdfFinalFilename)
            If Directory.Exists(OutputDirectory) Then LorsaTro.Common.CommonUtility.DeleteNonEmptyDirectory(OutputDirectory, True, "*.*", Nothing)
        Catch ex As Exception
            MsgBox(CommonResources.NotPossibleToCreatePDFReport, MsgBoxStyle.Information, CommonResources.General_Warning)
        End Try
    End Sub

    Friend Sub SheetsFromOverhead()
        ' Shows the overhead sheets dialog modally and disposes it after it closes.
        Dim NewFrm As New frmOverheadSheets(Me)
        NewFrm.ShowDialog()
        NewFrm.Dispose()
    End Sub

    Friend Overrides Sub HandleMouseDownForOutlines(sender As Object, e As MouseEventArgs)
        ' clShowHide is created here too, since an outline click can arrive before a load or edit
        ' toggle has created it.
        If clShowHide Is Nothing Then clShowHide = New clShowHide(clShowHide.EWhichSheet.Report, wbView, estimate, Nothing, Nothing, Nothing, AddressOf GetNotAllowedSheets)
        clShowHide.HandleMouseDownForOutlines(sender, e)
    End Sub

    ''' <summary>
    ''' Passed to clShowHide as a delegate that reads the field on each call, so it also sees a list
    ''' replaced by LoadTemplate.
    ''' </summary>
    Private Function GetNotAllowedSheets() As List(Of String)
        Return NativeSheets
    End Function

    ''' <summary>
    ''' Removes a native sheet from both lists and drops the first mapping entry whose target is
    ''' that sheet. The loop exits right after Remove, because changing a Dictionary while
    ''' enumerating its keys makes the next step throw.
    ''' </summary>
    Friend Sub NativeSheetRemoved(Sheet As String)
        If NativeSheets.Contains(Sheet) Then NativeSheets.Remove(Sheet)
        If HiddenSheets.Contains(Sheet) Then HiddenSheets.Remove(Sheet)
        For Each Key As String In NamesMapping.Keys
            If NamesMapping(Key) = Sheet Then
                NamesMapping.Remove(Key)
                Exit For
            End If
        Next

    End Sub
End Class
End Namespace
