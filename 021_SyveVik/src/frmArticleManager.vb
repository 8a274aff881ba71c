' Hosts a window for browsing and editing one article database in a spreadsheet view
' (ArticleWbkView, field ww), with a search box, a filter combo, a category tree and an overlay
' for workbooks embedded in article rows. LoadArticles opens a database, loads its per-database
' XML settings, fills the filter and language combos and switches to Standard view.
' SetArticlesView then moves between the Reduced, Standard and Edit layouts, each with its own
' controls, window style and drag-and-drop behaviour. The shared flag _selectionInProgress is
' raised whenever code itself changes text, selection or combo items, so event handlers ignore
' those programmatic changes. Two timers debounce typing and active-row changes, and settings are
' written back when the form closes. The form also implements IExecutionContextProvider so user
' macros can run against the open database.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading
Imports System.Windows.Forms
Imports Elegant.Ui
Imports QDAPI
Imports QDAPI.ArticleDatabase.ArticlesImage
Imports QDAPI.Common
Imports QDV_Editor
Imports QDVUserAPI
Imports LorsaTro.Common
Imports LorsaTro.Data
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

''' <summary>
''' Implementing IExecutionContextProvider lets macros started from this window get a cancellation
''' token, a lazily built proxy and a calling context tagged for the articles page; all of these are
''' defined near the end of the class.
''' </summary>
Public Class frmArticleManager
    Implements IExecutionContextProvider
    ''' <summary>
    ''' Limit on the number of items in either filter combo, counting the two fixed entries at index
    ''' 0 (all) and index 1 (selection). When an added expression pushes the count past 26, the item
    ''' at index 2, which is the oldest remembered expression, is removed, so at most 24 user
    ''' expressions are kept.
    ''' </summary>
    Private Const C_MAX_FILTER_ITEMS As Byte = 26

#Region "Properties"
    ''' <summary>
    ''' The view is created in the constructor rather than by the designer; WithEvents lets the
    ''' Handles clauses below receive its events, and three other events are attached with
    ''' AddHandler.
    ''' </summary>
    Private WithEvents ww As ArticleWbkView

    ''' <summary>
    ''' Cleared by every LoadArticles and set by LoadTree after a successful build, so ShowTree
    ''' rebuilds the tree only the first time the tree pane is shown for a database.
    ''' </summary>
    Private _treeLoaded As Boolean
    ''' <summary>
    ''' Re-entrancy guard: set while this form changes text, selection, ranges or combo items
    ''' itself, so the TextChanged, SelectedIndexChanged, RangeChanged and RangeSelectionChanged
    ''' handlers skip those changes. Each place that raises it lowers it again in a Finally or right
    ''' after its work.
    ''' </summary>
    Private _selectionInProgress As Boolean
    Private _lastMouseButtonClick As MouseButtons
    ''' <summary>
    ''' -1 means no layout has been applied yet; the value also indexes _settings.WindowSettings, so
    ''' it must hold a real mode before UpdateSettings or ApplySettings run.
    ''' </summary>
    Private _currentViewMode As ViewMode = -1

    ''' <summary>
    ''' Reused snapshot of ribbon toggle states handed to EnableDisableControls by AdaptRibbon; the
    ''' embedded-document methods flip its flags before calling AdaptRibbon so the ribbon reflects
    ''' the change at once.
    ''' </summary>
    Private _currentSettings As New QDAPI.Common.CurrentSettings
    Private WithEvents clEmbed As MelneRia.clEmbeddedWorkbook
    Private EmbeddedBlob As Byte()
    ''' <summary>
    ''' Value of the active cell taken on each selection change, before the user types, so
    ''' ww_RangeChanged can pass both the old and the new value to SetNewValue.
    ''' </summary>
    Private _lastCellValue As Object
    Private _dbInfo As QDAPI.QDVDatabaseInfo
    ''' <summary>
    ''' Debounce timer for the search box, at 600 ms: each keystroke restarts it, and the tick
    ''' searches only once typing pauses.
    ''' </summary>
    Private WithEvents _searchTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Debounce timer for active-row changes, at 200 ms, so fast keyboard navigation refreshes the
    ''' details and the ribbon only once the row settles.
    ''' </summary>
    Private WithEvents _detailsTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Row ID last reported by ActiveArticleChanged; -1 means no active article and makes
    ''' _detailsTimer_Tick disable the search controls.
    ''' </summary>
    Private _lastRowID As Long = -1
    Private _settings As ArticleDatabaseSettings

    Dim MyAPI As QDAPI.Common
    ''' <summary>
    ''' Single buffer reused by drag-and-drop and by F7/F8 insertion; CopySelectedArticles refills
    ''' it each time, so the same instance is handed out on every drag and every insertion.
    ''' </summary>
    Dim DropDownArticlesImage As New QDAPI.ArticleDatabase.ArticlesImage

    Private _AllowF7 As Boolean = False
    Public Property AllowF7 As Boolean
        Get
            ' The stored flag is only a permission: in edit mode, or for a database whose PathNo
            ' is zero or negative, this returns False whatever was set.
            Return _AllowF7 AndAlso Not ww.EditMode AndAlso _dbInfo.PathNo > 0
        End Get
        Set(value As Boolean)
            _AllowF7 = value
            ' Refreshing the buttons here keeps btnIns and btnInsWithReplace in step with the new
            ' permission.
            SetInsertArticlesControls()
        End Set
    End Property

    Private _AllowF8 As Boolean = False
    Public Property AllowF8 As Boolean
        Get
            ' Same live conditions as AllowF7; this permission drives insertion with overwrite.
            Return _AllowF8 AndAlso Not ww.EditMode AndAlso _dbInfo.PathNo > 0
        End Get
        Set(value As Boolean)
            _AllowF8 = value
            SetInsertArticlesControls()
        End Set
    End Property

    Private _ActiveEstimate As QDAPI.Estimate = Nothing
    Public Property ActiveEstimate As QDAPI.Estimate
        Get
            Return _ActiveEstimate
        End Get
        Set(value As QDAPI.Estimate)
            ' Only a change of reference propagates, so assigning the same estimate again neither
            ' touches ww nor forces an open embedded workbook to reinitialize.
            If _ActiveEstimate IsNot value Then
                _ActiveEstimate = value
                ww.ActiveEstimate = value
                If clEmbed IsNot Nothing Then
                    clEmbed.ReinitNeeded = True
                End If
            End If
        End Set
    End Property
    Private _conMgr As ConnectionManager

    Friend ReadOnly Property QdvDbInfo As QDAPI.QDVDatabaseInfo
        Get
            Return _dbInfo
        End Get
    End Property

    ''' <summary>
    ''' Range under a mouse-down that was not yet selected. It is consumed by SelectRowAndStopTimer,
    ''' either when Timer2 fires or when a drag starts, and cleared on mouse-up.
    ''' </summary>
    Private ClickedRange As IRange

    ''' <summary>
    ''' Must be localized, as on this object user may try drag and drop.
    ''' </summary>
    ''' <param name="SelectedRange">Range of cells to qualify.</param>
    ''' <param name="MouseDown">When True the opportunity will be given to select the article which is pointed on, otherwise
    ''' nothing is selecte just checking if cell can be dragged.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function OnDragableObject(SelectedRange As IRange, MouseDown As Boolean) As Boolean
        ' Dragging is never offered in edit mode or for databases with PathNo of zero or below.
        If (ww.EditMode OrElse _dbInfo.PathNo<=0) Then
            Return False
        End If
        ' On mouse-down over an unselected article, True is still returned so a drag can start,
        ' but the selection is deferred by 500 ms through Timer2; releasing the button earlier
        ' stops the timer in ww_MouseUp, so a quick click does not select the row.
        If (MouseDown) Then
            If Not ww.IsArticleSelected(SelectedRange) Then
                ClickedRange = SelectedRange
                Timer2.Interval = 500
                Timer2.Start()
            End If
            Return True
        Else
            Return ww.IsArticleSelected(SelectedRange)
        End If
    End Function

    ''' <summary>
    ''' Only called by Drag & drop provider, so dragged object must be already selected.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDragObject() As DataObject
        ' Selects the pending clicked row at once instead of waiting for Timer2, so the row under
        ' the cursor is part of the articles copied for the drag.
        SelectRowAndStopTimer()

        Dim dataObj As New DataObject
        ' The format is registered under the DragArticleRefs name, and drop targets read the
        ' ArticlesImage back under that same format name.
        Dim dataFormat As DataFormats.Format = DataFormats.GetFormat(MelneRia.DragDrop.DragArticleRefs)
        ww.CopySelectedArticles(DropDownArticlesImage)
        dataObj.SetData(dataFormat.Name, DropDownArticlesImage)
        Return dataObj
    End Function

    Private Sub ww_DoubleClick(sender As Object, e As EventArgs) Handles ww.DoubleClick
        Try
            ' In edit mode, a double-click on the EmbeddedExcel or EmbeddedWord column opens the
            ' existing attachment when the cell holds the marker "x" and creates a new one
            ' otherwise; other columns do nothing. Outside edit mode, the double-clicked row is
            ' selected.
            If ww.EditMode Then
                Dim ColDef As ColumnDefiner = ww.ColDefOnPosition(ww.ActiveCell.Column)
                If ColDef.ColumnId = "EmbeddedExcel" Then
                    '----------------- Embedded files --------------------
                    If ww.ActiveCell.Value = "x" Then
                        EditInRowWorkbook()
                    Else
                        CreateInRowWorkbook()
                    End If
                ElseIf ColDef.ColumnId = "EmbeddedWord" Then
                    If (ww.ActiveCell.Value = "x") Then
                        EditInRowDocument()
                    Else
                        CreateInRowDocument()
                    End If
                End If
            Else
                ww.SelectArticle(ww.ActiveCell.Row, ControlChars.NullChar, False)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub ww_RangeChanged(sender As Object, e As RangeChangedEventArgs) Handles ww.RangeChanged
        ' Writes a single edited data cell back through SetNewValue, using the value captured
        ' before the edit. Multi-cell changes, header rows, columns left of FirstDataColumn and
        ' changes made while ww.InProgress is set are ignored. The guard stays raised during the
        ' write so cell changes made by SetNewValue do not re-enter this handler.
        If Not _selectionInProgress Then
            Try
                If ww.EditMode AndAlso Not ww.InProgress AndAlso e.Range.RowCount = 1 AndAlso e.Range.ColumnCount = 1 AndAlso
                    e.Range.Row >= ww.FirstDataRow AndAlso e.Range.Column >= ww.FirstDataColumn Then
                    _selectionInProgress = True
                    ww.SetNewValue(_lastCellValue, e.Range.Value, e.Range.Row, e.Range.Column)
                End If
            Catch ex As Exception
                Utility.MyError(ex, True)
            Finally
                _selectionInProgress = False
            End Try
        End If
    End Sub

    Private Sub ww_MouseUp(sender As Object, e As MouseEventArgs) Handles ww.MouseUp
        ' Releasing the mouse cancels the pending delayed selection; see OnDragableObject.
        Timer2.Stop()
        ClickedRange = Nothing
    End Sub

    Private Sub ww_FilterChanged(filterByColumnName As String, filterValue As String) Handles ww.FilterChanged
        ' The combo text mirrors the view's filter only when that filter is on the sorted column,
        ' because cmbFilter always filters the sorted column; any other filter shows as blank.
        If filterByColumnName = ww.SortedColumnID Then
            cmbFilter.Text = filterValue
        Else
            cmbFilter.Text = ""
        End If
        ' Blank text is turned into the "all articles" entry at index 0. Setting SelectedIndex
        ' raises cmbFilter_SelectedIndexChanged, which reapplies an unfiltered view unless the
        ' guard is raised.
        If cmbFilter.Text = "" AndAlso cmbFilter.SelectedIndex <> 0 Then
            cmbFilter.SelectedIndex = 0
        End If
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        SelectRowAndStopTimer()
    End Sub

    ''' <summary>
    ''' Shared by the Timer2 tick and GetDragObject. The row is selected only if it is still
    ''' unselected, so when both run the second call does nothing instead of toggling the row.
    ''' </summary>
    Private Sub SelectRowAndStopTimer()
        Timer2.Stop()
        If ClickedRange IsNot Nothing AndAlso Not ww.IsArticleSelected(ClickedRange) Then
            ww.SelectArticle(ClickedRange.Row, ControlChars.NullChar, False)
        End If
    End Sub
#End Region

    Public Sub New(qdvAPI As QDAPI.Common, appMainForm As Elegant.Ui.MainForm)
        MyBase.New()
        ' The guard stays raised for the whole construction so events fired by InitializeComponent
        ' and the control setup cannot start filtering or searching before a database is loaded.
        _selectionInProgress = True
        InitializeComponent()
        Localize()
        MyAPI = qdvAPI
        wbViewEmbedded.Visible = False
        ' The view receives the scroll bar and position label it drives; it is docked into
        ' pnlRight, and the label is brought to the front afterwards so the view does not cover
        ' it.
        ww = New ArticleWbkView(MyAPI, VScrollBar1, lblPosition)
        Mainform = appMainForm
        ww.Mainform = appMainForm
        pnlRight.Controls.Add(ww)
        ww.Dock = DockStyle.Fill
        ww.BringToFront()
        lblPosition.BringToFront()
        ' These three handlers have no Handles clause, so they are attached here.
        AddHandler ww.ActiveArticleChanged, AddressOf ww_ActiveArticleChanged
        AddHandler ww.SortedColumnChanged, AddressOf ww_SortedColumnChanged
        AddHandler ww.MyZoomChanged, AddressOf ww_ZoomChanged
        _searchTimer.Interval = 600
        _detailsTimer.Interval = 200
        _selectionInProgress = False
    End Sub
    Public Sub LoadArticles(databaseInfo As QDVDatabaseInfo, loadData As Boolean)
        ' Entry point for opening a database, also used when the user picks another one. The order
        ' matters: _dbInfo must be set before LoadSettings because the settings file name is built
        ' from it, and the database must be open before FillLanguageComboBox, which reads ww's
        ' column map. If any step fails, the form is closed and the exception goes back to the
        ' caller.
        Try
            _dbInfo = databaseInfo
            _conMgr = databaseInfo.ConnectionManager
            _settings = LoadSettings()
            btnSimpleFilter.Pressed = _settings.SimpleFilter
            chkEnableTreeMultiSelect.Checked = _settings.EnableTreeMultiSelect
            ww.OpenArticleDatabase(_dbInfo, _settings.SortedColumnID, _settings.LanguageCode, loadData)
            ' Marks the tree unloaded so the new database's tree is built the next time the pane
            ' is shown.
            _treeLoaded = False
            LoadFilters(_settings.FilterList, cmbFilter)
            LoadFilters(_settings.TreeFilterList, cmbTreeFilter)
            FillLanguageComboBox(_settings.LanguageCode)
            ' SetArticlesView(Standard) runs after _settings is loaded because ApplySettings
            ' restores the window and the tree from it.
            SetArticlesView(ViewMode.Standard)
            SetInsertArticlesControls()
            ' A remote database uses its description as the name and a local one uses the
            ' manufacturer name. The title adds " [name]" after the friendly name unless the name
            ' is empty or equals the path's short name; for example, friendly name "Main" with
            ' manufacturer "North" gives "Main [North]" inside FORM_TEXT. The title is set after
            ' SetArticlesView because Standard view writes a shorter one.
            Dim manufacName As String = If(databaseInfo.QdvDbPath.RemotePath, databaseInfo.Description, ww.ActiveArticleDatabase.ManufacturerName)
            Me.Text = String.Format(My.Resources.Resources.FORM_TEXT, String.Format("{0}{1}", _dbInfo.QdvDbPath.FriendlyName, If(String.IsNullOrEmpty(manufacName) OrElse ww.ActiveArticleDatabase.DatabaseInfo.QdvDbPath.ShortName = manufacName, "", String.Format(" [{0}]", manufacName))))
            Show()
            ww.Select()
        Catch ex As Exception
            Me.Close()
            Throw
        End Try
    End Sub

    Private Sub btnCancelSelection_Activate(sender As Object, e As EventArgs) Handles btnCancelSelection.Click
        Try
            ww.CancelSelectedArticles()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub btnEditingView_Activate(sender As Object, e As EventArgs) Handles btnEditingView.Click
        Try
            ' Edit view is refused on read-only connections. Otherwise the current window geometry
            ' is stored under the outgoing mode before the switch, so going back restores it.
            If _conMgr.IsReadOnly Then
                MsgBox(My.Resources.Resources.MsgBoxDatabaseIsReadOnly, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                Exit Sub
            End If
            UpdateSettings()
            SetArticlesView(ViewMode.Edit)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub btnStandardView_Activate(sender As Object, e As EventArgs) Handles btnStandardView.Click
        ' UpdateSettings runs while _currentViewMode still names the mode being left, so the
        ' window geometry is recorded under that mode.
        UpdateSettings()
        SetArticlesView(ViewMode.Standard)
    End Sub
    Private Sub btnReducedViebtnReducedView_Activate(sender As Object, e As EventArgs) Handles btnReducedView.Click
        UpdateSettings()
        SetArticlesView(ViewMode.Reduced)
    End Sub

    Private Sub ww_ActiveArticleChanged(RowID As Long)
        Try
            ' Restarting the timer on each row change means only the last row of a fast sequence
            ' gets its details and ribbon refreshed.
            _detailsTimer.Stop()
            _lastRowID = RowID
            _detailsTimer.Start()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub selectArtDB_Activate(sender As Object, e As EventArgs) Handles btnSelectArtDB.Click
        Try
            Dim frmSelectDB As New frmSelectDatabase(MyAPI, frmSelectDatabase.EAllowedDatabaseTypes.Articles,
                                                     False, MainForm.MainWaitingBar, Mainform)
            ' The database is reloaded only if the dialog returns OK and DatabaseCanBeOpened
            ' accepts the choice against the current path. UpdateSettings runs while the old
            ' database's settings are still loaded.
            If frmSelectDB.ShowDialog() = DialogResult.OK AndAlso frmSelectDB.DatabaseCanBeOpened(frmSelectDB.SelectedDatabase, ww.FullPathToDb) Then
                UpdateSettings()
                LoadArticles(frmSelectDB.SelectedDatabaseInfo, True)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub frmArticleManager_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        ' Disconnects an open embedded workbook from the shared interface when the window loses
        ' focus; frmArticleManager_Activated connects it again.
        If IsEmbeddedWorkbook Then
            clEmbed.DisConnectFromGui
        End If
    End Sub

    Private Sub frmArticleManager_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Writes the settings to the per-database XML file named by getSettingsFileName, then
        ' unregisters the window from MDIChildHandler.
        UpdateSettings()
        ArticleDatabaseSettings.SaveObject(_settings, getSettingsFileName)
        MDIChildHandler.RemoveForm(Me)
    End Sub

    Private Sub frmArticleManager_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only closes not caused by the MDI parent closing stop both timers and notify
        ' clArticleManagement.
        If e.CloseReason <> CloseReason.MdiFormClosing Then
            _detailsTimer.Stop()
            _searchTimer.Stop()
            clArticleManagement.ArticleManagerClosing(sender)
        End If
    End Sub

    Private Sub frmArticleManager_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' F5 is swallowed in every mode. Outside edit mode, Ctrl+digit selects the current
            ' row, passing the digit as the selection character.
            If e.KeyCode = Keys.F5 Then
                e.Handled = True
            ElseIf Not ww.EditMode AndAlso e.Control Then
                If Utility.KeyIsDigit(e.KeyCode) Then
                    Dim c As Char = Utility.CNumPadNumberToASCIINumber(e.KeyCode)
                    ww.SelectArticle(ww.RangeSelection.Row, c, False)
                    e.Handled = True
                End If
            ElseIf Not ww.EditMode Then
                ' While the search box has focus, arrow and page keys go to the grid and Enter
                ' selects the current row. Letters and digits typed in the grid move focus to the
                ' search box and are replayed there in lower case, so typing anywhere starts a
                ' search.
                If txtField.Focused Then
                    Select Case e.KeyCode
                        Case Keys.Down, Keys.Up, Keys.PageUp, Keys.PageDown
                            ww.Focus()
                            ' KEY_SENDKEY_LIST runs in parallel with KEY_LIST: the pressed key's
                            ' index in KEY_LIST picks its SendKeys string, and "^" is put in front
                            ' to keep Ctrl.
                            SendKeys.Send(If(e.Control, "^", "") & Utility.KEY_SENDKEY_LIST(Array.IndexOf(Utility.KEY_LIST, e.KeyCode)))
                            e.Handled = True
                        Case Keys.Enter
                            ww.SelectArticle(ww.RangeSelection.Row, ControlChars.NullChar, False)
                            txtField.SelectAll()
                            e.Handled = True
                    End Select
                ElseIf ww.Focused AndAlso Utility.KeyIsLetterOrDigit(e.KeyCode) Then
                    Dim c As Char = Utility.CNumPadNumberToASCIINumber(e.KeyCode)
                    txtField.Select()
                    SendKeys.Send(Char.ToLower(c))
                    e.Handled = True
                End If
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Public Sub SetArticlesView(newViewMode As ViewMode)
        Try
            ' Every control first goes back to its default state, and the Select Case then hides
            ' or changes only what the new mode needs, so no state from the previous mode remains.
            ' Layout is suspended for the whole switch and resumed in Finally, even on error.
            ww.CancelColumnWidthMode()
            _currentViewMode = newViewMode
            SuspendLayout()
            btnReducedView.Visible = True
            btnStandardView.Visible = True
            btnEditingView.Enabled = True
            Panel2.Visible = True
            btnField.Visible = True
            txtField.Visible = True
            btnClearFilters.Visible = True
            cmbFilter.Visible = True
            tlpDetails.Visible = True
            ww.HorizontalScrollbar = True
            ww.SelectEntireRow = True
            Splitter1.Visible = True
            Me.MaximizeBox = True
            Me.MinimizeBox = True
            Select Case newViewMode
                Case ViewMode.Reduced
                    ' Reduced: a compact, fixed-border, non-MDI window that mainly shows the
                    ' sorted column. The tree, search box, filter and details are hidden and
                    ' DisplaySortColumnReduced sets the size. Only the saved location is reused,
                    ' then clamped to the screen.
                    If Me.WindowState = FormWindowState.Maximized Then Me.WindowState = FormWindowState.Normal
                    btnReducedView.Visible = False
                    Splitter1.Visible = False
                    btnField.Visible = False
                    txtField.Visible = False
                    btnClearFilters.Visible = False
                    cmbFilter.Visible = False
                    tlpDetails.Visible = False
                    pnlLeft.Visible = False
                    Me.Text = _dbInfo.Name
                    With ww
                        .HorizontalScrollbar = False
                        .EditMode = False
                    End With
                    MelneRia.MDIChildHandler.SwitchMDIMode(Me, False)
                    DisplaySortColumnReduced()
                    Me.MaximizeBox = False
                    Me.MinimizeBox = False
                    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
                    If _settings.WindowSettings(_currentViewMode) IsNot Nothing Then
                        Me.Location = _settings.WindowSettings(_currentViewMode).WindowLocation
                        Me.Bounds = CommonUtility.ConstrainToScreen(Me.Bounds)
                    End If
                Case ViewMode.Standard
                    ' Standard: a sizable non-MDI window with a 650x500 minimum and no maximum
                    ' (0,0). It opens at 1000x550, and ApplySettings then replaces this with the
                    ' saved geometry and tree state when settings are not default.
                    Me.MinimumSize = New Size(650, 500)
                    Me.MaximumSize = New Size(0, 0)
                    Text = String.Format(My.Resources.Resources.FORM_TEXT, _dbInfo.QdvDbPath.FriendlyName)
                    btnStandardView.Visible = False
                    Me.Size = New Size(1000, 550)
                    ww.EditMode = False
                    MelneRia.MDIChildHandler.SwitchMDIMode(Me, False)
                    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
                    ApplySettings(_settings)
                Case ViewMode.Edit
                    ' Edit: the tree is hidden and the form is switched into MDI mode at 1100x750
                    ' with cell-level selection instead of whole rows. The Edit button is disabled
                    ' while this mode is active, and AdaptRibbon runs because ww.EditMode is now
                    ' true.
                    Me.Text = String.Format(My.Resources.Resources.FORM_TEXT, _dbInfo.QdvDbPath.FriendlyName)
                    Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
                    Me.MinimumSize = New Size(0, 0)
                    Me.MaximumSize = New Size(0, 0)
                    ShowTree(False)
                    btnEditingView.Enabled = False
                    Me.Size = New Size(1100, 750)
                    ww.EditMode = True
                    ww.SelectEntireRow = False
                    MelneRia.MDIChildHandler.SwitchMDIMode(Me, True)
                    AdaptRibbon()
            End Select
            ' A new behaviour is built on every switch. Standard and Reduced get the drag
            ' callbacks and whole-row selection with MinRowForSelectedEntireRows set to 2; Edit
            ' gets a behaviour with no drag callbacks.
            Dim dragDropProvider As MyWorkbookView.ViewBehavior = New MyWorkbookView.ViewBehavior
            Select Case newViewMode
                Case ViewMode.Standard, ViewMode.Reduced
                    dragDropProvider.OnDragableObject = AddressOf OnDragableObject
                    dragDropProvider.GetDragObject = AddressOf GetDragObject

                    dragDropProvider.SelectEntireRows = True
                    dragDropProvider.MinRowForSelectedEntireRows = 2
                Case ViewMode.Edit
            End Select
            ww.SetBehavior(dragDropProvider)
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            ResumeLayout()
        End Try
    End Sub

    Private Sub SetSliderValue(zoom As Integer)
        ' The zoom is sent to the main form's slider only when this form is the active MDI child.
        ' AdaptRibbonBusy is raised during the call and restored to its earlier value in Finally;
        ' while it is raised, AdaptRibbon here returns without doing anything.
        If Me.MdiParent IsNot Nothing AndAlso Me Is Me.MdiParent.ActiveMdiChild Then
            Dim AdaptRibbonBusyBefore As Boolean = MDIChildHandler.AdaptRibbonBusy
            MDIChildHandler.AdaptRibbonBusy = True
            Try
                Mainform.SetZoomValue(zoom, True)
            Finally
                MDIChildHandler.AdaptRibbonBusy = AdaptRibbonBusyBefore
            End Try
        End If
    End Sub

    Private Sub frmArticleManager_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Try
            ' Errors while closing the view are reported with False as the second MyError
            ' argument, unlike the interactive handlers, which pass True.
            ww.Close()
        Catch ex As Exception
            Utility.MyError(ex, False)
        End Try
    End Sub

    Private Sub frmArticleManager_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        Try
            ' F7 and F8 act on key-up, F7 to insert and F8 to insert with overwrite.
            ' OnDetailCopyTo checks AllowF7 and AllowF8 itself, so both keys do nothing when
            ' insertion is not allowed.
            If e.KeyCode = Keys.F7 Then
                OnDetailCopyTo(False)
                e.Handled = True
            End If
            If e.KeyCode = Keys.F8 Then
                OnDetailCopyTo(True)
                e.Handled = True
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

#Region "Public Friend Functions"
    Public Function FullPathToDb() As String
        FullPathToDb = ww.FullPathToDb
    End Function

    Public Sub ShowRow(ByVal ArticleImg As QDAPI.ArticleDatabase.ArticlesImage.ArticlesImg)
        ' Locates the article by its value in the Reference column.
        ww.FindArticles(ArticleImg.Reference, "Reference", False)
    End Sub

    Private Sub btnIns_Activate(sender As Object, e As EventArgs) Handles btnIns.Click
        OnDetailCopyTo(False)
    End Sub

    Private Sub btnInsWithReplace_Activate(sender As Object, e As EventArgs) Handles btnInsWithReplace.Click
        OnDetailCopyTo(True)
    End Sub

    Private Sub txtField_TextChanged(sender As Object, e As EventArgs) Handles txtField.TextChanged
        ' Any change cancels both pending timers. Only user typing restarts the search countdown;
        ' text set by DisplayArticleDetails while the guard is raised does not start a search.
        _detailsTimer.Stop()
        _searchTimer.Stop()
        If Not _selectionInProgress Then
            _searchTimer.Start()
        End If
    End Sub

  
    Private Sub cmbFilter_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbFilter.KeyPress, cmbTreeFilter.KeyPress
        ' Suppresses the Enter character in both combos; cmbFilter_KeyUp applies the expression
        ' instead.
        If e.KeyChar = Chr(13) Then
            e.Handled = True
        End If
    End Sub

    Private Sub cmbFilter_KeyUp(sender As Object, e As KeyEventArgs) Handles cmbFilter.KeyUp, cmbTreeFilter.KeyUp
        Try
            ' Enter applies a typed expression at once by calling the matching
            ' SelectedIndexChanged handler directly, without the user having to pick an item.
            If e.KeyCode = Keys.Enter Then
                e.Handled = True
                If sender Is cmbFilter Then
                    cmbFilter_SelectedIndexChanged(Nothing, EventArgs.Empty)
                Else
                    cmbTreeFilter_SelectedIndexChanged(Nothing, EventArgs.Empty)
                End If
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

  
    Private Sub cmbFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFilter.SelectedIndexChanged
        ' Skipped while the tree has focus and during programmatic changes. Index 0 means no
        ' filter, index 1 filters to the selected articles, and -1 (typed text) or index 2 and
        ' above parse the text as an expression.
        If tw.Focused OrElse _selectionInProgress Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Try
            _selectionInProgress = True
            Dim exp As String = cmbFilter.Text
            Dim IsFromList As Integer = cmbFilter.SelectedIndex
            Dim filters As New List(Of String)
            If Not String.IsNullOrEmpty(exp) Then
                If IsFromList = -1 OrElse IsFromList > 1 Then
                    ' The expression is split on ";" and blank pieces are dropped. With
                    ' SimpleFilter on, a piece without any of the wildcards *, %, _ or ? is
                    ' wrapped in *; for example "pipe;val*" becomes "*pipe*" and "val*".
                    Dim s As String() = exp.Split(";"c)
                    For Each strFilterItem As String In s.Where(Function(a) a.Trim.Length > 0)
                        filters.Add(If(SimpleFilter AndAlso strFilterItem.IndexOfAny({"*"c, "%"c, "_"c, "?"c}) = -1, "*" + strFilterItem + "*", strFilterItem))
                    Next
                End If
            End If

            ww.Select()
            Dim filterExp As String = String.Join(";", filters)
            ' Index 1 filters on the current selection; every other index filters the sorted
            ' column with the parsed list. A successful new expression is added to the combo, and
            ' the oldest user entry at index 2 is dropped once the count passes 26.
            If (IsFromList = 1 AndAlso ww.FilterSelectedArticles()) OrElse (IsFromList <> 1 AndAlso ww.FilterArticles(ww.SortedColumnID, filters)) Then
                If Not String.IsNullOrEmpty(exp) AndAlso Not cmbFilter.Items.Contains(exp) Then
                    cmbFilter.Items.Add(exp)
                    If cmbFilter.Items.Count > C_MAX_FILTER_ITEMS Then
                        cmbFilter.Items.RemoveAt(2)
                    End If
                End If
            Else
                ' When nothing matches, a message names the expression and column, and the filter
                ' is cleared by passing Nothing. No message appears when the failed filter came
                ' from an empty expression other than the selection entry.
                If (IsFromList = 1 OrElse filterExp <> String.Empty) Then
                    System.Windows.Forms.MessageBox.Show(If(IsFromList = 1, My.Resources.MSGBOX_FILTER_SELECTION_NO_ARTICLES, String.Format(My.Resources.MSGBOX_FILTER_NO_ARTICLES, filterExp, ww.SortedColumnID)), My.Resources.MSGBOX_FILTER_NO_ARTICLES_TITLE, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Question)
                    ww.FilterArticles(ww.SortedColumnID, Nothing)
                End If
            End If

        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            _selectionInProgress = False
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub cmbTreeFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbTreeFilter.SelectedIndexChanged
        Try
            ' A new tree filter rebuilds the tree; LoadTree reads the combo itself.
            LoadTree(_dbInfo.TreeID)
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub btnField_Click(sender As Object, e As EventArgs) Handles btnField.Click
        Try
            ' Each click moves the sort to the next column chosen by getNextSortColumn.
            ww.SortByColumn(ww.getNextSortColumn(True))
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub ww_SortedColumnChanged(sortColumnIdx As Integer, colName As String)
        Try
            ' The " >>" suffix added here is stripped again when the Sort menu item reads the
            ' header text in ww_RangeSelectionChanged.
            btnField.Text = colName & " >>"
            If _currentViewMode = ViewMode.Reduced Then
                DisplaySortColumnReduced()
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub DisplaySortColumnReduced()
        ' Width is 1.5 times the sorted column plus column 0, plus the scroll bar and 40; for
        ' example, widths 120 and 30 with a 17-wide scroll bar give 150 x 1.5 + 17 + 40 = 282.
        ' Client height is 500 minus the details panel height. The view then scrolls to the sorted
        ' column and activates it in the current row.
        Dim minWidth As Integer = CInt((ww.getColumn(ww.SortedColumnIndex).Width + ww.getColumn(0).Width) * 1.5 + VScrollBar1.Width + 40)
        Me.MinimumSize = New Size(minWidth, 100)
        Me.ClientSize = New System.Drawing.Size(minWidth, 500 - tlpDetails.Height)
        Me.MaximumSize = New Size(0, 0)
        With ww
            .ActiveWorksheetWindowInfo.ScrollColumn = ww.SortedColumnIndex
            .ActiveWorksheet.Cells(.ActiveCell.Row, ww.SortedColumnIndex).Activate()
        End With
    End Sub

#End Region
#Region "Buttons Management"
    Private Sub btnClearFilter_Click(sender As Object, e As EventArgs) Handles btnClearFilters.Click, btnClearTreeFilters.Click
        Try
            ' One handler serves both clear buttons; the article filter uses a localized "all"
            ' label and the tree filter uses the literal "All".
            ClearFiltersList(If(sender Is btnClearFilters, cmbFilter, cmbTreeFilter), If(sender Is btnClearFilters, My.Resources.FILTER_ALL_ARTICLES, "All"))
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub ClearFiltersList(cmb As Elegant.Ui.ComboBox, allItem As String)
        ' Rebuilds the two fixed entries that the filter logic relies on: index 0 for no filter
        ' and index 1 for the selection. Setting SelectedIndex to 0 raises SelectedIndexChanged,
        ' so callers that must not refilter raise the guard first, as LoadFilters does.
        With cmb
            .Items.Clear()
            .Items.Add(allItem)
            .Items.Add(My.Resources.FILTER_SELECTION)
            .SelectedIndex = 0
        End With
    End Sub

#Region "Maximized/Minimized management"
    'MDI

    Private Sub ShowTree(showIt As Boolean)
        Try
            ' The tree is built only the first time it is shown for the current database; later
            ' calls just toggle the pane and move the splitter arrows.
            If showIt AndAlso Not _treeLoaded Then
                LoadTree(_dbInfo.TreeID)
            End If
            pnlLeft.Visible = (showIt)
            PositionImagesInSplitters()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Public Property SearchPrefix As String
        Get
            Return ww.SearchPrefix
        End Get
        Set(value As String)
            Try
                ww.SearchPrefix = value
            Catch ex As Exception
                Utility.MyError(ex, True)
            End Try
        End Set
    End Property

    Public Property UseExternalRebates As Boolean
        Get
            Return ww.ActiveArticleDatabase.UseExternalRebates
        End Get
        Set(value As Boolean)
            Try
                ' Remote databases and those with DatabaseVersion -1 refuse the change with a
                ' warning, leaving the current value unchanged.
                If _dbInfo.QdvDbPath.RemotePath Then
                    System.Windows.Forms.MessageBox.Show(My.Resources.EnableExternalRebatesWarningMSSQL, Application.ProductName,
                                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                    Return
                End If
                If _dbInfo.DatabaseVersion = -1 Then
                    System.Windows.Forms.MessageBox.Show(My.Resources.EnableExternalRebatesWarning, Application.ProductName, System.Windows.Forms.MessageBoxButtons.OK,
                                    System.Windows.Forms.MessageBoxIcon.Warning)
                    Exit Property
                End If
                ww.ActiveArticleDatabase.UseExternalRebates = value
            Catch ex As Exception
                Utility.MyError(ex, True)
            End Try
        End Set
    End Property

    Public Property CentralizedStorage As Boolean
        Get
            Return ww.CentralizedStorage
        End Get
        Set(value As Boolean)
            Try
                ww.CentralizedStorage = value
            Catch ex As Exception
                Utility.MyError(ex, True)
            End Try
        End Set
    End Property

    Public ReadOnly Property IsOpenedByManager As Boolean
        Get
            Return ww.ActiveArticleDatabase.IsOpenedByManager
        End Get

    End Property

    Public Property ManageArticleDatabase As Boolean
        Get
            Return ww.ActiveArticleDatabase.ManageDatabase
        End Get
        Set(value As Boolean)
            ' Unlike the other setters, this one has no handler of its own, so the exception
            ' reaches the caller when the database was not opened by a manager.
            If Not Me.IsOpenedByManager Then
                Throw New ApplicationException("Manage database setting can be changed only by QDV database admins.")
            End If
            ww.ActiveArticleDatabase.ManageDatabase = value
        End Set
    End Property

    Public Property QueryForeignProgram As Boolean
        Get
            Return ww.QueryForeignProgram
        End Get
        Set(value As Boolean)
            Try
                ww.QueryForeignProgram = value
                ' After the value is set, the user is told which state is now in force.
                If value Then
                    System.Windows.Forms.MessageBox.Show(My.Resources.ARTICLE_FOREIGN_PRSET, My.Resources.MSGBOX_TITLE_INFORMATION, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Else
                    System.Windows.Forms.MessageBox.Show(My.Resources.ARTICLE_FOREIGN_PRNOTSET, My.Resources.MSGBOX_TITLE_INFORMATION, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                Utility.MyError(ex, True)
            End Try
        End Set
    End Property

    Public Property IdentifyReferenceOnly As Boolean
        Get
            Return ww.ReferenceRecognitionFlag
        End Get
        Set(value As Boolean)
            ' Encrypted databases must keep reference-only identification: turning it off is
            ' refused and the flag is forced back to True.
            If ww.ActiveArticleDatabase.IsEncrypted AndAlso Not value Then
                    ww.ReferenceRecognitionFlag = True
                    MsgBox(My.Resources.MUST_USE_REF_ONLY, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                Exit Property
            End If
            Try
                If value Then
                    ' Turning reference-only on first asks MyUtility for a duplicated reference;
                    ' if one comes back it is shown to the user and the flag is left unchanged,
                    ' because references must be unique for this mode.
                    Dim DuplicatedReference As String = MyUtility.ArticleCanUseReferenceOnlyIdentification(_conMgr)
                    If DuplicatedReference IsNot Nothing Then
                        System.Windows.Forms.MessageBox.Show(String.Format(My.Resources.MSGBOX_REFRECFLAG_DUPLREF, DuplicatedReference), My.Resources.MSGBOX_REFRECFLAG_DUPLREF_TITLE, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                        Exit Property
                    End If
                End If
                ww.ReferenceRecognitionFlag = value
                If value Then
                    System.Windows.Forms.MessageBox.Show(My.Resources.MSGBOX_REFRECFLAG_ONLY, My.Resources.MSGBOX_TITLE_INFORMATION, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Else
                    System.Windows.Forms.MessageBox.Show(My.Resources.MSGBOX_REFRECFLAG_ALL, My.Resources.MSGBOX_TITLE_INFORMATION, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                Utility.MyError(ex, True)
            End Try
        End Set
    End Property

    Public ReadOnly Property MapNegotiationOnMaterial As Boolean
        Get
            Return ww.ActiveArticleDatabase.MapNegotiationOnMaterial
        End Get
    End Property

    Public ReadOnly Property MapEfficiencyOnWorkforce As Boolean
        Get
            Return ww.ActiveArticleDatabase.MapEfficiencyOnWorkforce
        End Get
    End Property

    Public ReadOnly Property SimpleFilter As Boolean
        Get
            ' Read by both expression parsers, cmbFilter_SelectedIndexChanged and LoadTree, and
            ' saved into the settings.
            Return btnSimpleFilter.Pressed
        End Get
    End Property

    Public ReadOnly Property EnableTreeMultiSelect As Boolean
        Get
            Return chkEnableTreeMultiSelect.Checked
        End Get
    End Property

    Private Sub ww_MyDragDropCompleted(sender As MyWorkbookView, e As DragDropEffects) Handles ww.MyDragDropCompleted
        ' Once a drag finishes, the selection is cleared whatever the resulting effect was.
        ww.CancelSelectedArticles()
    End Sub

    Private Sub ww_MyEntireRowSelected(sender As MyWorkbookView) Handles ww.MyEntireRowSelected
        ww.Focus()
    End Sub

    Private Sub ww_RangeSelectionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles ww.RangeSelectionChanged
        ' The old cell value is stored before the guard is checked, so ww_RangeChanged always gets
        ' the value from before the edit, even for selections made by code.
        _lastCellValue = ww.ActiveCell.Value
        If Not _selectionInProgress Then
            Try
                If _currentViewMode = ViewMode.Edit Then
                    ' In Edit view, selecting a header row above FirstDataRow attaches the header
                    ' context menu and a data row removes it; AdaptRibbon runs only when the menu
                    ' actually changes.
                    If e.RangeSelection.Row < ww.FirstDataRow Then
                        If ww.ContextMenuStrip IsNot Me.ContextMenuMinuteHeaders Then
                            ww.ContextMenuStrip = Me.ContextMenuMinuteHeaders
                            AdaptRibbon()
                        End If
                    ElseIf ww.ContextMenuStrip IsNot Nothing Then
                        ww.ContextMenuStrip = Nothing
                        AdaptRibbon()
                    End If
                    ' A click in column 0 of a data row widens the selection to entire rows, marks
                    ' every row in every area with "1"c, and moves the active cell to the first
                    ' data column of the first selected row. The guard keeps these changes from
                    ' re-entering this handler.
                    If e.RangeSelection.Column = 0 AndAlso e.RangeSelection.Row >= ww.FirstDataRow Then
                        Try
                            _selectionInProgress = True
                            ww.RangeSelection = ww.RangeSelection.EntireRow
                            For Each r As SpreadsheetGear.IRange In ww.RangeSelection.Areas
                                Dim first As Integer = r.Row
                                Dim last As Integer = Utility.RangeLastRow(r)
                                For k As Integer = first To last
                                    ww.SelectArticle(k, "1"c, False)
                                Next
                            Next
                            ww.ActiveWorksheet.Range(ww.RangeSelection.Row, ww.FirstDataColumn).Activate()
                        Finally
                            _selectionInProgress = False
                        End Try
                    End If
                Else
                    ww.ContextMenuStrip = Nothing
                End If
                ' Sorting is offered only for a single-column selection in the header rows on a
                ' column that ww reports as sortable; the menu text then names that header without
                ' its " >>" suffix.
                SortToolStripMenuItem.Enabled = e.RangeSelection.ColumnCount = 1 AndAlso e.RangeSelection.Row < ww.FirstDataRow AndAlso ww.ColumnIsSortable(e.RangeSelection.Column)
                SortToolStripMenuItem.Text = If(SortToolStripMenuItem.Enabled, "Sort by " & ww.ActiveWorksheet.Range(ww.HeaderRow, e.RangeSelection.Column).Formula.Replace(" >>", ""), "Sort")
            Catch ex As Exception
                Utility.MyError(ex, True)
            End Try
        End If
    End Sub

    Private Sub ww_SelectedArticlesChanged(selectedArticlesNo As Integer) Handles ww.SelectedArticlesChanged
        SetInsertArticlesControls
    End Sub

    Private Sub SetInsertArticlesControls()
        ' The insert-with-replace button is off when more than one article is selected and only F8
        ' is allowed; otherwise it follows AllowF8. For example, 3 selected with F8 allowed and F7
        ' not gives disabled, and with both allowed gives enabled.
        btnCancelSelection.Enabled = ww.SelectedArticlesCount > 0
        btnIns.Enabled = Me.AllowF7
        btnInsWithReplace.Enabled = If(ww.SelectedArticlesCount > 1 AndAlso Me.AllowF8 AndAlso Not Me.AllowF7, False, Me.AllowF8)
    End Sub
  
    Private Sub tw_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tw.AfterSelect
        ' Acts only on user selections in single-select mode; the programmatic selection from
        ' FindTreeValue arrives with Action Unknown and is ignored. The node tag becomes a prefix
        ' filter on the tree-bound column, so tag "12" gives "12*".
        If _selectionInProgress OrElse e.Action = TreeViewAction.Unknown OrElse EnableTreeMultiSelect Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim filterExp As String = tw.SelectedNode.Tag.ToString() & "*"
            Dim columnName As String = ww.TreeStructureBound.ToString
            If Not ww.FilterArticles(columnName, New String() {filterExp}) Then
                System.Windows.Forms.MessageBox.Show(String.Format(My.Resources.MSGBOX_FILTER_NO_ARTICLES, tw.SelectedNode.Tag.ToString(), columnName), My.Resources.MSGBOX_FILTER_NO_ARTICLES_TITLE, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                ww.FilterArticles(ww.SortedColumnID, Nothing)
            End If


        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

 
    Private Sub tw_MouseClick(sender As Object, e As MouseEventArgs) Handles tw.MouseClick
        ' In checkbox mode right-clicks are ignored. Otherwise a right-click searches for the
        ' node's tag in the bound column without filtering, then clears the tree selection and
        ' returns focus to the grid.
        If EnableTreeMultiSelect Then Exit Sub
        Try
            If e.Button = MouseButtons.Right Then
                Dim selectedNode As TreeNode = tw.GetNodeAt(e.Location)
                If selectedNode IsNot Nothing Then
                    ww.FindArticles(selectedNode.Tag.ToString, ww.TreeStructureBound.ToString, False)
                End If
                tw.SelectedNode = Nothing
                ww.Select()
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub
    Private Sub tw_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles tw.AfterCheck
        Try
            Dim checkedNodes As List(Of TreeNode) = New List(Of TreeNode)
            ' Collects checked nodes at every depth and builds one prefix filter per tag, shown
            ' joined by ";" in cmbFilter; for example, checked tags "A" and "B1" give "A*;B1*". If
            ' nothing matches, the filter is cleared and the combo shows the all-articles label.
            GetCheckedNodes(tw.Nodes, checkedNodes)
            Dim filterList As List(Of String) = New List(Of String)
            For Each n As TreeNode In checkedNodes
                filterList.Add(n.Tag & "*")
            Next
            Dim columnName As String = ww.TreeStructureBound.ToString
            Dim filterExp As String = String.Join(";", filterList)
            If ww.FilterArticles(columnName, filterList) Then
                cmbFilter.Text = filterExp
            Else
                System.Windows.Forms.MessageBox.Show(String.Format(My.Resources.MSGBOX_FILTER_NO_ARTICLES, filterExp, columnName), My.Resources.MSGBOX_FILTER_NO_ARTICLES_TITLE, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                ww.FilterArticles(ww.SortedColumnID, Nothing)
                cmbFilter.Text = My.Resources.FILTER_ALL_ARTICLES
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

   
    Private Sub DisplayArticleDetails(ByVal RowID As Long)
        ' Does nothing while the user is typing in the search box, so the typed text is not
        ' overwritten. The guard makes the search box update leave the search timer stopped. The
        ' tree node matching the tree-bound field of the current article is then selected.
        If _selectionInProgress OrElse txtField.Focused Then Exit Sub
        _selectionInProgress = True
        txtField.Text = ww.CurrentSortColumnValue
        txtField.SelectAll()
        FindTreeValue(tw, ww.GetCurrentFieldValue(ww.TreeStructureBound.ToString))
        _selectionInProgress = False
    End Sub
    ''' <summary>
    ''' Result of the recursive FindTreeValue search; reset at the start of each search.
    ''' </summary>
    Private treeValueTreeNode As TreeNode
     Private Sub FindTreeValue(ByVal n As TreeNode, ByVal value As String, ByVal caseSensitive As Boolean)
        ' A node matches when the value starts with its tag, and only the children of matching
        ' nodes are visited; the deepest match found wins. For example, value "1203" under nodes
        ' "1" > "12" > "120" selects "120". In case-insensitive mode the caller has already
        ' lowered the value, and the tag is lowered here.
        If (caseSensitive AndAlso value.StartsWith(n.Tag.ToString()) OrElse
                    Not caseSensitive AndAlso value.StartsWith(n.Tag.ToString().ToLowerInvariant)) Then
            If treeValueTreeNode Is Nothing OrElse treeValueTreeNode.Level < n.Level Then
                treeValueTreeNode = n
            End If
            For Each node As TreeNode In n.Nodes
                FindTreeValue(node, value, caseSensitive)
            Next
        End If
    End Sub

    Private Sub FindTreeValue(ByVal aTreeView As TreeView, ByVal value As String)
        treeValueTreeNode = Nothing
        ' Only file databases whose tree is bound to a column other than "Reference" compare
        ' case-sensitively; every other case lowers both sides.
        Dim caseSensitive As Boolean = If(_conMgr.IsFileDatabase, ww.TreeStructureBound.ToString <> "Reference", False)
        If Not caseSensitive Then
            value = value.ToLowerInvariant
        End If
        ' Top-level nodes are scanned only until one branch yields a match. The match is expanded
        ' and selected, and when none is found the selection is cleared. Selecting by code raises
        ' AfterSelect with Action Unknown, which tw_AfterSelect ignores.
        For Each n As TreeNode In aTreeView.Nodes
            If treeValueTreeNode Is Nothing Then
                FindTreeValue(n, value, caseSensitive)
            End If
        Next
        If treeValueTreeNode IsNot Nothing Then treeValueTreeNode.Expand
        aTreeView.SelectedNode = treeValueTreeNode
    End Sub
