' Hosts a SpreadsheetGear workbook, kept as a byte blob, inside a workbook view that belongs to an
' estimate row (optionally a WBS row), an article database or a group database. Each of the three
' constructors stores its context, builds the context menus, picks a column-definition map and
' loads the workbook from the blob or creates an empty one. Loading then connects the view to the
' ribbon through a GUI connector and an undo manager. The workbook opens protected and in view
' mode, and EnableEditing and DisableEditing switch protection, gridlines, menu items and the
' visible area. Menu actions and cell edits set a local change flag; together with the connector's
' own flag it drives the save prompt on close, and saving writes the workbook back into Excelblob
' and raises events for the owner.
Imports Elegant.Ui
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports Ixdaza.CommonApi
Imports MelneRia
Imports QDAPI
Imports SpreadsheetGear.Shapes
Imports MHUtility
Imports Ixdaza.UserApi

Public Class clEmbeddedWorkbook
    ''' <summary>
    ''' Active estimate. LoadWorkbook, PasteName, AdaptRibbon and the close handlers check it for
    ''' Nothing, and when present its frozen-version state blocks the save prompt and the Save and
    ''' close item.
    ''' </summary>
    Private estimate As Estimate
    Private clControls As clControls

    ''' <summary>
    ''' Set only by the article-database constructor. When present, DefineAsField uses the article
    ''' overload of frmSelectFields and AdaptRibbon adds "GlobalVars" to the ribbon disables.
    ''' </summary>
    Private articleDatabase As ArticleDatabase
    ''' <summary>
    ''' Set only by the group-database constructor. It plays the same role as articleDatabase in
    ''' DefineAsField and AdaptRibbon.
    ''' </summary>
    Private groupDatabase As GroupDatabase
    ''' <summary>
    ''' Gives access to Mainform.EnableDisableControls, which AdaptRibbon calls to update the ribbon
    ''' for the current selection.
    ''' </summary>
    Private MyAPI As Common
    ''' <summary>
    ''' Passed to the GUI connector and checked by AdaptRibbon, which only updates the ribbon when
    ''' hostingForm is this form's active MDI child.
    ''' </summary>
    Private mainform As MainForm
    ''' <summary>
    ''' Form that contains the view; it is handed to the undo manager, and its MdiParent decides
    ''' whether AdaptRibbon acts.
    ''' </summary>
    Private hostingForm As Form
    ''' <summary>
    ''' View that shows the workbook. LoadWorkbook subscribes to its selection, range and shape
    ''' events, and Dispose removes those same handlers.
    ''' </summary>
    Private wbView As MyWorkbookView
    ''' <summary>
    ''' Row identifier that DefineAsField passes to frmSelectFields in each of the three hosting
    ''' contexts.
    ''' </summary>
    Private RowID As Long
    ''' <summary>
    ''' TaskIndex, LineNumber, ForWBS, BranchRow and TotalRow are set only by the estimate
    ''' constructor and are passed on to frmSelectFields for the estimate context.
    ''' </summary>
    Private TaskIndex As String = ""
    Private LineNumber As Integer = 0
    ''' <summary>
    ''' True for a WBS workbook: LoadWorkbook then refreshes prefixed names from the estimate, and
    ''' the output-to-row menu items stay disabled.
    ''' </summary>
    Private ForWBS As Boolean = False
    ''' <summary>
    ''' BranchRow and TotalRow are row indexes on the WBS sheet. When both are positive and differ,
    ''' LoadWorkbook reads item and description values from BranchRow and every other value from
    ''' TotalRow.
    ''' </summary>
    Private BranchRow As Integer = 0
    Private TotalRow As Integer = 0
    ''' <summary>
    ''' Callback handed to the GUI connector when it is created; the database constructors leave it
    ''' Nothing.
    ''' </summary>
    Private SetCurrentConnector As clGuiConnector.SetCurrentConnectorDelegate
    ''' <summary>
    ''' Caller's permission to edit, separate from wbView.EditEnabled. When False, AdaptRibbon adds
    ''' "EditWorkbook" to the ribbon disables; the database constructors keep the default True.
    ''' </summary>
    Private EditEnabled As Boolean = True
    ''' <summary>
    ''' Defined name whose range LoadWorkbook selects after loading; an empty string skips the
    ''' selection.
    ''' </summary>
    Private ReturnName As String = ""
    ''' <summary>
    ''' Workbook bytes on the way in and out. Nothing at load means a new blank workbook, and
    ''' SaveWorkbook replaces the content with the serialized workbook.
    ''' </summary>
    Public Excelblob() As Byte
    ''' <summary>
    ''' Column definitions keyed by the text after "IN_" in a name. PasteName uses them to show a
    ''' readable column name beside each row-input name.
    ''' </summary>
    Private VarCols As Dictionary(Of String, ColumnDefiner)
    ''' <summary>
    ''' Created once in ConnectToGUI. LoadWorkbook always ends with ConnectToGUI, so it is set after
    ''' any constructor; the clipboard handlers still check it for Nothing before use.
    ''' </summary>
    Private MyGuiConnector As clGuiToEmbeddedConnector
    ''' <summary>
    ''' Undo manager bound to the ribbon's undo and redo menus; ConnectToGUI creates it only once
    ''' and reuses it on later calls.
    ''' </summary>
    Private clundo As clUndoBase2
    ''' <summary>
    ''' Loaded workbook. SaveWorkbook serializes it and AdaptWorkbookAfterImport can replace it.
    ''' </summary>
    Public WorkBook As SpreadsheetGear.IWorkbook = Nothing
    ''' <summary>
    ''' Set by the owner; when True, ConnectToGUI shows a warning that the active estimate has
    ''' changed.
    ''' </summary>
    Public ReinitNeeded As Boolean = False
    ''' <summary>
    ''' WorkbookClosed is raised when closing without saving, and WorkbookSavedAndClosed after
    ''' Excelblob has been refreshed by SaveWorkbook.
    ''' </summary>
    Public Event WorkbookClosed(ByVal sender As clEmbeddedWorkbook)
    Public Event WorkbookSavedAndClosed(ByVal sender As clEmbeddedWorkbook)
    Public Event WorkbookChanged(ByVal sender As clEmbeddedWorkbook)
    ''' <summary>
    ''' Local change flag set by menu actions, name and field dialogs confirmed with OK, shape
    ''' actions and any range change in the view. HasChanges and the close prompt OR it with the
    ''' connector's ChangesDone.
    ''' </summary>
    Private MustBeStored As Boolean = False
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents DefineAsInputFromGlobalsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DefineAsOutputToRowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents SaveAndCloseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UndefineAsInputFieldToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents UndefineAsOutputFieldToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DefineNameToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NameManagerToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DefineAsInputFromRowToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DefineAsInputFromOverheadToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ContextMenuCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuPasteSpecial As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContextMenuErase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents InsertControlToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckBoxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ComboBoxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListBoxToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScrollBarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SpinnerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonWithFunctionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator47 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ChartToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Builds the cell context menu and the shape context menu in code, then turns on format
    ''' painting for the view. It reads wbView, so the constructors assign that field before calling
    ''' it. It also has to run before a constructor assigns ContextMenuStrip1 to the view and before
    ''' LoadWorkbook, which disables menu items.
    ''' </summary>
    Private Sub Initialize()

        ' Context Menu
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip
        Me.DefineAsInputFromGlobalsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DefineAsInputFromRowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DefineAsInputFromOverheadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DefineAsOutputToRowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UndefineAsInputFieldToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UndefineAsOutputFieldToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.DefineNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NameManagerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.SaveAndCloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuCut = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContextMenuPasteSpecial = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuErase = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.InsertControlToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckBoxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComboBoxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListBoxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScrollBarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SpinnerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ButtonWithFunctionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator47 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()

        ' 
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuCut, Me.ContextMenuCopy, Me.ContextMenuPaste, Me.ContextMenuPasteSpecial, Me.ContextMenuErase, Me.ToolStripSeparator11, Me.InsertControlToolStripMenuItem, Me.ToolStripSeparator12, Me.DefineAsInputFromGlobalsToolStripMenuItem, Me.DefineAsInputFromRowToolStripMenuItem, Me.DefineAsInputFromOverheadToolStripMenuItem, Me.DefineAsOutputToRowToolStripMenuItem, Me.UndefineAsInputFieldToolStripMenuItem, Me.UndefineAsOutputFieldToolStripMenuItem, Me.ToolStripSeparator1, Me.DefineNameToolStripMenuItem, Me.PasteToolStripMenuItem, Me.NameManagerToolStripMenuItem, Me.ToolStripSeparator2, Me.SaveAndCloseToolStripMenuItem, Me.CloseToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(233, 258)
        Me.ContextMenuCut.Name = "ContextMenuCut"
        Me.ContextMenuCut.Size = New System.Drawing.Size(232, 22)
        Me.ContextMenuCut.Text = My.Resources.General_Cut
        Me.ContextMenuCut.Image = My.Resources.ID_EDIT_CUT_SMALL
        Me.ContextMenuCut.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X
        Me.ContextMenuCopy.Name = "ContextMenuCopy"
        Me.ContextMenuCopy.Size = New System.Drawing.Size(232, 22)
        Me.ContextMenuCopy.Text = My.Resources.General_Copy
        Me.ContextMenuCopy.Image = My.Resources.ID_EDIT_COPY_SMALL
        Me.ContextMenuCopy.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C
        Me.ContextMenuPaste.Name = "ContextMenuPaste"
        Me.ContextMenuPaste.Size = New System.Drawing.Size(232, 22)
        Me.ContextMenuPaste.Text = My.Resources.General_Paste
        Me.ContextMenuPaste.Image = My.Resources.paste_16x16
        Me.ContextMenuPaste.ShortcutKeys = System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V
        Me.ContextMenuPasteSpecial.Name = "ContextMenuPasteSpecial"
        Me.ContextMenuPasteSpecial.Size = New System.Drawing.Size(232, 22)
        Me.ContextMenuPasteSpecial.Text = My.Resources.ContextMenu_PasteSpecial
        Me.ContextMenuErase.Name = "ContextMenuErase"
        Me.ContextMenuErase.Size = New System.Drawing.Size(232, 22)
        Me.ContextMenuErase.Text = My.Resources.General_Erase
        Me.ContextMenuErase.Image = My.Resources.ID_EDIT_CLEAR_SMALL
        Me.ContextMenuErase.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(229, 6)
        ' Form controls and charts are inserted from this submenu. LoadWorkbook disables it, and
        ' wbView_RangeSelectionChanged enables it only for a single selected cell in edit mode.
        Me.InsertControlToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CheckBoxToolStripMenuItem, Me.ComboBoxToolStripMenuItem, Me.ListBoxToolStripMenuItem, Me.ScrollBarToolStripMenuItem, Me.SpinnerToolStripMenuItem, Me.ButtonWithFunctionToolStripMenuItem, Me.ToolStripSeparator47, Me.ChartToolStripMenuItem})
        Me.InsertControlToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.InsertControlToolStripMenuItem.Name = "InsertControlToolStripMenuItem"
        Me.InsertControlToolStripMenuItem.Text = My.Resources.InsertControl
        Me.CheckBoxToolStripMenuItem.Name = "CheckBoxToolStripMenuItem"
        Me.CheckBoxToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.CheckBoxToolStripMenuItem.Text = My.Resources.CheckBox
        Me.ComboBoxToolStripMenuItem.Name = "ComboBoxToolStripMenuItem"
        Me.ComboBoxToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ComboBoxToolStripMenuItem.Text = My.Resources.ComboBox
        Me.ListBoxToolStripMenuItem.Name = "ListBoxToolStripMenuItem"
        Me.ListBoxToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ListBoxToolStripMenuItem.Text = My.Resources.ListBox
        Me.ScrollBarToolStripMenuItem.Name = "ScrollBarToolStripMenuItem"
        Me.ScrollBarToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ScrollBarToolStripMenuItem.Text = My.Resources.ScrollBar
        Me.SpinnerToolStripMenuItem.Name = "SpinnerToolStripMenuItem"
        Me.SpinnerToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.SpinnerToolStripMenuItem.Text = My.Resources.Spinner
        Me.ButtonWithFunctionToolStripMenuItem.Name = "ButtonWithFunctionToolStripMenuItem"
        Me.ButtonWithFunctionToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ButtonWithFunctionToolStripMenuItem.Text = My.Resources.ButtonWithFunction
        Me.ToolStripSeparator47.Name = "ToolStripSeparator47"
        Me.ToolStripSeparator47.Size = New System.Drawing.Size(229, 6)
        Me.ChartToolStripMenuItem.Name = "ChartToolStripMenuItem"
        Me.ChartToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ChartToolStripMenuItem.Text = My.Resources.Chart
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(229, 6)
        '
        'DefineAsInputFromGlobalsToolStripMenuItem
        '
        Me.DefineAsInputFromGlobalsToolStripMenuItem.Name = "DefineAsInputFromGlobalsToolStripMenuItem"
        Me.DefineAsInputFromGlobalsToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.DefineAsInputFromGlobalsToolStripMenuItem.Image = My.Resources.Assigner_nom_16
        Me.DefineAsInputFromGlobalsToolStripMenuItem.Text = My.Resources.DefineAsInputFromGlobals
        '
        'DefineAsInputFromRowToolStripMenuItem
        '
        Me.DefineAsInputFromRowToolStripMenuItem.Name = "DefineAsInputFromRowToolStripMenuItem"
        Me.DefineAsInputFromRowToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.DefineAsInputFromRowToolStripMenuItem.Image = My.Resources.Assigner_ligne_16
        Me.DefineAsInputFromRowToolStripMenuItem.Text = My.Resources.DefineAsInputFromRow
        '
        'DefineAsInputFromOverheadToolStripMenuItem
        '
        Me.DefineAsInputFromOverheadToolStripMenuItem.Name = "DefineAsInputFromRowToolStripMenuItem"
        Me.DefineAsInputFromOverheadToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.DefineAsInputFromOverheadToolStripMenuItem.Image = My.Resources.Assigner_environnement_16
        Me.DefineAsInputFromOverheadToolStripMenuItem.Text = My.Resources.DefineAsInputFromOverhead
        '
        'DefineAsOutputToRowToolStripMenuItem
        '
        Me.DefineAsOutputToRowToolStripMenuItem.Name = "DefineAsOutputToRowToolStripMenuItem"
        Me.DefineAsOutputToRowToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.DefineAsOutputToRowToolStripMenuItem.Image = My.Resources.Assigner_ligne_out_16
        Me.DefineAsOutputToRowToolStripMenuItem.Text = My.Resources.DefinaAsOutputToRow
        '
        'UndefineAsInputFieldToolStripMenuItem
        '
        Me.UndefineAsInputFieldToolStripMenuItem.Name = "UndefineAsInputFieldToolStripMenuItem"
        Me.UndefineAsInputFieldToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.UndefineAsInputFieldToolStripMenuItem.Image = My.Resources.No_In_16
        Me.UndefineAsInputFieldToolStripMenuItem.Text = My.Resources.UndefineAsInputField
        '
        'UndefineAsOutputFieldToolStripMenuItem
        '
        Me.UndefineAsOutputFieldToolStripMenuItem.Name = "UndefineAsOutputFieldToolStripMenuItem"
        Me.UndefineAsOutputFieldToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.UndefineAsOutputFieldToolStripMenuItem.Image = My.Resources.No_Out
        Me.UndefineAsOutputFieldToolStripMenuItem.Text = My.Resources.UndefineAsOutputField
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(229, 6)
        '
        'DefineNameToolStripMenuItem
        '
        Me.DefineNameToolStripMenuItem.Name = "DefineNameToolStripMenuItem"
        Me.DefineNameToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.DefineNameToolStripMenuItem.Image = My.Resources.Define_name_16
        Me.DefineNameToolStripMenuItem.Text = My.Resources.DefineName
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.PasteToolStripMenuItem.Image = My.Resources.paste_variable_16
        Me.PasteToolStripMenuItem.Text = My.Resources.PasteName
        '
        'NameManagerToolStripMenuItem
        '
        Me.NameManagerToolStripMenuItem.Name = "NameManagerToolStripMenuItem"
        Me.NameManagerToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.NameManagerToolStripMenuItem.Image = My.Resources.manage_name_16
        Me.NameManagerToolStripMenuItem.Text = My.Resources.NameManager
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(229, 6)
        '
        'SaveAndCloseToolStripMenuItem
        '
        Me.SaveAndCloseToolStripMenuItem.Name = "SaveAndCloseToolStripMenuItem"
        Me.SaveAndCloseToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.SaveAndCloseToolStripMenuItem.Image = My.Resources.save___close_16
        Me.SaveAndCloseToolStripMenuItem.Text = My.Resources.SaveAndClose
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.CloseToolStripMenuItem.Text = My.Resources.Close

        ' Second menu for shapes. wbView_ShapeSelectionChanged swaps it onto the view while shapes
        ' are selected and swaps ContextMenuStrip1 back when no shape is selected.
        ShapeMenuStrip = New ContextMenuStrip
        Me.DeleteToolStripMenuItem = New ToolStripMenuItem
        Me.ShapeExplorerToolStripMenuItem = New ToolStripMenuItem
        Me.ChartExplorerToolStripMenuItem = New ToolStripMenuItem
        Me.ButtonFunctionsToolStripMenuItem = New ToolStripMenuItem

        ' Nothing here ever disables Delete. The three explorer items are enabled per selected
        ' shape type by wbView_ShapeSelectionChanged.
        Me.ShapeMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteToolStripMenuItem, Me.ShapeExplorerToolStripMenuItem, Me.ChartExplorerToolStripMenuItem, Me.ButtonFunctionsToolStripMenuItem})
        Me.ShapeMenuStrip.Name = "ShapeMenuStrip"
        Me.ShapeMenuStrip.Text = ""
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.DeleteToolStripMenuItem.Image = My.Resources.eraser
        Me.DeleteToolStripMenuItem.Text = My.Resources.Delete
        Me.ShapeExplorerToolStripMenuItem.Name = "ShapeExplorerToolStripMenuItem"
        Me.ShapeExplorerToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ShapeExplorerToolStripMenuItem.Text = My.Resources.ShapeExplorer
        Me.ChartExplorerToolStripMenuItem.Name = "ChartExplorerToolStripMenuItem"
        Me.ChartExplorerToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ChartExplorerToolStripMenuItem.Text = My.Resources.ChartExplorer
        Me.ButtonFunctionsToolStripMenuItem.Name = "ButtonFunctionsToolStripMenuItem"
        Me.ButtonFunctionsToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.ButtonFunctionsToolStripMenuItem.Image = My.Resources.button_buildin_16
        Me.ButtonFunctionsToolStripMenuItem.Text = My.Resources.ButtonFunction

        ' Allow format painting.
        Dim viewBehavior As MyWorkbookView.ViewBehavior = wbView.GetBehavior
        viewBehavior.AllowFormatPainting = True
        wbView.SetBehavior(viewBehavior)
    End Sub

    ''' <summary>
    ''' Estimate or WBS context. The steps run in this order: store the fields, make the view
    ''' read-only, build the menus, attach the cell menu, take the column map from the estimate's
    ''' global view, load the workbook, set the visible area, then apply the zoom. The EditEnabled
    ''' argument never makes the view editable; it only limits the ribbon through AdaptRibbon.
    ''' </summary>
    Public Sub New(ByVal MyAPI As Common, ByVal Mainform As MainForm, ByVal HostingForm As Form, ByVal wbView As MyWorkbookView, ByVal estimate As Estimate, ByRef ImgClControls As clControls, ByVal RowID As Long, ByVal TaskIndex As String, ByVal LineNumber As Integer, ByVal ReturnName As String, ByVal ExcelBlob() As Byte, ByVal zoom As Integer, ByVal ForWBS As Boolean, Optional ByVal BranchRow As Integer = 0, Optional ByVal TotalRow As Integer = 0, Optional ByVal SetCurrentConnector As clGuiConnector.SetCurrentConnectorDelegate = Nothing, Optional ByVal EditEnabled As Boolean = True)
        Me.MyAPI = MyAPI
        Me.mainform = Mainform
        Me.hostingForm = HostingForm
        Me.wbView = wbView
        Me.estimate = estimate
        Me.RowID = RowID
        Me.TaskIndex = TaskIndex
        Me.LineNumber = LineNumber
        Me.ReturnName = ReturnName
        Me.Excelblob = ExcelBlob
        Me.clControls = ImgClControls
        Me.ForWBS = ForWBS
        Me.BranchRow = BranchRow
        Me.TotalRow = TotalRow
        Me.SetCurrentConnector = SetCurrentConnector
        Me.EditEnabled = EditEnabled

        ' The view always starts in view mode; editing is only entered later through
        ' EnableEditing.
        wbView.EditEnabled = False
        wbView.BackgroundCalculation = False
        ' Must come after Me.wbView is assigned, because Initialize calls wbView.GetBehavior.
        Initialize()

        wbView.ContextMenuStrip = ContextMenuStrip1
        ' The map is taken from the estimate's global view and used later by PasteName.
        VarCols = estimate.GetColumnDefinitionMap(Estimate.View.GlobalView, False, "")
        LoadWorkbook()
        AdaptToVisibleArea()

        ' Zoom is applied last because ActiveWorksheetWindowInfo refers to the workbook that
        ' LoadWorkbook has just made active.
        wbView.ActiveWorksheetWindowInfo.Zoom = zoom
    End Sub

    ''' <summary>
    ''' Article-database context: it has no task index, WBS rows or connector callback, so ForWBS
    ''' stays False and EditEnabled stays True. The column map comes from the article database.
    ''' </summary>
    Public Sub New(ByVal MyAPI As Common, ByVal Mainform As MainForm, ByVal HostingForm As Form, ByVal wbView As MyWorkbookView, ByVal articleDatabase As ArticleDatabase, ByVal activeEstimate As Estimate, ByVal RowID As Long, ByVal ExcelBlob() As Byte, ByVal zoom As Integer)
        Me.MyAPI = MyAPI
        Me.mainform = Mainform
        Me.hostingForm = HostingForm
        Me.wbView = wbView
        Me.articleDatabase = articleDatabase
        Me.estimate = activeEstimate
        Me.RowID = RowID
        Me.Excelblob = ExcelBlob

        wbView.EditEnabled = False
        wbView.BackgroundCalculation = False
        Initialize()

        wbView.ContextMenuStrip = ContextMenuStrip1

        VarCols = articleDatabase.GetColumnDefinitionMap
        LoadWorkbook()
        AdaptToVisibleArea()

        wbView.ActiveWorksheetWindowInfo.Zoom = zoom
    End Sub
    ''' <summary>
    ''' Group-database context, built the same way as the article constructor but with the group
    ''' database's column map.
    ''' </summary>
    Public Sub New(ByVal MyAPI As Common, ByVal Mainform As MainForm, ByVal HostingForm As Form, ByVal wbView As MyWorkbookView, ByVal groupDatabase As GroupDatabase, ByVal activeEstimate As Estimate, ByVal RowID As Long, ByVal ExcelBlob() As Byte, ByVal zoom As Integer)
        Me.MyAPI = MyAPI
        Me.mainform = Mainform
        Me.hostingForm = HostingForm
        Me.wbView = wbView
        Me.groupDatabase = groupDatabase
        Me.estimate = activeEstimate
        Me.RowID = RowID
        Me.Excelblob = ExcelBlob

        wbView.EditEnabled = False
        wbView.BackgroundCalculation = False
        Initialize()

        wbView.ContextMenuStrip = ContextMenuStrip1

        VarCols = groupDatabase.GetColumnDefinitionMap(False)
        LoadWorkbook()
        AdaptToVisibleArea()

        wbView.ActiveWorksheetWindowInfo.Zoom = zoom
    End Sub
    ''' <summary>
    ''' Creates the undo manager and the GUI connector only on the first call and reuses them later.
    ''' It then wires the connector into the application commands, refreshes the undo and redo state
    ''' and updates the ribbon for the current selection.
    ''' </summary>
    Public Sub ConnectToGUI()
        If clundo Is Nothing Then clundo = New clUndoBase2(hostingForm, wbView, Nothing, ApplicationCommands.UndoMenu, ApplicationCommands.RedoMenu)

        If Me.MyGuiConnector Is Nothing Then MyGuiConnector = New clGuiToEmbeddedConnector(mainform, Me, estimate, wbView, clundo, SetCurrentConnector)
        MyGuiConnector.ConnectAll(False)
        clundo.RefreshRibbon()
        AdaptRibbon()
        ' Warns after connecting, so the ribbon is already up to date when the message box
        ' appears.
        If ReinitNeeded Then MsgBox(My.Resources.ActiveEstimateHasBeenChanged, MsgBoxStyle.Exclamation, My.Resources.General_Warning)

    End Sub
    ''' <summary>
    ''' Counterpart of ConnectToGUI. It needs MyGuiConnector, which LoadWorkbook creates through
    ''' ConnectToGUI.
    ''' </summary>
    Public Sub DisConnectFromGui()
        MyGuiConnector.DisConnectAll()
    End Sub
    ''' <summary>
    ''' Unprotects every sheet before serializing, so the blob holds unprotected sheets.
    ''' LoadWorkbook and AdaptToVisibleArea protect them again on the next load, and the sheets in
    ''' this view stay unprotected after the call.
    ''' </summary>
    Public Sub SaveWorkbook()
        For Each Sheet As IWorksheet In WorkBook.Worksheets
            Sheet.Unprotect()
        Next

        ' FileFormat.Excel8 is the binary .xls workbook format; the result replaces the previous
        ' bytes in Excelblob.
        Excelblob = WorkBook.SaveToMemory(FileFormat.Excel8)
    End Sub

    ''' <summary>
    ''' Searches each sheet's used range for the text "getdatafromminute(" and shows the warning at
    ''' most once (Exit For after the first hit). Saving still goes ahead either way, then
    ''' WorkbookSavedAndClosed lets the owner store Excelblob.
    ''' </summary>
    Private Sub SaveAndCloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAndCloseToolStripMenuItem.Click
        For Each Sheet As IWorksheet In WorkBook.Worksheets
            If Not IsNothing(Sheet.UsedRange.Find("getdatafromminute(")) Then
                MsgBox(String.Format(My.Resources.AvoidGetDataFromMinutes, vbCrLf), MsgBoxStyle.Exclamation, "")
                Exit For
            End If
        Next
        SaveWorkbook()
        RaiseEvent WorkbookSavedAndClosed(Me)
    End Sub

    ''' <summary>
    ''' Asks about saving only when there is no estimate or its version is not frozen, and only when
    ''' the connector or MustBeStored reports changes. Answering Yes goes through the save path and
    ''' returns, so only WorkbookSavedAndClosed is raised. Answering No, or any case without a
    ''' prompt, raises WorkbookClosed without saving.
    ''' </summary>
    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        If estimate Is Nothing OrElse Not estimate.VersionFrozen Then
            If (MyGuiConnector.ChangesDone = True) Or MustBeStored Then
                If MsgBox(My.Resources.WantToSaveChanges, MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                    SaveAndCloseToolStripMenuItem_Click(sender, e)
                    Exit Sub
                End If
            End If
        End If
        RaiseEvent WorkbookClosed(Me)
    End Sub

    ''' <summary>
    ''' Tear-down order: close the workbook, disconnect the ribbon, remove the three view handlers
    ''' added in LoadWorkbook, dispose both menus and clear the view's command launcher. Because the
    ''' view is passed in from outside, removing the handlers stops it from calling back into this
    ''' instance.
    ''' </summary>
    Public Sub Dispose()
        ' Close Workbook
        If WorkBook IsNot Nothing Then WorkBook.Close()
        ' Disconnect from GUI by calling the connector
        DisConnectFromGui()

        RemoveHandler wbView.RangeSelectionChanged, AddressOf wbView_RangeSelectionChanged
        RemoveHandler wbView.RangeChanged, AddressOf Me.wbView_RangeChanged
        RemoveHandler wbView.ShapeSelectionChanged, AddressOf Me.wbView_ShapeSelectionChanged
        ' This disposes both strips used by the view: ContextMenuStrip1 and ShapeMenuStrip.
        ContextMenuStrip1.Dispose()
        ShapeMenuStrip.Dispose()
        wbView.CommandLauncher = Nothing
    End Sub

    ''' <summary>
    ''' Opens the workbook in the view's workbook set. With an estimate, the view first switches to
    ''' the set that holds the estimate's overhead workbook; in SpreadsheetGear, workbooks in one
    ''' set calculate together and can reference each other. It then refreshes WBS names, wires
    ''' events, protects the sheets, applies view-mode menu state, selects ReturnName and connects
    ''' to the ribbon.
    ''' </summary>
    Private Sub LoadWorkbook()
        Dim wb As IWorkbook
        If estimate IsNot Nothing Then
            wb = estimate.GetOverheadWorkbook
            wbView.ActiveWorkbookSet = wb.WorkbookSet
            ' Background calculation is turned off again after the switch to the other workbook
            ' set.
            wbView.BackgroundCalculation = False
        End If
        ' A blob is opened from memory and its first sheet unprotected, while no blob gives a new
        ' blank workbook. Later in this method every sheet is protected again.
        If Not Excelblob Is Nothing Then
            WorkBook = wbView.ActiveWorkbookSet.Workbooks.OpenFromMemory(Excelblob)
            WorkBook.Worksheets(0).Unprotect()
        Else
            WorkBook = wbView.ActiveWorkbookSet.Workbooks.Add
        End If
        wbView.ActiveWorkbook = WorkBook

        ' Add Global variables to Names
        If ForWBS Then
            Dim MyNames As INames = WorkBook.Names
            ' Worksheets is zero-based, so this is the WBS workbook's second sheet, which holds
            ' the column metadata read below.
            Dim GlobalEstimate As IWorksheet = estimate.GetWBSWorkbook.Worksheets(1)
            For Each thisname As IName In MyNames
                Dim NameString As String = thisname.Name
                If NameString.StartsWith("GLV_") OrElse NameString.StartsWith("PMP_") OrElse NameString.StartsWith("MGT_") OrElse NameString.StartsWith("SYS_") Then
                    Dim RowGlobalVarInfo As DataRow = estimate.GlobalVars.Rows.Find(NameString)
                    If RowGlobalVarInfo IsNot Nothing Then
                        If RowGlobalVarInfo("Type") = Estimate.EGlobalVarType.EStringVal Then
                            QDAPI.Common.WriteNameWithString(MyNames(NameString), RowGlobalVarInfo("StringValue"))
                        Else
                            QDAPI.Common.WriteNameWithValue(MyNames(NameString), RowGlobalVarInfo("DoubleValue"), False)
                        End If
                    Else
                        QDAPI.Common.WriteNameWithNA(MyNames(NameString))
                    End If
                ElseIf NameString.StartsWith("IN_") Then
                    Dim inrow As String = NameString.Substring(3)
                    For Line As Integer = 26 To 255
                        If GlobalEstimate.Cells(0, Line).Text = "" Then Exit For 'Not found
                        Dim Rownumber As Integer = GlobalEstimate.Cells(1, Line).Value
                        If Rownumber.ToString = inrow Then
                            ' Row 7 holds the variable name. Item and description columns take the
                            ' branch row's value and all other columns the total row's value. When
                            ' the two rows are not both set and different, the active cell's row
                            ' on that sheet is used instead.
                            If BranchRow > 0 AndAlso TotalRow > 0 AndAlso BranchRow <> TotalRow Then
                                Dim VariableName As String = GlobalEstimate.Cells(7, Line).Text
                                If VariableName = "WBS_Item" OrElse VariableName = "WBS_Description" _
                                    OrElse VariableName.StartsWith("DESCRIPTION_") Then
                                    QDAPI.Common.WriteName(thisname, GlobalEstimate.Cells(BranchRow, Line).Value)
                                Else
                                    QDAPI.Common.WriteName(thisname, GlobalEstimate.Cells(TotalRow, Line).Value)
                                End If
                            Else
                                QDAPI.Common.WriteName(thisname, GlobalEstimate.Cells(GlobalEstimate.WindowInfo.ActiveCell.Row, Line).Value)
                            End If
                            ' The name's comment is the top-left text of row 10's merged area,
                            ' followed by " / " and row 11's text when that text is not empty.
                            thisname.Comment = GlobalEstimate.Cells(10, Line).MergeArea.Cells(0, 0).Text
                            If GlobalEstimate.Cells(11, Line).Text <> "" Then thisname.Comment &= " / " & GlobalEstimate.Cells(11, Line).Text
                            Exit For
                        End If
                    Next
                End If
            Next
        End If

        ' Add Handler 
        AddHandler wbView.RangeSelectionChanged, AddressOf wbView_RangeSelectionChanged
        ' Add Handler for SelectionChangeEvent 
        AddHandler wbView.RangeChanged, AddressOf Me.wbView_RangeChanged
        AddHandler wbView.ShapeSelectionChanged, AddressOf Me.wbView_ShapeSelectionChanged

        ' Sheets open protected and without gridlines, which matches the view mode set by the
        ' constructors.
        WorkBook.Worksheets(0).Protect()
        For Each sheet As IWorksheet In WorkBook.Worksheets
            sheet.WindowInfo.DisplayGridlines = False
        Next
        ' Disable Editing.
        ContextMenuCut.Enabled = False
        ContextMenuErase.Enabled = False
        ContextMenuPaste.Enabled = False
        ContextMenuPasteSpecial.Enabled = False
        InsertControlToolStripMenuItem.Enabled = False
        DefineAsInputFromGlobalsToolStripMenuItem.Enabled = False
        DefineAsInputFromRowToolStripMenuItem.Enabled = False
        DefineAsInputFromOverheadToolStripMenuItem.Enabled = False
        DefineAsOutputToRowToolStripMenuItem.Enabled = False
        UndefineAsInputFieldToolStripMenuItem.Enabled = False
        UndefineAsOutputFieldToolStripMenuItem.Enabled = False
        PasteToolStripMenuItem.Enabled = False
        NameManagerToolStripMenuItem.Enabled = False
        DefineNameToolStripMenuItem.Enabled = False
        ' Follows the same rule as the close prompt: saving is offered unless the estimate's
        ' version is frozen.
        SaveAndCloseToolStripMenuItem.Enabled = estimate Is Nothing OrElse Not estimate.VersionFrozen
        For Each sheet As IWorksheet In WorkBook.Worksheets
            sheet.Protect()
            sheet.WindowInfo.DisplayGridlines = False
        Next
        ' An unknown name makes the lookup or RefersToRange fail, and the empty Catch lets loading
        ' continue without a selection.
        If ReturnName <> "" Then
            Try
                Dim myname As IName = WorkBook.Names(ReturnName)
                wbView.RangeSelection = myname.RefersToRange
            Catch ex As Exception
            End Try
        End If

        ' Runs last so the connector and ribbon see the loaded workbook; the constructors call
        ' AdaptToVisibleArea only after this.
        ConnectToGUI()
    End Sub

    ''' <summary>
    ''' Reads the edit flag the view already holds and applies the matching protection, menu and
    ''' display state.
    ''' </summary>
    Private Sub btnEdit_PressedChanged(ByVal sender As MelneRia.MyWorkbookView)
        If wbView.EditEnabled Then EnableEditing() Else DisableEditing()
    End Sub

    ''' <summary>
    ''' Unprotects and shows gridlines on every sheet and enables the editing menus; the
    ''' output-to-row items stay disabled for WBS workbooks.
    ''' </summary>
    Public Sub EnableEditing()
        For Each sheet As IWorksheet In WorkBook.Worksheets
            sheet.Unprotect()
            sheet.WindowInfo.DisplayGridlines = True
        Next
        ContextMenuCut.Enabled = True
        ContextMenuErase.Enabled = True
        ContextMenuPaste.Enabled = True
        ContextMenuPasteSpecial.Enabled = True
        InsertControlToolStripMenuItem.Enabled = True
        DefineAsInputFromGlobalsToolStripMenuItem.Enabled = True
        DefineAsInputFromRowToolStripMenuItem.Enabled = True
        DefineAsInputFromOverheadToolStripMenuItem.Enabled = True
        DefineAsOutputToRowToolStripMenuItem.Enabled = Not ForWBS
        UndefineAsInputFieldToolStripMenuItem.Enabled = True
        UndefineAsOutputFieldToolStripMenuItem.Enabled = Not ForWBS
        PasteToolStripMenuItem.Enabled = True
        NameManagerToolStripMenuItem.Enabled = True
        DefineNameToolStripMenuItem.Enabled = True
        ' Has to come before AdaptToVisibleArea and AdaptRibbon, because both choose their
        ' behavior from wbView.EditEnabled.
        wbView.EditEnabled = True
        Me.AdaptToVisibleArea()
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' Mirror of EnableEditing: protects every sheet, hides gridlines, disables every editing menu
    ''' item, then restores the visible area and the viewing ribbon context.
    ''' </summary>
    Public Sub DisableEditing()
        For Each sheet As IWorksheet In WorkBook.Worksheets
            sheet.Protect()
            sheet.WindowInfo.DisplayGridlines = False
        Next
        ContextMenuCut.Enabled = False
        ContextMenuErase.Enabled = False
        ContextMenuPaste.Enabled = False
        ContextMenuPasteSpecial.Enabled = False
        InsertControlToolStripMenuItem.Enabled = False
        DefineAsInputFromGlobalsToolStripMenuItem.Enabled = False
        DefineAsInputFromRowToolStripMenuItem.Enabled = False
        DefineAsInputFromOverheadToolStripMenuItem.Enabled = False
        DefineAsOutputToRowToolStripMenuItem.Enabled = False
        UndefineAsInputFieldToolStripMenuItem.Enabled = False
        UndefineAsOutputFieldToolStripMenuItem.Enabled = False
        PasteToolStripMenuItem.Enabled = False
        NameManagerToolStripMenuItem.Enabled = False
        DefineNameToolStripMenuItem.Enabled = False
        wbView.EditEnabled = False
        Me.AdaptToVisibleArea()
        AdaptRibbon()
    End Sub
    ''' <summary>
    ''' The Static busy flag makes a nested call return at once while an earlier call is still
    ''' running, for example one raised during the format paste below. Finally clears the flag even
    ''' when the paste throws.
    ''' </summary>
    Private Sub wbView_RangeSelectionChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs)
        Static busy As Boolean = False
        If busy Then Exit Sub
        busy = True
        Try
            ' Name pasting, control insertion and field definition need exactly one cell in one
            ' area and edit mode. Any other selection, or view mode, disables those items.
            If Me.wbView.RangeSelection.AreaCount = 1 And Me.wbView.RangeSelection.CellCount = 1 And Me.wbView.EditEnabled Then
                Me.PasteToolStripMenuItem.Enabled = True
                InsertControlToolStripMenuItem.Enabled = True
                DefineAsInputFromGlobalsToolStripMenuItem.Enabled = True
                DefineAsInputFromRowToolStripMenuItem.Enabled = True
                DefineAsInputFromOverheadToolStripMenuItem.Enabled = True
                DefineAsOutputToRowToolStripMenuItem.Enabled = Not ForWBS
            Else
                Me.PasteToolStripMenuItem.Enabled = False
                InsertControlToolStripMenuItem.Enabled = False
                DefineAsInputFromGlobalsToolStripMenuItem.Enabled = False
                DefineAsInputFromRowToolStripMenuItem.Enabled = False
                DefineAsInputFromOverheadToolStripMenuItem.Enabled = False
                DefineAsOutputToRowToolStripMenuItem.Enabled = False
            End If

            'format painter
            If MainForm.FormatPainterCellClicked Then MainForm.FormatPainterActive = False
            If ApplicationCommands.FormatPainter.Data AndAlso MainForm.FormatPainterCellClicked Then
                MyGuiConnector.PasteSpecial(wbView.RangeSelection, PasteType.Formats, PasteOperation.None, False, False)
                'reset paintformatter
                AdaptRibbon()
            End If
        Finally
            busy = False
        End Try


    End Sub
    ''' <summary>
    ''' The flag is set before the dialog opens, so the workbook counts as changed even when the
    ''' dialog is cancelled.
    ''' </summary>
    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click
        MustBeStored = True
        PasteName()
    End Sub

    ''' <summary>
    ''' Builds the list for frmPasteName. Every defined name is listed with no value, and IN_ names
    ''' get their column's shown name appended, so "IN_42" becomes "IN_42     [X]" when column 42 is
    ''' shown as X. Estimate globals follow with their values, and the dialog inserts into the
    ''' active cell.
    ''' </summary>
    Friend Sub PasteName()
        Dim CurrentCellName As String = ""
        Dim GlobalVariablesToBeAdded As New Dictionary(Of String, Object)
        Dim names As INames = WorkBook.Names
        For Each thename In names
            CurrentCellName = thename.Name
            If CurrentCellName.StartsWith("IN_") Then
                Dim inrow As String = CurrentCellName.Substring(3)
                If VarCols.ContainsKey(inrow) Then
                    Dim coldef As ColumnDefiner = VarCols.Item(inrow)
                    CurrentCellName &= "     [" & coldef.ShownName("") & "]"
                End If
            End If
            GlobalVariablesToBeAdded.Add(CurrentCellName, Nothing)
        Next
        ' Variabelen uit globals erbij
        If estimate IsNot Nothing Then
            Dim Variables As Dictionary(Of String, Estimate.GlobalVarInfo) = estimate.GetGlobalVariables()
            For Each GlobalVariable As String In Variables.Keys
                ' These three report settings, compared in upper case, are never offered for
                ' pasting.
                If GlobalVariable.ToUpper <> "SYS_LANG_REPORT" AndAlso GlobalVariable.ToUpper <> "SYS_REPORT_PATH" AndAlso GlobalVariable.ToUpper <> "SYS_REPORT_NAME" Then
                    Dim varExists As Boolean = False
                    For Each variable As String In GlobalVariablesToBeAdded.Keys
                        ' This is a prefix test, so a global called "GLV_A" is left out when the
                        ' list already has "GLV_A" and also when it has only "GLV_AB". This check
                        ' keeps duplicate keys out of the dictionary.
                        If variable.StartsWith(GlobalVariable) Then
                            varExists = True
                            Exit For
                        End If
                    Next
                    If Not varExists Then GlobalVariablesToBeAdded.Add(GlobalVariable, Variables.Item(GlobalVariable).Value)
                End If
            Next
        End If
        ' The dialog receives the connector's command launcher, so pasting goes through the same
        ' command path as the ribbon.
        Dim frm As New frmPasteName(wbView.ActiveCell, GlobalVariablesToBeAdded, MyGuiConnector.commandLauncher)
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Acts only in the SpreadsheetGear-extension usage mode or when the hosting form is the main
    ''' form's active MDI child, so a window in the background does not change the ribbon. It copies
    ''' the selection's font, size, colors and edit mode into CurrentSettings and passes the editing
    ''' or viewing context to the overload.
    ''' </summary>
    Public Sub AdaptRibbon()
        If Not wbView Is Nothing Then
            If QDAPI.Common.UsageOfAPI = QDAPI.Common.Usage.APISpreadsheetgearExtension OrElse (hostingForm.MdiParent IsNot Nothing AndAlso mainform.ActiveMdiChild Is hostingForm) Then
                Dim context As QDAPI.Common.Context = If(wbView.EditEnabled, QDAPI.Common.Context.WorkBookEmbeddedEditing, QDAPI.Common.Context.WorkBookEmbeddedViewing)
                Dim CurrentRange As IRange = wbView.RangeSelection
                ' With no range selection there is nothing to describe, and the ribbon is left as
                ' it is.
                If CurrentRange Is Nothing Then Exit Sub
                CurrentSettings.FontName = CurrentRange.Font.Name
                CurrentSettings.FontSize = CurrentRange.Font.Size
                CurrentSettings.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(CurrentRange.Interior.Color)
                CurrentSettings.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(CurrentRange.Font.Color)
                CurrentSettings.EditMode = wbView.EditEnabled
                AdaptRibbon(CurrentRange, CurrentRange, context, Nothing, QDAPI.Common.Context.None)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The busy flag is saved and restored in Finally instead of being reset to False, so a call
    ''' made inside an outer ribbon update leaves the outer flag as it was. Context None uses the
    ''' worksheet view with the caller's disables; any other context builds its own disable list.
    ''' </summary>
    Friend Sub AdaptRibbon(ByVal CurrentRange As IRange, ByVal CellToCheck As IRange, ByVal context As QDAPI.Common.Context, Optional ByVal DisableControls As List(Of String) = Nothing, Optional ByVal context2 As QDAPI.Common.Context = Common.Context.None)
        Dim originalState As Boolean = MDIChildHandler.AdaptRibbonBusy
        MDIChildHandler.AdaptRibbonBusy = True
        Try
            If context = QDAPI.Common.Context.None Then
                'setback for thiskind of situation
                MyAPI.Mainform.EnableDisableControls(CurrentRange, CellToCheck, QDAPI.Common.QDVView.WorkSheetView, context, CurrentSettings, DisableControls, context2, "", True, 0, Nothing, "")
            Else
                Dim localDisables As New List(Of String)
                ' In the database contexts only global variables are disabled. In the estimate
                ' context the user profile list is used, and "EditWorkbook" is added when the
                ' profile column is read-only or the caller's EditEnabled is False. WBS workbooks
                ' check column "B" and other workbooks column "M".
                If articleDatabase IsNot Nothing OrElse groupDatabase IsNot Nothing Then
                    localDisables.Add("GlobalVars")
                ElseIf estimate IsNot Nothing Then
                    localDisables = estimate.UserProfile.ProfileInfo
                    If ForWBS Then
                        If Not estimate.UserProfile.GetColumnProfile("B", "_Workbook", "User", "").Editable OrElse Not EditEnabled Then localDisables.Add("EditWorkbook")
                    Else
                        If Not estimate.UserProfile.GetColumnProfile("M", "EmbeddedExcel", "", "").Editable OrElse Not EditEnabled Then localDisables.Add("EditWorkbook")
                    End If
                End If
                ' The ArticleDatabase view kind is passed for every non-None context here, the
                ' estimate and WBS context included.
                MyAPI.Mainform.EnableDisableControls(CurrentRange, CellToCheck, QDAPI.Common.QDVView.ArticleDatabase, context, CurrentSettings, DisableControls, context2, "", True, 0, localDisables, "")
            End If
        Finally
            MDIChildHandler.AdaptRibbonBusy = originalState
        End Try
    End Sub

    ''' <summary>
    ''' Each insert handler sets the change flag and places a control of its type at the active
    ''' cell. The chart handler also passes the whole selection.
    ''' </summary>
    Private Sub CheckBoxToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxToolStripMenuItem.Click
        MustBeStored = True
        InsertControl(wbView.ActiveCell, SpreadsheetGear.Shapes.FormControlType.Checkbox)
    End Sub

    Private Sub ComboBoxToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxToolStripMenuItem.Click
        MustBeStored = True
        InsertControl(wbView.ActiveCell, SpreadsheetGear.Shapes.FormControlType.DropDown)
    End Sub

    Private Sub ListBoxToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBoxToolStripMenuItem.Click
        MustBeStored = True
        InsertControl(wbView.ActiveCell, SpreadsheetGear.Shapes.FormControlType.ListBox)
    End Sub

    Private Sub ScrollBarToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScrollBarToolStripMenuItem.Click
        MustBeStored = True
        InsertControl(wbView.ActiveCell, SpreadsheetGear.Shapes.FormControlType.ScrollBar)
    End Sub

    Private Sub SpinnerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpinnerToolStripMenuItem.Click
        MustBeStored = True
        InsertControl(wbView.ActiveCell, SpreadsheetGear.Shapes.FormControlType.Spinner)
    End Sub

    Private Sub ChartToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartToolStripMenuItem.Click
        MustBeStored = True
        InsertChart(wbView.RangeSelection, wbView.ActiveCell)
    End Sub

    Private Sub ButtonWithFunctionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonWithFunctionToolStripMenuItem.Click
        MustBeStored = True
        InsertControl(wbView.ActiveCell, FormControlType.Button)
    End Sub

    ''' <summary>
    ''' The clipboard handlers delegate to the connector and do nothing before it exists. They leave
    ''' MustBeStored alone; HasChanges and the close prompt also consult the connector's ChangesDone
    ''' flag.
    ''' </summary>
    Private Sub ContextMenuCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuCopy.Click
        If Me.MyGuiConnector IsNot Nothing Then MyGuiConnector.Copy()
    End Sub

    Private Sub ContextMenuCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuCut.Click
        If Me.MyGuiConnector IsNot Nothing Then MyGuiConnector.Cut()
    End Sub

    Private Sub ContextMenuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuPaste.Click
        If Me.MyGuiConnector IsNot Nothing Then MyGuiConnector.Paste(wbView.RangeSelection)
    End Sub

    Private Sub ContextMenuPasteSpecial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuPasteSpecial.Click
        If Me.MyGuiConnector IsNot Nothing Then MyGuiConnector.PasteSpecial()
    End Sub

    Private Sub ContextMenuErase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuErase.Click
        If Me.MyGuiConnector IsNot Nothing Then MyGuiConnector.ClearCellContents()
    End Sub

    ''' <summary>
    ''' The new-name dialog works on this workbook with the prefixes from frmNameManager, and only a
    ''' confirmed OK marks the workbook changed.
    ''' </summary>
    Private Sub DefineNameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DefineNameToolStripMenuItem.Click
        Dim fname As New frmNewName("", WorkBook, frmNameManager.GetPrefixes, "")
        If fname.ShowDialog = System.Windows.Forms.DialogResult.OK Then MustBeStored = True
        fname.Dispose()
    End Sub

    Private Sub NameManagerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NameManagerToolStripMenuItem.Click
        If Me.MyGuiConnector IsNot Nothing Then MyGuiConnector.ManageNames()
    End Sub

    ''' <summary>
    ''' The four define handlers each pass exactly one field kind to DefineAsField.
    ''' </summary>
    Private Sub DefineInputFieldsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DefineAsInputFromGlobalsToolStripMenuItem.Click
        DefineAsField(frmSelectFields.EKindOfField.InputFromGlobals)
    End Sub

    Private Sub DefineAsInputFromRowToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DefineAsInputFromRowToolStripMenuItem.Click
        DefineAsField(frmSelectFields.EKindOfField.InputFromRow)
    End Sub

    Private Sub DefineAsInputFromOverheadToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DefineAsInputFromOverheadToolStripMenuItem.Click
        DefineAsField(frmSelectFields.EKindOfField.InputFromOverhead)
    End Sub

    Private Sub DefineReturnFieldsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DefineAsOutputToRowToolStripMenuItem.Click
        DefineAsField(frmSelectFields.EKindOfField.OutputToRow)
    End Sub

    ''' <summary>
    ''' One click removes all three kinds of input name (global, row and overhead) that touch the
    ''' selection.
    ''' </summary>
    Private Sub UndefineAsInputFieldToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UndefineAsInputFieldToolStripMenuItem.Click
        UndefineAsField(frmSelectFields.EKindOfField.InputFromGlobals)
        UndefineAsField(frmSelectFields.EKindOfField.InputFromRow)
        UndefineAsField(frmSelectFields.EKindOfField.InputFromOverhead)
    End Sub

    Private Sub UndefineAsOutputFieldToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UndefineAsOutputFieldToolStripMenuItem.Click
        UndefineAsField(frmSelectFields.EKindOfField.OutputToRow)
    End Sub

    ''' <summary>
    ''' Collects matching names first and deletes them afterward, so the Names collection is not
    ''' changed while it is being enumerated. A name matches when its range overlaps the selection
    ''' at all. Names without a range are skipped, and the prefix must fit the requested kind.
    ''' </summary>
    Private Sub UndefineAsField(ByVal KindOfField As frmSelectFields.EKindOfField)

        Dim Namestoremove As New List(Of IName)
        For Each thename As IName In WorkBook.Names
            If Not thename.RefersToRange Is Nothing AndAlso Not wbView.RangeSelection.Intersect(thename.RefersToRange) Is Nothing Then
                Select Case KindOfField
                    Case frmSelectFields.EKindOfField.InputFromGlobals
                        If thename.Name.StartsWith("GLV_") OrElse thename.Name.StartsWith("PMP_") OrElse thename.Name.StartsWith("MGT_") OrElse thename.Name.StartsWith("SYS_") Then
                            Namestoremove.Add(thename)
                        End If
                    Case frmSelectFields.EKindOfField.InputFromRow
                        If thename.Name.StartsWith("IN_") Then Namestoremove.Add(thename)
                    Case frmSelectFields.EKindOfField.OutputToRow
                        If thename.Name.StartsWith("RET_") Then Namestoremove.Add(thename)
                    Case frmSelectFields.EKindOfField.InputFromOverhead
                        If thename.Name.StartsWith("OVH_") Then Namestoremove.Add(thename)
                End Select
            End If
        Next
        For Each thename As IName In Namestoremove
            Dim betrokkenRanges As IRange = thename.RefersToRange
            ' Overhead cells also lose their value before the name is deleted; then the cells of
            ' the former range get their colors adapted again.
            If thename.Name.StartsWith("OVH_") Then betrokkenRanges.Value = Nothing
            thename.Delete()
            frmSelectFields.AdaptColorOfCells(wbView, betrokkenRanges)
            MustBeStored = True
        Next
    End Sub

    ''' <summary>
    ''' Chooses the frmSelectFields overload from the hosting context: article database first, then
    ''' group database, otherwise the estimate with its task and WBS details. Only an OK result
    ''' marks the workbook changed.
    ''' </summary>
    Private Sub DefineAsField(ByVal KindOfField As frmSelectFields.EKindOfField)
        Dim frm As frmSelectFields
        If articleDatabase IsNot Nothing Then
            frm = New frmSelectFields(articleDatabase, estimate, wbView, KindOfField, RowID)
        ElseIf groupDatabase IsNot Nothing Then
            frm = New frmSelectFields(groupDatabase, estimate, wbView, KindOfField, RowID)
        Else
            frm = New frmSelectFields(estimate, wbView, KindOfField, RowID, TaskIndex, LineNumber, ForWBS, BranchRow, TotalRow)
        End If
        If frm IsNot Nothing Then
            If frm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then MustBeStored = True
            frm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Lets outside code tell the owner, through WorkbookChanged, that sheets were modified.
    ''' </summary>
    Public Sub SheetsModified()
        RaiseEvent WorkbookChanged(Me)
    End Sub

    ''' <summary>
    ''' Only replaces the WorkBook field and raises WorkbookChanged; the view's active workbook and
    ''' the event handlers stay as they were.
    ''' </summary>
    Public Sub AdaptWorkbookAfterImport(ByVal wbook As IWorkbook)
        WorkBook = wbook
        RaiseEvent WorkbookChanged(Me)

    End Sub

    Friend WithEvents ShapeMenuStrip As ContextMenuStrip
    Friend WithEvents DeleteToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ShapeExplorerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChartExplorerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButtonFunctionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Filled by AdaptRibbon from the current selection and passed to EnableDisableControls.
    ''' </summary>
    Friend CurrentSettings As New QDAPI.Common.CurrentSettings
    ''' <summary>
    ''' Passed to the clControls explorers, and checked at the start of wbView_ShapeSelectionChanged
    ''' so selection changes are ignored while it is True.
    ''' </summary>
    Friend ShapeExplorerBusy As Boolean = False

    ''' <summary>
    ''' The shape menu handlers delegate to clControls and then set the change flag, whatever the
    ''' explorer or dialog did.
    ''' </summary>
    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        clControls.DeleteShapes(wbView)
        MustBeStored = True
    End Sub

    Private Sub ShapeExplorerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShapeExplorerToolStripMenuItem.Click
        clControls.ShapeExplorer(wbView, ShapeExplorerBusy)
        MustBeStored = True
    End Sub

    Private Sub ChartExplorerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChartExplorerToolStripMenuItem.Click
        clControls.ChartExplorer(wbView, ShapeExplorerBusy)
        MustBeStored = True
    End Sub

    Private Sub ButtonFunctionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFunctionsToolStripMenuItem.Click
        clControls.ButtonFunctions(wbView, "_INROWWORKBOOK", ShapeExplorerBusy, Nothing)
        MustBeStored = True
    End Sub

    ''' <summary>
    ''' Every cell change reported by the view marks the workbook as needing to be stored.
    ''' </summary>
    Private Sub wbView_RangeChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)
        MustBeStored = True
    End Sub

    ''' <summary>
    ''' While shapes are selected, the shape menu replaces the cell menu. The three explorer items
    ''' are disabled again at the start of each loop pass, so only the last shape decides: a button
    ''' followed by a chart leaves only Chart Explorer enabled. Form controls and OLE objects enable
    ''' Shape Explorer, and buttons also enable Button Functions.
    ''' </summary>
    Private Sub wbView_ShapeSelectionChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.ShapeSelectionChangedEventArgs)
        If ShapeExplorerBusy Then Exit Sub
        If Not e.ShapeSelection Is Nothing AndAlso e.ShapeSelection.Count > 0 Then
            wbView.ContextMenuStrip = ShapeMenuStrip
            For Each myshape As IShape In e.ShapeSelection
                ShapeExplorerToolStripMenuItem.Enabled = False
                ChartExplorerToolStripMenuItem.Enabled = False
                ButtonFunctionsToolStripMenuItem.Enabled = False
                If myshape.Type = ShapeType.FormControl OrElse myshape.Type = ShapeType.OLEObject Then
                    ShapeExplorerToolStripMenuItem.Enabled = True
                    If myshape.FormControlType = FormControlType.[Button] Then ButtonFunctionsToolStripMenuItem.Enabled = True
                ElseIf myshape.Type = ShapeType.Chart Then
                    ChartExplorerToolStripMenuItem.Enabled = True
                End If
            Next
        Else
            wbView.ContextMenuStrip = ContextMenuStrip1
        End If
    End Sub

    ''' <summary>
    ''' Edit mode shows headings and gridlines, and an empty DisplayReference shows the whole sheet.
    ''' View mode hides them, protects every sheet and joins each sheet's "QDV_System_VisibleArea"
    ''' reference without its "=". For example, with separator ",":
    ''' "Sheet1!$A$1:$F$20,Sheet2!$B$2:$D$9". Sheets without that name add nothing.
    ''' </summary>
    Private Sub AdaptToVisibleArea()
        If wbView.EditEnabled Then
            For Each sheet As IWorksheet In wbView.ActiveWorkbook.Worksheets
                sheet.WindowInfo.DisplayHeadings = True
                sheet.WindowInfo.DisplayGridlines = True
            Next
            wbView.DisplayReference = ""
        Else
            Dim VisibleAreaString As String = ""
            For Each sheet As IWorksheet In wbView.ActiveWorkbook.Worksheets
                sheet.WindowInfo.DisplayHeadings = False
                sheet.WindowInfo.DisplayGridlines = False
                sheet.Protect()
                Dim thename As IName = sheet.Names("QDV_System_VisibleArea")
                If thename IsNot Nothing Then VisibleAreaString &= thename.RefersTo.TrimStart("=") & clGlobalization.ListSeparator
            Next
            ' Removes the separator left after the last sheet so the joined reference is valid.
            VisibleAreaString = VisibleAreaString.TrimEnd(clGlobalization.ListSeparator)
            wbView.DisplayReference = VisibleAreaString
        End If
    End Sub

    ''' <summary>
    ''' True when the local flag is set or the connector reports changes; with no connector, only
    ''' the local flag counts.
    ''' </summary>
    Public Function HasChanges() As Boolean
        Return MustBeStored = True Or (MyGuiConnector IsNot Nothing AndAlso MyGuiConnector.ChangesDone = True)
    End Function

End Class
