' Handles switching between the estimate form's tabs and laying out the panes for the tab that
' becomes active. The selection-change handler first asks LeaveTab whether the previous tab may be
' left. It then uses the tab code from WhereAmI to initialise the matching view controller,
' restore or reset CurrentEnvironment and its stack, and bring the right workbook view to the
' front. Finally it calls AdaptControlsToSelectedTab and records the tab in a static PreviousTab.
' The splitter helpers lay out panes per code from WhereAmI2, reusing saved distances from
' MainSettings, and the menu helpers enable task and jump items from Tabs and the current view.
Imports MelneRia

Namespace Quick_Devis.NET
    Partial Public Class frmEstimate
        Inherits System.Windows.Forms.Form
        Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

        ''' <summary>
        ''' Runs on every tab change except while the form is disposing, and can be called with
        ''' sender Nothing to force a full refresh of the current tab.
        ''' </summary>
        Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
            If Not MyDisposing Then
                ' The formula editor is disposed before the ReindexBusy check, so it is closed
                ' even when the rest of the switch is skipped during a reindex.
                If FormulaEditor IsNot Nothing Then FormulaEditor.Dispose()
                ' While ReindexBusy is set nothing else runs and PreviousTab is not updated, so
                ' the next change is still compared against the tab shown before the reindex.
                If Not ReindexBusy Then
                    If MainForm IsNot Nothing Then
                        ' The average, count and sum labels describe a selection in the view being
                        ' left, so they are cleared rather than carried into the new view.
                        MainForm.lblAverage.Text = ""
                        MainForm.lblCount.Text = ""
                        MainForm.lblSum.Text = ""
                    End If
                    If Not IsNothing(clMinutes) Then
                        clMinutes.controlPressedForControlClickInMinutes = False
                    End If
                    Try
                        ' Static keeps its value between calls for this form instance; "X" marks
                        ' that no previous tab is known.
                        Static PreviousTab As String = "X"
                        Dim currentTab As String
                        ' With sender Nothing the marker is reset, so the unchanged-tab exit below
                        ' cannot fire and LeaveTab receives "X".
                        If sender Is Nothing Then PreviousTab = "X"
                        ' Stops when the tab code did not really change, e.g. PreviousTab "B" and
                        ' WhereAmI also returning "B"; the "X" test lets the first call through.
                        If PreviousTab = WhereAmI(True, True) And PreviousTab <> "X" Then Exit Sub
                        ' LeaveTab can veto the switch; PreviousTab then stays as it was, so the
                        ' next change again tries to leave the same tab.
                        If Not LeaveTab(PreviousTab) Then Exit Sub

                        currentTab = WhereAmI(True, True)
                        Select Case currentTab
                            ' A and B both show the BoQ workbook and differ only in its active
                            ' sheet, 0 or 1; LastBoQIndex records which one was used.
                            Case "A"
                                LastBoQIndex = "A"
                                CloseAnomalyWindwow()
                                wbViewBoQ.SelectAndBringToFront()
                                ConformToSelectedtag(TreeView1.SelectedNode, False)
                                AdaptDisplayReference(9, "")
                                wbViewBoQ.ActiveTabIndex = 0
                                clBoq.ActiveTabChanged()

                            Case "B"
                                LastBoQIndex = "B"
                                CloseAnomalyWindwow()
                                wbViewBoQ.SelectAndBringToFront()
                                ConformToSelectedtag(TreeView1.SelectedNode, False)
                                AdaptDisplayReference(9, "")
                                wbViewBoQ.ActiveTabIndex = 1
                                clBoq.ActiveTabChanged()

                            ' C1 shows the WBS view, then brings CurrentViewInBoQ forward after it
                            ' so that the lower view is also displayed.
                            Case "C1"
                                LastBoQIndex = "C"
                                CloseAnomalyWindwow()
                                clWBS.Initialize(False)
                                wbViewWBS.SelectAndBringToFront()
                                wbViewBoQ.ActiveTabIndex = 1
                                clBoq.ActiveTabChanged()
                                If CurrentViewInBoQ IsNot Nothing Then
                                    CurrentViewInBoQ.SelectAndBringToFront()
                                    If CurrentViewInBoQ Is wbViewMinutes Then
                                        ' The minutes view's task index picks the follow-up: the
                                        ' all-Z index calls SwitchToHat, the all-Y index calls
                                        ' SwitchToMinutes, and any other index only selects
                                        ' TabRightMinutes.
                                        If clMinutes.ActualTaskIndex = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                                            SwitchToHat(False, False)
                                        ElseIf clMinutes.ActualTaskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                                            SwitchToMinutes(False, False)
                                        Else
                                            RightTabControl.SelectedTab = TabRightMinutes
                                        End If
                                    End If
                                End If

                            Case "C2"
                                CloseAnomalyWindwow()
                                ' C2 opens only when the active WBS cell holds exactly one formula
                                ' from the BoQ whose Reference and FieldToSum both name known
                                ' columns. Otherwise this case does nothing, though
                                ' AdaptControlsToSelectedTab and the PreviousTab update still run.
                                Dim formulas As List(Of QDAPI.Estimate.FormulaInfo) = MatchingEstimate.ParseFormulaFromBoQ(wbViewWBS.ActiveCell)
                                If formulas.Count = 1 AndAlso formulas(0).FromWhere = QDAPI.Estimate.FormulaFrom.BoQ Then
                                    Dim columns As Dictionary(Of String, QDAPI.ColumnDefiner) = MatchingEstimate.GetColumnDefinitionMap(QDAPI.Estimate.View.All, False, "")
                                    If formulas(0).Reference IsNot Nothing AndAlso formulas(0).FieldToSum IsNot Nothing AndAlso columns.ContainsKey(formulas(0).Reference) AndAlso columns.ContainsKey(formulas(0).FieldToSum) Then
                                        clWBSMinutes.Initialize(False)
                                        clWBSMinutes.Openview(formulas(0), False)
                                        If CurrentViewInBoQ IsNot Nothing Then
                                            ' If the lower view is the minutes view on the all-Y
                                            ' task, it is switched to minutes before being brought
                                            ' to the front.
                                            If CurrentViewInBoQ Is wbViewMinutes AndAlso clMinutes.ActualTaskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                                                SwitchToMinutes(False, False)
                                            End If
                                            CurrentViewInBoQ.SelectAndBringToFront()
                                        End If
                                        wbViewWBSMinutes.SelectAndBringToFront()
                                        wbViewBoQ.ActiveTabIndex = 1
                                        clBoq.ActiveTabChanged()
                                    End If
                                End If

                            Case "M"
                                clMinutes.Initialize(False)
                                ' When the current environment points at the all-Z task, it is
                                ' replaced by a clone of the saved minutes environment, or a new
                                ' one if none is saved. The stack is then reset so that it holds
                                ' only that environment.
                                If CurrentEnvironment.taskindex = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                                    If CurrentEnvironmentMinutes Is Nothing Then
                                        CurrentEnvironment = New MyEnvironment()
                                    Else
                                        CurrentEnvironment = CurrentEnvironmentMinutes.Clone()
                                    End If
                                    EnvironmentStack.Clear()
                                    EnvironmentStack.Push(CurrentEnvironment)
                                End If
                                ' A 24-character index is opened as is; anything else falls back
                                ' to "001" padded with zeros to 24 characters, i.e.
                                ' "001000000000000000000000".
                                If CurrentEnvironment.taskindex.Length = 24 Then
                                    clMinutes.OpenView(CurrentEnvironment.taskindex, True)
                                Else
                                    clMinutes.OpenView("001".PadRight(24, "0"c), True)
                                End If
                                wbViewMinutes.SelectAndBringToFront()

                            Case "H"
                                clMinutes.Initialize(False)
                                ' Mirrors the M case with the test reversed: any environment whose
                                ' task is not the all-Z index is replaced from
                                ' CurrentEnvironmentHat.
                                If CurrentEnvironment.taskindex <> "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                                    If CurrentEnvironmentHat Is Nothing Then
                                        CurrentEnvironment = New MyEnvironment()
                                    Else
                                        CurrentEnvironment = CurrentEnvironmentHat.Clone()
                                    End If
                                    EnvironmentStack.Clear()
                                    EnvironmentStack.Push(CurrentEnvironment)
                                End If
                                RepaintTreeView4()
                                clMinutes.OpenView(clMinutes.ViewType.Hat, "", False, True)
                                wbViewMinutes.SelectAndBringToFront()

                            Case "D"
                                clMinutes.Initialize(False)
                                ' The database tree is filled only while DbaseTree is Nothing; an
                                ' empty wanted article first defaults to the user setting's
                                ' ArticleName when one exists.
                                If MatchingEstimate.DbaseTree Is Nothing Then
                                    If WantedArticleInDatabaseView = "" AndAlso MyUserSettings.ArticleName IsNot Nothing Then
                                        WantedArticleInDatabaseView = MyUserSettings.ArticleName
                                    End If
                                    FillTreeView3AndSelectNode(WantedArticleInDatabaseView)
                                    RestoreCollapsedTreeView3Branches()
                                End If
                                Dim taskIndex As String = ""
                                Dim lineNr As Integer = 0
                                ' RowID 0 means no row, so taskIndex stays "" and the database
                                ' view opens on WantedArticleInDatabaseView; a row on the all-Y
                                ' task shows its line via ShowLineInDbase instead.
                                If CurrentEnvironment IsNot Nothing AndAlso CurrentEnvironment.RowID <> 0 Then
                                    MatchingEstimate.GetTaskAndLineNr(CurrentEnvironment.RowID, taskIndex, lineNr)
                                End If
                                If taskIndex = "YYYYYYYYYYYYYYYYYYYYYYYY" Then
                                    ShowLineInDbase(lineNr)
                                Else
                                    clMinutes.OpenView(clMinutes.ViewType.Database, WantedArticleInDatabaseView, False, True)
                                End If
                                wbViewMinutes.SelectAndBringToFront()

                            Case "N"
                                CloseAnomalyWindwow()
                                clNomen.Initialize(False)
                                clNomen.Openview(NomenclaturesTask, False)
                                wbViewNomen.SelectAndBringToFront()

                            Case "O"
                                CloseAnomalyWindwow()
                                clOverhead.Initialize(False)
                                clOverhead.ActiveTabChanged()
                                wbViewOverhead.SelectAndBringToFront()

                            ' P1/PRC and PR/PSK prepare the planner the same way. P1/PRC keep
                            ' Gantt1 in front, while PR/PSK send it back and show the resources
                            ' workbook, filled with resources for PR and skills for PSK.
                            Case "P1", "PRC"
                                CloseAnomalyWindwow()
                                clPlanner.Initialize(False, False)
                                clPlanner.SelectCurrentTask()
                                clPlanner.AdaptRibbon()
                                Gantt1.BringToFront()
                                GanttDataGrid1.BringToFront()

                            Case "PR", "PSK"
                                CloseAnomalyWindwow()
                                clPlanner.Initialize(False, False)
                                clPlanner.SelectCurrentTask()
                                clPlanner.AdaptRibbon()
                                Gantt1.SendToBack()
                                GanttDataGrid1.BringToFront()
                                wbViewResources.SelectAndBringToFront()
                                If currentTab = "PR" Then
                                    clPlanner.FillResources(Nothing)
                                Else
                                    clPlanner.FillSkills()
                                End If

                            Case "P2"
                                clGantt.Initialize(False)
                                CloseAnomalyWindwow()
                                ' An empty planner key means no current item, and then the Gantt
                                ' view is neither opened nor brought forward.
                                Dim key As String = clPlanner.GetCurrentKey()
                                If key <> "" Then
                                    clGantt.Openview(key, False)
                                    wbViewGantt.SelectAndBringToFront()
                                    GanttDataGrid1.BringToFront()
                                End If

                            Case "R"
                                CloseAnomalyWindwow()
                                ' Reports are reinitialised only for a real event; with sender
                                ' Nothing the report view is just brought forward. Overhead and
                                ' pivot report objects initialise themselves, while all other
                                ' report types go through the multi-report object.
                                If sender IsNot Nothing Then
                                    If MyAPI.MainSettings.LastReportIsMultiReport Then
                                        clMultiReports.LoadMultiReportProfile("", Nothing)
                                    End If
                                    If TypeOf clReports Is clReportsOverhead OrElse TypeOf clReports Is clReportsPivot Then
                                        clReports.Initialize()
                                    Else
                                        clMultiReports.InitializeReports()
                                    End If
                                End If
                                wbViewReports.SelectAndBringToFront()
                        End Select

                        ' Runs for every tab code, including codes with no case above. PreviousTab
                        ' is stored only when no exception occurs; on an exception it keeps its
                        ' old value and MyError reports the error.
                        AdaptControlsToSelectedTab()
                        PreviousTab = WhereAmI(True, True)
                    Catch ex As Exception
                        MyError(ex, True)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Does nothing while the tree splitter is hidden. It collapses the tree panel for A, O,
        ''' C1O, R, PR and PSK, and otherwise shows it with one of three saved distances: BoQ for
        ''' C1, Planner for the planner codes, Else for the rest.
        ''' </summary>
        Private Sub AdaptTreeviewSplitter()

            If Not TreeViewSplitter.Visible Then Exit Sub

            Dim studyphase As String = WhereAmI2(False)

            Select Case studyphase
                Case "A", "O", "C1O", "R", "PR", "PSK"
                    TreeViewSplitter.Panel1Collapsed = True

                Case "C1" 'wbs
                    TreeViewSplitter.Panel1Collapsed = False
                    ' -1 means no distance was saved, and a saved value is applied only within
                    ' [Panel1MinSize, Width - Panel2MinSize]. For example, with width 800 and both
                    ' minimums 25, 300 is applied but 790 is ignored and the current distance
                    ' stays.
                    If MyAPI.MainSettings.TreeviewSplitterDistanceBoQ <> -1 AndAlso
                            (MyAPI.MainSettings.TreeviewSplitterDistanceBoQ >= TreeViewSplitter.Panel1MinSize And
                            MyAPI.MainSettings.TreeviewSplitterDistanceBoQ <= TreeViewSplitter.Width - TreeViewSplitter.Panel2MinSize) Then
                        TreeViewSplitter.SplitterDistance = MyAPI.MainSettings.TreeviewSplitterDistanceBoQ
                    End If

                Case "P1", "PRC", "P2" 'planner
                    TreeViewSplitter.Panel1Collapsed = False
                    If MyAPI.MainSettings.TreeviewSplitterDistancePlanner <> -1 AndAlso
                            (MyAPI.MainSettings.TreeviewSplitterDistancePlanner >= TreeViewSplitter.Panel1MinSize And
                            MyAPI.MainSettings.TreeviewSplitterDistancePlanner <= TreeViewSplitter.Width - TreeViewSplitter.Panel2MinSize) Then
                        TreeViewSplitter.SplitterDistance = MyAPI.MainSettings.TreeviewSplitterDistancePlanner
                    End If

                Case Else
                    TreeViewSplitter.Panel1Collapsed = False
                    If MyAPI.MainSettings.TreeviewSplitterDistanceElse <> -1 AndAlso
                            (MyAPI.MainSettings.TreeviewSplitterDistanceElse >= TreeViewSplitter.Panel1MinSize And
                            MyAPI.MainSettings.TreeviewSplitterDistanceElse <= TreeViewSplitter.Width - TreeViewSplitter.Panel2MinSize) Then
                        TreeViewSplitter.SplitterDistance = MyAPI.MainSettings.TreeviewSplitterDistanceElse
                    End If

            End Select
        End Sub

        ''' <summary>
        ''' LeftTabControl is moved between panels: C2 puts it in RightTabPanel, while C1 and
        ''' C1B/C1M/C1N/C1O put it back in LeftTabPanel. Planner and other codes leave it where the
        ''' last call put it, and only C1 and C2 turn the WBS checkbox off.
        ''' </summary>
        Private Sub AdaptViewSplitter()

            Dim studyphase As String = WhereAmI2(False)
            Select Case studyphase
                Case "C1"
                    ViewSplitter.Panel1Collapsed = False
                    ViewSplitter.Panel2Collapsed = True
                    RightTabPanel.Visible = False
                    ' Adding the control to another panel's Controls moves it out of its current
                    ' parent, so Dock is set again after each move.
                    LeftTabPanel.Controls.Add(LeftTabControl)
                    LeftTabControl.Dock = DockStyle.Fill
                    wbViewWBS.SetCheckBox(False)

                Case "C2"
                    ViewSplitter.Panel1Collapsed = True
                    ViewSplitter.Panel2Collapsed = False
                    RightTabControl.Visible = False
                    TabControlGanttPanel.Visible = False
                    RightTabPanel.Controls.Add(LeftTabControl)
                    LeftTabControl.Dock = DockStyle.Fill
                    RightTabPanel.Visible = True
                    wbViewWBS.SetCheckBox(False)

                Case "C1B", "C1M", "C1N", "C1O"
                    ViewSplitter.Panel1Collapsed = False
                    ViewSplitter.Panel2Collapsed = False
                    ' Only a positive saved distance is applied, with no upper bound check here.
                    If MyAPI.MainSettings.ViewSplitterDistance > 0 Then ViewSplitter.SplitterDistance = MyAPI.MainSettings.ViewSplitterDistance
                    TabControlGanttPanel.Visible = False
                    RightTabControl.Visible = True
                    RightTabControl.Dock = DockStyle.Bottom
                    RightTabPanel.Visible = True
                    LeftTabPanel.Controls.Add(LeftTabControl)
                    LeftTabControl.Dock = DockStyle.Fill
                    wbViewWBS.SetCheckBox(True)

                Case "P1", "PRC", "PR", "PSK", "P2"
                    ViewSplitter.Panel1Collapsed = True
                    ViewSplitter.Panel2Collapsed = False
                    RightTabControl.Visible = False
                    ' The planner codes fill the right panel with the Gantt panel in place of
                    ' RightTabControl.
                    TabControlGanttPanel.Visible = True
                    TabControlGanttPanel.Dock = DockStyle.Fill
                    RightTabPanel.Visible = True
                    wbViewWBS.SetCheckBox(True)

                Case Else
                    ViewSplitter.Panel1Collapsed = True
                    ViewSplitter.Panel2Collapsed = False
                    RightTabPanel.Visible = False
                    wbViewWBS.SetCheckBox(True)

            End Select
        End Sub

        ''' <summary>
        ''' Gives the seven task-editing items and their matching items with suffix 1 the same
        ''' enabled state, so both context menus stay in step.
        ''' </summary>
        Private Sub EnableTasksInContextMenus(QEnabled As Boolean)
            CutATaskOrABranchToolStripMenuItem.Enabled = QEnabled
            CopyATaskOrABranchToolStripMenuItem.Enabled = QEnabled
            PasteATaskOrABranchToolStripMenuItem.Enabled = QEnabled
            NewTaskToolStripMenuItem.Enabled = QEnabled
            NewSubTaskToolStripMenuItem.Enabled = QEnabled
            RemoveTaskOrBranchToolStripMenuItem.Enabled = QEnabled
            RenumberAllTasksToolStripMenuItem.Enabled = QEnabled

            CutATaskOrABranchToolStripMenuItem1.Enabled = QEnabled
            CopyATaskOrABranchToolStripMenuItem1.Enabled = QEnabled
            PasteATaskOrABranchToolStripMenuItem1.Enabled = QEnabled
            NewTaskToolStripMenuItem1.Enabled = QEnabled
            NewSubTaskToolStripMenuItem1.Enabled = QEnabled
            RemoveTaskOrBranchToolStripMenuItem1.Enabled = QEnabled
            RenumberAllTasksToolStripMenuItem1.Enabled = QEnabled
        End Sub

        Private Sub AdaptContextMenuOfTree()

            ' Each jump item is enabled only when Tabs has the key of its view; the codes below
            ' then disable the item for the current view, with C1/C2 under key "C" and all planner
            ' codes under key "P".
            BoQF4ToolStripMenuItem3.Enabled = Tabs.ContainsKey("B")
            DetailedViewToolStripMenuItem3.Enabled = Tabs.ContainsKey("M")
            NomenclaturesToolStripMenuItem3.Enabled = Tabs.ContainsKey("N")
            OverheadSheetToolStripMenuItem3.Enabled = Tabs.ContainsKey("O")
            CondensedToolStripMenuItem3.Enabled = Tabs.ContainsKey("A")
            WBSToolStripMenuItem3.Enabled = Tabs.ContainsKey("C")
            GanttToolStripMenuItem3.Enabled = Tabs.ContainsKey("P")
            ' Starts disabled on every call, and only the N case below turns it back on.
            TaskSelectionForNomenclatureMenuItem.Enabled = False 'is set to True in the nomenclatures view

            Select Case WhereAmI(True, False)
                Case "A"
                    CondensedToolStripMenuItem3.Enabled = False
                Case "B"
                    BoQF4ToolStripMenuItem3.Enabled = False
                Case "C1", "C2"
                    WBSToolStripMenuItem3.Enabled = False
                Case "M"
                    DetailedViewToolStripMenuItem3.Enabled = False
                Case "N"
                    NomenclaturesToolStripMenuItem3.Enabled = False
                    TaskSelectionForNomenclatureMenuItem.Enabled = True
                Case "O"
                    OverheadSheetToolStripMenuItem3.Enabled = False
                Case "P1", "PRC", "PR", "PSK", "P2"
                    GanttToolStripMenuItem3.Enabled = False
            End Select

            ' AdaptTreeView runs after the menu states are set, whichever view is current.
            AdaptTreeView()

        End Sub

    End Class

End Namespace