#End Region
#End Region

#Region "Local sub"
    Private Sub Localize()
        ' Runs in the constructor right after InitializeComponent so the context-menu texts come
        ' from the resources.
        InsertColumnToolStripMenuItem.Text = My.Resources.Resources.ContextMenu_InsertColumns
        RemoveColumnToolStripMenuItem.Text = My.Resources.Resources.ContextMenu_RemoveColumns
        CutColumnToolStripMenuItem.Text = My.Resources.Resources.ContextMenu_CutColumns
        PasteColumnsToolStripMenuItem.Text = My.Resources.Resources.ContextMenu_PasteColumns
        ColumnWidthToolStripMenuItem.Text = My.Resources.Resources.ContextMenu_ColumnWidth
        MoveColumnLeftToolStripMenuItem.Text = My.Resources.Resources.ContextMenu_MoveColumnLeft
        MoveColumnRightToolStripMenuItem.Text = My.Resources.Resources.ContextMenu_MoveColumnRight
        DefaultColumnsToolStripMenuItem.Text = My.Resources.Resources.ContextMenu_DefaultColumns
    End Sub

    Private Sub LocalizeRibbonButton(btn As ToolStripButton, Text As String, ToolTipDescription As String)
        btn.Text = Text
        btn.ToolTipText = ToolTipDescription
    End Sub

    Private Sub LoadTree(treeID As Int32)
        Try
            ' Index 0 means no tree filter; any other entry is parsed like cmbFilter, split on ";"
            ' with the same wildcard wrapping under SimpleFilter.
            Dim exp As String = If(cmbTreeFilter.SelectedIndex = 0, "", cmbTreeFilter.Text)
            Dim Filters As New List(Of String)
            Dim s As String() = exp.Split(";"c)
            For Each filterItems As String In s.Where(Function(a) a.Trim.Length > 0)
                Filters.Add(If(SimpleFilter AndAlso filterItems.IndexOfAny({"*"c, "%"c, "_"c, "?"c}) = -1, "*" + filterItems + "*", filterItems))
            Next
            ' TreeTable builds the nodes using getTag as the tag reader, the tree language chosen
            ' in cmbLanguages and the database's hide-code flag.
            TreeTable.LoadTree(_conMgr, treeID, tw, AddressOf getTag, DatabaseLanguage.GetTreeLangCode(MyAPI, cmbLanguages), ww.ActiveArticleDatabase.HideCodeInTree, Filters)
            If tw.Nodes.Count > 0 Then
                ' A new expression is remembered only if the tree it produced is not empty, with
                ' the same 26-item limit as cmbFilter.
                If Not String.IsNullOrEmpty(exp) AndAlso Not cmbTreeFilter.Items.Contains(exp) Then
                    cmbTreeFilter.Items.Add(exp)
                    If cmbTreeFilter.Items.Count > C_MAX_FILTER_ITEMS Then
                        cmbTreeFilter.Items.RemoveAt(2)
                    End If
                End If
            End If
            _treeLoaded = True
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Function getTag(node As TreeNode) As String
        Return node.Tag
    End Function

    Private Sub btnExport_Activate(sender As Object, e As EventArgs) Handles btnExport.Click
        ' Encrypted databases cannot be exported; ExportArticles repeats this check for its other
        ' callers.
        If ww.ActiveArticleDatabase.IsEncrypted Then
            MsgBox(My.Resources.Resources.CannotExportProtectedDb, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
        Else
            ExportArticles(EExportType.EntireDB)
        End If
    End Sub

    Private Sub OnDetailCopyTo(Overwrite As Boolean)

        ' Does nothing unless F7 or F8 is allowed. With no selection, the active row is selected
        ' first: "0"c with True for overwrite, "1"c with False otherwise.
        If Me.AllowF7 OrElse Me.AllowF8 Then
            Try
                If ww.SelectedArticlesCount = 0 Then
                    If Overwrite Then
                        ww.SelectArticle(ww.ActiveCell.Row, "0"c, True)
                    Else
                        ww.SelectArticle(ww.ActiveCell.Row, "1"c, False)
                    End If
                End If
                ww.CopySelectedArticles(DropDownArticlesImage)
                ' notify user choose whether current record must be forced to update existing or insert new
                Dim clearSelection As Boolean
                ' The copied articles go to clArticleManagement.RaiseDetailCopyTo together with
                ' the overwrite choice; the selection is cancelled only if clearSelection comes
                ' back True.
                clArticleManagement.RaiseDetailCopyTo(Me, DropDownArticlesImage, Overwrite, clearSelection)
                If clearSelection Then
                    ww.CancelSelectedArticles()
                End If
            Catch ex As Exception
                Utility.MyError(ex, True)
            End Try
        End If
    End Sub

  
    Private Sub GetCheckedNodes(nodes As TreeNodeCollection, checkedNodes As List(Of TreeNode))
        ' Depth-first walk that descends into every node's children whether or not the parent is
        ' checked, so a checked child under an unchecked parent is still found.
        For Each n In nodes
            If n.Checked Then
                checkedNodes.Add(n)
            End If
            GetCheckedNodes(n.Nodes, checkedNodes)
        Next
    End Sub
#End Region


#Region "Handle clicks on Context Menu"
    Private Sub InsertColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertColumnToolStripMenuItem.Click
        Try
            InsertColumns()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Public Sub InsertColumns()
        ' Nothing happens unless the selection allows column insertion. The dialog appears at the
        ' mouse position only if it has fields to offer, and it is disposed in either case.
        If WbkViewColumns.CheckIsColumnsInsertAllowed(ww.RangeSelection) Then
            Dim myDialog As New frmInsertColumns(ww, frmInsertColumns.InsertType.UserFields, Nothing)
            If myDialog.ListByName.Count > 0 Then
                myDialog.Location = Cursor.Position
                myDialog.ShowDialog()
            End If
            myDialog.Dispose()
        End If
    End Sub

    Private Sub InsertSetOfFieldsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertSetOfFieldsToolStripMenuItem.Click
        Try
            InsertSetOfFields
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Public Sub InsertSetOfFields()
        ' Same flow as InsertColumns, with the dialog listing sets of fields instead of single
        ' user fields.
        If WbkViewColumns.CheckIsColumnsInsertAllowed(ww.RangeSelection) Then
            Dim myDialog As New frmInsertColumns(ww, frmInsertColumns.InsertType.SetOfFields, Nothing)
            If myDialog.ListByName.Count > 0 Then
                myDialog.Location = Cursor.Position
                myDialog.ShowDialog()
            End If
            myDialog.Dispose()
        End If
    End Sub

    Private Sub RemoveColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveColumnToolStripMenuItem.Click
        ' Column commands run through Utility.MenuAction with this form; the public methods next
        ' to each handler let outside callers run the same actions.
        Utility.MenuAction(Me, AddressOf RemoveColumn)
    End Sub

    Public Sub RemoveColumn()
        ww.ColumnsRemove(False)
    End Sub

    Private Sub ColumnWidthToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ColumnWidthToolStripMenuItem.Click
        Utility.MenuAction(Me, AddressOf ww.ColumnWidth)
    End Sub

    Public Sub ColumnWidth()
        Utility.MenuAction(Me, AddressOf ww.ColumnWidth)
    End Sub

    Private Sub CutColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CutColumnToolStripMenuItem.Click
        Utility.MenuAction(Me, AddressOf CutColumn)
    End Sub

    Public Sub CutColumn()
        ww.ColumnsRemove(True)
    End Sub

    Private Sub PasteColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PasteColumnsToolStripMenuItem.Click
        Utility.MenuAction(Me, AddressOf ww.ColumnsPaste)
    End Sub

    Public Sub PasteColumns()
        Utility.MenuAction(Me, AddressOf ww.ColumnsPaste)
    End Sub

    Private Sub MoveColumnLeftToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MoveColumnLeftToolStripMenuItem.Click
        Utility.MenuAction(Me, AddressOf MoveColumnLeft)
    End Sub

    Public Sub MoveColumnLeft()
        Utility.MenuAction(Me, AddressOf ww.ColumnsLeft)
    End Sub

    Private Sub MoveColumnRightToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MoveColumnRightToolStripMenuItem.Click
        Utility.MenuAction(Me, AddressOf MoveColumnRight)
    End Sub

    Public Sub MoveColumnRight()
        Utility.MenuAction(Me, AddressOf ww.ColumnsRight)
    End Sub

    Private Sub DefaultColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefaultColumnsToolStripMenuItem.Click
        Utility.MenuAction(Me, AddressOf ww.ColumnsDefaultFormat)
    End Sub

    Private Sub DefaultColumnTitlesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DefaultColumnTitlesToolStripMenuItem.Click
        Utility.MenuAction(Me, AddressOf DefaultColumnTitles)
    End Sub

    Public Sub DefaultColumns()
        Utility.MenuAction(Me, AddressOf ww.ColumnsDefaultFormat)
    End Sub

    Public Sub DefaultColumnTitles()
        Utility.MenuAction(Me, AddressOf ww.ColumnsDefaultTitles)
    End Sub

    Private Sub SortToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SortToolStripMenuItem.Click
        Try
            ' Sorts by the selected header's column; the item is enabled only under the conditions
            ' set in ww_RangeSelectionChanged.
            Cursor = Cursors.WaitCursor
            ww.SortByColumn(ww.RangeSelection.Column)
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Public Sub InsertNewArticle()
        ' Insertion is refused for encrypted databases and for managed databases not opened by a
        ' manager. The guard keeps the selection and range events raised by the new row from
        ' running their handlers.
        If ww.ActiveArticleDatabase.IsEncrypted Then
            MsgBox(My.Resources.CANNOT_INSERT_IN_PROTECTED, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Exit Sub
        End If
        If ww.ActiveArticleDatabase.IsManaged AndAlso Not ww.ActiveArticleDatabase.IsOpenedByManager Then
            System.Windows.Forms.MessageBox.Show(My.Resources.MANAGEDDB_INSERTARTICLENOTALLOWED, My.Resources.MANAGEDDB_MSGBOX_TITLE, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Try
            _selectionInProgress = True
            ww.AddNewArticle()
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            _selectionInProgress = False
        End Try
    End Sub

    Public Sub DeleteSelectedArticle()
        Try
            ' The guard covers the whole delete, early exit included, because Finally lowers it.
            ' An empty sheet does nothing; with no selection the active row is selected so the
            ' confirmation always shows a count of at least one.
            _selectionInProgress = True
            If Utility.IsEmptySheet(ww.ActiveWorksheet, ww.HeaderRow) Then
                Exit Sub
            End If
            If ww.SelectedArticlesCount = 0 Then
                ww.SelectArticle(ww.ActiveCell.Row, ControlChars.NullChar, False)
            End If
            If System.Windows.Forms.MessageBox.Show(String.Format(My.Resources.MsgBox_DeleteSelectedArticles, ww.SelectedArticlesCount), "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                ww.RemoveSelectedArticles()
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            _selectionInProgress = False
        End Try
    End Sub

    Public Sub DisplayFieldManager()
        ' Same access rules as InsertNewArticle. After OK the column map is refreshed and the
        ' language combo is refilled, keeping the current language because the fields may have
        ' changed.
        If ww.ActiveArticleDatabase.IsEncrypted Then
            MsgBox(My.Resources.CANNOT_FIELD_MANAGER, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Exit Sub
        End If
        If ww.ActiveArticleDatabase.IsManaged AndAlso Not ww.ActiveArticleDatabase.IsOpenedByManager Then
            System.Windows.Forms.MessageBox.Show(My.Resources.MANAGEDDB_FIELDMANAGERNOTALLOWED, My.Resources.MANAGEDDB_MSGBOX_TITLE, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        Dim fieldManager As New frmFieldManager(MyAPI, ww.ActiveArticleDatabase, "")
        If fieldManager.ShowDialog() = DialogResult.OK Then
            ww.UpdateColumnDefinitionMap()
            FillLanguageComboBox(DatabaseLanguage.GetLangCode(cmbLanguages))
        End If
        fieldManager.Dispose()
    End Sub

    Public Sub ExportArticles(exportType As EExportType)
        If ww.ActiveArticleDatabase.IsEncrypted Then
            MsgBox(My.Resources.Resources.CannotExportProtectedDb, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Exit Sub
        End If
        Try
            Dim exportDlg As New frmArticleExport(exportType)
            Dim answer As DialogResult = exportDlg.ShowDialog()
            If answer = DialogResult.OK Then
                ' Exporting the selection needs at least one selected article. The waiting bar
                ' started before the export is stopped in Finally, which also runs when the dialog
                ' is cancelled or refused.
                If exportDlg.SelectedExportType = EExportType.Selection AndAlso ww.SelectedArticlesCount = 0 Then
                    System.Windows.Forms.MessageBox.Show(My.Resources.MSGBOX_SELECT_ARTICLES_TO_EXPORT, My.Resources.MSGBOX_SELECT_ARTICLES_TITLE, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Else
                    MyAPI.MainWaitingBar.StartProcess(My.Resources.ARTICLEEXPORT_FORM_TEXT, 100, True, False, 5000)
                    ww.Export(exportDlg.SelectedExportType)
                End If
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            MyAPI.MainWaitingBar.StopAllProcesses()
        End Try
    End Sub

    Public Sub EditTree()
        ' Encrypted trees cannot be edited. After OK, the new bound column and hide-code flag are
        ' applied and the tree is rebuilt.
        If ww.ActiveArticleDatabase.IsEncrypted Then
            MsgBox(My.Resources.CANNOT_EDIT_PROTECTED_TREE, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Exit Sub
        End If
        Try
            Dim _frmEditTree As New frmEditTree(ww.ActiveArticleDatabase, ww.TreeStructureBound, DatabaseLanguage.GetTreeLangCode(MyAPI, cmbLanguages))
            Dim result As DialogResult = _frmEditTree.ShowDialog()
            If result = DialogResult.OK Then
                ww.TreeStructureBound = _frmEditTree.TreeStructureBound
                ww.ActiveArticleDatabase.HideCodeInTree = _frmEditTree.HideCodeInTree
                LoadTree(_dbInfo.TreeID)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub
#End Region

    Private Sub AdaptRibbon()
        ' Runs only in Edit view and never re-entrantly, since AdaptRibbonBusy is shared through
        ' MDIChildHandler. With an embedded workbook open, the ribbon is left to that workbook;
        ' otherwise the snapshot is refreshed and sent with a header context when the selection
        ' starts above FirstDataRow.
        If ww.EditMode AndAlso Not MDIChildHandler.AdaptRibbonBusy Then
            Try
                MDIChildHandler.AdaptRibbonBusy = True
                If IsEmbeddedWorkbook Then
                    clEmbed.AdaptRibbon
                Else
                    _currentSettings.IdentificationReferenceChecked = ww.ReferenceRecognitionFlag
                    _currentSettings.QueryForeignChecked = ww.QueryForeignProgram
                    ' "x" in the EmbeddedExcel or EmbeddedWord field marks an attachment, the same
                    ' marker that ww_DoubleClick tests and ReImportDocument writes.
                    _currentSettings.ExcelDocumentInRow = (ww.GetCurrentFieldValue("EmbeddedExcel") = "x")
                    _currentSettings.WordDocument = (ww.GetCurrentFieldValue("EmbeddedWord") = "x")
                    _currentSettings.CentralizedStorage = ww.CentralizedStorage
                    _currentSettings.UseExternalRebates = UseExternalRebates
                    _currentSettings.ManageDatabase = ww.ActiveArticleDatabase.ManageDatabase
                    _currentSettings.ManageDatabaseEnabled = ww.ActiveArticleDatabase.IsOpenedByManager
                    _currentSettings.MapNegotiationOnMaterial = ww.ActiveArticleDatabase.MapNegotiationOnMaterial
                    _currentSettings.MapEfficiencyOnWorkforce = ww.ActiveArticleDatabase.MapEfficiencyOnWorkforce
                    MyAPI.Mainform.EnableDisableControls(ww.RangeSelection, ww.ActiveCell, QDVView.ArticleDatabase,
                                                         If(ww.RangeSelection.Row < ww.FirstDataRow, Common.Context.Article_Header, Common.Context.Article), _currentSettings, Nothing,
                                                         Common.Context.Article, String.Empty, True, 0, Nothing, "")
                End If
            Finally
                MDIChildHandler.AdaptRibbonBusy = False
            End Try
        End If
    End Sub
    'MDI
    Private Sub frmArticleManager_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Works only as an MDI child: reconnects an embedded workbook, then refreshes the ribbon,
        ' the zoom slider and the window list.
        If Me.MdiParent IsNot Nothing Then
            If IsEmbeddedWorkbook Then
                clEmbed.ConnectToGUI
            End If
            AdaptRibbon()
            SetSliderValue(ZoomFactor)
            MDIChildHandler.AdaptWindowsSelection()
        End If
    End Sub

    ''' <summary>
    ''' Arrow images drawn on Splitter1, created on Load; its Click event toggles the tree pane.
    ''' </summary>
    Private WithEvents splitterimageleft As clImageInSplitter

    Private Sub DisplayArrowsInSplitters()
        splitterimageleft = New clImageInSplitter(ImageList1.Images(0), ImageList1.Images(1), Splitter1, pnlLeft, pnlLeft)
    End Sub

    Private Sub PositionImagesInSplitters()
        If splitterimageleft IsNot Nothing Then
            splitterimageleft.PositionImagesInSplitters()
        End If
    End Sub

    Private Sub splitterimageleft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles splitterimageleft.Click
        ShowTree(Not pnlLeft.Visible)
    End Sub

    Private Sub frmArticleManager_Load(sender As Object, e As EventArgs) Handles Me.Load
        DisplayArrowsInSplitters()
    End Sub

    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Minimizing in Standard view switches to Reduced, and maximizing in Reduced switches back
        ' to Standard, each time going back to a normal window state. UpdateSettings runs after
        ' the switch, so the geometry is stored under the new mode.
        If Me.WindowState = FormWindowState.Minimized And _currentViewMode = ViewMode.Standard Then
            Me.WindowState = FormWindowState.Normal
            SetArticlesView(ViewMode.Reduced)
            UpdateSettings()
        ElseIf Me.WindowState = FormWindowState.Maximized And _currentViewMode = ViewMode.Reduced Then
            Me.WindowState = FormWindowState.Normal
            SetArticlesView(ViewMode.Standard)
            UpdateSettings()
        Else
            PositionImagesInSplitters()
        End If
    End Sub

    ''' <summary>
    ''' Opens cell format dialog for the selected cells.
    ''' </summary>
    Private Sub FormatCellsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FormatCellsToolStripMenuItem.Click
        FormatCells()
    End Sub

    Private Sub FieldManagerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FieldManagerToolStripMenuItem.Click
        Try
            DisplayFieldManager()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

#Region "Embedded workbook"
    ''' <summary>
    ''' Set when a numeric-keypad decimal key was turned into a comma, so the matching KeyUp and
    ''' KeyPress are translated the same way.
    ''' </summary>
    Private KeysDecimal As Boolean = False

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        ' When the decimal separator is ",", the keypad decimal key is passed on as the comma key
        ' with Ctrl kept; every other key goes through unchanged.
        If e.KeyCode = Keys.Decimal And DecimalSeparator = "," Then
            Dim commaArgs As New KeyEventArgs(Keys.Oemcomma Or If(e.Control, Keys.Control, Keys.None))
            KeysDecimal = True
            MyBase.OnKeyDown(commaArgs)
        Else
            KeysDecimal = False
            MyBase.OnKeyDown(e)
        End If

    End Sub

    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        If e.KeyCode = Keys.Decimal And KeysDecimal Then
            Dim commaArgs As New KeyEventArgs(Keys.Oemcomma Or If(e.Control, Keys.Control, Keys.None))
            MyBase.OnKeyUp(commaArgs)
        Else
            MyBase.OnKeyUp(e)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        ' The "." character produced by the translated key press becomes "," so the typed text
        ' matches the separator.
        If e.KeyChar = "." And KeysDecimal Then
            e.KeyChar = ","
        End If
        MyBase.OnKeyPress(e)
    End Sub

    Public Sub CreateInRowWorkbook()
        ' Opens an empty embedded workbook for the active row; passing a Nothing blob also turns
        ' on edit mode in EmbeddedActivate.
        EmbeddedActivate(ww.GetRowID(ww.ActiveCell.Row), 0, 0, "", Nothing)
    End Sub

    Public Sub EditInRowWorkbook()
        Dim rowid As Long = ww.GetRowID(ww.ActiveCell.Row)
        ' Opens the stored workbook blob for the active row; a row with no blob does nothing.
        Dim blob As Byte() = ww.ActiveArticleDatabase.GetArticleInfoBlob(rowid, "EmbeddedExcel")
        If blob IsNot Nothing Then
            EmbeddedActivate(rowid, 0, 0, 0, blob)
        End If
    End Sub

    Public Sub DeleteInRowWorkbook()
        ww.DeleteEmbeddedWorkbook(ww.ActiveCell.Row)
        _currentSettings.ExcelDocumentInRow = False
        AdaptRibbon()
    End Sub

    Public Sub CreateInRowDocument()
        ' Works only when MainForm.WordVersion is at least 11. A merging source file is prepared
        ' from the active estimate and the editor opens with an empty file name, so a new document
        ' is created.
        If MainForm.WordVersion >= 11 Then
            Dim mergingWorkbook As IWorkbook = Nothing
            Dim MergingFileName As String = Utility.PrepareMergingSourceFile(MyAPI, ActiveEstimate, Nothing, False, "", 0, False, False, mergingWorkbook)
            Mainform.EditFileInWord("", "Articles", MergingFileName, False, "")
        End If
    End Sub

    Public Sub EditInRowDocument()
        ' The stored blob is written to a temporary .docx file and opened together with a merging
        ' source; the usage "Articles" is the one ReImportDocument accepts.
        Dim rowid As Long = ww.GetRowID(ww.ActiveCell.Row)
        Dim blob As Byte() = ww.ActiveArticleDatabase.GetArticleInfoBlob(rowid, "EmbeddedWord")
        If blob IsNot Nothing Then
            Dim filename As String = MyAPI.GetQdvTempFileName("docx", "QDVtemp_", False)
            MyAPI.MyBlobManager.ByteArrayToFile(blob, filename)
            Dim mergingWorkbook As IWorkbook = Nothing
            Dim MergingFileName As String = Utility.PrepareMergingSourceFile(MyAPI, ActiveEstimate, Nothing, False, "", 0, False, False, mergingWorkbook)
            Mainform.EditFileInWord(filename, "Articles", MergingFileName, False, "")
        End If
    End Sub

    Public Sub DeleteInRowDocument()
        ' Removes the attachment for the active row and clears the snapshot flag so the ribbon
        ' updates at once.
        ww.DeleteEmbeddedDocument(ww.ActiveCell.Row)
        _currentSettings.WordDocument = False
        AdaptRibbon()
    End Sub

    Public Sub ImportInRowDocument()
        ' An empty result means no file was chosen, so nothing is imported.
        Dim FileToImport As String = Utility.GetWordDocumentToImport
        If FileToImport <> "" Then
            ReImportDocument(FileToImport, "Articles")
        End If
    End Sub

    Public Sub ExportInRowDocument()
        ' Exports the active row's stored document with a merging source prepared from the active
        ' estimate; a row with no blob does nothing.
        Dim rowid As Long = ww.GetRowID(ww.ActiveCell.Row)
        Dim blob As Byte() = ww.ActiveArticleDatabase.GetArticleInfoBlob(rowid, "EmbeddedWord")
        If blob IsNot Nothing Then
            Dim mergingWorkbook As IWorkbook = Nothing
            Dim MergingFileName As String = Utility.PrepareMergingSourceFile(MyAPI, ActiveEstimate, Nothing, False, "", 0, False, False, mergingWorkbook)
            Utility.ExportWordDocument(MyAPI, blob, MergingFileName)
        End If
    End Sub

    Friend Sub ReImportDocument(FileName As String, WordUsage As String)
        ' Only the "Articles" usage is handled. The file's bytes are stored as the EmbeddedWord
        ' blob of the article keyed by RowID, then the cell gets the "x" marker and the ribbon is
        ' refreshed. The target row is whatever row is active when this runs.
        If WordUsage = "Articles" Then
            Dim rowid As Long = ww.GetRowID(ww.ActiveCell.Row)
            Dim Valuelist As New Dictionary(Of String, Object)
            Dim myblob As Byte() = MyAPI.MyBlobManager.FileToByteArray(FileName)
            Valuelist.Add("EmbeddedWord", myblob)
            Valuelist.Add("RowID", rowid)
            ww.ActiveArticleDatabase.WriteArticleInfo(Valuelist, False)
            ww.UpdateEmbeddedDocumentField(ww.ActiveCell.Row, "x")
            _currentSettings.WordDocument = True
            AdaptRibbon()
        End If
    End Sub

    Private Sub EmbeddedActivate(rowid As Long, taskindex As String, Linenumber As Integer, ReturnName As String, blob As Byte())
        Try
            ' A half-transparent grey rectangle named "EmbeddedCover" covers the grid while it is
            ' disabled; EmbeddedDeactivate deletes it by that name. Creating clEmbed makes
            ' IsEmbeddedWorkbook True, which changes how AdaptRibbon and activation behave. For a
            ' new workbook (blob Nothing), edit mode is switched on when the command is available.
            ww.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = False
            Dim EmbeddedCover As SpreadsheetGear.Shapes.IShape =
                ww.ActiveWorksheet.Shapes.AddShape(SpreadsheetGear.Shapes.AutoShapeType.Rectangle, 0, 0, 1000, 1000)
            EmbeddedCover.Name = "EmbeddedCover"
            EmbeddedCover.Fill.BackColor.RGB = SpreadsheetGear.Colors.Gray
            EmbeddedCover.Fill.Transparency = 0.5
            ww.Enabled = False
            wbViewEmbedded.Visible = True
            wbViewEmbedded.BringToFront()
            EmbeddedPosition()
            clEmbed = New MelneRia.clEmbeddedWorkbook(MyAPI, Mainform, Me, wbViewEmbedded, ww.ActiveArticleDatabase, ActiveEstimate, rowid, blob, ZoomFactor)
            EmbeddedBlob = blob
            wbViewEmbedded.Select()
            AdaptControls(False)
            If blob Is Nothing AndAlso ApplicationCommands.EditMode.Enabled Then
                ApplicationCommands.EditMode.Data = True
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Sub EmbeddedDeactivate()
        ' Undoes EmbeddedActivate: the workbook is disposed and the grid and side controls are
        ' enabled again. clEmbed is cleared before AdaptRibbon so the ribbon is rebuilt for the
        ' grid.
        If clEmbed IsNot Nothing Then
            clEmbed.DisableEditing()
            clEmbed.Dispose()
        End If
        clEmbed = Nothing
        ww.Enabled = True
        ww.Select()
        AdaptControls(True)
        ww.ActiveWorkbookWindowInfo.DisplayHorizontalScrollBar = True
        SetSliderValue(ZoomFactor)
        ww.ActiveWorksheet.Shapes("EmbeddedCover").Delete()
        wbViewEmbedded.Visible = False
        AdaptRibbon()
    End Sub

    Private Sub EmbeddedPosition()
        ' The embedded view covers the grid except a 150-pixel strip on the left; ww_SizeChanged
        ' calls this again while a workbook is open.
        With wbViewEmbedded
            .Width = ww.Width - 150
            .Height = ww.Height
            .Top = ww.Top
            .Left = ww.Left + 150
        End With
    End Sub

    Private Sub EmbeddedWorkbookClosed(clEmbedded As MelneRia.clEmbeddedWorkbook) Handles clEmbed.WorkbookClosed
        EmbeddedDeactivate()
    End Sub

    Private Sub EmbeddedWorkbookSavedAndClosed(clEmbedded As MelneRia.clEmbeddedWorkbook) Handles clEmbed.WorkbookSavedAndClosed
        Try
            ' The workbook blob is saved to the active row before the overlay is removed;
            ' deactivation runs even if saving fails.
            ww.SaveEmbeddedWorkbook(ww.ActiveCell.Row, clEmbed.Excelblob)
            _currentSettings.ExcelDocumentInRow = True
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
        EmbeddedDeactivate()
    End Sub

    Private Sub AdaptControls(enabled As Boolean)
        pnlLeft.Enabled = enabled
        tlpDetails.Enabled = enabled
        flpFilter.Enabled = enabled
        tw.Enabled = enabled
    End Sub

    Private Sub ww_SizeChanged(sender As Object, e As EventArgs) Handles ww.SizeChanged
        If clEmbed IsNot Nothing Then
            EmbeddedPosition()
        End If
    End Sub

#End Region

#Region "Range"
    Public Sub CutCells()

    End Sub

    Public Sub CopyCells(copyRows As Boolean)
        Dim dataobj As New DataObject
        ' The selection, or the entire rows when copyRows is True, is copied by a SpreadsheetGear
        ' command. Every format it produced is then copied into a new DataObject that is placed
        ' back on the clipboard.
        Clipboard.Clear()
        Dim CommandCopy As New SpreadsheetGear.Commands.CommandRange.Copy(If(copyRows, ww.RangeSelection.EntireRow, ww.RangeSelection))
        ww.ActiveCommandManager.Execute(CommandCopy)
        Dim myDataObject As DataObject = CType(Clipboard.GetDataObject, DataObject)
        For Each DOF As String In myDataObject.GetFormats()
            dataobj.SetData(DOF, myDataObject.GetData(DOF))
        Next
        Clipboard.SetDataObject(dataobj)
    End Sub

    Public Sub PasteCells()
        Try
            ' Allowed only in the data area, and only a one-column clipboard into a one-column
            ' selection. Values are written down from the active cell through SetNewValue with
            ' each old value, and only if the column accepts input; for example, 3 rows pasted at
            ' row 10 fill rows 10 to 12. Protection is restored in Finally, also after an early
            ' exit.
            ww.UnprotectContents()
            Dim R As IRange = ww.RangeSelection
            If R.Row < ww.FirstDataRow OrElse R.Column < ww.FirstDataColumn Then Exit Sub
            Dim cb As ClipBoardData = MyWbkViewUtility.EvaluateClipBoardText(Nothing, 0, 0, True, True)
            Dim colDef As ColumnDefiner = ww.ColDefOnPosition(R.Column)
            If cb.NbCols = 1 AndAlso R.ColumnCount = 1 Then
                _selectionInProgress = True
                If colDef.AllowEntry = ColumnDefiner.EAllowEntry.Input Then
                    For i As Integer = 0 To cb.NbRows - 1
                        ww.SetNewValue(ww.ActiveWorksheet.Range(ww.ActiveCell.Row + i, ww.ActiveCell.Column).Value, cb.Values(i, 0),
                                       ww.ActiveCell.Row + i, ww.ActiveCell.Column)

                    Next
                End If
            Else
                System.Windows.Forms.MessageBox.Show(My.Resources.MsgBox_PastingIsAllowedOnlyInOneColumn, My.Resources.MsgBox_Paste, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            End If
        Finally
            _selectionInProgress = False
            ww.ProtectContents(True)
        End Try
    End Sub

    Public Sub ClearAll(clearAllCells As Boolean)
        Try
            ' Works in edit mode on the data area only. For each selected column, the embedded
            ' columns have their attachments deleted row by row, input columns are set to Nothing
            ' through SetNewValue, and all other columns are left as they are.
            ww.UnprotectContents()
            Dim R As IRange = ww.RangeSelection
            Dim AllR As IRange = ww.ActiveWorksheet.Range
            If Not ww.EditMode OrElse R.Row < ww.FirstDataRow OrElse R.Column < ww.FirstDataColumn Then Exit Sub
            _selectionInProgress = True
            Dim IndexColEmbeddedExcel As Integer = ww.GetPositionOfColumn("EmbeddedExcel")
            Dim IndexColEmbeddedWord As Integer = ww.GetPositionOfColumn("EmbeddedWord")
            For col As Integer = R.Column To Utility.RangeLastColumn(R)
                Dim colDef As ColumnDefiner = ww.ColDefOnPosition(col)
                If (col = IndexColEmbeddedExcel OrElse col = IndexColEmbeddedWord OrElse colDef.AllowEntry = ColumnDefiner.EAllowEntry.Input) Then
                    For row As Integer = R.Row To Utility.RangeLastRow(R)
                        If col = IndexColEmbeddedExcel Then
                            ww.DeleteEmbeddedWorkbook(row)
                            _currentSettings.ExcelDocumentInRow = False
                        ElseIf col = IndexColEmbeddedWord Then
                            ww.DeleteEmbeddedDocument(row)
                            _currentSettings.WordDocument = False
                        Else
                            Dim rng As IRange = AllR(row, col)
                            ww.SetNewValue(rng.Value, Nothing, row, col)
                        End If
                    Next
                End If
            Next
            AdaptRibbon()
        Finally
            _selectionInProgress = False
            ww.ProtectContents(True)
        End Try
    End Sub

    Public Sub FormatCells()
        ww.FormatCells()
    End Sub
#End Region

    Private Sub _searchTimer_Tick(sender As Object, e As EventArgs) Handles _searchTimer.Tick
        ' Acts once per pause in typing: both timers are stopped, then the search text is looked
        ' up in the sorted column with the guard raised.
        Cursor = Cursors.WaitCursor
        Try
            _detailsTimer.Stop()
            _searchTimer.Stop()
            If Not _selectionInProgress Then
                _selectionInProgress = True
                ww.FindArticles(txtField.Text, ww.SortedColumnID, False)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        Finally
            _selectionInProgress = False
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub _detailsTimer_Tick(sender As Object, e As EventArgs) Handles _detailsTimer.Tick
        ' Acts once per settled row change: the details are shown when a row is active, the search
        ' and filter controls are enabled only then, and the ribbon is refreshed in both cases.
        Try
            _detailsTimer.Stop()
            _searchTimer.Stop()
            Dim Enbl As Boolean = (_lastRowID > -1)
            If Enbl Then
                DisplayArticleDetails(_lastRowID)
            End If
            btnField.Enabled = Enbl
            txtField.Enabled = Enbl
            cmbFilter.Enabled = Enbl
            AdaptRibbon()
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

#Region "Settings Management"
    Private Function LoadSettings() As ArticleDatabaseSettings
        ' A missing file or a load error both give default settings; the error is reported, not
        ' thrown.
        Try
            Dim settingsFileName As String = getSettingsFileName()
            If IO.File.Exists(settingsFileName) Then
                LoadSettings = ArticleDatabaseSettings.LoadObject(settingsFileName)
            Else
                LoadSettings = New ArticleDatabaseSettings
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
            LoadSettings = New ArticleDatabaseSettings
        End Try

    End Function

    Private Sub ApplySettings(settings As ArticleDatabaseSettings)
        ' Saved settings restore the window geometry for the current mode and the tree's
        ' visibility and width. With default settings the tree is shown, which loads it, and
        ' hidden again if it has no nodes.
        If Not settings.IsDefault Then
            WindowUtility.ApplyWindowSettings(settings.WindowSettings(_currentViewMode), Me)
            ShowTree(settings.TreeVisible)
            pnlLeft.Width = settings.TreeWidth
        Else
            ShowTree(True)
            If tw.Nodes.Count = 0 Then
                ShowTree(False)
            End If
        End If
    End Sub

    Private Sub UpdateSettings()
        Try
            With Me
                ' Nothing is stored while minimized or for databases whose path contains
                ' "\qdvtempfilesmain\".
                If .WindowState = FormWindowState.Minimized OrElse ww.FullPathToDb.ToLower.Contains("\qdvtempfilesmain\") Then Exit Sub
                Dim setting As New WindowSetting() With {
                    .WindowState = Me.WindowState,
                    .WindowSize = Me.Size,
                    .WindowLocation = Me.Location
                }
                With _settings
                    .WindowSettings(_currentViewMode) = setting
                    ' Edit is never stored as the current mode. Sort column, filters, language and
                    ' filter options are stored only outside Reduced view, and tree visibility and
                    ' width only in Standard view.
                    If _currentViewMode <> ViewMode.Edit Then
                        .CurrentViewMode = _currentViewMode
                    End If
                    If _currentViewMode <> ViewMode.Reduced Then
                        .SortedColumnID = ww.SortedColumnID
                        .FilterList = getFilterList(cmbFilter)
                        .TreeFilterList = getFilterList(cmbTreeFilter)
                        .LanguageCode = DatabaseLanguage.GetLangCode(cmbLanguages)
                        .SimpleFilter = Me.SimpleFilter
                        .EnableTreeMultiSelect = Me.EnableTreeMultiSelect
                        If _currentViewMode <> ViewMode.Edit Then
                            .TreeVisible = pnlLeft.Visible
                            .TreeWidth = pnlLeft.Width
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Function getSettingsFileName() As String
        ' Built from the databases directory, "PathNo", the path number, "_", the file name of
        ' _dbInfo.Name and ".xml"; for example, PathNo 3 and a name ending in Parts.db give
        ' PathNo3_Parts.db.xml.
        Return MyAPI.GetDatatabasesDir & "PathNo" & _dbInfo.PathNo.ToString & "_" & IO.Path.GetFileName(_dbInfo.Name) & ".xml"
    End Function

#End Region

#Region "Unclassified actions"
    Private Sub BtnCancel_Click(sender As Object, e As EventArgs)
        Me.Close()
    End Sub

#End Region

#Region "Zoom Management"
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property ZoomFactor As Integer
        Get
            ' Reads and writes the active worksheet's window zoom; the attributes keep it out of
            ' the designer and its serialization.
            Return ww.ActiveWorksheet.WindowInfo.Zoom
        End Get
        Set(value As Integer)
            ww.ActiveWorksheet.WindowInfo.Zoom = value
        End Set
    End Property

    Private Sub ww_ZoomChanged(sender As MyWorkbookView)
        SetSliderValue(ZoomFactor)
    End Sub

#End Region

    Private Sub ww_MouseClick(sender As Object, e As MouseEventArgs) Handles ww.MouseClick
        Try
            If _selectionInProgress Then Exit Sub
            ' In edit mode a right-click marks every row of every selected area with "0"c, with
            ' the guard raised.
            If ww.EditMode AndAlso e.Button = MouseButtons.Right Then
                Try
                    _selectionInProgress = True
                    For Each r As SpreadsheetGear.IRange In ww.RangeSelection.Areas
                        Dim first As Integer = r.Row
                        Dim last As Integer = Utility.RangeLastRow(r)
                        For k As Integer = first To last
                            ww.SelectArticle(k, "0"c, False)
                        Next
                    Next
                Finally
                    _selectionInProgress = False
                End Try
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub

    Private Function getFilterList(cmb As Elegant.Ui.ComboBox) As List(Of String)
        ' Starts at index 2 so the two fixed entries are not saved, only the user expressions.
        Dim lst As New List(Of String)
        For i As Integer = 2 To cmb.Items.Count - 1
            lst.Add(cmb.Items(i))
        Next
        Return lst
    End Function

#Region "Embedded or not"
    Private Sub LoadFilters(filters As List(Of String), cmb As Elegant.Ui.ComboBox)
        Try
            ' The guard stops the SelectedIndex reset done by ClearFiltersList from applying a
            ' filter while the list is rebuilt.
            _selectionInProgress = True
            ClearFiltersList(cmb, If(cmb Is cmbFilter, My.Resources.FILTER_ALL_ARTICLES, "All"))
            For Each filter As String In filters
                cmb.Items.Add(filter)
            Next
        Finally
            _selectionInProgress = False
        End Try
    End Sub

    Public ReadOnly Property IsEmbeddedWorkbook As Boolean
        Get
            Return clEmbed IsNot Nothing
        End Get
    End Property

    Private Sub FillLanguageComboBox(langCode As String)
        Try
            ' Languages come from ww's column map, and the label follows the combo's visibility.
            ' The guard stops the combo's own event from reloading articles.
            _selectionInProgress = True
            DatabaseLanguage.FillLanguageComboBox(cmbLanguages, DatabaseLanguage.GetLanguages(ww.GetColumnDefinitionMap), langCode)
            lblLang.Visible = cmbLanguages.Visible
        Finally
            _selectionInProgress = False
        End Try
    End Sub

    Private Sub cmbLanguages_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLanguages.SelectedIndexChanged
        If _selectionInProgress Then Exit Sub
        Try
            ' Articles are reloaded in the chosen language; the tree is rebuilt only if it was
            ' already loaded and a single language is chosen rather than all.
            ww.ReLoadArticles(DatabaseLanguage.GetLangCode(cmbLanguages))
            If _treeLoaded AndAlso Not DatabaseLanguage.IsAllSelected(cmbLanguages) Then
                LoadTree(_dbInfo.TreeID)
            End If
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Win32 message for a double-click in the non-client area, such as the title bar.
    ''' </summary>
    Private Const WM_NCLBUTTONDBLCLK As Integer = &HA3
    Protected Overrides Sub DefWndProc(ByRef m As System.Windows.Forms.Message)
        Try
            ' In Reduced view a title-bar double-click switches to Standard view and the message
            ' is not passed on, so the default maximize does not also run.
            If m.Msg = WM_NCLBUTTONDBLCLK AndAlso _currentViewMode = ViewMode.Reduced Then
                SetArticlesView(ViewMode.Standard)
                Exit Sub
            End If
        Catch
            ' Probably access violation so just continue below.
        End Try

        MyBase.DefWndProc(m)
    End Sub

    ''' <summary>
    ''' Backs the cancellation members of IExecutionContextProvider.
    ''' </summary>
    Private ReadOnly cancellationManager As ExecutionCancellationManager = New ExecutionCancellationManager()

    Private _QdvProxy As QDVUserAPI.QdvProxy

    Private ReadOnly Property CancellationToken As CancellationToken Implements IExecutionContextProvider.CancellationToken
        Get
            Return cancellationManager.CancellationToken
        End Get
    End Property

    Private ReadOnly Property QdvProxy As QDVUserAPI.QdvProxy Implements IExecutionContextProvider.QdvProxy
        Get
            ' Built on first use; OpenRequestEditor always replaces it with a fresh proxy.
            If _QdvProxy Is Nothing Then
                _QdvProxy = New QDVUserAPI.QdvProxy(MyAPI, Nothing, Nothing)
            End If
            Return _QdvProxy
        End Get
    End Property

    Private Sub MakeExecutionCancelable(debugMode As Boolean) Implements IExecutionContextProvider.MakeExecutionCancelable
        cancellationManager.MakeExecutionCancelable(debugMode)
    End Sub

    Private Sub CancelExecution() Implements IExecutionContextProvider.CancelExecution
        cancellationManager.CancelExecution()
    End Sub

    Private Function OnAfterExecutionCanceled() As Boolean Implements IExecutionContextProvider.OnAfterExecutionCanceled
        Return cancellationManager.OnAfterExecutionCanceled()
    End Function

    Friend Sub OpenRequestEditor(ForRunOnly As Boolean)
        ' Wraps the active database as a user-API object, opens the editor with its macro owner
        ' and the left panel collapsed, then disposes it. Articles are reloaded afterwards in the
        ' current language so changes made by macros appear.
        _QdvProxy = New QDVUserAPI.QdvProxy(MyAPI, Nothing, Nothing)

        Dim articleDatabase As QDVArticleDatabase = UserApiObjectFactory.CreateQdvArticleDatabase(ww.ActiveArticleDatabase)
        Dim editor As New EditorMini(MyAPI.CommonSettings.UserInterfaceLanguageCode, MacroOwnerExtensionMethods.GetMacroOwner(articleDatabase, MyAPI, Me), ForRunOnly, False, MyAPI)
        editor.SplitContainer1.Panel1Collapsed = True
        editor.OpenEditor()
        editor.Dispose()
        ww.ReLoadArticles(DatabaseLanguage.GetLangCode(cmbLanguages))
    End Sub

#Region "IExecutionContextProvider"
    Public Function GetCallingContextForUserMacros(callingEventName As String, isFromEventMacro As Boolean, isForeignMacro As Boolean) As Ixdaza.UserApi.ICommonCallingContext Implements IExecutionContextProvider.GetCallingContextForUserMacros
        ' Each call builds a new context for the articles page with MustCancel starting False.
        Dim _CallingContext As New QDVAPIFunctions.CallingContext(QdvProxy.QdvManager) With {
            .CallingTabPage = CallingTabPage.pgArticles,
            .MustCancel = False,
            .UserDefinedObject = Nothing,
            .CallingEventName = callingEventName,
            .IsFromEventMacro = isFromEventMacro,
            .IsForeignMacro = isForeignMacro
        }
        Return _CallingContext
    End Function

    Public Sub OnBeforeMacroExecute(context As Ixdaza.UserApi.ICommonCallingContext) Implements IExecutionContextProvider.OnBeforeMacroExecute

    End Sub

    Public Sub OnAfterMacroExecute(context As Ixdaza.UserApi.ICommonCallingContext) Implements IExecutionContextProvider.OnAfterMacroExecute

    End Sub

    Public Sub UpdateMacroButton(macroButtonNumber As Integer, macroButtonNewData As Estimate.ButtonMacros) Implements IExecutionContextProvider.UpdateMacroButton
    End Sub
#End Region

    Public Sub SetMapNegotiationOnMaterial(value As Boolean)
        ' Turning the option on applies at once; turning it off needs OK on a warning, and the
        ' articles are then reloaded.
        If value OrElse System.Windows.Forms.MessageBox.Show(Me, My.Resources.MapNegotiationOnMaterial, Application.ProductName, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Warning) = DialogResult.OK Then
            Cursor = Cursors.WaitCursor
            Try
                ww.ActiveArticleDatabase.SetMapNegotiationOnMaterial(value)
                If Not value Then
                    ' Reload to not display the negotiation surcharge
                    ww.ReLoadArticles(DatabaseLanguage.GetLangCode(cmbLanguages))
                End If
            Finally
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Public Sub SetMapEfficiencyOnWorkforce(value As Boolean)
        ' Same flow as SetMapNegotiationOnMaterial, for the workforce efficiency option.
        If value OrElse System.Windows.Forms.MessageBox.Show(Me, My.Resources.MapEfficiencyOnWorkforce, Application.ProductName, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Warning) = DialogResult.OK Then
            Cursor = Cursors.WaitCursor
            Try
                ww.ActiveArticleDatabase.SetMapEfficiencyOnWorkforce(value)
                If Not value Then
                    ' Reload to not display the efficiency coefficient
                    ww.ReLoadArticles(DatabaseLanguage.GetLangCode(cmbLanguages))
                End If
            Finally
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    Private Sub btnSimpleFilter_Click(sender As Object, e As EventArgs) Handles btnSimpleFilter.Click
        ' Only moves focus to the filter combo; the changed wildcard rule takes effect the next
        ' time a filter is applied.
        cmbFilter.[Select]()
    End Sub

    Private Sub chkTreeCheckboxes_CheckedChanged(sender As Object, e As EventArgs) Handles chkEnableTreeMultiSelect.CheckedChanged
        ' In checkbox mode, tw_AfterSelect and tw_MouseClick return at once and filtering comes
        ' from tw_AfterCheck instead.
        tw.CheckBoxes = EnableTreeMultiSelect
    End Sub
End Class
