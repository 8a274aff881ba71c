' Routes the estimate form's context-menu, splitter and shape-selection events to per-view helper
' objects (clWBS, clBoq, clReports, clOverhead, clControls) according to the place code that
' WhereAmI returns, so one menu item can act on different sheets. It also manages the "second
' window" beside the BoQ: ShowSecondWindow and HideSecondWindow write the chosen view's name into
' MyAPI.MainSettings.Secondview, and InitializeSecondWindow later reads it back to pick the
' matching right-hand tab. Splitter handlers keep layout in MainSettings or in the estimate
' itself. For the bottom panes, heights are stored scaled to 100% zoom. ShapeExplorerBusy is
' shared between the shape-selection handler and the explorer dialogs so that selection events
' raised while a dialog runs are ignored.
Option Strict Off
Option Explicit On
Imports BVP.MSProject
Imports DevExpress.XtraEditors
Imports System.Runtime.InteropServices
Imports Elegant.Ui
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Data
Imports QDAPI
Imports QDVUserAPI

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Implements IEstimateOptions
    Implements IMacrosFrmEstimate

    ''' <summary>
    ''' Opens the BoQ formula editor for a single-cell selection, or for no selection at all. Before
    ''' a formula can be replaced, the user is asked to confirm. The prompt is skipped when the cell
    ''' has a WBS entry or holds no formula, and the editor opens unless the answer is No.
    ''' </summary>
    Private Sub FormulaEditorClicked(ByVal WBSFormulas As Boolean)

        If Not wbViewWBS.RangeSelection Is Nothing AndAlso wbViewWBS.RangeSelection.CellCount <= 1 Then
            If MatchingEstimate.HasWBSEntry(wbViewWBS.ActiveCell) OrElse Not wbViewWBS.ActiveCell.HasFormula OrElse MsgBox(String.Format(My.Resources.OverwriteFormulaInBoQ, wbViewWBS.ActiveCell.Address), vbQuestion + vbYesNo, My.Resources.General_Question, vbYes) <> vbNo Then

                ' Only one editor exists at a time. An editor already open in the other mode (WBS
                ' or not) is disposed so that a new one can be built with the requested mode.
                If Not FormulaEditor Is Nothing AndAlso FormulaEditor.WBSFormulas <> WBSFormulas Then
                    FormulaEditor.Dispose()
                    FormulaEditor = Nothing
                End If

                ' When an editor of the same mode is already open, nothing new is created or
                ' shown, so a repeated click leaves the existing window as it is.
                If FormulaEditor Is Nothing Then
                    FormulaEditor = New frmBoQFormulaEditor(Me, wbViewWBS.RangeSelection, Nothing, WBSFormulas)
                    FormulaEditor.Show(Me)
                End If
            End If
        End If

    End Sub


    Private Sub ResetCellsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ResetCellsToolStripMenuItem.Click
        clWBS.ResetCells()
    End Sub

    ''' <summary>
    ''' The menu item's caption mentions F4, but the handler delegates to SwitchView like any other
    ''' caller of that method.
    ''' </summary>
    Private Sub ShowMinutesOfCellF4ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowMinutesOfCellF4ToolStripMenuItem.Click
        SwitchView()
    End Sub

    Private Sub ShowSourceOfCellToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowSourceOfCellToolStripMenuItem.Click
        clWBS.ShowSourceOfCell()
    End Sub

    ''' <summary>
    ''' Acts only when WhereAmI(True, False) returns "C1" or "C2". An empty Secondview setting
    ''' selects wbViewBoQ. Otherwise the view is looked up by its stored name among Panel7's
    ''' controls, and the stored HatInSecondView choice is restored with it.
    ''' </summary>
    Friend Sub ShowSecondWindow()
        Dim KeepHat As Boolean = False
        Dim WhereAmI As String = Me.WhereAmI(True, False)

        If WhereAmI = "C1" OrElse WhereAmI = "C2" Then

            If MyAPI.MainSettings.Secondview = "" Then
                CurrentViewInBoQ = wbViewBoQ
            Else
                CurrentViewInBoQ = Panel7.Controls.Item(MyAPI.MainSettings.Secondview)
                KeepHat = MyAPI.MainSettings.HatInSecondView
            End If

            ' A stored name that matches no control in Panel7 leaves CurrentViewInBoQ as Nothing,
            ' and the whole method then does nothing.
            If Not CurrentViewInBoQ Is Nothing Then
                ' Writes the name back before AdaptControlsToSelectedTab runs, so an empty setting
                ' is replaced by wbViewBoQ's name and persists for InitializeSecondWindow.
                MyAPI.MainSettings.Secondview = CurrentViewInBoQ.Name
                AdaptControlsToSelectedTab()
                CurrentViewInBoQ.SelectAndBringToFront()

                ' Selects the right-hand tab that matches the second view. The minutes view maps
                ' to the Hat tab only when KeepHat is set, which can happen only when a non-empty
                ' Secondview was read. Any other view leaves the selected tab unchanged.
                If CurrentViewInBoQ Is wbViewBoQ Then
                    RightTabControl.SelectedTab = TabRightWBS
                ElseIf CurrentViewInBoQ Is wbViewMinutes Then
                    If KeepHat = True Then
                        RightTabControl.SelectedTab = TabRightHat
                    Else
                        RightTabControl.SelectedTab = TabRightMinutes
                    End If
                ElseIf CurrentViewInBoQ Is wbViewNomen Then
                    RightTabControl.SelectedTab = TabRightNomen
                ElseIf CurrentViewInBoQ Is wbViewOverhead Then
                    RightTabControl.SelectedTab = TabRightOverhead
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clearing both CurrentViewInBoQ and the Secondview setting means the next ShowSecondWindow
    ''' falls back to wbViewBoQ.
    ''' </summary>
    Friend Sub HideSecondWindow()
        Dim WhereAmI As String = Me.WhereAmI(True, False)

        If WhereAmI = "C1" OrElse WhereAmI = "C2" Then
            CurrentViewInBoQ = Nothing
            MyAPI.MainSettings.Secondview = ""
            AdaptControlsToSelectedTab()
        End If

    End Sub

    ''' <summary>
    ''' Unlike ShowSecondWindow, this resolves CurrentViewInBoQ from the setting before testing the
    ''' place, so the field is assigned even outside "C1" and "C2".
    ''' </summary>
    Friend Sub InitializeSecondWindow()
        Dim KeepHat As Boolean

        CurrentViewInBoQ = Panel7.Controls.Item(MyAPI.MainSettings.Secondview)
        KeepHat = MyAPI.MainSettings.HatInSecondView
        Dim WhereAmI As String = Me.WhereAmI(True, False)

        If WhereAmI = "C1" OrElse WhereAmI = "C2" Then
            ' Each branch switches only if its tab page is still present in RightTabControl. A
            ' view whose tab has been removed, or a view name that is not recognised, falls
            ' through to selecting the first tab page.
            If CurrentViewInBoQ Is wbViewBoQ And RightTabControl.TabPages.Contains(TabRightWBS) Then
                SwitchToBoQ(False)
            ElseIf CurrentViewInBoQ Is wbViewMinutes AndAlso KeepHat = False AndAlso RightTabControl.TabPages.Contains(TabRightMinutes) Then
                SwitchToMinutes(False, False)
            ElseIf CurrentViewInBoQ Is wbViewMinutes AndAlso KeepHat = True AndAlso RightTabControl.TabPages.Contains(TabRightHat) Then
                SwitchToHat(False, False)
            ElseIf CurrentViewInBoQ Is wbViewNomen And RightTabControl.TabPages.Contains(TabRightNomen) Then
                SwitchToNomenclatures()
            ElseIf CurrentViewInBoQ Is wbViewOverhead And RightTabControl.TabPages.Contains(TabRightOverhead) Then
                SwitchToOverhead()
            Else
                RightTabControl.SelectedTab = RightTabControl.TabPages.Item(0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each checked and unchecked handler in this group sets the matching Overview flag in
    ''' MainSettings first. It then re-adapts the form controls and that view's ribbon, so the
    ''' ribbon reflects the new flag.
    ''' </summary>
    Private Sub wbViewNomen_MyCheckBoxChecked(ByVal sender As MyWorkbookView) Handles wbViewNomen.MyCheckBoxChecked
        MyAPI.MainSettings.OverviewInNomen = True
        AdaptControlsToSelectedTab()
        clNomen.AdaptRibbon()
    End Sub

    Private Sub wbViewGantt_MyCheckBoxChecked(ByVal sender As MyWorkbookView) Handles wbViewGantt.MyCheckBoxChecked
        MyAPI.MainSettings.OverviewInGantt = True
        AdaptControlsToSelectedTab()
        clGantt.AdaptRibbon()
    End Sub

    Private Sub wbViewWBSMinutes_MyCheckBoxChecked(ByVal sender As MyWorkbookView) Handles wbViewWBSMinutes.MyCheckBoxChecked
        MyAPI.MainSettings.OverviewInWBSMinutes = True
        AdaptControlsToSelectedTab()
        clWBSMinutes.AdaptRibbon()
    End Sub

    Private Sub wbViewNomen_MyCheckBoxUnChecked(ByVal sender As MyWorkbookView) Handles wbViewNomen.MyCheckBoxUnChecked
        MyAPI.MainSettings.OverviewInNomen = False
        AdaptControlsToSelectedTab()
        clNomen.AdaptRibbon()
    End Sub

    Private Sub wbViewGantt_MyCheckBoxUnChecked(ByVal sender As MyWorkbookView) Handles wbViewGantt.MyCheckBoxUnChecked
        MyAPI.MainSettings.OverviewInGantt = False
        AdaptControlsToSelectedTab()
        clGantt.AdaptRibbon()
    End Sub

    Private Sub wbViewWBSMinutes_MyCheckBoxUnChecked(ByVal sender As MyWorkbookView) Handles wbViewWBSMinutes.MyCheckBoxUnChecked
        MyAPI.MainSettings.OverviewInWBSMinutes = False
        AdaptControlsToSelectedTab()
        clWBSMinutes.AdaptRibbon()
    End Sub

    ''' <summary>
    ''' The distance is saved only after initialisation, while the form is not minimized and both
    ''' panels are visible, and only at place "C1" once clWBS is initialized. A distance taken while
    ''' minimized or with a collapsed panel therefore never overwrites the stored value.
    ''' </summary>
    Private Sub ViewSplitter_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles ViewSplitter.SplitterMoved
        Dim WhereAmI As String

        If Initialized AndAlso Not WindowState = FormWindowState.Minimized AndAlso ViewSplitter.Panel1Collapsed = False And ViewSplitter.Panel2Collapsed = False Then
            WhereAmI = Me.WhereAmI(True, False)
            If WhereAmI = "C1" And clWBS.Initialized Then
                MyAPI.MainSettings.ViewSplitterDistance = ViewSplitter.SplitterDistance
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps three separate stored distances. "C1" uses the BoQ slot. The five planner codes share
    ''' one slot. Every other place uses the remaining slot, and only that case also calls
    ''' ResizeTreeLevel.
    ''' </summary>
    Private Sub TreeViewSplitter_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles TreeViewSplitter.SplitterMoved
        If Initialized AndAlso Not WindowState = FormWindowState.Minimized Then
            Dim WhereAmI As String = WhereAmI2(False)

            If WhereAmI = "C1" Then
                MyAPI.MainSettings.TreeviewSplitterDistanceBoQ = TreeViewSplitter.SplitterDistance
            ElseIf WhereAmI = "P1" OrElse WhereAmI = "PRC" OrElse WhereAmI = "PR" OrElse WhereAmI = "PSK" OrElse WhereAmI = "P2" Then
                MyAPI.MainSettings.TreeviewSplitterDistancePlanner = TreeViewSplitter.SplitterDistance
            Else
                MyAPI.MainSettings.TreeviewSplitterDistanceElse = TreeViewSplitter.SplitterDistance
                ResizeTreeLevel()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Places "A" and "B" edit BoQ column properties, and "R" edits report column properties. Any
    ''' other place ignores the click.
    ''' </summary>
    Private Sub PropertiesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PropertiesToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI = "A" OrElse WhereAmI = "B" Then
            clBoq.EditColumnProperties()
        ElseIf WhereAmI = "R" Then
            clReports.ColumnProperties()
        End If

    End Sub

    Private Sub BoqConditionalFormatToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BoqConditionalFormatToolStripMenuItem.Click
    End Sub

    ''' <summary>
    ''' The outer test excludes "A" and "B", but the inner test admits only "R", so the click has an
    ''' effect at "R" alone.
    ''' </summary>
    Private Sub InsertColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertColumnsToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "A" And WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumnsWithBreakdown()
            End If
        End If
    End Sub

    Private Sub InsertFreeColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertFreeColumnsToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "A" And WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("")
            End If
        End If
    End Sub

    ''' <summary>
    ''' As in the handlers below, the outer test against "B" is already implied by the inner test
    ''' for "R", so only the reports view reacts.
    ''' </summary>
    Private Sub InsertColumnFromExpandedWBSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertColumnFromExpandedWBSToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumnsFromWBS()
            End If
        End If
    End Sub

    ''' <summary>
    ''' This handler and the ones after it differ only in the fixed column key passed to
    ''' clReports.InsertColumns, which decides which kind of column is inserted.
    ''' </summary>
    Private Sub OwnerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OwnerToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("_Owner")
            End If
        End If
    End Sub

    Private Sub MergeIdToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MergeIdToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("_MergeId")
            End If
        End If
    End Sub


    Private Sub MergingDateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MergingDateToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("_MergingDate")
            End If
        End If
    End Sub

    Private Sub SourceFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SourceFileToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("_SourceFile")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The three handlers that follow use keys with a "Gantt_" prefix, while this one uses
    ''' "TaskInGantt". Each key is passed unchanged.
    ''' </summary>
    Private Sub TaskInGanttToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TaskInGanttToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("TaskInGantt")
            End If
        End If
    End Sub

    Private Sub DurationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DurationToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("Gantt_Duration")
            End If
        End If
    End Sub

    Private Sub StartDateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StartDateToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("Gantt_StartDate")
            End If
        End If
    End Sub

    Private Sub EndDateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EndDateToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("Gantt_EndDate")
            End If
        End If
    End Sub

    Private Sub LanguagesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LanguagesToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("_Special")
            End If
        End If
    End Sub

    Private Sub DocumentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DocumentToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("_Document")
            End If
        End If
    End Sub

    Private Sub WorkbookToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WorkbookToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("_Workbook")
            End If
        End If
    End Sub

    Private Sub WBSVariablesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WBSVariablesToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("_HasWBSVariables")
            End If
        End If
    End Sub

    Private Sub WBSVariablesWorkbooksToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WBSVariablesWorkbooksToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.InsertColumns("_VariablesWorkbook")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Column removal is offered only for reports; BoQ places "A" and "B" and all other places
    ''' ignore it.
    ''' </summary>
    Private Sub RemoveColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveColumnsToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "A" And WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.DeleteColumns()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works only at place "B"; "A" is not included here, unlike the move, hide and unhide
    ''' handlers.
    ''' </summary>
    Private Sub RemoveValuesAtBranchesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveValuesAtBranchesToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI = "B" Then
            clBoq.RemoveValuesAtBranches()
        End If
    End Sub

    ''' <summary>
    ''' Each view moves columns using its own current selection: the BoQ selection for "A" and "B",
    ''' the reports selection for "R". The second argument is always False here.
    ''' </summary>
    Private Sub MoveColumnsRightToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MoveColumnsRightToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI = "A" OrElse WhereAmI = "B" Then
            clBoq.ColumnsRight(wbViewBoQ.RangeSelection, False)
        ElseIf WhereAmI = "R" Then
            clReports.ColumnsRight(wbViewReports.RangeSelection, False)
        End If

    End Sub

    ''' <summary>
    ''' Works only at place "B".
    ''' </summary>
    Private Sub ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI = "B" Then
            clBoq.ShowColumnWhenCollapsed()
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the move-right handler, with the same place rules and selection sources.
    ''' </summary>
    Private Sub MoveColumnsLeftToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MoveColumnsLeftToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI = "A" OrElse WhereAmI = "B" Then
            clBoq.ColumnsLeft(wbViewBoQ.RangeSelection, False)
        ElseIf WhereAmI = "R" Then
            clReports.ColumnsLeft(wbViewReports.RangeSelection, False)
        End If

    End Sub

    ''' <summary>
    ''' Hide and unhide use the same dispatch as the move handlers: "A" or "B" to clBoq, "R" to
    ''' clReports.
    ''' </summary>
    Private Sub HideColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HideColumnsToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI = "A" OrElse WhereAmI = "B" Then
            clBoq.HideColumns()
        ElseIf WhereAmI = "R" Then
            clReports.HideColumns()
        End If

    End Sub

    Private Sub UnhideColumnsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UnhideColumnsToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI = "A" OrElse WhereAmI = "B" Then
            clBoq.UnHideColumns()
        ElseIf WhereAmI = "R" Then
            clReports.UnHideColumns()
        End If

    End Sub

    ''' <summary>
    ''' Differs from the multilanguage variant below only in the first argument, False here and True
    ''' there. The remaining arguments (True, True, 0, Nothing) are the same in both.
    ''' </summary>
    Private Sub NativeColumnTitlesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NativeColumnTitlesToolStripMenuItem.Click
        Dim WhereAmI As String = Me.WhereAmI(False, False)

        If WhereAmI <> "B" Then
            If WhereAmI = "R" Then
                clReports.NativeColumnTitles(False, True, True, 0, Nothing)
            End If
        End If

    End Sub
    Private Sub NativeColumnTitlesmultilanguageToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NativeColumnTitlesmultilanguageToolStripMenuItem.Click
        Dim CurrentPlace As String = Me.WhereAmI(False, False)

        If CurrentPlace <> "B" Then
            If CurrentPlace = "R" Then
                clReports.NativeColumnTitles(True, True, True, 0, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the result of EstimateCalc.WriteGlobalVars unchanged. The current view is repainted
    ''' only on success, so a failed write leaves the display as it was.
    ''' </summary>
    Public Function WriteGlobalVars(Optional ByVal ShowMessages As Boolean = True, Optional ByVal SettingOfCalculationFlags As Boolean = True) As Boolean

        If EstimateCalc.WriteGlobalVars(ShowMessages, SettingOfCalculationFlags, Nothing) Then
            RepaintCurrentView(False, False, True)
            Return True
        End If

        Return False
    End Function


    Private Sub wbViewMinutes_MouseDown(sender As Object, e As MouseEventArgs) Handles wbViewMinutes.MouseDown
    End Sub

    ''' <summary>
    ''' Each insert entry maps to one SpreadsheetGear FormControlType on the overhead sheet. Charts
    ''' use the separate InsertChart call.
    ''' </summary>
    Private Sub CheckBoxToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CheckBoxToolStripMenuItem.Click
        clOverhead.InsertControl(SpreadsheetGear.Shapes.FormControlType.CheckBox)
    End Sub

    Private Sub ComboBoxToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ComboBoxToolStripMenuItem.Click
        clOverhead.InsertControl(SpreadsheetGear.Shapes.FormControlType.DropDown)
    End Sub

    Private Sub ListBoxToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ListBoxToolStripMenuItem.Click
        clOverhead.InsertControl(SpreadsheetGear.Shapes.FormControlType.ListBox)
    End Sub

    Private Sub ScrollBarToolStripMenuItem_Click(sender As Object, e As EventArgs)
        clOverhead.InsertControl(SpreadsheetGear.Shapes.FormControlType.ScrollBar)
    End Sub

    Private Sub SpinnerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SpinnerToolStripMenuItem.Click
        clOverhead.InsertControl(SpreadsheetGear.Shapes.FormControlType.Spinner)
    End Sub

    Private Sub ChartToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ChartToolStripMenuItem.Click
        clOverhead.InsertChart()
    End Sub

    Private Sub ButtonWithFunctionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ButtonWithFunctionToolStripMenuItem.Click
        clOverhead.InsertControl(SpreadsheetGear.Shapes.FormControlType.Button)
    End Sub

    ''' <summary>
    ''' Shared by the minutes and overhead views. It does nothing while ShapeExplorerBusy is set,
    ''' which the explorer calls below receive. A non-empty selection installs ShapeMenuStrip on
    ''' wbViewOverhead, whichever view raised the event.
    ''' </summary>
    Private Sub wbView_ShapeSelectionChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.ShapeSelectionChangedEventArgs) Handles wbViewMinutes.ShapeSelectionChanged, wbViewOverhead.ShapeSelectionChanged
        If Not ShapeExplorerBusy Then
            If Not e.ShapeSelection Is Nothing AndAlso e.ShapeSelection.Count > 0 Then
                wbViewOverhead.ContextMenuStrip = ShapeMenuStrip
                ' The three items are reset to disabled at the start of every iteration, so only
                ' the last shape in the selection decides what is enabled. For example, a button
                ' followed by a chart leaves only Chart Explorer enabled.
                For Each shp As SpreadsheetGear.Shapes.IShape In e.ShapeSelection
                    ShapeExplorerToolStripMenuItem.Enabled = False
                    ChartExplorerToolStripMenuItem.Enabled = False
                    ButtonFunctionsToolStripMenuItem.Enabled = False
                    ' Shape Explorer is enabled for any form control, but Button Functions is
                    ' enabled only for a form control of type Button.
                    If shp.Type = SpreadsheetGear.Shapes.ShapeType.FormControl Then
                        ShapeExplorerToolStripMenuItem.Enabled = True
                        If shp.FormControlType = SpreadsheetGear.Shapes.FormControlType.Button Then
                            ButtonFunctionsToolStripMenuItem.Enabled = True
                        End If
                    ElseIf shp.Type = SpreadsheetGear.Shapes.ShapeType.Chart Then
                        ChartExplorerToolStripMenuItem.Enabled = True
                    End If
                Next
            Else
                ' An empty or missing selection restores the overhead sheet's normal context menu.
                ' The ribbon is re-adapted in both cases.
                wbViewOverhead.ContextMenuStrip = ContextMenuOverhead
            End If
            clOverhead.AdaptRibbon()
        End If
    End Sub

    ''' <summary>
    ''' The editing state is reset only when DeleteShapes reports success.
    ''' </summary>
    Private Sub DeleteToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteToolStripMenuItem.Click
        If clControls.DeleteShapes(wbViewOverhead) Then
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' After a successful Shape Explorer run, the spinner and scroll control list is also rebuilt,
    ''' since control properties may have changed. The chart and button dialogs do not do this.
    ''' </summary>
    Private Sub ShapeExplorerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShapeExplorerToolStripMenuItem.Click
        If clControls.ShapeExplorer(wbViewOverhead, ShapeExplorerBusy) Then
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing) : clOverhead.InitializeListOfSpinnerAndScrollControls()
        End If
    End Sub

    Private Sub ChartExplorerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ChartExplorerToolStripMenuItem.Click
        If clControls.ChartExplorer(wbViewOverhead, ShapeExplorerBusy) Then
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' All macros are gathered before the dialog opens and are passed with the "_OVERHEAD" tag so
    ''' the button can be bound to one of them.
    ''' </summary>
    Private Sub ButtonFunctionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ButtonFunctionsToolStripMenuItem.Click

        Dim AllMacros As Dictionary(Of String, String) = MacroOwner.GetAllMacros()
        If clControls.ButtonFunctions(wbViewOverhead, "_OVERHEAD", ShapeExplorerBusy, AllMacros) Then
            clOverhead.SetCurrentlyEditingIfUserSheet(Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Records whether child windows are maximized, but only after initialisation, so size changes
    ''' during construction do not alter the setting. MainSettings is cast to QDVSettingsModule to
    ''' reach ChildsMaximized.
    ''' </summary>
    Private Sub frmEstimate_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        If Initialized Then
            If WindowState = FormWindowState.Maximized Then
                CType(MyAPI.MainSettings, QDVSettingsModule).ChildsMaximized = True
            Else
                CType(MyAPI.MainSettings, QDVSettingsModule).ChildsMaximized = False
            End If
        End If
    End Sub

    Private Sub BottomViewSplitter_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles BottomViewSplitter.SplitterMoved
        ' Splitter moves raised while the form is being torn down are ignored.
        If MyDisposing Or Me.Disposing Then
            Exit Sub
        End If

        ' Nothing is stored while SetSplitterBusy is set or when the bottom panel has no height.
        If Not SetSplitterBusy And BottomViewSplitter.Panel2.Height > 0 Then
            Dim Height As Integer
            Dim CurrentPlace As String

            Try
                CurrentPlace = Me.WhereAmI(False, False)
                If CurrentPlace = "M" Then
                    ' The stored height includes the splitter width and is scaled to 100% zoom.
                    ' For example, a panel of 195 plus a splitter of 5 at zoom 200 gives 200 * 100
                    ' / 200 = 100. The Double result is converted to Integer because Option Strict
                    ' is off.
                    Height = (BottomViewSplitter.Panel2.Height + BottomViewSplitter.SplitterWidth) * 100 / MinutesZoom
                    ' Each place keeps its height both in the estimate, through SetInformation
                    ' under its own key, and in the matching form field. Places other than these
                    ' four store nothing.
                    MatchingEstimate.SetInformation("MinutesBottomHeight", Height, "", True, False)
                    MinutesBottomHeight = Height
                ElseIf CurrentPlace = "N" Then
                    Height = (BottomViewSplitter.Panel2.Height + BottomViewSplitter.SplitterWidth) * 100 / NomenclaturesZoom
                    MatchingEstimate.SetInformation("NomenclaturesBottomHeight", Height, "", True, False)
                    NomenclaturesBottomHeight = Height
                ElseIf CurrentPlace = "C2" Then
                    Height = (BottomViewSplitter.Panel2.Height + BottomViewSplitter.SplitterWidth) * 100 / WBSMinutesZoom
                    MatchingEstimate.SetInformation("WBSMinutesBottomHeight", Height, "", True, False)
                    WBSMinutesBottomHeight = Height
                ElseIf CurrentPlace = "P2" Then
                    Height = (BottomViewSplitter.Panel2.Height + BottomViewSplitter.SplitterWidth) * 100 / GanttZoom
                    MatchingEstimate.SetInformation("GanttBottomHeight", Height, "", True, False)
                    GanttBottomHeight = Height
                End If
            Catch
            End Try

        End If
    End Sub


    ''' <summary>
    ''' Shared by the four bottom views. While clBottom is Nothing, any selection change in them is
    ''' cancelled and focus is sent back to the main view of the current place. At other places the
    ''' change is cancelled without moving focus.
    ''' </summary>
    Private Sub WorkbookView2_RangeSelectionChanging(sender As Object, e As SpreadsheetGear.Windows.Forms.RangeSelectionChangingEventArgs) Handles wbViewGanttBottom.RangeSelectionChanging, wbViewMinutesBottom.RangeSelectionChanging, wbViewNomenBottom.RangeSelectionChanging, wbViewWBSMinutesBottom.RangeSelectionChanging
        If clBottom Is Nothing Then
            e.Cancel = True
            Dim CurrentPlace As String = Me.WhereAmI(False, False)
            Select Case CurrentPlace
                Case "M"
                    wbViewMinutes.SelectAndBringToFront()
                Case "N"
                    wbViewNomen.SelectAndBringToFront()
                Case "C2"
                    wbViewWBSMinutes.SelectAndBringToFront()
                Case "P2"
                    wbViewGantt.SelectAndBringToFront()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Opening the bottom-pane configuration goes through BottomActivate, which may also set up
    ''' clBottom, whose absence blocks selection in the bottom views above.
    ''' </summary>
    Private Sub ConfigureBottomPaneToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ConfigureBottomPaneToolStripMenuItem.Click
        BottomActivate()
    End Sub
End Class
End Namespace
