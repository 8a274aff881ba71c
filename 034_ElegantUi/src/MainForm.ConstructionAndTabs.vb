' Locks and unlocks the main window while outside work is in progress, builds the ribbon for the
' current module, and sets which tabs and buttons each module shows. While a slave process, an
' Excel workbook or a Word document is attached, the ribbon and every MDI child are disabled;
' clearing it enables them again unless enableMainRibbon has forced the ribbon off. The slave
' process is watched by a one-second timer that reacts to its exit flag. The constructor applies
' saved quick-access settings, then runs HideSeparatorsAndTabs, AdaptMainForm, AdaptProperTabs and
' AdaptUI by module, and sets Initialized last so toolbar changes made while building are not
' saved.
Imports System.Runtime.InteropServices.WindowsRuntime
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Security.Principal
Imports Microsoft.Win32
Imports QDAPI

Partial Public Class MainForm
    Inherits Global.System.Windows.Forms.Form
    Implements Global.Elegant.Ui.QDV.IProgressStatus, QDAPI.ImacrosMDIMenus, IGuiInterface, LorsaTro.Common.IMyWWMainform  'Defined in Common Library
    ''' <summary>
    ''' Declared WithEvents, so each new Timer assigned here is wired to
    ''' CheckExternalApplication_Tick, and assigning Nothing detaches that handler.
    ''' </summary>
    Dim WithEvents CheckForeignApplicationTimer As Timer

    ''' <summary>
    ''' Records whether the ribbon was switched off on purpose. Clearing MySlaveAPP, xlsWb or
    ''' WordDoc re-enables the ribbon only while this lock is off, so a forced lock outlasts any
    ''' external session.
    ''' </summary>
    Public Sub enableMainRibbon(ByVal enabled As Boolean)
        If enabled = False Then
            ribbonIsForciblyLocked = True
        Else
            ribbonIsForciblyLocked = False
        End If
        Me.MainRibbon.Enabled = enabled
    End Sub
    ''' <summary>
    ''' Assigning a process locks the UI and starts polling for its exit. Assigning Nothing unlocks
    ''' the UI but does not stop the timer; the tick handler stops it when the process has ended.
    ''' </summary>
    Public Property MySlaveAPP As Process
        Get
            Return Me._SlaveAPP
        End Get
        Set(value As Process)
            If value IsNot Nothing Then
                Me.MainRibbon.Enabled = False
                Me.DisableMdiChilds()
                ' _SlaveAPP is declared WithEvents, so assigning it wires SlaveAPP_Exited.
                ' EnableRaisingEvents must be True for Exited to be raised at all.
                ' The flag is set before the timer starts so the first tick cannot see a leftover
                ' False and unlock at once.
                ExternalApplicationIsRunning = True
                Me._SlaveAPP = value
                Me._SlaveAPP.EnableRaisingEvents = True
                CheckForeignApplicationTimer = New Timer
                ' The exit flag is polled once per second, so the UI unlocks up to about a second
                ' after the process ends.
                CheckForeignApplicationTimer.Interval = 1000
                CheckForeignApplicationTimer.Enabled = True
            Else
                Me._SlaveAPP = Nothing
                If Me.ribbonIsForciblyLocked = False Then
                    Me.MainRibbon.Enabled = True
                End If
                Me.EnableMdiChilds()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Process.Exited is raised on a thread-pool thread unless a synchronizing object is set. The
    ''' handler therefore only clears the flag and leaves all UI work to the timer tick, which runs
    ''' on the UI thread.
    ''' </summary>
    Private Sub SlaveAPP_Exited(sender As Object, e As EventArgs) Handles _SlaveAPP.Exited
        ExternalApplicationIsRunning = False
    End Sub
    Dim ExternalApplicationIsRunning As Boolean = False

    ''' <summary>
    ''' The timer is stopped first so a long reimport cannot trigger a second tick partway through.
    ''' Example: the process exits at 2.4 s, Exited clears the flag, and the tick at 3 s unlocks the
    ''' UI and reimports; a tick that still sees the flag set restarts the timer for another second.
    ''' </summary>
    Private Sub CheckExternalApplication_Tick(sender As Object, e As EventArgs) Handles CheckForeignApplicationTimer.Tick
        CheckForeignApplicationTimer.Enabled = False
        If ExternalApplicationIsRunning = False Then
            ' Clearing the process before the reimport re-enables the ribbon and MDI children, so
            ' the reimport runs against an unlocked UI.
            MySlaveAPP = Nothing
            ' Dropping the WithEvents reference detaches the Tick handler. A later MySlaveAPP
            ' assignment then creates a new timer.
            CheckForeignApplicationTimer = Nothing
            ApplicationCommands.ReimportTruePlanning.Execute()
        Else
            CheckForeignApplicationTimer.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Set only through enableMainRibbon; read by the three setters when they decide whether to
    ''' re-enable the ribbon.
    ''' </summary>
    Dim ribbonIsForciblyLocked As Boolean = False
    ''' <summary>
    ''' Works the same way as MySlaveAPP but without polling. A non-null workbook locks the UI;
    ''' Nothing unlocks it and then releases the Excel COM objects, so the release happens after the
    ''' UI is enabled again.
    ''' </summary>
    Public Property xlsWb As Microsoft.Office.Interop.Excel.Workbook Implements QDAPI.IGuiInterface.xlsWb
        Get
            Return _xlsWB
        End Get
        Set(value As Microsoft.Office.Interop.Excel.Workbook)
            If value IsNot Nothing Then
                Me.MainRibbon.Enabled = False
                Me.DisableMdiChilds()
                _xlsWB = value
            Else
                If Me.ribbonIsForciblyLocked = False Then
                    Me.MainRibbon.Enabled = True
                End If
                Me.EnableMdiChilds()
                Me.ReleaseComObjectsExcel()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same lock and unlock pattern as xlsWb. Clearing it ends with ReleaseComObjectsWord.
    ''' </summary>
    Public Property WordDoc As Microsoft.Office.Interop.Word.Document Implements QDAPI.IGuiInterface.WordDoc
        Get
            Return _WordDoc
        End Get
        Set(value As Microsoft.Office.Interop.Word.Document)
            If value IsNot Nothing Then
                Me.MainRibbon.Enabled = False
                Me.DisableMdiChilds()
                _WordDoc = value
            Else
                If Me.ribbonIsForciblyLocked = False Then
                    Me.MainRibbon.Enabled = True
                End If
                Me.EnableMdiChilds()
                Me.ReleaseComObjectsWord()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Lazily cached and shared by every MainForm, with -1 meaning not yet queried. If
    ''' GetExcelVersion itself returns -1, the lookup is repeated on every read.
    ''' </summary>
    Public Shared ReadOnly Property ExcelVersion As Integer
        Get
            If _ExcelVersion = -1 Then _ExcelVersion = MainForm.GetExcelVersion()
            Return _ExcelVersion
        End Get
    End Property

    ''' <summary>
    ''' Same lazy cache as ExcelVersion, using -1 as the not-yet-queried marker.
    ''' </summary>
    Public Shared ReadOnly Property WordVersion As Integer
        Get
            If _WordVersion = -1 Then _WordVersion = MainForm.GetWordVersion()
            Return _WordVersion
        End Get
    End Property

    ''' <summary>
    ''' The loop skips the active child, and the active child is disabled afterwards on its own.
    ''' Either way every child ends disabled; the null check covers the case of no active child.
    ''' </summary>
    Private Sub DisableMdiChilds()
        For Each frm As Global.System.Windows.Forms.Form In Me.MdiChildren
            If frm IsNot Me.ActiveMdiChild Then
                frm.Enabled = False
            End If
        Next
        If Me.ActiveMdiChild IsNot Nothing Then
            Me.ActiveMdiChild.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Enables every child without remembering its earlier state, so a child that was disabled
    ''' before the lock comes back enabled too.
    ''' </summary>
    Private Sub EnableMdiChilds()
        For Each frm As Global.System.Windows.Forms.Form In Me.MdiChildren
            frm.Enabled = True
        Next
    End Sub

    ''' <summary>
    ''' Set from the constructor argument. Its value picks the branch in HideSeparatorsAndTabs,
    ''' AdaptProperTabs and AdaptUI.
    ''' </summary>
    Public ReadOnly Property CurrentQDVModule As QDAPI.CommonFunctions.EQDVModule Implements LorsaTro.Common.IMyWWMainform.CurrentQDVModule
        Get
            Return _CurrentQDVModule
        End Get
    End Property


    ' Elegant - modifiy the template file to call this event

    Public Sub RaiseLoadedEvent()
        ' Raised with Nothing as the event arguments, so handlers must rely on the sender alone.
        RaiseEvent MyMainformCreated(Me, Nothing)
    End Sub

    ''' <summary>
    ''' A tab named in HiddenMenuTabsByDerogation is neither shown nor selected, and the backstage
    ''' view is left as it is. RanFromWindowsExplorer is set True in both cases.
    ''' </summary>
    Public Sub SelectHomePage()

        If Not HiddenMenuTabsByDerogation.Contains("HomeTab") Then
            Me.HomeTab.Visible = True
            Me.MainRibbon.CurrentTabPage = Me.HomeTab
            SampleBackstageView.Visible = False
        End If
        RanFromWindowsExplorer = True
    End Sub
    ''' <summary>
    ''' Same rule as SelectHomePage, applied to the DataTab.
    ''' </summary>
    Public Sub SelectDataPage()

        If Not HiddenMenuTabsByDerogation.Contains("DataTab") Then
            Me.DataTab.Visible = True
            Me.MainRibbon.CurrentTabPage = Me.DataTab
            SampleBackstageView.Visible = False
        End If
        RanFromWindowsExplorer = True
    End Sub

    ''' <summary>
    ''' Initialized is False for the whole constructor, so loading the saved toolbar there does not
    ''' write the settings straight back.
    ''' </summary>
    Private Sub SaveToIsolatedStorage()
        If Initialized Then SaveQDVSettings()
    End Sub

    ''' <summary>
    ''' Buttons with neither a small nor a large image are taken off the quick-access toolbar again;
    ''' any other change is saved unless the element is being disposed. Removing the button raises
    ''' this event once more with a Remove action. That second pass shows no message, because the
    ''' warning is only for Add, and finds the button already gone. Any error is ignored.
    ''' </summary>
    Private Sub QuickAccessToolbar_changed(sender As Object, e As CollectionChangeEventArgs)
        Try
            If e.Element IsNot Nothing AndAlso TypeOf e.Element Is Button Then
                Dim btn As Button = CType(e.Element, Button)
                ' Uses And, so both image getters are called even when the first one returns an
                ' image.
                If IsNothing(btn.GetSmallImage) And IsNothing(btn.GetLargeImage) Then
                    If e.Action = CollectionChangeAction.Add Then
                        QDAPI.Common.MsgBox(My.Resources.CannotAddNoImage, MsgBoxStyle.Exclamation, "")
                    End If
                    Try
                        If MainRibbon.QuickAccessToolbarControls.Contains(btn) Then
                            Dim Index As Integer = MainRibbon.QuickAccessToolbarControls.IndexOf(btn)
                            MainRibbon.QuickAccessToolbarControls.RemoveAt(Index)
                        End If
                    Catch
                    End Try
                Else
                    If btn.Disposing = False Then
                        SaveToIsolatedStorage()
                    End If
                End If
            ElseIf e.Element IsNot Nothing Then
                If CType(e.Element, Control).Disposing = False Then
                    SaveToIsolatedStorage()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(QDVModule As QDAPI.CommonFunctions.EQDVModule, MyAPI As QDAPI.Common)

        ' http://stackoverflow.com/questions/21376300/windows-forms-application-crashes-on-system-with-multiple-monitors
        ' The problem with app crashing while being dragged to another monitor is related to DPI awareness.
        ' Since the AutoScaleMode is set to Dpi in Form Designer, if the DPI of screen that MainForm is dragged on is not same as the one that form is created all hell breaks loose and the framework doesn't recover, thus the exception.
        ' New property to set application wide process DPI mode
        '' Windows desktop apps will no longer auto scale because of monitor resolution change.
        ProcessDpiAwareSettings.IsProcessDpiAware = False


        '' Disable state restore
        PersistentStateManager.LoadStateAutomaticallyFromIsolatedStorageForDomain = False

        ' The wait cursor is set on the form at the start of construction.
        Me.Cursor = Cursors.WaitCursor
        Me._CurrentQDVModule = QDVModule
        Me.MyAPI = MyAPI

        '' Set indicator update timer
        Me._indicatorUpdateTimer = New Timer
        ' Created with a 20 ms interval but not started here. IndicatorUpdateTimer_Tick runs only
        ' after code elsewhere enables it.
        With Me._indicatorUpdateTimer
            .Interval = 20
            AddHandler .Tick, AddressOf Me.IndicatorUpdateTimer_Tick
        End With

        TheCurrentThemeName = MyAPI.CommonSettings.Theme

        '' Set the inital theme as the current one (found in Application Settings)
        SkinManager.DefaultTheme = MainForm.GetThemeFromName(TheCurrentThemeName)

        stopWatch = New Stopwatch()
        stopWatch.Start()

        ' Layout stays suspended until ResumeLayout near the end, so the tab and toolbar changes
        ' below do not each trigger a relayout.
        Me.SuspendLayout()

        InitializeComponent()

        ' We disable as we want to define if the timer is enabled or not, instead of just being fired at the app start
        Me.TimerDelayLoad.Enabled = False

        ' Initially we want to hide this ribbon tab
        ' We may set them to be visible if we show a document of corresponding type
        Me.ContextualTabDatabase.Visible = False
        Me.ContextualTabPlanner.Visible = False
        Me.ReportingContextualTab.Visible = False
        Me.ContextualTabCashData.Visible = False

        ' The status-bar labels start empty instead of showing their designer text.
        Me.lblAverage.Text = ""
        Me.lblCount.Text = ""
        Me.lblSum.Text = ""
        Me.UserProfileLabel.Text = ""
        Me.lblFreeText.Text = ""
        ' UserPaint together with ResizeRedraw makes the form repaint fully whenever it is
        ' resized.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)

        AddHandler Me.SampleBackstageView.VisibleChanged, AddressOf SampleBackstageView_VisibleChanged
        AddHandler Me.SampleBackstageView.CurrentPageChanged, AddressOf SampleBackstageView_CurrentPageChanged

        AddHandler ApplicationCommands.SizeLess.Executed, AddressOf SizeLess_Executed
        AddHandler ApplicationCommands.SizeMore.Executed, AddressOf SizeMore_Executed
        AddHandler ApplicationCommands.WindowArrangeIcons.Executed, AddressOf WindowArrange_Executed
        AddHandler ApplicationCommands.WindowCascade.Executed, AddressOf WindowArrange_Executed
        AddHandler ApplicationCommands.WindowHorizontal.Executed, AddressOf WindowArrange_Executed
        AddHandler ApplicationCommands.WindowVertical.Executed, AddressOf WindowArrange_Executed

        ' Hooked before the toolbar is cleared and refilled below. Those changes run the image
        ' check but are not saved, because Initialized is still False.
        AddHandler Me.MainRibbon.QuickAccessToolbarControls.CollectionChanged, AddressOf QuickAccessToolbar_changed

        ' Only Button items in the backstage view get the shared click handler; other item types
        ' are left alone.
        For Each ctrl As Control In Me.SampleBackstageView.Items
            If TypeOf ctrl Is Button Then
                AddHandler ctrl.Click, AddressOf BackstageViewButton_Click
            End If
        Next

        ' Taken from the API before the quick-access toolbar is rebuilt, because the ribbon state,
        ' the control list and the placement all come from these settings.
        Me.QDVModuleSettings = MyAPI.QDVModuleSettings


        ' CtrlOverview maps saved key strings to ribbon controls. A saved key that is not in the
        ' map, or whose control has no Command, is skipped. Example: saved keys "A" and "Missing"
        ' add only A, and only if A has a Command.
        Me.CtrlOverview = CreateControlOverview()

        ' Runs again after the module branch below. For LorsaTro, both calls and AdaptProperTabs
        ' each hide and dispose BuildTab.
        HideSeparatorsAndTabs()

        Me.MainRibbon.Minimized = QDVModuleSettings.RibbonMinimized
        Me.MainRibbon.QuickAccessToolbarControls.Clear()
        For Each str As String In Me.QDVModuleSettings.QuickAccessControls
            If Me.CtrlOverview.ContainsKey(str) Then
                Dim item = Me.CtrlOverview(str)
                If Not IsNothing(item.Command) Then Me.MainRibbon.QuickAccessToolbarControls.Add(item)
            End If
        Next

        If QDVModuleSettings.QuickAccessAbove = True Then
            Me.MainRibbon.QuickAccessToolbarPlacementMode = QuickAccessToolbarPlacementMode.Above
        Else
            Me.MainRibbon.QuickAccessToolbarPlacementMode = QuickAccessToolbarPlacementMode.Below
        End If

        Me.MainRibbon.QuickAccessToolbarDropDownVisible = False

        ' The waiting bar logs to the API's usage log file and is shared with the API, which also
        ' gets a GUI wrapper around this form.
        Me.MainWaitingBar = New Ui.QDV.WaitingBar(Me, Me)
        Me.MainWaitingBar.SetLogging(True, QDAPI.Common.GetLogFileName(QDAPI.Common.UsageOfAPI), True)
        Me.MyAPI.MainWaitingBar = Me.MainWaitingBar
        Me.MyAPI.Mainform = New QDAPI.clGuiWrapper(Me, Me.WaitingBar)
        ' The recent-documents lists are bound to the two pin lists and an image callback, then
        ' filled at once from storage.
        Me.RecentDocuments = New RecentDocuments(Me.PinListRecentDocuments, Me.PinListRecentPlaces, AddressOf getRecentDocumentImage)
        LoadRecentDocumentLists()
        ' Each module gets its own application-button style, starting tab and frequently added
        ' controls. LorsaTroManagement also calls AdaptUI with no settings, which disables the
        ' formatting, filter and edit buttons until real settings arrive. A module value matching
        ' none of the cases skips all of this.
        Select Case Me.CurrentQDVModule
            Case QDAPI.CommonFunctions.EQDVModule.LorsaTro
                Me.AdaptMainForm(RibbonApplicationButtonStyle.BitmapOrb, Me.HomeTab)
                Me.MainRibbon.FrequentlyAddedToQuickAccessToolbarControls.AddRange(New Control() {Me.ToggleButtonEditMode, Me.ButtonRefreshData, Me.ButtonComputeCosts, Me.ButtonComputeAll})
                Me.AdaptProperTabs()
            Case QDAPI.CommonFunctions.EQDVModule.QuickConvert
                Me.AdaptMainForm(RibbonApplicationButtonStyle.ApplicationMenu2007, Me.BuildTab)
                Me.AdaptProperTabs()
            Case QDAPI.CommonFunctions.EQDVModule.LorsaTroManagement
                Me.AdaptMainForm(RibbonApplicationButtonStyle.BitmapOffice2007Orb, Me.HomeTab)
                Me.MainRibbon.FrequentlyAddedToQuickAccessToolbarControls.AddRange(New Control() {Me.ToggleButtonDataEditEdit, Me.ButtonRefreshData})
                Me.AdaptProperTabs()
                Me.AdaptUI()
        End Select
        ' Selects whichever tab AdaptMainForm made current. The backstage view is set to open on
        ' the help page.
        Me.MainRibbon.CurrentTabPage.Select()
        Me.SampleBackstageView.CurrentPage = Me.BackstageViewPageHelp

        HideSeparatorsAndTabs()

        ' A fallback set of save, undo and redo is added when no saved entry survived, for example
        ' when every saved key was unknown. It is not saved, because Initialized is still False.
        If Me.MainRibbon.QuickAccessToolbarControls.Count = 0 Then
            Me.MainRibbon.QuickAccessToolbarControls.AddRange(New Control() {Me.ButtonShortSave, Me.DropDownUndo, Me.DropDownRedo})
        End If

        CompleteListPrintMenu()
        Me.ResumeLayout()

        ' Set last: from here on, changes to the quick-access toolbar are written to the settings.
        Initialized = True
    End Sub 'New

    ''' <summary>
    ''' Sets the module-specific window icon and hides the separators and buttons that module does
    ''' not use. Some of these controls stay hidden even if a later step adds them back.
    ''' </summary>
    Private Sub HideSeparatorsAndTabs()
        Select Case Me.CurrentQDVModule
            Case QDAPI.CommonFunctions.EQDVModule.LorsaTro
                ' For LorsaTro the BuildTab is disposed, so later code must not expect it to be
                ' usable in that module.
                Me.BuildTab.Visible = False
                Me.BuildTab.Dispose()
            Case QDAPI.CommonFunctions.EQDVModule.QuickConvert
                Me.Icon = My.Resources.logo_conversion_16ico
                Me.ShowContextualTabsCheckBox.Visible = False
                Me.Separator52.Visible = False 'Me.ShowContextualTabsCheckBox
                Me.Separator53.Visible = False
                Me.Separator54.Visible = False
                Me.Separator8.Visible = False
                Me.Separator65.Visible = False
                Me.Separator10.Visible = False
                Me.Separator68.Visible = False
                Me.Separator28.Visible = False
                Me.ButtonShortSave.Visible = False
                Me.ButtonUndo1.Visible = False
                Me.ButtonUndo2.Visible = False
            Case QDAPI.CommonFunctions.EQDVModule.LorsaTroManagement
                Me.Icon = My.Resources.logo_gestion_16ico
                Me.Separator22.Visible = False 'Me.ToggleButtonDataEditEdit
                Me.Separator27.Visible = False 'Me.ButtonDataEditNew
                Me.Separator45.Visible = False 'Me.QuitEstimateMgt
                Me.Separator59.Visible = False
                Me.BackstageViewButtonOptions.Visible = False
                Me.BackstageViewButtonNew.SmallImages.SetImage(ButtonState.Normal, My.Resources.logo_lorsatro_devis_16_true)
                Me.RibbonGroupGlossary.DialogLauncherButtonVisible = False
                Me.RibbonGroupFont.DialogLauncherButtonVisible = False
        End Select
    End Sub

    ''' <summary>
    ''' Shows each tab of the module unless its control name appears in HiddenMenuTabsByDerogation.
    ''' A derogated tab is not hidden here; it keeps whatever visibility it had. Tabs outside the
    ''' module, and all contextual tabs, are always set hidden.
    ''' </summary>
    Private Sub AdaptProperTabs()
        Select Case Me.CurrentQDVModule
            Case QDAPI.CommonFunctions.EQDVModule.LorsaTro

                If Not HiddenMenuTabsByDerogation.Contains("HomeTab") Then Me.HomeTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("AutomationTab") Then Me.AutomationTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("DataTab") Then Me.DataTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("ViewTab") Then Me.ViewTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("AdministrationTab") Then Me.AdministrationTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("RibbonTabPlanner") Then Me.RibbonTabPlanner.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("TabPageReport") Then Me.TabPageReport.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("RibbonTabPage1") Then Me.RibbonTabPage1.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("TabPageCash") Then Me.TabPageCash.Visible = True
                ' Disposes BuildTab again, as HideSeparatorsAndTabs already does for this module.
                Me.BuildTab.Visible = False
                Me.BuildTab.Dispose()

                Me.ReportingContextualTab.Visible = False
                Me.ContextualTabDatabase.Visible = False
                Me.ContextualTabPlanner.Visible = False
                Me.ContextualTabCashData.Visible = False
            Case QDAPI.CommonFunctions.EQDVModule.QuickConvert
                If Not HiddenMenuTabsByDerogation.Contains("HomeTab") Then Me.HomeTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("ViewTab") Then Me.ViewTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("BuildTab") Then Me.BuildTab.Visible = True
                Me.AutomationTab.Visible = False
                Me.DataTab.Visible = False
                Me.AdministrationTab.Visible = False
                Me.RibbonTabPlanner.Visible = False
                Me.TabPageReport.Visible = False
                Me.RibbonTabPage1.Visible = False
                Me.TabPageCash.Visible = False
                Me.ReportingContextualTab.Visible = False
                Me.ContextualTabDatabase.Visible = False
                Me.ContextualTabPlanner.Visible = False
                Me.ContextualTabCashData.Visible = False
            Case QDAPI.CommonFunctions.EQDVModule.LorsaTroManagement
                If Not HiddenMenuTabsByDerogation.Contains("HomeTab") Then Me.HomeTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("DataTab") Then Me.DataTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("AutomationTab") Then Me.AutomationTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("ViewTab") Then Me.ViewTab.Visible = True
                If Not HiddenMenuTabsByDerogation.Contains("AdministrationTab") Then Me.AdministrationTab.Visible = True
                ' The next line hides BuildTab unconditionally, so in LorsaTroManagement it always
                ' ends hidden whatever the derogation list says.
                If Not HiddenMenuTabsByDerogation.Contains("BuildTab") Then Me.BuildTab.Visible = True
                Me.BuildTab.Visible = False
                Me.RibbonTabPlanner.Visible = False
                Me.TabPageReport.Visible = False
                Me.RibbonTabPage1.Visible = False
                Me.TabPageCash.Visible = False
                Me.ReportingContextualTab.Visible = False
                Me.ContextualTabDatabase.Visible = False
                Me.ContextualTabPlanner.Visible = False
                Me.ContextualTabCashData.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Acts only in LorsaTroManagement. Called with no settings, it disables the formatting,
    ''' filter and edit buttons. With settings, only the "alignment" and "Zoom" features are
    ''' handled, matched case-sensitively; any other value changes nothing.
    ''' </summary>
    Public Sub AdaptUI(Optional ByVal CurrentSettings As QDAPI.Common.CurrentSettings = Nothing)

        Select Case Me.CurrentQDVModule
            Case QDAPI.CommonFunctions.EQDVModule.LorsaTroManagement
                ' Shows DataTab on every call in this module unless it is derogated, even when
                ' only alignment or zoom is being updated.
                If Not HiddenMenuTabsByDerogation.Contains("DataTab") Then Me.DataTab.Visible = True
                If CurrentSettings Is Nothing Then
                    Me.DropDownPaintBackGround.Enabled = False
                    Me.DropDownFontColor.Enabled = False
                    Me.ButtonGroupBoldItalic.Enabled = False
                    Me.ButtonGroupFontFlags.Enabled = False
                    Me.ComboBoxFont.Enabled = False
                    Me.ComboBoxFontSize.Enabled = False
                    Me.ButtonApplyFonts.Enabled = False
                    Me.ToggleButtonAlignCenter.Enabled = False
                    Me.ToggleButtonAlignRight.Enabled = False
                    Me.ToggleButtonAlignJustify.Enabled = False
                    Me.ToggleButtonAlignLeft.Enabled = False
                    Me.ButtonImportFromExcel.Enabled = False
                    Me.ButtonEditUnderExcel.Enabled = False
                    Me.ButtonLinkEstimateMgt.Enabled = False
                    Me.ButtonOpenEstimateMgt.Enabled = False
                    Me.ButtonCreateEstimateMgt.Enabled = False
                    Me.ButtonApplyFilter.Enabled = False
                    Me.ButtonAddFilterMgt.Enabled = False
                    Me.ButtonDeleteFilterMgt.Enabled = False
                    Me.ComboBoxFilterMgt.Enabled = False
                    Me.ButtonDisplayAll.Enabled = False
                    Me.ButtonRefreshList.Enabled = False
                    Me.ToggleButtonDataEditEdit.Enabled = False
                    Me.ButtonDataEditNew.Enabled = False
                    Me.ButtonDataEditDelete.Enabled = False
                Else
                    ' Other modules are ignored entirely. Matching on the feature name is exact,
                    ' so any spelling other than "alignment" or "Zoom" leaves the UI unchanged.
                    Select Case CurrentSettings.ManFeature
                        Case "alignment"
                            ' The checks run in order Center, Right, Left, Justify. The first
                            ' value found presses that button and releases the other three; no
                            ' match releases all four; a Nothing Alignment leaves the buttons as
                            ' they are.
                            If CurrentSettings.Alignment IsNot Nothing Then
                                If CurrentSettings.Alignment.Contains("Center") Then
                                    Me.ToggleButtonAlignLeft.Pressed = False
                                    Me.ToggleButtonAlignRight.Pressed = False
                                    Me.ToggleButtonAlignJustify.Pressed = False
                                    Me.ToggleButtonAlignCenter.Pressed = True
                                ElseIf CurrentSettings.Alignment.Contains("Right") Then
                                    Me.ToggleButtonAlignLeft.Pressed = False
                                    Me.ToggleButtonAlignCenter.Pressed = False
                                    Me.ToggleButtonAlignJustify.Pressed = False
                                    Me.ToggleButtonAlignRight.Pressed = True
                                ElseIf CurrentSettings.Alignment.Contains("Left") Then
                                    Me.ToggleButtonAlignCenter.Pressed = False
                                    Me.ToggleButtonAlignRight.Pressed = False
                                    Me.ToggleButtonAlignJustify.Pressed = False
                                    Me.ToggleButtonAlignLeft.Pressed = True
                                ElseIf CurrentSettings.Alignment.Contains("Justify") Then
                                    Me.ToggleButtonAlignLeft.Pressed = False
                                    Me.ToggleButtonAlignRight.Pressed = False
                                    Me.ToggleButtonAlignCenter.Pressed = False
                                    Me.ToggleButtonAlignJustify.Pressed = True
                                Else
                                    Me.ToggleButtonAlignCenter.Pressed = False
                                    Me.ToggleButtonAlignRight.Pressed = False
                                    Me.ToggleButtonAlignJustify.Pressed = False
                                    Me.ToggleButtonAlignLeft.Pressed = False
                                End If
                            End If
                        ' The slider range is reset to 0–200 before the zoom value is applied, so
                        ' values in that range fit the slider. The same update also sets the edit
                        ' toggle from Editing.
                        Case "Zoom"
                            Me.ZoomSlider.Minimum = 0
                            Me.ZoomSlider.Maximum = 200
                            Me.SetZoomValue(CurrentSettings.ZoomValue, True)
                            Me.ToggleButtonDataEditEdit.Pressed = CurrentSettings.Editing
                    End Select
                End If
        End Select
    End Sub

End Class 'MainForm
