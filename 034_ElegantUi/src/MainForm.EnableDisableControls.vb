' Updates the main form's ribbon, backstage items and status bar to match the current view,
' context, user and selected cell. The public entry point runs in a fixed order. It picks the
' control-info table, then shows or hides the contextual tab groups and switches the current
' ribbon page. Next it sets module-specific captions and shortcuts, works out a lock flag from the
' range and passes every visible tab, backstage item and status bar control to the shared enabling
' routine. Finally it applies FDP and WBS overrides, hidden-by-derogation tabs and the
' create-workbook command, which read the Enabled states that the enabling pass has just left
' behind.
Imports System.Runtime.InteropServices.ComTypes
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports KS.Gantt
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.PowerPacks
Imports QDAPI
Imports QDAPI.CommonFunctions
Imports QDAPI.QDV
Imports QDAPI.QDV.CalculationMgt
Imports QDAPI.QDV.CommonFunctionsMgt
Imports QDAPI.QDV.CommonGUI
Imports QDAPI.QDV.CriticalPath
Imports QDAPI.QDV.DataEditMgt
Imports QDAPI.QDV.EstimateMgt
Imports QDAPI.QDV.FileMgt
Imports QDAPI.QDV.FillMgt
Imports QDAPI.QDV.FilterMgt
Imports QDAPI.QDV.GraphMgt
Imports QDAPI.QDV.PropertiesMgt
Imports QDAPI.QDV.WordMgt
Imports QDAPI.WordMgt.QuickProposal
Imports QDAPI.WordMgt.Report
Imports QDAPI.WordMgt.WordExport
Imports QDAPI.WordMgt.WordTemplate
Imports QDV.Connector
Imports QDV.CriticalPath
Imports QDV.DataEdit
Imports QDV.QDVAnalytics
Imports QDV.QuickProposal
Imports QDV.ReportGeneration
Imports QDV.WBS
Imports QDV.WBS.DgvMAnipulation
Imports QDV.WBS.T_WBS_IO
Imports QDV.WBS.WBSI
Imports QDV_GUI.BuildEstimateSavingForm
Imports QDV_GUI.PopulateLayout
Imports QDV_GUI_Settings
Imports QDVAnalytics
Imports LorsaTro.Common
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SystemColors = System.Drawing.SystemColors


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements QDAPI.IGuiInterface, ImacrosMDIMenus, QDV.IProgressStatus, IMyWWMainform

#Region "Private Members"
#End Region
#Region "Controls"
    ''' <summary>
    ''' Declared WithEvents, so handlers elsewhere in the partial class can attach with Handles
    ''' clauses; the font, alignment and bold/italic controls below are driven in the FDP formatting
    ''' branch of EnableDisableControls.
    ''' </summary>
    Private WithEvents ComboBoxFont As FontComboBox
    Private WithEvents ButtonGroupFontFlags As ButtonGroup
    Private WithEvents ToggleButtonAlignCenter As ToggleButton
    Private WithEvents ButtonGroupBoldItalic As ButtonGroup
    Private WithEvents ToggleButtonBold As ToggleButton
    Private WithEvents ToggleButtonItalic As ToggleButton
    Private WithEvents ToggleButtonInderline As ToggleButton
    Private WithEvents ToggleButtonAlignLeft As ToggleButton
    Private WithEvents ButtonImportFromExcel As Button
#End Region
#Region "Available Interface Functions"

    ''' <summary>
    ''' Shared entry point for refreshing the GUI state, called through IGuiInterface. Only
    ''' CurrentRange, CellToCheck, View and Context are required. The optional arguments default to
    ''' Nothing, Undefined or empty strings, and the enabling routine receives them unchanged.
    ''' CurrentSettings being Nothing skips the WBS BOQ button (left hidden) and the whole FDP
    ''' block.
    ''' </summary>
    Public Sub EnableDisableControls(ByVal CurrentRange As IRange, ByVal CellToCheck As IRange, ByVal View As Common.QDVView, ByVal Context As Common.Context, Optional CurrentSettings As Common.CurrentSettings = Nothing, Optional DisableControls As List(Of String) = Nothing, Optional Context2 As Common.Context = Common.Context.Undefined, Optional User As String = "", Optional Transparency As Boolean = True, Optional ProgressStatement As Integer = 0, Optional ProfileInfo As List(Of String) = Nothing, Optional Spreading As String = "") _
            Implements QDAPI.IGuiInterface.EnableDisableControls
