' Declares the controls of the macro editor window, and InitializeComponent builds and nests them.
' A vertical splitter holds the project tree above the code explorer on the left. On the right,
' the code tabs with their navigation bar sit above the debug tabs. Menu items come from MenuItem,
' tool bar buttons from ToolButton, and each debug page from DebugPage. Splitter distances are set
' after PerformLayout, and the active debug window starts as Errors.
Imports Veldevik.Scripter.Debugger.UI

' The controls of the macro editor's window and their layout.
Partial Friend Class Editor

    ''' <summary>
    ''' Holds the image list, the project context menu and the timer, which are created with this
    ''' container so Dispose releases them together.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    Friend WithEvents menuMain As MenuStrip
    Friend WithEvents mnuFile As ToolStripMenuItem
    Friend WithEvents mnuNewMacro As ToolStripMenuItem
    Friend WithEvents mnuAddClass As ToolStripMenuItem
    Friend WithEvents mnuAddForm As ToolStripMenuItem
    Friend WithEvents mnuAddModule As ToolStripMenuItem
    Friend WithEvents mnuReferences As ToolStripMenuItem
    Friend WithEvents mnuSave As ToolStripMenuItem
    Friend WithEvents mnuSaveAll As ToolStripMenuItem
    Friend WithEvents mnuCloseFile As ToolStripMenuItem
    Friend WithEvents mnuCloseEditor As ToolStripMenuItem
    Friend WithEvents mnuBuild As ToolStripMenuItem
    Friend WithEvents mnuCompile As ToolStripMenuItem
    Friend WithEvents mnuRun As ToolStripMenuItem
    Friend WithEvents mnuDebug As ToolStripMenuItem
    Friend WithEvents mnuStartDebug As ToolStripMenuItem
    Friend WithEvents mnuBreak As ToolStripMenuItem
    Friend WithEvents mnuStopDebug As ToolStripMenuItem
    Friend WithEvents mnuStepInto As ToolStripMenuItem
    Friend WithEvents mnuStepOver As ToolStripMenuItem
    Friend WithEvents mnuStepOut As ToolStripMenuItem
    Friend WithEvents mnuToggleBreakpoint As ToolStripMenuItem
    Friend WithEvents mnuEvaluate As ToolStripMenuItem
    Friend WithEvents mnuView As ToolStripMenuItem
    Friend WithEvents mnuFindReferences As ToolStripMenuItem
    Friend WithEvents mnuRefreshExplorer As ToolStripMenuItem

    Friend WithEvents toolMain As ToolStrip
    Friend WithEvents btnSave As ToolStripButton
    Friend WithEvents btnCompile As ToolStripButton
    Friend WithEvents btnRun As ToolStripButton
    Friend WithEvents btnStartDebug As ToolStripButton
    Friend WithEvents btnBreak As ToolStripButton
    Friend WithEvents btnStopDebug As ToolStripButton
    Friend WithEvents btnStepInto As ToolStripButton
    Friend WithEvents btnStepOver As ToolStripButton
    Friend WithEvents btnStepOut As ToolStripButton

    Friend WithEvents statusMain As StatusStrip
    Friend WithEvents lblStatus As ToolStripStatusLabel

    ''' <summary>
    ''' Its left panel holds splitLeft (tree over explorer) and its right panel holds splitRight
    ''' (code over debug tabs); its distance of 240 is set only after layout has run.
    ''' </summary>
    Friend WithEvents splitMain As SplitContainer
    Friend WithEvents splitLeft As SplitContainer
    Friend WithEvents splitRight As SplitContainer
    Friend WithEvents tvProject As TreeView
    ''' <summary>
    ''' Filled with seventeen blank 16x16 bitmaps, indices 0 to 16.
    ''' </summary>
    Friend WithEvents projectImages As ImageList
    Friend WithEvents cmProject As ContextMenuStrip
    Friend WithEvents cmOpenFile As ToolStripMenuItem
    Friend WithEvents cmAddClass As ToolStripMenuItem
    Friend WithEvents cmAddForm As ToolStripMenuItem
    Friend WithEvents cmAddModule As ToolStripMenuItem
    Friend WithEvents cmRenameFile As ToolStripMenuItem
    Friend WithEvents cmDeleteFile As ToolStripMenuItem
    Friend WithEvents cmReferences As ToolStripMenuItem
    Friend WithEvents cmCloseMacro As ToolStripMenuItem
    Friend WithEvents codeExplorer As CodeExplorer
    ''' <summary>
    ''' Shares a panel with tabEditors and is added after it, so its top docking is applied first
    ''' and the tabs fill the rest below it.
    ''' </summary>
    Friend WithEvents navigationBar As CodeElementSelector
    Friend WithEvents tabEditors As TabControl
    Friend WithEvents tabDebug As TabControl
    Friend WithEvents pageErrors As TabPage
    Friend WithEvents lvErrors As ListView
    Friend WithEvents pageOutput As TabPage
    Friend WithEvents outputPane As OutputPane
    Friend WithEvents pageLocals As TabPage
    Friend WithEvents localsPane As Locals
    Friend WithEvents pageWatches As TabPage
    Friend WithEvents watchesPane As Watches
    Friend WithEvents pageCallstack As TabPage
    Friend WithEvents callstackPane As CallStack
    Friend WithEvents pageBreakpoints As TabPage
    Friend WithEvents breakpointsPane As Breakpoints
    Friend WithEvents pageThreads As TabPage
    Friend WithEvents threadsPane As Threads
    ''' <summary>
    ''' Goes into tabDebug directly as a tab page, not through DebugPage, so its Tag carries no
    ''' DebugWindowKind.
    ''' </summary>
    Friend WithEvents symbolResults As SymbolResultsList
    ''' <summary>
    ''' Created with a 700 ms interval but not started here.
    ''' </summary>
    Friend WithEvents codeViewsTimer As Timer

    ''' <summary>
    ''' Releases the container's components only when disposing is true, then lets the base form
    ''' dispose itself.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' With keys left at Keys.None no shortcut is set; Toggle breakpoint is built this way and only
    ''' displays "F9" as text.
    ''' </summary>
    Private Shared Function MenuItem(text As String, Optional keys As Keys = Keys.None) As ToolStripMenuItem
        Dim item As New ToolStripMenuItem(text)
        If keys <> Keys.None Then
            item.ShortcutKeys = keys
            item.ShowShortcutKeys = True
        End If
        Return item
    End Function

    ''' <summary>
    ''' Buttons show text only, with no image.
    ''' </summary>
    Private Shared Function ToolButton(text As String) As ToolStripButton
        Return New ToolStripButton(text) With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
    End Function

    ''' <summary>
    ''' The page's Tag holds the kind, and the content is docked to fill the page.
    ''' </summary>
    Private Shared Function DebugPage(text As String, kind As DebugWindowKind, content As Control) As TabPage
        Dim page As New TabPage(text) With {.Tag = kind}
        content.Dock = DockStyle.Fill
        page.Controls.Add(content)
        Return page
    End Function

    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        SuspendLayout()

        ' Menus and tool bar
        mnuNewMacro = MenuItem(My.Resources.Editor_NewMacro, Keys.Control Or Keys.N)
        mnuAddClass = MenuItem(My.Resources.Editor_AddClass)
        mnuAddForm = MenuItem(My.Resources.Editor_AddForm)
        mnuAddModule = MenuItem(My.Resources.Editor_AddModule)
        mnuReferences = MenuItem(My.Resources.Editor_References)
        mnuSave = MenuItem(My.Resources.Editor_Save, Keys.Control Or Keys.S)
        mnuSaveAll = MenuItem(My.Resources.Editor_SaveAll, Keys.Control Or Keys.Shift Or Keys.S)
        mnuCloseFile = MenuItem(My.Resources.Editor_CloseFile, Keys.Control Or Keys.F4)
        mnuCloseEditor = MenuItem(My.Resources.Editor_CloseEditor)
        mnuFile = New ToolStripMenuItem(My.Resources.Editor_MenuFile)
        mnuFile.DropDownItems.AddRange(New ToolStripItem() {mnuNewMacro, New ToolStripSeparator(), mnuAddClass, mnuAddForm, mnuAddModule,
                                       mnuReferences, New ToolStripSeparator(), mnuSave, mnuSaveAll, mnuCloseFile, New ToolStripSeparator(), mnuCloseEditor})

        mnuCompile = MenuItem(My.Resources.Editor_Compile, Keys.Control Or Keys.Shift Or Keys.B)
        mnuRun = MenuItem(My.Resources.Editor_Run, Keys.Control Or Keys.F5)
        mnuBuild = New ToolStripMenuItem(My.Resources.Editor_MenuBuild)
        mnuBuild.DropDownItems.AddRange(New ToolStripItem() {mnuCompile, mnuRun})

        mnuStartDebug = MenuItem(My.Resources.Editor_StartDebug, Keys.F5)
        mnuBreak = MenuItem(My.Resources.Editor_Break, Keys.Control Or Keys.Alt Or Keys.Pause)
        mnuStopDebug = MenuItem(My.Resources.Editor_StopDebug, Keys.Shift Or Keys.F5)
        mnuStepInto = MenuItem(My.Resources.Editor_StepInto, Keys.F11)
        mnuStepOver = MenuItem(My.Resources.Editor_StepOver, Keys.F10)
        mnuStepOut = MenuItem(My.Resources.Editor_StepOut, Keys.Shift Or Keys.F11)
        mnuToggleBreakpoint = MenuItem(My.Resources.ToggleBreakpoint)
        mnuToggleBreakpoint.ShortcutKeyDisplayString = "F9"
        mnuEvaluate = MenuItem(My.Resources.Editor_Evaluate, Keys.Shift Or Keys.F9)
        mnuDebug = New ToolStripMenuItem(My.Resources.Editor_MenuDebug)
        mnuDebug.DropDownItems.AddRange(New ToolStripItem() {mnuStartDebug, mnuBreak, mnuStopDebug, New ToolStripSeparator(),
                                        mnuStepInto, mnuStepOver, mnuStepOut, New ToolStripSeparator(), mnuToggleBreakpoint, mnuEvaluate})

        mnuFindReferences = MenuItem(My.Resources.Editor_FindReferences, Keys.Shift Or Keys.F12)
        mnuRefreshExplorer = MenuItem(My.Resources.Editor_RefreshExplorer)
        mnuView = New ToolStripMenuItem(My.Resources.Editor_MenuView)
        mnuView.DropDownItems.AddRange(New ToolStripItem() {mnuFindReferences, mnuRefreshExplorer})

        menuMain = New MenuStrip()
        menuMain.Items.AddRange(New ToolStripItem() {mnuFile, mnuBuild, mnuDebug, mnuView})

        btnSave = ToolButton(My.Resources.Editor_Save)
        btnCompile = ToolButton(My.Resources.Editor_Compile)
        btnRun = ToolButton(My.Resources.Editor_Run)
        btnStartDebug = ToolButton(My.Resources.Editor_StartDebug)
        btnBreak = ToolButton(My.Resources.Editor_Break)
        btnStopDebug = ToolButton(My.Resources.Editor_StopDebug)
        btnStepInto = ToolButton(My.Resources.Editor_StepInto)
        btnStepOver = ToolButton(My.Resources.Editor_StepOver)
        btnStepOut = ToolButton(My.Resources.Editor_StepOut)
        toolMain = New ToolStrip()
        toolMain.Items.AddRange(New ToolStripItem() {btnSave, New ToolStripSeparator(), btnCompile, btnRun, New ToolStripSeparator(),
                                btnStartDebug, btnBreak, btnStopDebug, btnStepInto, btnStepOver, btnStepOut})

        lblStatus = New ToolStripStatusLabel()
        statusMain = New StatusStrip()
        statusMain.Items.Add(lblStatus)

        ' Project tree (its images are indexed by EditorTreeNode.NodeTypeEnum) and code explorer
        projectImages = New ImageList(components) With {.ImageSize = New Size(16, 16), .ColorDepth = ColorDepth.Depth32Bit}
        For i As Integer = 0 To 16
            projectImages.Images.Add(New Bitmap(16, 16))
        Next
        cmOpenFile = MenuItem(My.Resources.Editor_OpenFile)
        cmAddClass = MenuItem(My.Resources.Editor_AddClass)
        cmAddForm = MenuItem(My.Resources.Editor_AddForm)
        cmAddModule = MenuItem(My.Resources.Editor_AddModule)
        cmRenameFile = MenuItem(My.Resources.Editor_RenameFile)
        cmDeleteFile = MenuItem(My.Resources.Editor_DeleteFile)
        cmReferences = MenuItem(My.Resources.Editor_References)
        cmCloseMacro = MenuItem(My.Resources.Editor_CloseMacro)
        cmProject = New ContextMenuStrip(components)
        cmProject.Items.AddRange(New ToolStripItem() {cmOpenFile, New ToolStripSeparator(), cmAddClass, cmAddForm, cmAddModule,
                                 cmRenameFile, cmDeleteFile, New ToolStripSeparator(), cmReferences, cmCloseMacro})
        tvProject = New TreeView With {.Dock = DockStyle.Fill, .ImageList = projectImages, .HideSelection = False, .ContextMenuStrip = cmProject}
        codeExplorer = New CodeExplorer() With {.Dock = DockStyle.Fill}

        splitLeft = New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        splitLeft.Panel1.Controls.Add(tvProject)
        splitLeft.Panel2.Controls.Add(codeExplorer)

        ' Code tabs under their navigation bar
        tabEditors = New TabControl With {.Dock = DockStyle.Fill, .ShowToolTips = True}
        navigationBar = New CodeElementSelector() With {.Dock = DockStyle.Top}

        ' Tool windows
        lvErrors = New ListView With {.View = View.Details, .FullRowSelect = True, .MultiSelect = False, .HideSelection = False}
        lvErrors.Columns.Add(My.Resources.Editor_ColumnFile, 160)
        lvErrors.Columns.Add(My.Resources.Editor_ColumnLine, 50)
        lvErrors.Columns.Add(My.Resources.Editor_ColumnColumn, 50)
        lvErrors.Columns.Add(My.Resources.Editor_ColumnDescription, 600)
        outputPane = New OutputPane()
        localsPane = New Locals()
        watchesPane = New Watches()
        callstackPane = New CallStack()
        breakpointsPane = New Breakpoints()
        threadsPane = New Threads()
        symbolResults = New SymbolResultsList()
        pageErrors = DebugPage(My.Resources.Editor_WindowErrors, DebugWindowKind.Errors, lvErrors)
        pageOutput = DebugPage(My.Resources.Editor_WindowOutput, DebugWindowKind.Output, outputPane)
        pageLocals = DebugPage(My.Resources.Editor_WindowLocals, DebugWindowKind.Locals, localsPane)
        pageWatches = DebugPage(My.Resources.Editor_WindowWatches, DebugWindowKind.Watches, watchesPane)
        pageCallstack = DebugPage(My.Resources.Editor_WindowCallstack, DebugWindowKind.Callstack, callstackPane)
        pageBreakpoints = DebugPage(My.Resources.Editor_WindowBreakpoints, DebugWindowKind.Breakpoints, breakpointsPane)
        pageThreads = DebugPage(My.Resources.Editor_WindowThreads, DebugWindowKind.Threads, threadsPane)
        symbolResults.Text = My.Resources.Editor_WindowReferences
        tabDebug = New TabControl With {.Dock = DockStyle.Fill}
        tabDebug.TabPages.AddRange(New TabPage() {pageErrors, pageOutput, pageLocals, pageWatches, pageCallstack, pageBreakpoints, pageThreads, symbolResults})

        splitRight = New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        splitRight.Panel1.Controls.Add(tabEditors)
        splitRight.Panel1.Controls.Add(navigationBar)
        splitRight.Panel2.Controls.Add(tabDebug)

        splitMain = New SplitContainer With {.Dock = DockStyle.Fill, .Orientation = Orientation.Vertical}
        splitMain.Panel1.Controls.Add(splitLeft)
        splitMain.Panel2.Controls.Add(splitRight)

        codeViewsTimer = New Timer(components) With {.Interval = 700}

        Controls.Add(splitMain)
        Controls.Add(toolMain)
        Controls.Add(menuMain)
        Controls.Add(statusMain)
        MainMenuStrip = menuMain
        KeyPreview = True
        Text = My.Resources.Editor_Title
        ClientSize = New Size(1100, 760)
        StartPosition = FormStartPosition.CenterScreen
        ResumeLayout(False)
        PerformLayout()

        splitMain.SplitterDistance = 240
        splitLeft.SplitterDistance = 360
        splitRight.SplitterDistance = 500
        _ActiveDebugWindow = DebugWindowKind.Errors
    End Sub

End Class
