' Keyboard shortcuts and context-menu handlers for the estimate form, routed by the view code that
' WhereAmI or WhereAmI2 returns ("A", "B", "M", "N", "O", "P1", "C1" and so on). Each handler
' passes the action to the controller that owns that view: clBoq, clMinutes, clNomen, clPlanner,
' clGantt, clWBSMinutes, clOverhead or clReports. SwitchPlannerView and SwitchWBSView swap paired
' views and share state with the rest of the form through SwitchViewBusy, PlannerTab, WBSView and
' EditEnabled. The field and permission dialogs are modal, so the refresh steps after them run
' only once the dialog has closed. Menu handlers act only when the view code matches, so a click
' in any other view does nothing.
Imports SpreadsheetGear
Imports SpreadsheetGear.Selection
Imports System.Windows.Forms
Imports System.Data.SQLite
Imports System.Drawing.Drawing2D
Imports Ixdaza.Gantt
Imports Elegant.Ui
Imports LorsaTro.Data
Imports LorsaTro.Common
Imports LorsaTro.ManagementBridge
Imports LorsaTro.WorkbookView
Imports System.Deployment.Application
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Graphing
Imports GemBox
Imports LorsaTro.Commons
Imports LorsaTro2Project
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports Quick_Devis.NET.PrintProperties
Imports Dispatcher
Imports Qdv.MacroLanguage

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Implements MelneRia.IEstimateOptions
    Implements QDAPI.IMacrosFrmEstimate
    Implements QDVUserAPI.IExecutionContextProvider