#Region "Variables"
        ' Visibility of the four contextual groups before this call, kept so the code below can
        ' tell which group has just become visible and select its first page.
        Dim ContextualTabPlannerVisible As Boolean
        Dim ContextualTabDatabaseVisible As Boolean
        Dim ContextualTabReportingVisible As Boolean
        Dim ContextualTabCashDataVisible As Boolean
        Dim lock As Boolean
#End Region
        ' Choice of control-info table. A non-empty User with Transparency uses the "_Full"
        ' workbook, a non-empty User without it uses the "_No" workbook, and an empty User falls
        ' back to ControlInfoMain. Each child table is loaded only while its field is Nothing and
        ' reused afterwards. For example, module WBS with transparency loads
        ' "GUI_Controls_WBS_Full.xlsx" once.
        If User <> "" And Transparency = True Then ' if look transparency is enable
            If ControlInfoChildFull Is Nothing Then
                ControlInfoChildFull = MyAPI.LoadControlInfo("GUI_Controls_" & CurrentQDVModule.ToString & "_Full.xlsx")
            End If
            MyControlInfo = ControlInfoChildFull
        ElseIf User <> "" And Transparency = False Then
            If ControlInfoChildNo Is Nothing Then
                ControlInfoChildNo = MyAPI.LoadControlInfo("GUI_Controls_" & CurrentQDVModule.ToString & "_No.xlsx")
            End If
            MyControlInfo = ControlInfoChildNo
        Else
            MyControlInfo = ControlInfoMain
        End If
        ' OwnChanging is raised only around the tab-visibility and page-switching block and
        ' lowered again at the end of that block, before the enabling pass starts.
        OwnChanging = True
        ContextualTabPlannerVisible = ContextualTabPlanner.Visible
        ContextualTabDatabaseVisible = ContextualTabDatabase.Visible
        ContextualTabReportingVisible = ReportingContextualTab.Visible
        ContextualTabCashDataVisible = ContextualTabCashData.Visible
