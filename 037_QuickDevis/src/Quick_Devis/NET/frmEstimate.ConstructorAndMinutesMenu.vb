' Builds the estimate form and routes its context-menu, scrollbar and column commands. The
' constructor sets the form's state fields and links the estimate back to the form. It then
' configures the workbook views, creates the per-sheet helper classes and the calculation engine,
' and starts the timers. SetReportAsActiveReport swaps which report's workbook view is hosted in
' Panel7, moving the form's event handlers and command subscriptions from the old report to the
' new one. Most menu handlers call WhereAmI and pass the action to the helper for the current
' sheet code; a code with no matching Case does nothing.
Imports Dispatcher 
Imports MelneRia
Imports Ixdaza.EditorConnector
Imports QDAPICalc = AlroNia
Imports QdvBrowser = QDVUserAPI
Imports SpreadSheet = SpreadsheetGear
Imports SpreadSheetForm= SpreadsheetGear.Windows.Forms
Imports QdAnalytics = QDVAnalytics.QdvAnalytics
Imports Ixdaza.UserApi

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QdvBrowser.IExecutionContextProvider

    ''' <summary>
    ''' Does nothing when the given report is already active, so calling it again never re-adds
    ''' handlers. Otherwise it detaches the outgoing report and its view, hosts the new view,
    ''' reattaches the same twelve view events, and refreshes the report-dependent UI.
    ''' </summary>
    Public Sub SetReportAsActiveReport(clreport As clReportsBase)
        If Me.clReports IsNot clreport Then
            ' On the first activation there is no previous report, so there are no command events
            ' to unsubscribe.
            If Me.clReports IsNot Nothing Then
                Me.clReports.UnSubscribeCommandEvents()
            End If
            ' The same handlers are attached again below to the new view. Removing them from the
            ' outgoing view first stops that view from still raising events into this form. Any
            ' event added to one list must also be added to the other.
            If wbViewReports IsNot Nothing Then
                RemoveHandler wbViewReports.CellEndEdit, AddressOf wbViewReports_CellEndEdit
                RemoveHandler wbViewReports.MyZoomChanged, AddressOf wbViewBoQ_ZoomChanged
                RemoveHandler wbViewReports.GotFocus, AddressOf wbViewBoQ_GotFocus
                RemoveHandler wbViewReports.RangeSelectionChanged, AddressOf WorkbookView1_RangeSelectionChanged
                RemoveHandler wbViewReports.ScrollPositionChanged, AddressOf WorkbookView1_ScrollPositionChanged
                RemoveHandler wbViewReports.ShowError, AddressOf WorkbookView1_ShowError
                RemoveHandler wbViewReports.RangeChanged, AddressOf WorkbookView1_RangeChanged
                RemoveHandler wbViewReports.MyDragDrop, AddressOf WorkbookView1_MyDragDrop
                RemoveHandler wbViewReports.MyEndEdit, AddressOf WorkbookView1_MyEndEdit
                RemoveHandler wbViewReports.ActiveTabChanged, AddressOf wbViewReports_ActiveTabChanged
                RemoveHandler wbViewReports.MouseDown, AddressOf wbViewReports_MouseDown
                RemoveHandler wbViewReports.Click, AddressOf wbView_Click
                ' Removes the outgoing view from Panel7 only if Panel7 is hosting it, so only the
                ' active report's view stays docked there.
                If Panel7.Controls.Contains(wbViewReports) Then
                    Panel7.Controls.Remove(wbViewReports)
                End If
            End If
            ' clreport must not be Nothing: it is dereferenced right away for its command events
            ' and its view.
            Me.clReports = clreport
            Me.clReports.SubscribeCommandEvents()
            ' The view belongs to the report object; the form only hosts it and points
            ' wbViewReports at it.
            wbViewReports = clreport.wbView
            Panel7.Controls.Add(wbViewReports)
            wbViewReports.Dock = DockStyle.Fill
            wbViewReports.Mainform = MainForm
            wbViewReports.SelectAndBringToFront()
            AdaptControlsToSelectedTab()
            AddHandler wbViewReports.CellEndEdit, AddressOf wbViewReports_CellEndEdit
            AddHandler wbViewReports.MyZoomChanged, AddressOf wbViewBoQ_ZoomChanged
            AddHandler wbViewReports.GotFocus, AddressOf wbViewBoQ_GotFocus
            AddHandler wbViewReports.RangeSelectionChanged, AddressOf WorkbookView1_RangeSelectionChanged
            AddHandler wbViewReports.ScrollPositionChanged, AddressOf WorkbookView1_ScrollPositionChanged
            AddHandler wbViewReports.ShowError, AddressOf WorkbookView1_ShowError
            AddHandler wbViewReports.RangeChanged, AddressOf WorkbookView1_RangeChanged
            AddHandler wbViewReports.MyDragDrop, AddressOf WorkbookView1_MyDragDrop
            AddHandler wbViewReports.MyEndEdit, AddressOf WorkbookView1_MyEndEdit
            AddHandler wbViewReports.ActiveTabChanged, AddressOf wbViewReports_ActiveTabChanged
            AddHandler wbViewReports.MouseDown, AddressOf wbViewReports_MouseDown
            AddHandler wbViewReports.Click, AddressOf wbView_Click
            ' These refreshes run only after the new view is hosted and wired, so the dropdowns,
            ' settings window, ribbon, selection state and zoom all read the new report.
            ' frmMultiSettings and clMultiReports may be Nothing and are then skipped.
            Me.clReports.ReportSettings.LoadDropdowns()
            If Me.frmMultiSettings IsNot Nothing Then
                Me.frmMultiSettings.SelectActiveReport()
            End If
            Me.clReports.AdaptRibbonDelayed()
            If Me.clMultiReports IsNot Nothing Then
                Me.clMultiReports.AdaptComboInRibbon()
            End If
            Me.clReports.RangeSelectionChanged()
            ' The zoom slider is synced only when the view has an active worksheet.
            If wbViewReports.ActiveWorksheet IsNot Nothing Then
                SetSliderValue(wbViewReports.ActiveWorksheet.WindowInfo.Zoom, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. Fields get their defaults first, then the estimate is linked to this
    ''' form and its events are wired. After InitializeComponent creates the controls, the views are
    ''' configured, the helper classes are created, and the calculation engine is built from them.
    ''' Initialized becomes True only at the end.
    ''' </summary>
    Public Sub New(MyAPI As QDAPI.Common, Mainform As Elegant.Ui.MainForm, Estimate As QDAPI.Estimate, UserProfile As QDAPI.UserProfile, EstimateHandler As clEstimateHandler)
        ExecuteHandlers = New Dictionary(Of Elegant.Ui.Command, Elegant.Ui.CommandExecutedEventHandler)()
        DataChangedHandlers = New Dictionary(Of Elegant.Ui.Command, Elegant.Ui.CommandDataEventHandler)()
        CurrentConnector = Nothing
        PreventUserEventsFromBeingFired = False
        MyDisposing = False
        FromTaskManagement = False
        WantedArticleInDatabaseView = ""
        ' Two entries, both "1:1".
        displayreference = New String() {"1:1", "1:1"}
        MoveTaskOnPaste = False
        MoveRowsOnPaste = False
        MovedTaskOrBranch = ""
        DefaultGlobalOptionValues = New SortedList(Of String, Double)()
        DefaultGlobalOptionText = New SortedList(Of String, String)()
        DragTreeBusy = False
        ProtectCounter = 0
        WorkbookViewEventBusy = False
        PlannerTab = TabRightPlanner
        WBSView = 1
        LastBoQIndex = "B"
        LastFocusedWbView = Nothing
        Initialized = False
        Loaded = False
        _EditEnabled = False
        DeselectedTree = False
        ReindexBusy = False
        MinutesSearch = Nothing
        GeneralSearch = Nothing
        FormulaEditor = Nothing
        Glossary = Nothing
        TreeView3Nodes = New Dictionary(Of String, TreeNode)()
        DoNotShowExpanded = False
        SaveCounter = 0
        _Sharing = Nothing
        _MacroOwner = Nothing
        frmEditWorkbookForWBSVariables = Nothing
        ' "001" padded on the right with '0' to 24 characters gives "001" followed by 21 zeros.
        NomenclaturesTask = "001".PadRight(24, "0"c)
        NomenclaturesText = My.Resources.Resources.FullEstimate
        NomenclaturesColor = QDAPI.ColorIdx.None
        CurrentSettings = New QDAPI.Common.CurrentSettings()
        Tabs = New Dictionary(Of String, Integer)()
        CurrentViewInBoQ = Nothing
        CurrentTechnicalDocumentID = ""
        Me.UserSettings = Nothing
        _DataSourceCallingReportFileName = ""
        _DataSourceFileName = ""
        _DataSourceCaller = DataSourceOrigin.None
        TreeviewActionsBusy = False
        DoNotHandleTreeView3and4Events = False
        SetSplitterBusy = False
        KeysDecimal = False
        SwitchViewBusy = False
        Treeview3FillingBusy = False
        Treeview4FillingBusy = False
        LineNrForTreeview4 = 0
        ShapeExplorerBusy = False
        Createlinkbusy = False
        UpdateSetsRow = 0
        SelectionBusy = False
        cancellationManager = New QdvBrowser.ExecutionCancellationManager()
        timerForQDVBrowserCalls = Nothing
        _gUIDToReachInPlannerAtOpeningTime = ""
        _globalVariableToReachAtOpeningTime = ""

        Me.MyAPI = MyAPI
        Me.EstimateHandler = EstimateHandler
        Me.MainForm = Mainform
        MatchingEstimate = Estimate
        ' Gives the estimate a back reference to this form.
        Estimate._InterfaceFrmEstimate = Me
        CurrentEnvironment = New MyEnvironment()
        ' The stack starts with a single entry, the environment just created.
        EnvironmentStack = New Stack(Of MyEnvironment)()
        EnvironmentStack.Push(CurrentEnvironment)
        clUserProfile = UserProfile
        MatchingEstimate.UserProfile = UserProfile
        ' QDAPI.Common.Progress is a Shared event, so while this handler stays attached it keeps a
        ' reference to this form instance.
        AddHandler Estimate.OverheadSaved, AddressOf OverheadSaved
        AddHandler Estimate.Progress, AddressOf ProgressEstimate
        AddHandler QDAPI.Common.Progress, AddressOf ProgressEstimate
        AddHandler Estimate.EstimateChanged, AddressOf EstimateChanged
        MdlCommonQDV.stopWatch = Stopwatch.StartNew()
        InitializeComponent()
        Me.UserSettings = New UserSettings(Estimate, "")
        MyUserSettings = Me.UserSettings.hu
        ' The views are created by InitializeComponent above, so every setting from here on must
        ' come after that call.
        wbViewBoQ.Dock = DockStyle.Fill
        wbViewMinutes.Dock = DockStyle.Fill
        wbViewNomen.Dock = DockStyle.Fill
        wbViewOverhead.Dock = DockStyle.Fill
        wbViewGantt.Dock = DockStyle.Fill
        Gantt1.Dock = DockStyle.Fill
        wbViewWBS.Dock = DockStyle.Fill
        wbViewWBSMinutes.Dock = DockStyle.Fill
        wbViewReports.Dock = DockStyle.Fill
        wbViewMinutesBottom.Dock = DockStyle.Fill
        wbViewNomenBottom.Dock = DockStyle.Fill
        wbViewGanttBottom.Dock = DockStyle.Fill
        wbViewWBSMinutesBottom.Dock = DockStyle.Fill
        wbViewResources.Dock = DockStyle.Fill
        ' Every view gets the main form; only the first four get the estimate.
        wbViewBoQ.Mainform = Mainform
        wbViewMinutes.Mainform = Mainform
        wbViewNomen.Mainform = Mainform
        wbViewOverhead.Mainform = Mainform
        wbViewGantt.Mainform = Mainform
        wbViewWBS.Mainform = Mainform
        wbViewWBSMinutes.Mainform = Mainform
        wbViewEmbedded.Mainform = Mainform
        wbViewReports.Mainform = Mainform
        wbViewMinutesBottom.Mainform = Mainform
        wbViewNomenBottom.Mainform = Mainform
        wbViewGanttBottom.Mainform = Mainform
        wbViewWBSMinutesBottom.Mainform = Mainform
        wbViewResources.Mainform = Mainform
        wbViewBoQ.estimate = MatchingEstimate
        wbViewMinutes.estimate = MatchingEstimate
        wbViewNomen.estimate = MatchingEstimate
        wbViewOverhead.estimate = MatchingEstimate
        ' Pairs each top view with its bottom overview view; the bottom views also get the
        ' overview context menu below.
        wbViewMinutes.BottomView = wbViewMinutesBottom
        wbViewGantt.BottomView = wbViewGanttBottom
        wbViewNomen.BottomView = wbViewNomenBottom
        wbViewWBSMinutes.BottomView = wbViewWBSMinutesBottom
        wbViewOverhead.AllowSums = True
        wbViewWBS.AllowSums = True
        wbViewEmbedded.AllowSums = True
        wbViewMinutes.AllowSums = True
        wbViewBoQ.AllowSums = True
        ' Background calculation is switched off on all fourteen views.
        wbViewBoQ.BackgroundCalculation = False
        wbViewMinutes.BackgroundCalculation = False
        wbViewNomen.BackgroundCalculation = False
        wbViewOverhead.BackgroundCalculation = False
        wbViewGantt.BackgroundCalculation = False
        wbViewWBS.BackgroundCalculation = False
        wbViewWBSMinutes.BackgroundCalculation = False
        wbViewEmbedded.BackgroundCalculation = False
        wbViewReports.BackgroundCalculation = False
        wbViewMinutesBottom.BackgroundCalculation = False
        wbViewNomenBottom.BackgroundCalculation = False
        wbViewGanttBottom.BackgroundCalculation = False
        wbViewWBSMinutesBottom.BackgroundCalculation = False
        wbViewResources.BackgroundCalculation = False
        wbViewMinutesBottom.Enabled = True
        wbViewNomenBottom.Enabled = True
        wbViewGanttBottom.Enabled = True
        wbViewWBSMinutesBottom.Enabled = True
        FormulaBarLeft.Enabled = False
        Panel1.Height = 16
        AdaptTabsTable()
        InitializeEventTables()
        wbViewBoQ.BackgroundCalculation = False
        wbViewMinutesBottom.ContextMenuStrip = ContextMenuOverview
        wbViewNomenBottom.ContextMenuStrip = ContextMenuOverview
        wbViewWBSMinutesBottom.ContextMenuStrip = ContextMenuOverview
        wbViewGanttBottom.ContextMenuStrip = ContextMenuOverview
        wbViewOverhead.CallingForm = Me
        ' Each helper receives this form. clUndo is created first because it is passed to
        ' EstimateCalc below.
        Me.clUndo = New clUndo(Me)
        Me.clBoq = New clBoq(Me)
        clControls = New MelneRia.clControls()
        Me.clMinutes = New clMinutes(Me)
        Me.clNomen = New clNomen(Me, wbViewNomen)
        ' clOverhead must exist before EstimateCalc is built, because AddressOf
        ' Me.clOverhead.RefreshHandling binds the delegate to this instance.
        Me.clOverhead = New clOverhead(Me)
        Me.clPlanner = New clPlanner(Me)
        Me.clWBS = New clWBS(Me)
        Me.clPartnerApplications = New clPartnerApplications(Me, MyAPI)
        Me.clMultiReports = New clMultiReports(Me)
        CreateMatchingReportClass()
        wbViewBoQ.BringToFront()
        clGemBox = New GemBoxProcess()
        _QdvProxy = New QdvBrowser.QdvProxy(MyAPI, EstimateWithFrmFactory.GetFactory(MyAPI, EstimateHandler), Nothing)
        EstimateInUserAPIFormat = QdvBrowser.UserApiObjectFactory.CreateQdvEstimate(MatchingEstimate, Nothing)
        ' The engine gets its callbacks: a lambda calling Reindex(True), the undo helper, the
        ' overhead refresh and ShowMissinglist. Calculation exceptions are routed to
        ' SetCursorOnErrorPositionInMinutes.
        EstimateCalc = New QDAPICalc.EstimateCalculation(Estimate, Sub() Reindex(True), Me.clUndo, AddressOf Me.clOverhead.RefreshHandling, AddressOf ShowMissinglist)
        AddHandler EstimateCalc.CalculationException, AddressOf SetCursorOnErrorPositionInMinutes
        ' The save timer runs only when the API is not used in Server mode; its interval is 60000
        ' ms, one minute.
        If QDAPI.Common.UsageOfAPI <> QDAPI.Common.Usage.Server Then
            SaveTimer.Interval = 60000
            SaveTimer.Start()
        End If
        ImplementTimerForQDVBrowser()
        ' Stays False if any step above throws.
        Initialized = True
    End Sub

#Region "ContextMenu click handlers"


    ''' <summary>
    ''' Each handler here passes the menu action straight to the minutes helper.
    ''' </summary>
    Private Sub cmCutRows_Click(sender As Object, e As EventArgs) Handles cmCutRows.Click
        clMinutes.CutRows()
    End Sub

    Private Sub cmCopyRows_Click(sender As Object, e As EventArgs) Handles cmCopyRows.Click
        clMinutes.CopyRows(False)
    End Sub

    Private Sub cmPasteRows_Click(sender As Object, e As EventArgs) Handles cmPasteRows.Click
        ' Passes the form's MoveRowsOnPaste flag, which the constructor sets to False.
        clMinutes.PasteRows(MoveRowsOnPaste)
    End Sub

    Private Sub cmInsertRows_Click(sender As Object, e As EventArgs) Handles cmInsertRows.Click
        clMinutes.InsertRows()
    End Sub

    Private Sub cmRemoveRows_Click(sender As Object, e As EventArgs) Handles cmRemoveRows.Click
        ' Passes a menu caption from the resources along with False.
        clMinutes.RemoveRows(My.Resources.Resources.ContextMenu_RemoveRows, False)
    End Sub

    Private Sub cmInsertBefore_Click(sender As Object, e As EventArgs) Handles cmInsertBefore.Click
        clMinutes.InsertBefore()
    End Sub
    Private Sub cmCopyCell_Click(sender As Object, e As EventArgs) Handles cmCopyCell.Click
        clMinutes.CopyCell()
    End Sub
    Private Sub cmPasteCell_Click(sender As Object, e As EventArgs) Handles cmPasteCell.Click
        ' Gives PasteCell no source (Nothing), a caption from the resources and False.
        clMinutes.PasteCell(Nothing, My.Resources.Resources.ContextMenu_PasteCell, False)
    End Sub

    Private Sub cmCopyDown_Click(sender As Object, e As EventArgs) Handles cmCopyDown.Click
        clMinutes.CopyDown()
    End Sub
    Private Sub InsertCommentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertCommentToolStripMenuItem.Click
        clMinutes.InsertComment()
    End Sub
    Private Sub EditCommentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EditCommentToolStripMenuItem.Click
        clMinutes.EditComment()
    End Sub
    Private Sub DeleteCommentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteCommentToolStripMenuItem.Click
        clMinutes.DeleteComment()
    End Sub
    Private Sub cmCopyFirstRow_Click(sender As Object, e As EventArgs) Handles cmCopyFirstRow.Click
        clMinutes.CopyFirstRow()
    End Sub

    Private Sub CopyToWholeEstimateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CopyToWholeEstimateToolStripMenuItem.Click
        clMinutes.CopyToWholeEstimate()
    End Sub


    Private Sub GoToColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GoToColumnToolStripMenuItem.Click
        clMinutes.GoToColumn()
    End Sub
    ''' <summary>
    ''' This second Go To Column item handles only the C2, N and P2 sheets; on any other sheet the
    ''' click does nothing.
    ''' </summary>
    Private Sub GoToColumnToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles GoToColumnToolStripMenuItem1.Click
        Dim sheet As String = WhereAmI(False, False)
        Select Case sheet
            Case "C2"
                clWBSMinutes.GoToColumn()
            Case "N"
                clNomen.GoToColumn()
            Case "P2"
                clGantt.GoToColumn()
        End Select
    End Sub
    Private Sub cmSelectAll_Click(sender As Object, e As EventArgs) Handles cmSelectAll.Click
        clMinutes.SelectAll()
    End Sub
    Private Sub cmSearch_Click(sender As Object, e As EventArgs) Handles cmSearch.Click
        Search(False)
    End Sub
    ''' <summary>
    ''' Applies the range only when max is strictly greater than min; otherwise the scrollbar is
    ''' left unchanged. The position is clamped into [min, max] and assigned last, after the new
    ''' range, so Value never falls outside the range. For example, min 0, max 100 and position 150
    ''' sets Value to 100.
    ''' </summary>
    Friend Sub VScrollInit(max As Int32, min As Int32, largeChange As Int32, smallChange As Int32, position As Int32)


        If max > min Then
            VScrollBar1.Maximum = max
            VScrollBar1.Minimum = min
            VScrollBar1.LargeChange = largeChange
            VScrollBar1.SmallChange = smallChange
            If position < min Then position = min
            If position > max Then position = max
            VScrollBar1.Value = position
        End If

    End Sub
    
    'when clicking on the vertical scrollbar we scroll
    Private Sub VScrollBar1_Scroll(sender As Object, e As ScrollEventArgs) Handles VScrollBar1.Scroll
        ' C2, N and P2 receive only the new position, while M and R receive the whole event args.
        ' Any exception is reported through MyError instead of escaping the event.
        Try
            Select Case WhereAmI(False, False)
                Case "C2"
                    clWBSMinutes.ScrollPos(e.NewValue)
                Case "M"
                    Me.clMinutes.ScrollPos(e)
                Case "N"
                    clNomen.ScrollPos(e.NewValue)
                Case "P2"
                    clGantt.ScrollPos(e.NewValue)
                Case "R"
                    clReports.Scrollpos(e)
            End Select
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Both Column Width menu items share this handler.
    ''' </summary>
    Private Sub ColumnWidthToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ColumnWidthToolStripMenuItem.Click, ColumnWidthToolStripMenuItem1.Click
        ColumnWidth()
    End Sub
    Private Sub ColumnWidth()

        ' A and B both go to the BoQ helper. O goes through the overhead helper's GUI connector
        ' rather than the helper itself.
        Dim b As String = WhereAmI(False, False)
        Select Case b
            Case "A", "B"
                Me.clBoq.ColumnWidth()
            Case "C2"
                clWBSMinutes.ColumnWidth()
            Case "M"
                Me.clMinutes.ColumnWidth()
            Case "N"
                Me.clNomen.ColumnWidth()
            Case "P2"
                clGantt.ColumnWidth()
            Case "O"
                Me.clOverhead.clGuiConnector.ColumnWidth()
            Case "R"
                clReports.ColumnWidth()
        End Select

    End Sub
    Private Sub FormatCellsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FormatCellsToolStripMenuItem.Click, FormatCellsToolStripMenuItem1.Click
        ' Reuses the command handler, passing Nothing for both sender and arguments.
        FormatCells_Executed(Nothing, Nothing)
    End Sub
    Private Sub PropertiesToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles PropertiesToolStripMenuItem2.Click
        ' Column properties exist only for the C2, M and N sheets; other sheets ignore the click.
        Select Case WhereAmI(False, False)
            Case "C2"
                clWBSMinutes.PropertiesColumn()
            Case "M"
                Me.clMinutes.PropertiesColumn()
            Case "N"
                Me.clNomen.PropertiesColumn()
        End Select
    End Sub
    Private Sub InsertColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertColumnToolStripMenuItem.Click
        InsertColumnsInternal()
    End Sub
    ''' <summary>
    ''' Picks the column-editing helper and its matching workbook view for the current sheet, and
    ''' returns at once on any other sheet. It then checks that the view's current selection allows
    ''' column insertion. The dialog is shown only if it offers at least one column by name, and the
    ''' Using block disposes it either way.
    ''' </summary>
    Private Sub InsertColumnsInternal()
        Dim class_ As IEditColumns
        Dim wbk As SpreadSheetForm.WorkbookView

        Select Case WhereAmI(False, False)
            Case "C2"
                class_ = clWBSMinutes
                wbk = wbViewWBSMinutes
            Case "M"
                class_ = clMinutes
                wbk = wbViewMinutes
            Case "N"
                class_ = Me.clNomen
                wbk = wbViewNomen
            Case "P2"
                class_ = clGantt
                wbk = wbViewGantt
            Case Else
                Return
        End Select

        If Not MelneRia.WbkViewColumns.CheckIsColumnsInsertAllowed(wbk.RangeSelection) Then Return

        Using frm As New frmInsertColumns(class_, frmInsertColumns.InsertType.Column, MatchingEstimate)
            If frm.ListByName.Count > 0 Then
                ' Opens the dialog at the mouse pointer.
                frm.Location = System.Windows.Forms.Cursor.Position
                frm.ShowDialog()
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Passes the click to InsertSetOfFields.
    ''' </summary>
    Private Sub InsertSetOfFieldsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertSetOfFieldsToolStripMenuItem.Click
        InsertSetOfFields()
    End Sub
End Class
End Namespace