#Region "Methodes"

    ''' <summary>
    ''' Each key branch reads the current view code and calls the matching controller; a code that
    ''' no Case lists does nothing. F3 and F12 are always marked handled. F4 is marked handled only
    ''' with no modifier and no workbook view editing, so in other cases the key still reaches the
    ''' cell editor.
    ''' </summary>
    Private Sub frmEstimate_KeyDown(sender As Object, e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.F3
                Select Case Me.WhereAmI(False, False)
                    Case "A", "B"
                        Me.clBoq.SearchNext()
                    Case "C2"
                        clWBSMinutes.SearchNext()
                    Case "M"
                        Me.clMinutes.SearchNext()
                    Case "N"
                        Me.clNomen.SearchNext()
                    Case "P2"
                        clGantt.SearchNext()
                    ' In the overhead view F3 does no search, but the key is still consumed by the
                    ' line after the Select.
                    Case "O"

                    Case "P1", "PRC", "PR", "PSK"
                        Me.clPlanner.SearchNext()
                End Select
                e.Handled = True
            Case Keys.F4
                ' All three modifiers must be up; Ctrl+F4, Shift+F4 and Alt+F4 are left unhandled
                ' here.
                If Not e.Control And Not e.Shift And Not e.Alt Then
                    ' F4 is ignored while any of these six workbook views is in edit mode. KeyUp
                    ' tests the same condition, so a press and its release are consumed together.
                    If Not wbViewBoQ.IsEditing AndAlso Not wbViewOverhead.IsEditing AndAlso
                    Not wbViewMinutes.IsEditing AndAlso Not wbViewNomen.IsEditing AndAlso Not wbViewGantt.IsEditing AndAlso Not wbViewWBSMinutes.IsEditing Then
                        ' WhereAmI2 is used here because its results include the combined codes
                        ' "C1B", "C1M", "C1N" and "C1O" tested below.
                        Select Case Me.WhereAmI2(False)
                            Case "A", "B"
                                ' On the BoQ, F4 first tries DeactivateEmbedding. It switches to
                                ' the minutes only when that call returns False.
                                If Not DeactivateEmbedding() Then
                                    Me.clBoq.SwitchToMinutesWorkbookOrMinutes()
                                End If
                            Case "C1", "C2"
                                SwitchView()
                            Case "C1B"
                                ' For combined codes, the last focused view decides the target: if
                                ' it was wbViewWBS or wbViewWBSMinutes the WBS pair is toggled,
                                ' otherwise the other side is opened.
                                If LastFocusedWbView Is wbViewWBS Or LastFocusedWbView Is wbViewWBSMinutes Then
                                    SwitchView()
                                Else
                                    SwitchToMinutes(False, False)
                                End If
                            Case "C1M", "C1N", "C1O"
                                If LastFocusedWbView Is wbViewWBS Or LastFocusedWbView Is wbViewWBSMinutes Then
                                    SwitchView()
                                Else
                                    SwitchToBoQ(False)
                                End If
                            Case "M"
                                If Not Me.clMinutes.IsEmbeddedWorkbook Then
                                    ' When the task index equals this literal, F4 steps back
                                    ' through EnvironmentStack instead of returning to the BoQ
                                    ' tab.
                                    If Me.clMinutes.ActualTaskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                                        Dim ArticleName As String = ""
                                        ' A Pop happens only when more than one entry is present,
                                        ' so the bottom environment is never removed. Example:
                                        ' with 3 entries the top is popped and its ArticleName
                                        ' kept, and the top of the remaining 2 becomes current.
                                        ' With 1 entry nothing is popped, ArticleName stays "",
                                        ' and the taskindex branch runs.
                                        If EnvironmentStack.Count > 1 Then
                                            CurrentEnvironment = EnvironmentStack.Pop()
                                            ArticleName = CurrentEnvironment.ArticleName
                                        End If
                                        CurrentEnvironment = EnvironmentStack.Peek()
                                        If ArticleName <> "" Then
                                            ' Both reopen paths require CheckCurrentDbaseView to
                                            ' return True; if it returns False, F4 only changes
                                            ' CurrentEnvironment.
                                            If Me.clMinutes.CheckCurrentDbaseView() Then
                                                Me.clMinutes.OpenView(Global.Quick_Devis.NET.clMinutes.ViewType.Database, ArticleName, False, True)
                                            End If
                                        Else
                                            If CurrentEnvironment.taskindex <> "" AndAlso Me.clMinutes.CheckCurrentDbaseView() Then
                                                Me.clMinutes.OpenView(CurrentEnvironment.taskindex, True)
                                            End If
                                        End If
                                    Else
                                        ' The ContainsKey guard keeps the selected tab unchanged
                                        ' when LastBoQIndex is not in Tabs.
                                        If Tabs.ContainsKey(LastBoQIndex) Then
                                            TabControl1.SelectedIndex = Tabs(LastBoQIndex)
                                        End If
                                    End If
                                Else
                                    DeactivateEmbedding()
                                End If
                            Case "O"
                                If Tabs.ContainsKey(LastBoQIndex) Then
                                    TabControl1.SelectedIndex = Tabs(LastBoQIndex)
                                End If
                            Case "P1", "PRC"
                                SwitchPlannerView(TabRightPlannerMinutes)
                            Case "P2"
                                ' P2 picks its target from the Gantt view mode: GanttChart goes to
                                ' TabRightPlanner, and any other mode goes to
                                ' TabRightResourceChart.
                                If MatchingEstimate.Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.GanttChart Then
                                    SwitchPlannerView(TabRightPlanner)
                                Else
                                    SwitchPlannerView(TabRightResourceChart)
                                End If
                        End Select
                        e.Handled = True
                    End If
                End If
            Case Keys.F11
                ' F11 builds the glossary only while the field is Nothing, so later presses do
                ' nothing while it is set. If the new form is already disposed, the field is reset
                ' so the next F11 tries again. F11 is not marked handled.
                If Glossary Is Nothing Then
                    Glossary = New frmGlossary(MyAPI, Me)
                    If Not Glossary.IsDisposed Then
                        Glossary.Show(Me)
                    Else
                        Glossary = Nothing
                    End If
                End If
            Case Keys.F12
                ' F12 uses GanttTask for the planner codes "P1", "PRC" and "P2" and Selection for
                ' every other code. An open summary form is adapted instead of being created
                ' again.
                Dim SummaryType As frmSummary.type
                Dim WhatView As String = Me.WhereAmI(True, False)
                If WhatView = "P1" OrElse WhatView = "PRC" OrElse WhatView = "P2" Then
                    SummaryType = frmSummary.type.GanttTask
                Else
                    SummaryType = frmSummary.type.Selection
                End If
                If frmSum Is Nothing Then
                    frmSum = New frmSummary(Me, SummaryType)
                    frmSum.Show(Me)
                Else
                    frmSum.Adapt(SummaryType)
                End If
                e.Handled = True
            Case Keys.L
                ' Ctrl+L inserts a row only in view "B"; in other views the key is left unhandled.
                If e.Control Then
                    If Me.WhereAmI(False, False) = "B" Then
                        Me.clBoq.InsertRow(Nothing, False, Nothing)
                        e.Handled = True
                    End If
                End If
            Case Keys.End
                ' Ctrl+End moves the reports view to its end, but the key is not marked handled.
                If e.Control Then
                    If Me.WhereAmI(False, False) = "R" Then
                        Me.clReports.MoveToEnd()
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' SwitchViewBusy blocks re-entry. The test sits before the Try, so a nested call leaves the
    ''' outer call's flag alone. The Finally clears the flag even after an exception or the early
    ''' Exit Sub. Tabs outside the three groups below change nothing.
    ''' </summary>
    Friend Sub SwitchPlannerView(ByVal SelectedTab As System.Windows.Forms.TabPage)
        If SwitchViewBusy Then Exit Sub
        Try
            SwitchViewBusy = True
            ' For the chart tabs, any open clGantt view is closed and Gantt1 is brought to the
            ' front. The tab and the Gantt ViewMode are set last.
            If SelectedTab Is TabRightPlanner OrElse SelectedTab Is TabRightResourceChart Then 'view Planner
                    If clGantt IsNot Nothing Then
                        clGantt.CloseView()
                    End If
                    PlannerTab = SelectedTab
                Gantt1.BringToFront()
                AdaptZoomSlider()
                AdaptControlsToSelectedTab()
                If Me.clPlanner IsNot Nothing Then
                    Me.clPlanner.AdaptRibbon()
                End If

                    TabControlPlanner.SelectedTab = SelectedTab
                    If SelectedTab Is TabRightPlanner Then
                        Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.GanttChart
                    Else
                        Gantt1.ViewMode = KS.Gantt.Gantt.ViewModes.ResourceChart
                    End If
            ElseIf SelectedTab Is TabRightResources OrElse SelectedTab Is TabRightSkills Then
                    If clGantt IsNot Nothing Then
                        clGantt.CloseView()
                    End If
                    PlannerTab = SelectedTab
                    Gantt1.SendToBack()

                    AdaptControlsToSelectedTab()

                    wbViewResources.SelectAndBringToFront()
                    TabControlPlanner.SelectedTab = SelectedTab
                    If SelectedTab Is TabRightResources Then
                        Me.clPlanner.FillResources(Nothing)
                    Else
                        Me.clPlanner.FillSkills()
                    End If
                If Me.clPlanner IsNot Nothing Then
                    Me.clPlanner.AdaptRibbon()
                End If
            ElseIf SelectedTab Is TabRightPlannerMinutes Then
                ' The minutes tab needs the planner's current key. An empty key exits before
                ' PlannerTab changes; the Finally still clears the busy flag.
                Dim CurrentKey As String = Me.clPlanner.GetCurrentKey
                If CurrentKey = "" Then Exit Sub
                PlannerTab = TabRightPlannerMinutes
                ' clGantt is created and initialised on first use only, then reused on later
                ' switches.
                If clGantt Is Nothing Then
                    clGantt = New clNomen(Me, wbViewGantt)
                    clGantt.Initialize(False)
                End If
                ' The view is opened for the key before wbViewGantt is brought forward, so it is
                ' filled when it appears.
                clGantt.Openview(CurrentKey, False)

                Gantt1.SendToBack()
                AdaptControlsToSelectedTab()
                wbViewGantt.SelectAndBringToFront()
                TabControlPlanner.SelectedTab = TabRightPlannerMinutes
            End If
        Finally
            SwitchViewBusy = False
        End Try


    End Sub

    ''' <summary>
    ''' Toggles WBSView between 2 (from "C1") and 1 (from "C2"). Leaving "C1" needs exactly one
    ''' parsed formula on the active cell, taken from MINUTES, with a non-null Reference and
    ''' FieldToSum that are both keys of the column definition map. Example: a cell formula that
    ''' parses into two entries gives Count 2, and the method exits with the view unchanged.
    ''' </summary>
    Friend Sub SwitchWBSView()
            Select Case Me.WhereAmI(True, False)
                Case "C1"
                Dim MyList As List(Of QDAPI.Estimate.FormulaInfo) = Me.MatchingEstimate.ParseFormulaFromBoQ(wbViewWBS.ActiveCell)
                If MyList.Count <> 1 Then Exit Sub
                If MyList(0).FromWhere <> QDAPI.Estimate.FormulaFrom.MINUTES Then Exit Sub
                Dim myDicoOfColInfo As Dictionary(Of String, QDAPI.ColumnDefiner) = MatchingEstimate.GetColumnDefinitionMap(-1, False, "")
                If MyList(0).Reference Is Nothing OrElse MyList(0).FieldToSum Is Nothing OrElse
                    Not myDicoOfColInfo.ContainsKey(MyList(0).Reference) OrElse Not myDicoOfColInfo.ContainsKey(MyList(0).FieldToSum) Then Exit Sub

                ' EditEnabled is set to False in both directions of the toggle.
                EditEnabled = False
                WBSView = 2

                If clWBSMinutes Is Nothing Then
                    clWBSMinutes = New clNomen(Me, wbViewWBSMinutes)
                    clWBSMinutes.Initialize(False)
                End If

                AdaptControlsToSelectedTab()
                ' CurrentViewInBoQ is raised first and wbViewWBSMinutes last, so the minutes view
                ' ends on top.
                If CurrentViewInBoQ IsNot Nothing Then CurrentViewInBoQ.SelectAndBringToFront()
                clWBSMinutes.Openview(MyList(0), False)
                wbViewWBSMinutes.SelectAndBringToFront()

                LeftTabControl.SelectedTab = TabLeftMinutes
                ' Going back to the WBS, wbViewWBS is raised last and the left tab returns to
                ' TabLeftBoQ.
                Case "C2"
                    EditEnabled = False
                    WBSView = 1
                    If CurrentViewInBoQ IsNot Nothing Then CurrentViewInBoQ.SelectAndBringToFront()
                    AdaptControlsToSelectedTab()

                    wbViewWBS.SelectAndBringToFront()
                    LeftTabControl.SelectedTab = TabLeftBoQ
            End Select
    End Sub


    ''' <summary>
    ''' Mirrors KeyDown: F3 is always consumed, and F4 only under the same modifier and editing test
    ''' that KeyDown uses before setting Handled.
    ''' </summary>
    Private Sub frmEstimate_KeyUp(sender As Object, e As KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.F3
                e.Handled = True
            Case Keys.F4
                If Not e.Control And Not e.Shift And Not e.Alt Then
                    If Not wbViewBoQ.IsEditing AndAlso Not wbViewOverhead.IsEditing AndAlso
                    Not wbViewMinutes.IsEditing AndAlso Not wbViewNomen.IsEditing AndAlso Not wbViewGantt.IsEditing AndAlso Not wbViewWBSMinutes.IsEditing Then
                        e.Handled = True
                    End If
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Each minutes menu handler acts only when WhereAmI returns "M".
    ''' </summary>
    Private Sub HideShowGroupDetailsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HideShowGroupDetailsToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "M"
                Me.clMinutes.ToggleGroupedOrUngrouped()
        End Select
    End Sub

    ''' <summary>
    ''' Changing a set's depth is followed by ComputeAllIfNeeded, so totals reflect the new
    ''' grouping.
    ''' </summary>
    Private Sub CreateASetOrIncreaseLevelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CreateASetOrIncreaseLevelToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "M"
                Me.clMinutes.IncreaseDepth()
                ComputeAllIfNeeded()
        End Select
    End Sub

    Private Sub RemoveASetOrDecreaseLevelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveASetOrDecreaseLevelToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "M"
                Me.clMinutes.DecreaseDepth()
                ComputeAllIfNeeded()
        End Select
    End Sub

    Private Sub ShowAllVersionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ShowAllVersionsToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "M"
                ' The versions view opens only while frmAllVersions is Nothing; otherwise the
                ' click does nothing.
                If frmAllVersions Is Nothing Then Me.clMinutes.ShowAllVersions()
        End Select
    End Sub

    ''' <summary>
    ''' The document menu items forward to clMinutes without their own checks.
    ''' </summary>
    Private Sub ImportDocumentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ImportDocumentToolStripMenuItem.Click
        Dim WhatView As String = Me.WhereAmI(False, False)
        Select Case WhatView
            Case "M"
                Me.clMinutes.ImportDocument()
        End Select
    End Sub

    Private Sub ExportDocumentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportDocumentToolStripMenuItem.Click
        Dim WhatView As String = Me.WhereAmI(False, False)
        Select Case WhatView
            Case "M"
                Me.clMinutes.ExportDocument()
        End Select
    End Sub

    Private Sub OpenDocumentToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenDocumentToolStripMenuItem.Click
        Dim WhatView As String = Me.WhereAmI(False, False)
        Select Case WhatView
            Case "M"
                Me.clMinutes.OpenDocument()
        End Select
    End Sub

    Private Sub DeleteDocumentsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteDocumentsToolStripMenuItem.Click
        Dim WhatView As String = Me.WhereAmI(False, False)
        Select Case WhatView
            Case "M"
                Me.clMinutes.delete(False)
        End Select
    End Sub

    ''' <summary>
    ''' These two items call DisconnectFromBase with different first arguments: False for selected
    ''' rows only and True for the complete estimate.
    ''' </summary>
    Private Sub SelectedRowsOnlyToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectedRowsOnlyToolStripMenuItem.Click
        Dim WhatView As String = Me.WhereAmI(False, False)
        Select Case WhatView
            Case "M"
                Me.clMinutes.DisconnectFromBase(False, False, True, False)
        End Select
    End Sub

    Private Sub CompleteEstimateToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CompleteEstimateToolStripMenuItem.Click
        Dim WhatView As String = Me.WhereAmI(False, False)
        Select Case WhatView
            Case "M"
                Me.clMinutes.DisconnectFromBase(True, False, True, False)
        End Select
    End Sub



    ''' <summary>
    ''' This menu item always opens the minutes field manager, never the WBS one.
    ''' </summary>
    Private Sub FieldManagerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FieldManagerToolStripMenuItem.Click
        FieldManager("Minutes")
    End Sub

    ''' <summary>
    ''' "WBS" opens WbsFieldManager and passes Not EditEnabled, then rechecks WBS variable writing
    ''' and repaints. Any other value opens frmFieldManager, and the refresh that follows runs only
    ''' after the modal dialog closes.
    ''' </summary>
    Private Sub FieldManager(Optional ByVal WhatManager As String = "Minutes")
        If WhatManager = "WBS" Then
            Dim Form As New MelneRia.WbsFieldManager(MyAPI, Me.MatchingEstimate.WbsFieldsRepository, MatchingEstimate)
            Form.ShowDialog(Not MatchingEstimate.EditEnabled, -1)
            MatchingEstimate.CheckmustHandleWorkbookWrittingToWBSVariables()
            RepaintCurrentView(False, False, False)
        Else
            Dim Form As New MelneRia.frmFieldManager(MyAPI, MatchingEstimate, "", False, False)
            Form.ShowDialog()
            Form.Dispose()
            ' The minutes and the nomenclatures read their fields again (a field added is offered by
            ' their Insert column); an open overhead view is reinitialised so it picks up changed
            ' fields. Other views rely on the repaint and recompute below.
            Me.clMinutes.MustInitialize()
            Me.clNomen.MustInitialize()
            Dim WhatView As String = Me.WhereAmI(False, False)
            Select Case WhatView
                Case "O"
                    Me.clOverhead.Initialize(False)
            End Select

            ' The repaint keeps columns and data (both False) and disables postponing, then a
            ' recompute runs if needed.
            RepaintCurrentView(False, False, False)
            ComputeAllIfNeeded()
        End If
    End Sub

    ''' <summary>
    ''' After the modal dialog, the names in the minutes bottom view are flagged as possibly wrong.
    ''' The user profile is rebuilt with the same ProfileID and StoreThisPassword and assigned to
    ''' the estimate, so it holds the rebuilt profile.
    ''' </summary>
    Private Sub PermissionsManager()
        Dim Form As New frmPermissions(Me)
        Form.ShowDialog()
        Form.Dispose()
        Me.MatchingEstimate.namesInBottomViewOfMinutesMightBeWrong = True
        clUserProfile = New QDAPI.UserProfile(clUserProfile.ProfileID, MatchingEstimate, True, clUserProfile.StoreThisPassword)
        Me.MatchingEstimate.UserProfile = clUserProfile

    End Sub

    ''' <summary>
    ''' Macro interface entry that rebuilds the BoQ validation list.
    ''' </summary>
    Public Sub RefreshValidationListsInWBS() Implements QDAPI.IMacrosFrmEstimate.RefreshValidationListsInWBS
        Me.clBoq.CreateValidationList()
    End Sub

    ''' <summary>
    ''' Dispatches on WhereAmI2. "B" calls ActiveTabChanged and ignores the flags. "C1" and unlisted
    ''' codes such as "A" do nothing. The minutes repaint always passes False, and the overhead view
    ''' only updates its refresh text.
    ''' </summary>
    Public Sub RepaintCurrentView(ReinitCols As Boolean, InvalidateData As Boolean, Optional ByVal AllowPostPone As Boolean = True) Implements QDAPI.IMacrosFrmEstimate.RepaintCurrentView
        Select Case Me.WhereAmI2(False)
            Case "B"
                Me.clBoq.ActiveTabChanged()
            Case "C1"

            Case "C2"
                clWBSMinutes.RepaintView(ReinitCols, InvalidateData, AllowPostPone)
            Case "M", "C1M"
                Me.clMinutes.RepaintView(False)
            Case "N", "C1N"
                Me.clNomen.RepaintView(ReinitCols, InvalidateData, AllowPostPone)
            Case "P2"
                clGantt.RepaintView(ReinitCols, InvalidateData, AllowPostPone)
            Case "O", "C1O"
                Me.clOverhead.AdaptRefreshText()
        End Select
    End Sub


#End Region


    ''' <summary>
    ''' Each overhead menu handler acts only when WhereAmI returns "O".
    ''' </summary>
    Private Sub StartEditEndEditToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StartEditEndEditToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.StartEditEndEdit()
        End Select
    End Sub

    Private Sub InsertSingleColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertSingleColumnToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.InsertColumnsWithBreakdown()
        End Select

    End Sub

    Private Sub InsertSetOfFieldsToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles InsertSetOfFieldsToolStripMenuItem1.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.InsertSetOfFields()
        End Select
    End Sub
    Private Sub InsertSingleColumnWithFactorsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertSingleColumnWithFactorsToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.InsertSingleColumnWithFactors()
        End Select

    End Sub

    Private Sub InsertFreeColumnToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertFreeColumnToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.InsertFreeColumn()
        End Select
    End Sub

    Private Sub InsertSlaveListToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertSlaveListToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.InsertSlaveList()
        End Select
    End Sub

    Private Sub DeleteSelectedFieldsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteSelectedFieldsToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                ' An argument of -1 is passed; DeleteSelectedFields decides what it means.
                Me.clOverhead.DeleteSelectedFields(-1)
        End Select
    End Sub

    ''' <summary>
    ''' Column and sheet insertion go through clOverhead.clGuiConnector, not through clOverhead
    ''' itself.
    ''' </summary>
    Private Sub InsertColumnsToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles InsertColumnsToolStripMenuItem1.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.clGuiConnector.InsertColumns()
        End Select
    End Sub

    Private Sub InsertUserSheetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertUserSheetToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.clGuiConnector.InsertSheet()
        End Select
    End Sub


    Private Sub InsertCashDataSheetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertCashDataSheetToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.InsertCashDataSheet()
        End Select
    End Sub

    Private Sub InsertCashCurveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InsertCashCurveToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.InsertCashCurve()
        End Select
    End Sub

    ''' <summary>
    ''' Setting and removing the distribution curve are separate clOverhead calls with no shared
    ''' state here.
    ''' </summary>
    Private Sub SetDistributionCurveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetDistributionCurveToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.RepartitionCurve()
        End Select
    End Sub

    Private Sub RemoveDistributionCurveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RemoveDistributionCurveToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.RemoveRepartitionCurve()
        End Select
    End Sub

    ''' <summary>
    ''' Four menu items share AutoManualSpreading and differ only in the mode string: "MANUAL",
    ''' "AIDED", "AUTOMATIC" or "FORMULA".
    ''' </summary>
    Private Sub FullyManualToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FullyManualToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.AutoManualSpreading("MANUAL")
        End Select
    End Sub

    Private Sub ManualWithInstructionToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ManualWithInstructionToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.AutoManualSpreading("AIDED")
        End Select
    End Sub

    Private Sub AutomaticWithCurveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AutomaticWithCurveToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.AutoManualSpreading("AUTOMATIC")
        End Select
    End Sub

    Private Sub PropagateFormulaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PropagateFormulaToolStripMenuItem.Click
        Select Case Me.WhereAmI(False, False)
            Case "O"
                Me.clOverhead.AutoManualSpreading("FORMULA")
        End Select
    End Sub

End Class
End Namespace