#Region "If tabgroup becomes visible then select one of its children as current"
        ' Each contextual group is tied to a disjoint set of views, so for any single View at most
        ' one of these four groups ends up visible.
        ContextualTabPlanner.Visible = (View = Common.QDVView.Chrono Or View = Common.QDVView.Layout Or View = Common.QDVView.Minute Or View = Common.QDVView.Repartition)
        ContextualTabDatabase.Visible = (View = Common.QDVView.RSetCommon Or View = Common.QDVView.RSetIndis Or View = Common.QDVView.RsetIndisCustom Or View = Common.QDVView.QDC)
        ReportingContextualTab.Visible = (View = Common.QDVView.ReportView Or View = Common.QDVView.StandardReport Or View = Common.QDVView.TemplateEditor Or View = Common.QDVView.CustomReport Or View = Common.QDVView.BOQ Or View = Common.QDVView.QuickProposal Or View = Common.QDVView.QuickProposalTemplate Or View = Common.QDVView.QuickProposalTemplateFields Or View = Common.QDVView.DashBoard Or View = Common.QDVView.QPTAutomaticGeneration Or View = Common.QDVView.CustomReportTemplate Or View = Common.QDVView.CustomReportSettings)
        ContextualTabCashData.Visible = View = Common.QDVView.CashData
        ' The spreading group needs all three conditions: CashData view, module Version at least
        ' v4_0, and a FixedSpreading or SpreadExp context.
        RibbonGroupSpreading.Visible = (View = Common.QDVView.CashData AndAlso Version >= QDAPI.CommonFunctions.ModuleVersion.v4_0 AndAlso (Context = Common.Context.FixedSpreading Or Context = Common.Context.SpreadExp))
        ' Only a group that was hidden and is now shown takes focus. The branch order is
        ' Reporting, Database, Planner, CashData, and the page that was current is kept in
        ' OldTabPage. For example, moving from Layout to CashData hides Planner and shows
        ' CashData, so the fourth branch selects CashData's first page.
        If ContextualTabReportingVisible = False And ReportingContextualTab.Visible Then
            OldTabPage = MainRibbon.CurrentTabPage
            MainRibbon.CurrentTabPage = ReportingContextualTab.TabPages.Item(0)
            CurrentContextualTabgroup = ReportingContextualTab
        ElseIf ContextualTabDatabaseVisible = False And ContextualTabDatabase.Visible Then
            OldTabPage = MainRibbon.CurrentTabPage
            MainRibbon.CurrentTabPage = ContextualTabDatabase.TabPages.Item(0)
            CurrentContextualTabgroup = ContextualTabDatabase
        ElseIf ContextualTabPlannerVisible = False And ContextualTabPlanner.Visible Then
            OldTabPage = MainRibbon.CurrentTabPage
            MainRibbon.CurrentTabPage = ContextualTabPlanner.TabPages.Item(0)
            CurrentContextualTabgroup = ContextualTabPlanner
        ElseIf ContextualTabCashDataVisible = False And ContextualTabCashData.Visible Then
            OldTabPage = MainRibbon.CurrentTabPage
            MainRibbon.CurrentTabPage = ContextualTabCashData.TabPages.Item(0)
            CurrentContextualTabgroup = ContextualTabCashData
            'Go back to the older current page when the item is not visible anymore 
        ElseIf CurrentContextualTabgroup IsNot Nothing AndAlso Not CurrentContextualTabgroup.Visible AndAlso OldTabPage IsNot Nothing AndAlso OldTabPage.Visible Then
            MainRibbon.CurrentTabPage = OldTabPage
            CurrentContextualTabgroup = Nothing
        End If

        OwnChanging = False

#End Region
#Region "Internal Copy and paste"
        ' In the WBS module the map buttons get context-specific captions and visibility. For
        ' example, with WBSWorkbook the first button reads MapColumn and stays visible,
        ' MapColumnButton is hidden, the build/identify dropdown is shown and auto-leveling is
        ' hidden. Contexts not listed in the Select keep their previous captions.
        If CurrentQDVModule = QDAPI.CommonFunctions.EQDVModule.WBS Then
            Select Case Context
                Case Common.Context.WBSInMinutes, Common.Context.WBSInRow, Common.Context.WBSMinutes
                    MapColumnToWBSButton.Text = My.Resources.Resources.MapColumnToWBS
                    MapColumnButton.Text = My.Resources.Resources.MapColumnToMinutes
                Case Common.Context.WBSWorkbook
                    MapColumnToWBSButton.Text = My.Resources.Resources.MapColumn
                Case Common.Context.MapColumnsToTemplate
                    MapColumnToWBSButton.Text = My.Resources.Resources.MapColumntoSet
                    MapColumnButton.Text = My.Resources.Resources.MapColumnToArticles
            End Select
            MapColumnToWBSButton.Visible = (Context <> Common.Context.WBSMinutes)
            MapColumnButton.Visible = (Context <> Common.Context.WBSWorkbook)
            DropDownBuildIdentify.Visible = (Context = Common.Context.WBSWorkbook OrElse Context = Common.Context.MapColumnsToTemplate)
            ButtonBuildEstimate.Visible = (Context <> Common.Context.WBSMinutes)
            ButtonAutoLeveling.Visible = (Context = Common.Context.WBSInMinutes OrElse Context = Common.Context.WBSInRow)
            ButtonMatchbothBOQs.Visible = (CurrentSettings IsNot Nothing AndAlso CurrentSettings.MatchBothBOQs)
        Else
            ' Other modules enable the copy/paste shortcuts only for the QDV module in the
            ' Formatting, SettingFormulas or FilterFormulas views; every other case passes False.
            SetCopyPasteShortCuts(CurrentQDVModule = QDAPI.CommonFunctions.EQDVModule.QDV AndAlso (View = Common.QDVView.Formatting Or View = Common.QDVView.SettingFormulas Or View = Common.QDVView.FilterFormulas))
        End If
