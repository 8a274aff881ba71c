' Routes context-menu, menu and keyboard commands on the estimate form to the spreadsheet view or
' helper object that matches the current tab. Each handler first asks WhereAmI for a tab code and
' acts only for the codes it knows, so a command issued from another tab does nothing. The
' view-switching routines either select a page of TabControl1 through the Tabs index or, when the
' code is "C1" or "C2", load a view into the right-hand pane. Those pane loads record the chosen
' view in CurrentViewInBoQ and MyAPI.MainSettings.Secondview. The key overrides work together
' through KeysDecimal so the numeric keypad decimal key types a comma when the decimal separator
' is a comma.
Imports Elegant.Ui

Imports SpreadsheetGear
Imports QDAPI
Imports MelneRia
Imports AlroNia

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits Form

    Implements IMacrosFrmEstimate
    Implements IEstimateOptions
    Implements QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Opens the Gantt window only when none is held in frmGantt, and only if UserPath is empty or
    ''' Transparency is off; otherwise the click does nothing.
    ''' </summary>
    Private Sub GanttTaskToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles GanttTaskToolStripMenuItem.Click
        If frmGantt Is Nothing Then
            If MatchingEstimate.UserPath = "" OrElse MatchingEstimate.Transparency = False Then
                frmGantt = New frmGantt(Me)
                ' Show(Me) makes the form the owner, so the Gantt window stays above it and closes
                ' with it.
                frmGantt.Show(Me)
            End If
        End If
    End Sub

    Private Sub RemoveAllDerogationsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RemoveAllDerogationsToolStripMenuItem.Click
        Dim CurrentTab As String = WhereAmI(False, False)
        ' Derogations are removed only when WhereAmI reports "B"; from any other tab the click
        ' does nothing.
        If CurrentTab = "B" Then
            clBoq.RemoveAllDerogations()

        End If
    End Sub

    Private Sub ContextMenuOverheadCut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ContextMenuOverheadCut.Click
        Dim CurrentTab As String = WhereAmI(False, False)
        ' Each overhead context-menu command below checks for tab code "O" first, so clOverhead is
        ' never driven while another view is active.
        If CurrentTab = "O" Then
            clOverhead.Cut()

        End If
    End Sub
    Private Sub ContextMenuOverheadCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ContextMenuOverheadCopy.Click
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "O" Then
            clOverhead.Copy()

        End If
    End Sub
    Private Sub ContextMenuOverheadPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ContextMenuOverheadPaste.Click
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "O" Then
            ' Pastes everything (PasteType.All) with no arithmetic combination with the existing
            ' cells (PasteOperation.None).
            clOverhead.Paste(SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)
        End If
    End Sub
    Private Sub ContextMenuOverheadPasteSpecial_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ContextMenuOverheadPasteSpecial.Click
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "O" Then
            clOverhead.PasteSpecial()
        End If
    End Sub
    Private Sub ContextMenuOverheadErase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ContextMenuOverheadErase.Click
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "O" Then
            clOverhead.Delete(False)

        End If
    End Sub
    Private Sub ContextMenuOverheadInsertRows_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "O" Then
            ' Row and column insertion and removal go through clGuiConnector rather than
            ' clOverhead directly.
            clOverhead.clGuiConnector.InsertRows()

        End If
    End Sub
    Private Sub ContextMenuOverheadRemoveRows_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "O" Then
            clOverhead.clGuiConnector.DeleteRows()

        End If
    End Sub
    Private Sub ContextMenuOverheadInsertColumns_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "O" Then
            clOverhead.clGuiConnector.InsertColumns()

        End If
    End Sub
    Private Sub ContextMenuOverheadRemoveColumns_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "O" Then
            clOverhead.clGuiConnector.DeleteColumns()

        End If
    End Sub

    Private Sub SearchToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SearchToolStripMenuItem1.Click
        ' Opens the search window in find mode; Search(True) is the replace variant.
        Search(False)
    End Sub

    ''' <summary>
    ''' Callback handed to the search window for the "B" tab so a replacement goes through
    ''' EndEditBOQ and its undo handling instead of writing the cell blindly.
    ''' </summary>
    Private Sub SetExpandedWbsCellWithUndo(row As Integer, column As Integer, newValue As String, useUndo As Boolean)
        Dim Recursive As Boolean = False
        ' BeginUpdate/EndUpdate brackets the edit so the view repaints once, and the Finally
        ' restores updating even if EndEditBOQ throws.
        wbViewBoQ.BeginUpdate()
        Try
            ' useUndo is inverted here because that argument of EndEditBOQ has the opposite sense.
            clBoq.EndEditBOQ(row, column, newValue, Recursive, Not useUndo, "", Nothing, False, False)
            ' The formula is written to worksheet index 1 only when Recursive is still False after
            ' EndEditBOQ returns.
            If Not Recursive Then
                wbViewBoQ.ActiveWorkbook.Worksheets(1).Cells(row, column).Formula = newValue
            End If
        Finally
            wbViewBoQ.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Same as the expanded variant but writes to worksheet index 0; it is the callback used for
    ''' the "A" tab.
    ''' </summary>
    Private Sub SetCondensedWbsCellWithUndo(row As Integer, column As Integer, newValue As String, useUndo As Boolean)
        Dim Recursive As Boolean = False
        wbViewBoQ.BeginUpdate()
        Try
            clBoq.EndEditBOQ(row, column, newValue, Recursive, Not useUndo, "", Nothing, False, False)
            If Not Recursive Then
                wbViewBoQ.ActiveWorkbook.Worksheets(0).Cells(row, column).Formula = newValue
            End If
        Finally
            wbViewBoQ.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Opens at most one search window per kind: MinutesSearch for "M", GeneralSearch for the sheet
    ''' tabs, and delegates to clPlanner for the planner codes. A second call while a window is held
    ''' does nothing.
    ''' </summary>
    Friend Sub Search(Replace As Boolean)
        Select Case WhereAmI(False, False)
            Case "M"
                If MinutesSearch Is Nothing Then
                    MinutesSearch = New frmSearch(Me, Replace, Nothing)
                    MinutesSearch.Show(Me)
                End If
            ' Every code in this Case has a matching branch below, so GeneralSearch is always
            ' assigned before Show is called.
            Case "A", "B", "N", "P2", "C2", "R"
                If GeneralSearch Is Nothing Then
                    Dim CurrentTab As String = WhereAmI(False, False)
                    If CurrentTab = "B" Then
                        ' Only "B" and "A" pass a cell-writing callback; the other tabs pass
                        ' Nothing, so their replacements get no EndEditBOQ routing.
                        GeneralSearch = New MelneRia.FrmSearch(wbViewBoQ, Replace, MyAPI, ApplicationCommands.Replace.Enabled, Nothing, clUndo, AddressOf SetExpandedWbsCellWithUndo, WhereAmI(False, False))
                    ElseIf CurrentTab = "A" Then
                        GeneralSearch = New MelneRia.FrmSearch(wbViewBoQ, Replace, MyAPI, ApplicationCommands.Replace.Enabled, Nothing, clUndo, AddressOf SetCondensedWbsCellWithUndo, WhereAmI(False, False))

                    ElseIf CurrentTab = "N" Then
                        GeneralSearch = New MelneRia.FrmSearch(wbViewNomen, Replace, MyAPI, ApplicationCommands.Replace.Enabled, Nothing, clUndo, Nothing, WhereAmI(False, False))
                    ElseIf CurrentTab = "P2" Then
                        GeneralSearch = New MelneRia.FrmSearch(wbViewGantt, Replace, MyAPI, ApplicationCommands.Replace.Enabled, Nothing, clUndo, Nothing, WhereAmI(False, False))
                    ElseIf CurrentTab = "C2" Then
                        GeneralSearch = New MelneRia.FrmSearch(wbViewWBSMinutes, Replace, MyAPI, ApplicationCommands.Replace.Enabled, Nothing, clUndo, Nothing, WhereAmI(False, False))
                    ElseIf CurrentTab = "R" Then
                        GeneralSearch = New MelneRia.FrmSearch(wbViewReports, Replace, MyAPI, ApplicationCommands.Replace.Enabled, Nothing, clUndo, Nothing, WhereAmI(False, False))
                    End If
                    GeneralSearch.Show(Me)
                End If
            Case "P1", "PRC", "PR", "PSK"
                clPlanner.Search()
        End Select
    End Sub

    Private Sub TaskSelectionForNomenclatureMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TaskSelectionForNomenclatureMenuItem.Click
        ' GetSelectedTask must run first: it fills SelectedText as a side effect, and
        ' GetSelectedText only returns that field.
        SelectedTask = GetSelectedTask()
        SelectedText = GetSelectedText()
        If Not MainForm Is Nothing Then
            MainForm.FillNomenTask(SelectedText)
        End If
        ' MainForm is updated from every tab, but clNomen is told of the change only when the "N"
        ' tab is active.
        Select Case WhereAmI(False, False)
            Case "N"
                clNomen.TaskChanged(SelectedTask, SelectedText)
        End Select
    End Sub

    Private Function GetSelectedTask() As String
        ' The task key is the first 24 characters of the selected node's Tag; a shorter Tag or no
        ' selected node throws here.
        SelectedTask = TreeView1.SelectedNode.Tag.ToString.Substring(0, 24)
        ' "001" padded with zeros to 24 characters, i.e. "001000000000000000000000", marks the
        ' whole estimate, so it gets the resource text rather than the node tooltip.
        If SelectedTask = "001".PadRight(24, "0"c) Then
            SelectedText = My.Resources.Resources.FullEstimate
        Else
            SelectedText = TreeView1.SelectedNode.ToolTipText
        End If
        Return SelectedTask
    End Function

    Private Function GetSelectedText() As String
        Return SelectedText
    End Function

    Private Sub ExpandAllBranchesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExpandAllBranchesToolStripMenuItem.Click, ExpandAllBranchesToolStripMenuItem1.Click
        ' Tree and sheet outline are expanded together so both show the same structure.
        TreeView1.ExpandAll()
        wbViewBoQ.BeginUpdate()
        ' Protection is lifted around the outline change and restored afterwards.
        UnprotectBOQ()
        ' ShowLevels(10, 0) opens row outline levels up to 10 and leaves column outline levels
        ' untouched.
        wbViewBoQ.ActiveWorkbook.Worksheets(0).Outline.ShowLevels(10, 0)
        wbViewBoQ.EndUpdate()
        ProtectBOQ()
    End Sub

    Private Sub CollapseAllBranchesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CollapseAllBranchesToolStripMenuItem.Click, CollapseAllBranchesToolStripMenuItem1.Click
        TreeView1.CollapseAll()
        wbViewBoQ.BeginUpdate()
        UnprotectBOQ()
        ' ShowLevels(1, 0) collapses rows to the top outline level only.
        wbViewBoQ.ActiveWorkbook.Worksheets(0).Outline.ShowLevels(1, 0)
        wbViewBoQ.EndUpdate()
        ProtectBOQ()
    End Sub

    Private Sub BoQF4ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BoQF4ToolStripMenuItem.Click, BoQF4ToolStripMenuItem2.Click, BoQF4ToolStripMenuItem3.Click, BoQF4ToolStripMenuItem4.Click, BoQF4ToolStripMenuItem6.Click, BoQToolStripMenuItem.Click, ExpandedBoQToolStripMenuItem.Click
        ' This handler uses WhereAmI(False, False) while SwitchToBoQ calls WhereAmI(True, False),
        ' so the two checks of the tab code can give different results.
        Dim CurrentTab As String = WhereAmI(False, False)
        ' From "C1" or "C2" the main "B" tab is selected directly instead of loading the view into
        ' the right-hand pane.
        If CurrentTab = "C1" OrElse CurrentTab = "C2" Then
            If Tabs.ContainsKey("B") Then
                ' Tabs maps a tab code to its page index in TabControl1; a code with no entry
                ' leaves the selection unchanged.
                TabControl1.SelectedIndex = Tabs("B")
            End If
        Else
            SwitchToBoQ(False)
        End If
    End Sub

    Private Sub DetailedViewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DetailedViewToolStripMenuItem.Click, DetailedViewToolStripMenuItem2.Click, DetailedViewToolStripMenuItem3.Click, DetailedViewToolStripMenuItem6.Click, MinutesToolStripMenuItem.Click, MinutesToolStripMenuItem1.Click, MinutesToolStripMenuItem2.Click
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "C1" OrElse CurrentTab = "C2" Then
            If Tabs.ContainsKey("M") Then
                TabControl1.SelectedIndex = Tabs("M")
            End If
        Else
            ' Plain minutes view: neither the database ("D") nor the overhead-minutes ("H") page
            ' is requested.
            SwitchToMinutes(False, False)
        End If
    End Sub

    Private Sub NomenclaturesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NomenclaturesToolStripMenuItem.Click, NomenclaturesToolStripMenuItem2.Click, NomenclaturesToolStripMenuItem3.Click, NomenclaturesToolStripMenuItem4.Click, NomenclaturesToolStripMenuItem5.Click, NomenclaturesToolStripMenuItem6.Click, NomenclaturesToolStripMenuItem7.Click
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "C1" OrElse CurrentTab = "C2" Then
            If Tabs.ContainsKey("N") Then
                TabControl1.SelectedIndex = Tabs("N")
            End If
        Else
            SwitchToNomenclatures()
        End If
    End Sub

    Private Sub OverheadSheetToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OverheadSheetToolStripMenuItem.Click, OverheadSheetToolStripMenuItem2.Click, OverheadSheetToolStripMenuItem3.Click, OverheadSheetToolStripMenuItem4.Click, OverheadSheetToolStripMenuItem6.Click, OverheadToolStripMenuItem.Click, OverheadToolStripMenuItem1.Click
        Dim CurrentTab As String = WhereAmI(False, False)
        If CurrentTab = "C1" OrElse CurrentTab = "C2" Then
            If Tabs.ContainsKey("O") Then
                TabControl1.SelectedIndex = Tabs("O")
            End If
        Else
            SwitchToOverhead()
        End If
    End Sub

    Private Sub CondensedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CondensedToolStripMenuItem.Click, CondensedToolStripMenuItem2.Click, CondensedToolStripMenuItem3.Click, CondensedToolStripMenuItem4.Click, CondensedToolStripMenuItem5.Click, CondensedToolStripMenuItem6.Click, CondensedToolStripMenuItem7.Click
        ' The condensed view is always reached through its own main tab; there is no right-pane
        ' variant here.
        If Tabs.ContainsKey("A") Then
            TabControl1.SelectedIndex = Tabs("A")
        End If
    End Sub

    Private Sub WBSToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WBSToolStripMenuItem.Click, WBSToolStripMenuItem2.Click, WBSToolStripMenuItem3.Click, WBSToolStripMenuItem4.Click, WBSToolStripMenuItem5.Click, WBSToolStripMenuItem6.Click, WBSToolStripMenuItem7.Click
        ' In "C2" the click switches the view inside the WBS tab; from anywhere else it selects
        ' the "C" tab.
        Dim CurrentTab As String = WhereAmI(True, False)
        If CurrentTab = "C2" Then
            Try
                ' Holding SwitchViewBusy during SwitchWBSView makes a nested SwitchView call
                ' return at once; the Finally clears it even on error.
                SwitchViewBusy = True
                SwitchWBSView()
            Finally
                SwitchViewBusy = False
            End Try
        Else
            If Tabs.ContainsKey("C") Then
                TabControl1.SelectedIndex = Tabs("C")
            End If
        End If
    End Sub

    Private Sub GanttToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GanttToolStripMenuItem.Click, GanttToolStripMenuItem2.Click, GanttToolStripMenuItem3.Click, GanttToolStripMenuItem4.Click, GanttToolStripMenuItem5.Click, GanttToolStripMenuItem6.Click, GanttToolStripMenuItem7.Click
        Dim CurrentTab As String = WhereAmI(True, False)
        ' In "P2" the planner view inside the tab is switched; otherwise the "P" tab is selected.
        If CurrentTab = "P2" Then
            SwitchPlannerView(TabRightPlanner)
        ElseIf Tabs.ContainsKey("P") Then
            TabControl1.SelectedIndex = Tabs("P")
        End If
    End Sub

    Private Sub ReportToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReportsToolStripMenuItem.Click, ReportsToolStripMenuItem1.Click, ReportsToolStripMenuItem2.Click, ReportsToolStripMenuItem3.Click, ReportsToolStripMenuItem4.Click, ReportsToolStripMenuItem5.Click, ReportsToolStripMenuItem6.Click
        If Tabs.ContainsKey("R") Then
            TabControl1.SelectedIndex = Tabs("R")
        End If
    End Sub

    Private Sub GroupRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GroupRowsToolStripMenuItem.Click
        ' Grouping applies only to "M"; ComputeAllIfNeeded follows because changing the grouping
        ' can change the totals.
        Select Case WhereAmI(False, False)
            Case "M"
                clMinutes.GroupRows()
                ComputeAllIfNeeded()
        End Select
    End Sub

    Private Sub UngroupRowsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UngroupRowsToolStripMenuItem.Click
        Select Case WhereAmI(False, False)
            Case "M"
                clMinutes.UngroupRows()
                ComputeAllIfNeeded()
        End Select
    End Sub
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' When the decimal separator is a comma, a keypad decimal press is re-raised as Oemcomma.
        ' KeysDecimal records this so OnKeyUp and OnKeyPress translate the same keystroke.
        If e.KeyCode = Keys.Decimal And
                CStr(QDAPI.Common.DecimalSeparator) = "," Then
            Dim custom_event = New KeyEventArgs(Keys.Oemcomma)
            Me.KeysDecimal = True
            MyBase.OnKeyDown(custom_event)
        Else
            ' Clearing the flag on every other key keeps a later '.' typed on the main keyboard
            ' from being turned into a comma.
            Me.KeysDecimal = False
            MyBase.OnKeyDown(e)
        End If
    End Sub
    Protected Overrides Sub OnKeyUp(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Relies on OnKeyDown having set KeysDecimal for this same press, so key-up matches the
        ' translated key-down.
        If e.KeyCode = Keys.Decimal And Me.KeysDecimal Then
            Dim custom_event = New KeyEventArgs(Keys.Oemcomma)
            MyBase.OnKeyUp(custom_event)
        Else
            MyBase.OnKeyUp(e)
        End If
    End Sub
    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        ' Example: with separator "," the keypad key sets KeysDecimal in OnKeyDown, its '.'
        ' character arrives here and is replaced by ','.
        If e.KeyChar = "." And Me.KeysDecimal Then
            e.KeyChar = ","c
        End If
        MyBase.OnKeyPress(e)
    End Sub
    ''' <summary>
    ''' Inside "C1"/"C2" the BoQ sheet is loaded into the right-hand pane; elsewhere the "A" or "B"
    ''' main tab is selected. ToCondensed matters only in that second case.
    ''' </summary>
    Friend Sub SwitchToBoQ(Optional ToCondensed As Boolean = False)
        Dim CurrentTab As String = WhereAmI(True, False)
        If CurrentTab = "C1" OrElse CurrentTab = "C2" Then
            ' Nothing happens when the pane has no WBS page.
            If Me.RightTabControl.TabPages.Contains(Me.TabRightWBS) Then
                If CurrentViewInBoQ Is wbViewOverhead Then
                    ' An overhead view currently shown in the pane is closed before it is
                    ' replaced.
                    clOverhead.CloseView(True)
                End If
                EditEnabled = False
                CurrentViewInBoQ = wbViewBoQ
                ' The view name is persisted so the same second view can be restored later.
                MyAPI.MainSettings.Secondview = CurrentViewInBoQ.Name
                AdaptControlsToSelectedTab()
                Me.wbViewBoQ.SelectAndBringToFront()
                ' Sheet tab 1 is forced active before clBoq is told the active tab changed, so
                ' clBoq reacts to that sheet.
                Me.wbViewBoQ.ActiveTabIndex = 1
                clBoq.ActiveTabChanged()
                Me.RightTabControl.SelectedTab = TabRightWBS
            End If
        Else
            If ToCondensed Then
                If Tabs.ContainsKey("A") Then
                    TabControl1.SelectedIndex = Tabs("A")
                End If
            Else
                If Tabs.ContainsKey("B") Then
                    TabControl1.SelectedIndex = Tabs("B")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the minutes view into the right pane for "C1"/"C2"; otherwise it selects "D", "H" or
    ''' "M" in that priority. If DatabaseView is set but "D" is absent, the "H" and "M" checks still
    ''' run.
    ''' </summary>
    Friend Sub SwitchToMinutes(Optional DatabaseView As Boolean = False, Optional OverheadMinuteView As Boolean = False)
        Dim CurrentTab As String = WhereAmI(True, False)
        If CurrentTab = "C1" OrElse CurrentTab = "C2" Then
            If Me.RightTabControl.TabPages.Contains(Me.TabRightMinutes) Then
                If CurrentViewInBoQ Is wbViewOverhead Then
                    clOverhead.CloseView(True)
                End If
                EditEnabled = False
                AdaptViewSplitter()
                AdaptTreeviewSplitter()
                clMinutes.Initialize(False)
                wbViewMinutes.SelectAndBringToFront()
                ' When taskindex equals this 24-character value, the environment is replaced by a
                ' clone of CurrentEnvironmentMinutes, or a fresh one if none is saved. The stack
                ' is then reset to hold just that entry.
                If CurrentEnvironment.taskindex = "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                    If CurrentEnvironmentMinutes Is Nothing Then
                        CurrentEnvironment = New MyEnvironment
                    Else
                        CurrentEnvironment = CurrentEnvironmentMinutes.Clone
                    End If
                    EnvironmentStack.Clear()
                    EnvironmentStack.Push(CurrentEnvironment)
                End If
                ' A task index that is not 24 characters long falls back to the whole-estimate key
                ' "001" padded to 24.
                If CurrentEnvironment.taskindex.Length = 24 Then
                    clMinutes.OpenView(CurrentEnvironment.taskindex, True)
                Else
                    clMinutes.OpenView("001".PadRight(24, "0"c), True)
                End If
                CurrentViewInBoQ = wbViewMinutes
                MyAPI.MainSettings.Secondview = CurrentViewInBoQ.Name
                ' Clearing HatInSecondView records that the pane holds minutes, not the hat view
                ' set by SwitchToHat.
                MyAPI.MainSettings.HatInSecondView = False
                AdaptControlsToSelectedTab()
                Me.RightTabControl.SelectedTab = TabRightMinutes
            End If
        Else
            If DatabaseView AndAlso Tabs.ContainsKey("D") Then
                TabControl1.SelectedIndex = Tabs("D")
            ElseIf OverheadMinuteView AndAlso Tabs.ContainsKey("H") Then
                TabControl1.SelectedIndex = Tabs("H")
            ElseIf Tabs.ContainsKey("M") Then
                TabControl1.SelectedIndex = Tabs("M")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors SwitchToMinutes but opens the hat view of clMinutes in the same wbViewMinutes sheet,
    ''' using the TabRightHat page.
    ''' </summary>
    Friend Sub SwitchToHat(Optional DatabaseView As Boolean = False, Optional OverheadMinuteView As Boolean = False)
        Dim CurrentTab As String = WhereAmI(True, False)
        If CurrentTab = "C1" OrElse CurrentTab = "C2" Then
            If Me.RightTabControl.TabPages.Contains(Me.TabRightHat) Then
                If CurrentViewInBoQ Is wbViewOverhead Then
                    clOverhead.CloseView(True)
                End If
                EditEnabled = False
                AdaptViewSplitter()
                AdaptTreeviewSplitter()
                clMinutes.Initialize(False)
                wbViewMinutes.SelectAndBringToFront()
                ' Here the environment is replaced when taskindex differs from the 24-character
                ' value, using CurrentEnvironmentHat or a fresh MyEnvironment.
                If CurrentEnvironment.taskindex <> "ZZZZZZZZZZZZZZZZZZZZZZZZ" Then
                    If CurrentEnvironmentHat Is Nothing Then
                        CurrentEnvironment = New MyEnvironment
                    Else
                        CurrentEnvironment = CurrentEnvironmentHat.Clone
                    End If
                    EnvironmentStack.Clear()
                    EnvironmentStack.Push(CurrentEnvironment)
                End If
                clMinutes.OpenView(Global.Quick_Devis.NET.clMinutes.ViewType.Hat, "", False, False)
                CurrentViewInBoQ = wbViewMinutes
                MyAPI.MainSettings.Secondview = CurrentViewInBoQ.Name
                ' Marks that the second view shows the hat so later restores pick the right
                ' variant.
                MyAPI.MainSettings.HatInSecondView = True
                AdaptControlsToSelectedTab()
                Me.RightTabControl.SelectedTab = TabRightHat
            End If
        Else
            If DatabaseView AndAlso Tabs.ContainsKey("D") Then
                TabControl1.SelectedIndex = Tabs("D")
            ElseIf OverheadMinuteView AndAlso Tabs.ContainsKey("H") Then
                TabControl1.SelectedIndex = Tabs("H")
            ElseIf Tabs.ContainsKey("M") Then
                TabControl1.SelectedIndex = Tabs("M")
            End If
        End If
    End Sub
    Friend Sub SwitchToNomenclatures()
        Dim CurrentTab As String = WhereAmI(True, False)
        If CurrentTab = "C1" OrElse CurrentTab = "C2" Then
            If Me.RightTabControl.TabPages.Contains(Me.TabRightNomen) Then
                If CurrentViewInBoQ Is wbViewOverhead Then
                    clOverhead.CloseView(True)
                End If
                EditEnabled = False
                ' Initialize runs before Openview, and NomenclaturesTask decides which task's
                ' nomenclature is shown.
                clNomen.Initialize(False)
                clNomen.Openview(NomenclaturesTask, False)
                CurrentViewInBoQ = wbViewNomen
                MyAPI.MainSettings.Secondview = CurrentViewInBoQ.Name
                AdaptControlsToSelectedTab()
                Me.wbViewNomen.SelectAndBringToFront()
                Me.RightTabControl.SelectedTab = TabRightNomen
            End If
        Else
            If Tabs.ContainsKey("N") Then
                TabControl1.SelectedIndex = Tabs("N")
            End If
        End If
    End Sub
    Friend Sub SwitchToOverhead()
        Dim CurrentTab As String = WhereAmI(True, False)
        If CurrentTab = "C1" OrElse CurrentTab = "C2" Then
            ' No CloseView call here: the overhead view is the one being opened.
            If Me.RightTabControl.TabPages.Contains(Me.TabRightOverhead) Then
                EditEnabled = False
                clOverhead.Initialize(False)
                ' ActiveTabChanged follows Initialize so clOverhead sets itself up for the sheet
                ' now shown.
                clOverhead.ActiveTabChanged()

                CurrentViewInBoQ = wbViewOverhead
                MyAPI.MainSettings.Secondview = CurrentViewInBoQ.Name
                AdaptControlsToSelectedTab()
                Me.wbViewOverhead.SelectAndBringToFront()
                Me.RightTabControl.SelectedTab = TabRightOverhead
            End If
        Else
            If Tabs.ContainsKey("O") Then
                TabControl1.SelectedIndex = Tabs("O")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Public entry for macros; returns at once while a switch is already running, so re-entrant
    ''' calls are dropped.
    ''' </summary>
    Public Sub SwitchView() Implements QDAPI.IMacrosFrmEstimate.SwitchView
        If SwitchViewBusy Then
            Return
        End If
        Try
            SwitchViewBusy = True
            ' The Finally clears the busy flag even if clWBS.SwitchView throws, so later switches
            ' are not blocked.
            clWBS.SwitchView()
        Finally
            SwitchViewBusy = False
        End Try
    End Sub

End Class
End Namespace