#End Region
#Region "Fill Redo Undo menu"
        ' The ExtendedFeatures view fills the redo and undo menus with Nothing and clears the
        ' window-switch menu.
        If View = Common.QDVView.ExtendedFeatures Then
            FillRedoMenu(Nothing)
            FillUndoMenu(Nothing)
            ClearSwitchWindowsMenu()
        End If
#End Region

        ' lock starts True and is cleared only when the range explicitly reports itself unlocked,
        ' or when its worksheet is unprotected in CashData or RSetIndis view with the RSetIndis
        ' context. A Nothing range always leaves lock True.
        lock = True
        If CurrentRange IsNot Nothing Then
            If CurrentRange.LockedDefined And CurrentRange.Locked = False Then
                lock = False
            ElseIf View = Common.QDVView.CashData AndAlso Context = Common.Context.RSetIndis AndAlso CurrentRange.Worksheet.ProtectContents = False Then
                lock = False
            ElseIf View = Common.QDVView.RSetIndis AndAlso Context = Common.Context.RSetIndis AndAlso CurrentRange.Worksheet.ProtectContents = False Then
                lock = False
            End If
        End If
#Region "Enabling/disabling components"
        ' Enabling pass over the normal tab pages, limited to visible ones. Spreading is not
        ' passed here, so these pages get the empty default.
        For Each tab As RibbonTabPage In MainRibbon.TabPages
            If tab.Visible Then
                EnableHandleTabPage(CellToCheck, View, Context, CurrentSettings, DisableControls, tab, lock, Context2, ProfileInfo)
            End If
        Next
        For Each ctg As RibbonContextualTabGroup In MainRibbon.ContextualTabGroups
            ' Contextual groups are processed when visible, for any group in the ExtendedFeatures
            ' view, and for the CashData group in the CashData view even while hidden. The same
            ' three conditions are applied to each page inside.
            If ctg.Visible Or View = Common.QDVView.ExtendedFeatures OrElse (ctg Is ContextualTabCashData AndAlso View = Common.QDVView.CashData) Then
                For Each tab As RibbonTabPage In ctg.TabPages
                    If tab.Visible OrElse View = Common.QDVView.ExtendedFeatures OrElse (ctg Is ContextualTabCashData AndAlso View = Common.QDVView.CashData) Then
                        EnableHandleTabPage(CellToCheck, View, Context, CurrentSettings, DisableControls, tab, lock, Context2, ProfileInfo, Spreading)
                    End If
                Next
            End If
        Next
        ' Backstage items and status bar controls go straight to EnableHandleControl, skipping
        ' separators, with an empty Spreading argument.
        For i = SampleBackstageView.Items.Count - 1 To 0 Step -1
            Dim ctrl As Control = SampleBackstageView.Items(i)
            If Not TypeOf ctrl Is Separator Then
                EnableHandleControl(CellToCheck, View, Context, CurrentSettings, DisableControls, ctrl, lock, Context2, ProfileInfo, "")
            End If
        Next i

        For i = StatusBar.Controls.Count - 1 To 0 Step -1
            Dim ctrl As Control = StatusBar.Controls(i)
            If Not TypeOf ctrl Is Separator Then
                EnableHandleControl(CellToCheck, View, Context, CurrentSettings, DisableControls, ctrl, lock, Context2, ProfileInfo, "")
            End If
        Next i

        ' This block reads Enabled states set by the loops above, so it must stay after them. In
        ' WBS the row variants lose their shortcuts, and each cell variant gets Ctrl+V, Ctrl+C or
        ' Ctrl+X only when both its dropdown and its button ended up enabled.
        Select Case CurrentQDVModule
            Case QDAPI.CommonFunctions.EQDVModule.WBS
                PopupMenuDelete.SetShortcutKeys(ButtonClearCellsContent, Keys.None)
                PopupMenuPaste.SetShortcutKeys(ButtonPasteRows, Keys.None)
                PopupMenuPaste.SetShortcutKeys(ButtonPasteCells, If(DropDownPaste.Enabled = True AndAlso ButtonPasteCells.Enabled = True, Keys.Control Or Keys.V, Keys.None))
                PopupMenuCopy.SetShortcutKeys(ButtonCopyRows, Keys.None)
                PopupMenuCopy.SetShortcutKeys(ButtonCopyCells, If(DropDownCopy.Enabled = True AndAlso ButtonCopyCells.Enabled = True, Keys.Control Or Keys.C, Keys.None))
                popupMenuCut.SetShortcutKeys(ButtonCutRows, Keys.None)
                popupMenuCut.SetShortcutKeys(ButtonCutCells, If(DropDownCut.Enabled = True AndAlso ButtonCutCells.Enabled = True, Keys.Control Or Keys.X, Keys.None))
            ' FDP overrides the enabling pass from CurrentSettings. ActiveRow is true for a
            ' LayerSelected of 0 or below. Layout and filter buttons are set only when ManFeature
            ' is not "filtering", and Enabling requires ManDo to equal "Enable" exactly.
            Case QDAPI.CommonFunctions.EQDVModule.FDP
                ToggleButtonEditMode.Visible = False
                If CurrentSettings IsNot Nothing Then
                    Dim ActiveRow As Boolean = CurrentSettings.LayerSelected < 1
                    If Not CurrentSettings.ManFeature = "filtering" Then
                        Dim Enabling As Boolean = CurrentSettings.ManDo = "Enable"
                        DropDownLayout.Enabled = Enabling
                        ButtonMoveColumnRight2.Enabled = Enabling
                        ButtonMoveColumnLeft2.Enabled = Enabling
                        ButtonAddColumn.Enabled = Enabling
                        ' The edit toggle is the inverse of the layout controls. With ManDo
                        ' "Enable" and LayerSelected 0 the layout buttons are enabled while the
                        ' edit toggle is disabled.
                        ToggleButtonDataEditEdit.Enabled = (CurrentSettings.EstimateSelected OrElse CurrentSettings.RowEdited > 0) AndAlso ActiveRow AndAlso Not Enabling
                        ButtonDataEditNew.Enabled = ActiveRow
                        ' Equivalent to EstimateSelected AndAlso ActiveRow; the same pattern gates
                        ' profile, link, progress and open below.
                        ButtonDataEditDelete.Enabled = If(CurrentSettings.EstimateSelected = False, False, ActiveRow)
                        ButtonApplyFilter.Enabled = CurrentSettings.TabEstimate
                        ButtonDeleteFilterMgt.Enabled = CurrentSettings.TabEstimate
                        ComboBoxFilterMgt.Enabled = CurrentSettings.TabEstimate
                        ButtonDisplayAll.Enabled = CurrentSettings.TabEstimate
                        ButtonRefreshList.Enabled = CurrentSettings.TabEstimate
                        ButtonAddFilterMgt.Enabled = CurrentSettings.TabEstimate
                        ButtonFreezePanes.Enabled = CurrentSettings.FreezePanes
                        If CurrentSettings.FreezePanes Then
                            ButtonFreezePanes.Text = My.Resources.Resources.UnfreezePanes
                        Else
                            ButtonFreezePanes.Text = My.Resources.Resources.FreezePanes
                        End If
                    End If
                    If CurrentSettings.TabEstimate Then
                        ' An estimate counts as linked when LastQDVPath is non-empty. Open
                        ' requires a link and Create requires no link, so the two buttons are
                        ' never enabled together.
                        Dim isLinked As Boolean = Not CurrentSettings.LastQDVPath = ""
                        ButtonProfileMgt.Enabled = If(CurrentSettings.EstimateSelected = False, False, ActiveRow)
                        ButtonLinkEstimateMgt.Enabled = If(CurrentSettings.EstimateSelected = False, False, ActiveRow)
                        ButtonOpenEstimateMgt.Enabled = If(CurrentSettings.EstimateSelected = False, False, If(ActiveRow = False, False, isLinked))
                        ButtonCreateEstimateMgt.Enabled = CurrentSettings.EstimateSelected AndAlso ActiveRow AndAlso Not isLinked
                        DropDownExcel.Enabled = True
                        ButtonImportFromExcel.Enabled = True
                        ButtonEditUnderExcel.Enabled = True
                        RibbonGroupProgress.Enabled = If(CurrentSettings.EstimateSelected = False, False, ActiveRow)
                    Else
                        ButtonLinkEstimateMgt.Enabled = False
                        ButtonOpenEstimateMgt.Enabled = False
                        ButtonCreateEstimateMgt.Enabled = False
                        RibbonGroupProgress.Enabled = False
                        ' Filtering is disabled outside the estimate tab, but the "filtering"
                        ' branch below re-enables the group whenever at least one filter exists.
                        RibbonGroupFiltering.Enabled = False
                        ButtonProfileMgt.Enabled = False
                    End If

                    ' The filter combo is rebound from ListFilters. It selects the first entry
                    ' when no filter is saved, otherwise the saved name, and places the caret at
                    ' the end of the text. An empty or Nothing list unbinds the combo, blanks it
                    ' and makes it read-only.
                    If CurrentSettings.ManFeature = "filtering" Then
                        ComboBoxFilterMgt.DataSource = CurrentSettings.ListFilters
                        If CurrentSettings.ListFilters IsNot Nothing AndAlso CurrentSettings.ListFilters.Count > 0 Then
                            RibbonGroupFiltering.Enabled = True
                            If CurrentSettings.SelectedFilter Is Nothing OrElse CurrentSettings.SelectedFilter = "" Then
                                ComboBoxFilterMgt.SelectedIndex = 0
                            Else
                                ComboBoxFilterMgt.SelectedItem = CurrentSettings.SelectedFilter
                            End If
                            ComboBoxFilterMgt.Editable = True
                            ComboBoxFilterMgt.Select(ComboBoxFilterMgt.Text.Length, 0)
                        Else
                            ComboBoxFilterMgt.DataSource = Nothing
                            ComboBoxFilterMgt.Text = ""
                            ComboBoxFilterMgt.Editable = False
                        End If
                    ElseIf CurrentSettings.ManFeature = "FormattingTabAdjust" OrElse (CurrentRange IsNot Nothing AndAlso (CurrentRange.Column = 1 OrElse CurrentRange.ColumnCount > 1)) Then
                        ' A colour equal to Nothing, the type's default, means no colour, so the
                        ' matching no-fill toggle is pressed instead of setting a recent colour.
                        If Not CurrentSettings.BackColor = Nothing Then
                            DropDownPaintBackGround.RecentColor = CurrentSettings.BackColor
                        Else
                            ToggleButtonBackgroundNoFill.Pressed = True
                        End If
                        If Not CurrentSettings.ForeColor = Nothing Then
                            DropDownFontColor.RecentColor = CurrentSettings.ForeColor
                        Else
                            ToggleButtonForegroundNoFill.Pressed = True
                        End If
                        ' ManDo must contain "Enable" and not "Row". For example, "EnableRow"
                        ' disables the formatting controls here, and the check below then
                        ' re-enables only the background paint dropdown.
                        Dim ActiveBool = CurrentSettings.ManDo IsNot Nothing AndAlso (CurrentSettings.ManDo.Contains("Enable") AndAlso Not CurrentSettings.ManDo.Contains("Row"))
                        DropDownPaintBackGround.Enabled = ActiveBool
                        DropDownFontColor.Enabled = ActiveBool
                        ButtonGroupBoldItalic.Enabled = ActiveBool
                        ButtonGroupFontFlags.Enabled = ActiveBool
                        ComboBoxFont.Enabled = ActiveBool
                        ComboBoxFontSize.Enabled = ActiveBool
                        ButtonApplyFonts.Enabled = ActiveBool
                        ToggleButtonAlignCenter.Enabled = ActiveBool
                        ToggleButtonAlignRight.Enabled = ActiveBool
                        ToggleButtonAlignJustify.Enabled = ActiveBool
                        ToggleButtonAlignLeft.Enabled = ActiveBool
                        RibbonGroupAlignment.Enabled = ActiveBool
                        DropDownFormat.Enabled = ActiveBool
                        ButtonDataEditNew.Enabled = ActiveBool
                        RibbonGroupGlossary.Enabled = ActiveBool
                        ' Font name, size and style toggles are copied only when a font name is
                        ' supplied; otherwise they keep their previous state.
                        If CurrentSettings.FontName <> "" Then
                            ComboBoxFont.SelectedItem = CurrentSettings.FontName
                            ComboBoxFontSize.SelectedItem = CurrentSettings.FontSize
                            ToggleButtonBold.Pressed = CurrentSettings.Bold
                            ToggleButtonItalic.Pressed = CurrentSettings.Italic
                            ToggleButtonInderline.Pressed = CurrentSettings.Underline
                            ToggleButtonStrikeThrough.Pressed = CurrentSettings.Strike
                        End If
                        If CurrentSettings.ManDo IsNot Nothing AndAlso CurrentSettings.ManDo.Contains("Row") Then
                            DropDownPaintBackGround.Enabled = CurrentSettings.ManDo.Contains("Enable")
                        End If

                    End If
                End If
            ' The QDV module adds no overrides here.
            Case QDAPI.CommonFunctions.EQDVModule.QDV
        End Select

        'hide tabs that were hidden by derogation (see SetLayer)
        If MenusDerogationWasSet Then
            For Each tab As RibbonTabPage In MainRibbon.TabPages
                If HiddenMenuTabsByDerogation.Contains(tab.Name) Then
                    tab.Visible = False
                End If
            Next
        End If
        ' The listed data and reporting views turn the extended-features controls on; any other
        ' view turns them off.
        Select Case View
            Case Common.QDVView.Calculation, Common.QDVView.CashData, Common.QDVView.Chrono, Common.QDVView.Database, Common.QDVView.ExchangeFiles, Common.QDVView.FilterFormulas, Common.QDVView.Formatting, Common.QDVView.Layout, Common.QDVView.Minute, Common.QDVView.Articles, Common.QDVView.SettingFormulas, Common.QDVView.Sets, Common.QDVView.Summary, Common.QDVView.Repartition
                EnableDisableExtendedFeaturesControls(True)
            Case Common.QDVView.ReportView, Common.QDVView.StandardReport, Common.QDVView.CustomReport, Common.QDVView.BOQ, Common.QDVView.QuickProposal, Common.QDVView.TemplateEditor, Common.QDVView.QuickProposalTemplate
                EnableDisableExtendedFeaturesControls(True)
            Case Else
                EnableDisableExtendedFeaturesControls(False)
        End Select

        '****enable/disable create workbook

        If ApplicationCommands.CreateInRowWorkbook.Enabled = False AndAlso ApplicationCommands.CreateInMinutesWorkbook.Enabled = False AndAlso ApplicationCommands.CreateInWBSWorkbook.Enabled = False Then
            ApplicationCommands.CreateWorkbook.Enabled = False
            SplitButtonCreateWorkbook.Enabled = False
        End If
#End Region

    End Sub
#End Region

#Region "Private methods"
    ''' <summary>
    ''' Walks the page's controls from last to first and passes each RibbonGroup except
    ''' RibbonGroupHidden to EnableHandleControl with the caller's arguments unchanged; controls
    ''' that are not ribbon groups are skipped.
    ''' </summary>
    Private Sub EnableHandleTabPage(ByVal Cell As IRange, ByVal View As Common.QDVView, ByVal Context As Common.Context, ByVal CurrentSettings As Common.CurrentSettings, ByVal DisableControls As List(Of String), tab As RibbonTabPage, ByVal locked As Boolean, ByVal Context2 As Common.Context, ByVal ProfileInfo As List(Of String), Optional Spreading As String = "")
#Region "Variables"
        Dim CurrentControl As System.Windows.Forms.Control
#End Region

        For i = tab.Controls.Count - 1 To 0 Step -1
            CurrentControl = tab.Controls(i)
            If TypeOf CurrentControl Is RibbonGroup AndAlso Not CurrentControl Is RibbonGroupHidden Then
                EnableHandleControl(Cell, View, Context, CurrentSettings, DisableControls, CurrentControl, locked, Context2, ProfileInfo, Spreading)
            End If
        Next
    End Sub
#End Region

End Class
