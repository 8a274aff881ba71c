' Rebuilds the estimate's tree view from the BoQ table in SQLite, copies indented labels into the
' first worksheet of the SpreadsheetGear view, sets the captions of tabs, menus and Gantt columns
' from resource strings, and prepares the form when it loads. ReBuildTheTreeViewOnly reads the
' rows in screen order and hangs each row under the last node seen one level higher. It chooses
' icons from flag columns of the worksheet and warns the user when the stored positions are not a
' sequence without gaps. While it runs, TreeviewActionsBusy is raised, and the workbook
' calculation settings are changed and then restored in Finally blocks. FormLoad calls Localize
' first, then sets up panes, tab colors and the menus that depend on the build version. It
' restores the tree's collapse state and the last task, and sets Loaded only at the end.
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits Form
    Implements MelneRia.IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

    ''' <summary>
    ''' Rebuilds Treeview from the BoQ rows of the current progress statement. When
    ''' FillWorkBookTasksNum is True, it also writes each row's indented label into column 0 of the
    ''' first worksheet. A caller can pass CollapsedTaskIndices captured before it changed the tree.
    ''' When the argument is omitted, the collapse state is read from Treeview before the nodes are
    ''' cleared, so the user's collapsed branches come back after the rebuild.
    ''' </summary>
    Friend Sub ReBuildTheTreeViewOnly(FillWorkBookTasksNum As Boolean, Treeview As TreeView, ShowDescription As Boolean, Optional CollapsedTaskIndices As List(Of String) = Nothing)
        Dim Datareader As SQLiteDataReader = Nothing
        Dim level, i As Integer
        ' NodeListe holds the node added most recently at each depth from 0 to 8, and a row at
        ' level n is attached to NodeListe(n - 1). Rows must therefore arrive with each parent
        ' before its children, and GetLevel must return 1 to 8 for every row after the first.
        ' Otherwise the loop below throws on the index or on a missing parent.
        Dim NodeListe(8) As TreeNode

        If CollapsedTaskIndices Is Nothing Then CollapsedTaskIndices = GetCollapsedTaskIndices(Treeview)

        ' BeginUpdate holds back repainting until EndUpdate in the outer Finally, which runs even
        ' after an error, so the control is not left frozen.
        Treeview.BeginUpdate()

        ' TreeviewActionsBusy stays True for the whole rebuild and is cleared in the outer Finally
        ' on every path.
        TreeviewActionsBusy = True

        Try
            Treeview.Nodes.Clear()

            ' Only rows with a BOQPosOnScreen of zero or more are loaded. Sorting by position,
            ' then by hex index, gives the parent-before-child order that NodeListe depends on.
            Datareader = MatchingEstimate.GetReader("SELECT `BOQHexIndex`, `BOQPosOnScreen`, `BOQLabel` FROM `BoQ` WHERE ProgressStatementItBelongs = " & MatchingEstimate.ProgressStatement & " AND BOQPosOnScreen >= 0 ORDER BY `BOQPosOnScreen`, `BOQHexIndex`")
            ' This first Read moves to the root row, which is handled apart from the loop. If the
            ' result is empty, the GetString calls below throw; the Catch that follows the loop
            ' takes this, sets needToRecalculate and so shows the anomaly message.
            Datareader.Read()

            clBoq.CountRecordsInBOQ("WHERE BOQPosOnScreen >= 0")

            Dim recIndex As Integer = 0
            Dim BoQPos As Integer = 0
            Dim ReadFirst As String = ""
            ' NewBoQPos counts the rows read so far, and each row's stored position is compared
            ' with it, so positions must run 1, 2, 3 with no gaps. Example: positions 1, 2, 4 meet
            ' counts 1, 2, 3, and the third row sets needToRecalculate.
            Dim NewBoQPos As Integer = 0
            Dim FirstLine As String = ""
            Dim ToolTips As String = ""
            Dim needToRecalculate As Boolean = False
            Dim PosOnScreen As IValues = Nothing

            Dim backGroundCalc = False

            ' PosOnScreen reads and writes cells of the first worksheet by zero-based row and
            ' column. The sheet row for a BoQ row is BoQPos + 1.
            PosOnScreen = CType(wbViewBoQ.ActiveWorkbook.Worksheets(0), IValues)
            'reset All Calculation UI to avoid returning values when we call reset calculation is called
            If FillWorkBookTasksNum Then
                ' Background calculation is switched off while labels are written. The Finally
                ' below restores it under the same FillWorkBookTasksNum test, so it is only put
                ' back when it was changed.
                backGroundCalc = wbViewBoQ.BackgroundCalculation
                wbViewBoQ.BackgroundCalculation = False
            End If

            Try
                With Treeview
                    ' The description column is looked up once and reused for every row's call to
                    ' GetDescriptionForTree.
                    Dim BoQLabelColumNumber As Integer = clBoq.GetColWithDescriptionForTree(False)

                    i = 2
                    'hier werden die ersten Level eingelesen
                    'this is where the first level are read
                    ReadFirst = Trim(Datareader.GetString(Datareader.GetOrdinal("BOQHexIndex")))
                    FirstLine = NotNull(Datareader.GetString(Datareader.GetOrdinal("BOQLabel")))
                    BoQPos = Datareader.GetInt32(Datareader.GetOrdinal("BOQPosOnScreen"))
                    ' The node text and tooltip set below come from FirstLine and ToolTips after
                    ' this call, which gets BoQPos + 1 as the sheet row.
                    clBoq.GetDescriptionForTree(True, BoQPos + 1, BoQLabelColumNumber, FirstLine, FirstLine, ToolTips)

                    ' Keys are "K" followed by a five-digit running count, so the root is "K00000"
                    ' and the eighth node is "K00007". The Tag appends the same count to the
                    ' trimmed hex index: hex index "1A" with count 7 gives "1A00007", so tags stay
                    ' distinct even when hex indices repeat.
                    NodeListe(0) = .Nodes.Add("K" & Format(recIndex, "00000"), FirstLine) 'BOQHexIndex
                    NodeListe(0).Tag = ReadFirst & Format(recIndex, "00000")
                    ' Images 2 and 3 are the leaf pair; they are swapped for 0 and 1 if a child is
                    ' later added under this node.
                    NodeListe(0).ImageIndex = 2
                    NodeListe(0).SelectedImageIndex = 3
                    recIndex += 1

                    NewBoQPos += 1
                    If Not BoQPos = NewBoQPos Then
                        needToRecalculate = True
                    End If

                    NodeListe(0).ToolTipText = ToolTips

                    If FillWorkBookTasksNum Then
                        ' Column 222 holds the indent count. " ".PadRight(n * 2) pads to n * 2
                        ' characters but never shortens the single space, so a count of 0 still
                        ' gives one space, 1 gives two spaces and 3 gives six.
                        Dim NumberOfEmpty = CInt(PosOnScreen.Item(BoQPos + 1, 222).Number)
                        ' The root label is written to fixed sheet row 2. This equals BoQPos + 1
                        ' only when the root's position is 1, which is the only value that passes
                        ' the sequence check.
                        PosOnScreen.SetText(2, 0, " ".PadRight(NumberOfEmpty * 2) & NotNull(Datareader.GetString(Datareader.GetOrdinal("BOQLabel"))))
                    End If

                    i = i + 1
                    ' isHeadingOrAvance starts at 0 and is set to 1 by the first row with a
                    ' positive value in column 224, and it is never reset. That first row
                    ' therefore leaves its parent's icon unchanged, while every later row with a
                    ' positive column 224 switches its parent to images 6 and 7.
                    Dim isHeadingOrAvance = 0

                    ' The ordinal of the label column is fetched once, outside the loop, and
                    ' reused for each sheet write.
                    Dim BoQLabelOrdinal = Datareader.GetOrdinal("BOQLabel")
                    ' Calculation is forced to Automatic while the rows are processed. The saved
                    ' mode is restored in the Finally, even when a row throws.
                    Dim OldCalculation As SpreadsheetGear.Calculation = wbViewBoQ.ActiveWorkbookSet.Calculation
                    wbViewBoQ.ActiveWorkbookSet.Calculation = Calculation.Automatic
                    Try
                        While Datareader.Read
                            ' Column 0 of the query is BOQHexIndex, so each row's depth comes from
                            ' its untrimmed hex index string.
                            level = GetLevel(Datareader.GetString(0))

                            'level always > 0 since first level already done
                            ReadFirst = Trim(Datareader.GetString(Datareader.GetOrdinal("BOQHexIndex")))
                            FirstLine = NotNull(Datareader.GetString(Datareader.GetOrdinal("BOQLabel")))
                            BoQPos = Datareader.GetInt32(Datareader.GetOrdinal("BOQPosOnScreen"))
                            ' ToolTips is cleared so that a row cannot inherit the tooltip of the
                            ' row before it.
                            ToolTips = ""
                            clBoq.GetDescriptionForTree(True, BoQPos + 1, BoQLabelColumNumber, FirstLine, FirstLine, ToolTips)

                            ' Adding a child turns its parent into a branch: the parent gets
                            ' images 0 and 1, and the new node gets the leaf pair 2 and 3 until it
                            ' receives a child of its own.
                            NodeListe(level) = NodeListe(level - 1).Nodes.Add("K" & Format(recIndex, "00000"), FirstLine) 'BOQHexIndex
                            NodeListe(level).Tag = ReadFirst & Format(recIndex, "00000")
                            NodeListe(level - 1).ImageIndex = 0
                            NodeListe(level - 1).SelectedImageIndex = 1
                            NodeListe(level).ImageIndex = 2
                            NodeListe(level).SelectedImageIndex = 3
                            recIndex += 1

                            NewBoQPos += 1
                            If Not BoQPos = NewBoQPos Then
                                needToRecalculate = True
                            End If

                            NodeListe(level).ToolTipText = ToolTips

                            If FillWorkBookTasksNum Then
                                ' The same indent rule as for the root applies, but the label goes
                                ' to the row's own sheet row, BoQPos + 1.
                                Dim NumberOfEmpty = CInt(PosOnScreen.Item(BoQPos + 1, 222).Number)
                                PosOnScreen.SetText(BoQPos + 1, 0, " ".PadRight(NumberOfEmpty * 2) & NotNull(Datareader.GetString(BoQLabelOrdinal)))
                            End If

                            i = i + 1
                            ' Columns 224, 223 and 229 are tested in a fixed order of priority,
                            ' and the first match wins. The order is: all three; then 224 with
                            ' 229; 224 with 223; 223 with 229; and then each column alone.
                            ' Example: 224 = 1, 223 = 0 and 229 = 2 picks images 20 and 21. A row
                            ' where none is positive keeps the leaf images set above. Every branch
                            ' that requires a positive 224 also colors the node green.
                            If Not PosOnScreen Is Nothing AndAlso Not PosOnScreen.Item(BoQPos + 1, 224) Is Nothing Then
                                If PosOnScreen.Item(BoQPos + 1, 224).Number > 0 AndAlso PosOnScreen.Item(BoQPos + 1, 223).Number > 0 AndAlso PosOnScreen.Item(BoQPos + 1, 229).Number > 0 Then
                                    'Gantt et Task et detailled
                                    NodeListe(level).ImageIndex = 22 '(Gantt+Task+Minute: "B&MT.bmp")
                                    NodeListe(level).SelectedImageIndex = 23
                                    NodeListe(level).ForeColor = Color.Green
                                    If isHeadingOrAvance = 1 Then
                                        NodeListe(level).Parent.ImageIndex = 6
                                        NodeListe(level).Parent.SelectedImageIndex = 7
                                    End If
                                    isHeadingOrAvance = 1 'it is an art true
                                ElseIf PosOnScreen.Item(BoQPos + 1, 224).Number > 0 AndAlso PosOnScreen.Item(BoQPos + 1, 229).Number > 0 Then
                                    'Gantt et detailled
                                    NodeListe(level).ImageIndex = 20 '(Gantt+Minute: "M&TC.bmp")
                                    NodeListe(level).SelectedImageIndex = 21
                                    NodeListe(level).ForeColor = Color.Green
                                    If isHeadingOrAvance = 1 Then
                                        NodeListe(level).Parent.ImageIndex = 6
                                        NodeListe(level).Parent.SelectedImageIndex = 7
                                    End If
                                    isHeadingOrAvance = 1 'it is an art true
                                ElseIf PosOnScreen.Item(BoQPos + 1, 224).Number > 0 AndAlso PosOnScreen.Item(BoQPos + 1, 223).Number > 0 Then
                                    'Gantt et TAsk
                                    NodeListe(level).ImageIndex = 18 '(Gantt+Task: "B&MT.bmp")
                                    NodeListe(level).SelectedImageIndex = 19
                                    NodeListe(level).ForeColor = Color.Green
                                    If isHeadingOrAvance = 1 Then
                                        NodeListe(level).Parent.ImageIndex = 6
                                        NodeListe(level).Parent.SelectedImageIndex = 7
                                    End If
                                    isHeadingOrAvance = 1 'it is an art true
                                ElseIf PosOnScreen.Item(BoQPos + 1, 223).Number > 0 AndAlso PosOnScreen.Item(BoQPos + 1, 229).Number > 0 Then
                                    'Task et Minute
                                    NodeListe(level).ImageIndex = 16 '(Task+Minute: "MT.bmp")
                                    NodeListe(level).SelectedImageIndex = 17
                                ElseIf PosOnScreen.Item(BoQPos + 1, 229).Number > 0 Then
                                    'Minute seulement
                                    NodeListe(level).ImageIndex = 14 '("M.bmp")
                                    NodeListe(level).SelectedImageIndex = 15
                                ElseIf PosOnScreen.Item(BoQPos + 1, 223).Number > 0 Then
                                    'Task seulement
                                    NodeListe(level).ImageIndex = 12 ' ("T.bmp")
                                    NodeListe(level).SelectedImageIndex = 13
                                ElseIf PosOnScreen.Item(BoQPos + 1, 224).Number > 0 Then
                                    'Gantt seulement
                                    NodeListe(level).ImageIndex = 8 '("G.bmp")
                                    NodeListe(level).SelectedImageIndex = 9
                                    NodeListe(level).ForeColor = Color.Green
                                    If isHeadingOrAvance = 1 Then
                                        NodeListe(level).Parent.ImageIndex = 6
                                        NodeListe(level).Parent.SelectedImageIndex = 7
                                    End If
                                    isHeadingOrAvance = 1 'it is an art true
                                End If
                            End If
                        End While
                    Catch exp1 As Exception
                        ' An error on any row is reported and ends the loop, leaving a tree that
                        ' holds only the rows built so far; this path does not set
                        ' needToRecalculate.
                        MyError(exp1, True)
                    Finally
                        wbViewBoQ.ActiveWorkbookSet.Calculation = OldCalculation
                    End Try
                End With

                ' The reader is closed here on success. The outer Finally closes it again whenever
                ' the variable is not Nothing.
                Datareader.Close()
                ' With HideSelection set to False, the selected node stays highlighted when the
                ' tree loses focus.
                Treeview.HideSelection = False
            Catch exp As Exception
                ' An error outside the row loop, including an empty result, is treated as a data
                ' anomaly and triggers the repair message below.
                needToRecalculate = True
            Finally
                If FillWorkBookTasksNum Then
                    'reset the old value
                    wbViewBoQ.BackgroundCalculation = backGroundCalc
                End If
            End Try

            ' The warning comes only after the tree has been filled. It is raised by a position
            ' out of sequence or by a failed read before or after the loop.
            If needToRecalculate Then
                MsgBox(My.Resources.Resources.Estimate_Msg_Anomaly & vbCrLf & vbCrLf & My.Resources.Resources.Estimate_Msg_PleaseRepair, MsgBoxStyle.Critical, My.Resources.Resources.General_Error, CType(0, MsgBoxResult))
            End If

        Catch exp3 As Exception
            MyError(exp3, True)
        Finally
            ' Closes the reader on every path, including when the query itself failed.
            If Datareader IsNot Nothing Then Datareader.Close()

            'we restore the collapses tasks by default
            RestoreCollapsedTaskIndices(CollapsedTaskIndices, Treeview)

            ' The busy flag is cleared only after the collapse state has been restored, so that
            ' restoring the state still happens while the tree counts as busy.
            TreeviewActionsBusy = False

            ' EndUpdate comes last, so the new nodes and the restored collapse state are painted
            ' in one pass.
            Treeview.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Sets the captions of tabs, menu items and Gantt columns from the resource strings. When
    ''' WBSFeature is set, the condensed and expanded labels use the WBS wording instead of the BoQ
    ''' wording. Items that open the same view share one resource string.
    ''' </summary>
    Private Sub Localize()
        TabPage1.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ)
        TabPage2.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ)
        TabPage3.Text = My.Resources.Resources.Estimate_Tab_Minutes
        TabPage4.Text = My.Resources.Resources.Estimate_Tab_Nomenclatures
        TabPage5.Text = My.Resources.Resources.Estimate_Tab_OverheadSheet
        TabPage6.Text = My.Resources.Resources.Estimate_Tab_BOQ
        TabPage7.Text = My.Resources.Resources.Estimate_Tab_Planner
        TabPage8.Text = My.Resources.Resources.Estimate_Tab_Reports
        TabPage9.Text = My.Resources.Resources.Estimate_Tab_Database
        TabPage10.Text = My.Resources.Resources.Estimate_Tab_OverHeadMinute

        TabLeftBoQ.Text = My.Resources.Resources.Estimate_Tab_BOQ
        TabLeftMinutes.Text = My.Resources.Resources.Estimate_Tab_Minutes
        TabRightMinutes.Text = My.Resources.Resources.Estimate_Tab_Minutes
        TabRightHat.Text = My.Resources.Resources.Estimate_Tab_OverHeadMinute
        TabRightNomen.Text = My.Resources.Resources.Estimate_Tab_Nomenclatures
        TabRightWBS.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ)
        TabRightOverhead.Text = My.Resources.Resources.Estimate_Tab_OverheadSheet
        TabRightPlannerMinutes.Text = My.Resources.Resources.Estimate_Tab_Minutes

        ' Some items get " (F4)" appended to the translated text, so the shortcut hint survives
        ' any language. Others, such as BoQF4ToolStripMenuItem3, show the plain label.
        BoQF4ToolStripMenuItem.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ) & " (F4)"
        BoQF4ToolStripMenuItem2.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ) & " (F4)"
        BoQF4ToolStripMenuItem3.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ)
        BoQF4ToolStripMenuItem4.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ) & " (F4)"
        BoQToolStripMenuItem.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ)
        ExpandedBoQToolStripMenuItem.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ)
        BoQF4ToolStripMenuItem6.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_ExpandedWBS, My.Resources.Resources.Estimate_Tab_ExpandedBoQ)

        DetailedViewToolStripMenuItem.Text = My.Resources.Resources.Estimate_Tab_Minutes
        DetailedViewToolStripMenuItem2.Text = My.Resources.Resources.Estimate_Tab_Minutes
        DetailedViewToolStripMenuItem3.Text = My.Resources.Resources.Estimate_Tab_Minutes & " (F4)"
        MinutesToolStripMenuItem.Text = My.Resources.Resources.Estimate_Tab_Minutes
        MinutesToolStripMenuItem1.Text = My.Resources.Resources.Estimate_Tab_Minutes
        MinutesToolStripMenuItem2.Text = My.Resources.Resources.Estimate_Tab_Minutes
        DetailedViewToolStripMenuItem6.Text = My.Resources.Resources.Estimate_Tab_Minutes & " (F4)"

        NomenclaturesToolStripMenuItem.Text = My.Resources.Resources.Estimate_Tab_Nomenclatures
        NomenclaturesToolStripMenuItem2.Text = My.Resources.Resources.Estimate_Tab_Nomenclatures
        NomenclaturesToolStripMenuItem3.Text = My.Resources.Resources.Estimate_Tab_Nomenclatures
        NomenclaturesToolStripMenuItem4.Text = My.Resources.Resources.Estimate_Tab_Nomenclatures
        NomenclaturesToolStripMenuItem5.Text = My.Resources.Resources.Estimate_Tab_Nomenclatures
        NomenclaturesToolStripMenuItem6.Text = My.Resources.Resources.Estimate_Tab_Nomenclatures
        NomenclaturesToolStripMenuItem7.Text = My.Resources.Resources.Estimate_Tab_Nomenclatures

        OverheadSheetToolStripMenuItem.Text = My.Resources.Resources.Estimate_Tab_OverheadSheet
        OverheadSheetToolStripMenuItem2.Text = My.Resources.Resources.Estimate_Tab_OverheadSheet
        OverheadSheetToolStripMenuItem3.Text = My.Resources.Resources.Estimate_Tab_OverheadSheet
        OverheadToolStripMenuItem.Text = My.Resources.Resources.Estimate_Tab_OverheadSheet
        OverheadToolStripMenuItem1.Text = My.Resources.Resources.Estimate_Tab_OverheadSheet
        OverheadSheetToolStripMenuItem4.Text = My.Resources.Resources.Estimate_Tab_OverheadSheet
        OverheadSheetToolStripMenuItem6.Text = My.Resources.Resources.Estimate_Tab_OverheadSheet

        CondensedToolStripMenuItem.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ) & " (F4)"
        CondensedToolStripMenuItem2.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ)
        CondensedToolStripMenuItem3.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ)
        CondensedToolStripMenuItem4.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ) & " (F4)"
        CondensedToolStripMenuItem5.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ) & " (F4)"
        CondensedToolStripMenuItem6.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ)
        CondensedToolStripMenuItem7.Text = If(MatchingEstimate.WBSFeature, My.Resources.Resources.Estimate_Tab_CondensedWBS, My.Resources.Resources.Estimate_Tab_CondensedBoQ)

        WBSToolStripMenuItem.Text = My.Resources.Resources.Estimate_Tab_BOQ & " (F4)"
        WBSToolStripMenuItem2.Text = My.Resources.Resources.Estimate_Tab_BOQ
        WBSToolStripMenuItem3.Text = My.Resources.Resources.Estimate_Tab_BOQ
        WBSToolStripMenuItem4.Text = My.Resources.Resources.Estimate_Tab_BOQ & " (F4)"
        WBSToolStripMenuItem5.Text = My.Resources.Resources.Estimate_Tab_BOQ & " (F4)"
        WBSToolStripMenuItem6.Text = My.Resources.Resources.Estimate_Tab_BOQ
        WBSToolStripMenuItem7.Text = My.Resources.Resources.Estimate_Tab_BOQ

        GanttToolStripMenuItem.Text = My.Resources.Resources.Estimate_Tab_Planner
        GanttToolStripMenuItem2.Text = My.Resources.Resources.Estimate_Tab_Planner
        GanttToolStripMenuItem3.Text = My.Resources.Resources.Estimate_Tab_Planner
        GanttToolStripMenuItem4.Text = My.Resources.Resources.Estimate_Tab_Planner
        GanttToolStripMenuItem5.Text = My.Resources.Resources.Estimate_Tab_Planner
        GanttToolStripMenuItem6.Text = My.Resources.Resources.Estimate_Tab_Planner
        GanttToolStripMenuItem7.Text = My.Resources.Resources.Estimate_Tab_Planner

        'Ganttchart
        GanttDataGrid1.TaskColumns("Text").Caption = My.Resources.Resources.PlannerHeadingTask
        ' Captions are looked up by the grid's column keys, so each key here must match a column
        ' name defined on GanttDataGrid1.
        GanttDataGrid1.TaskColumns("StartDate").Caption = My.Resources.Resources.PlannerHeadingStartDate
        GanttDataGrid1.TaskColumns("StartTime").Caption = My.Resources.Resources.PlannerHeadingStartTime
        GanttDataGrid1.TaskColumns("MyASAP").Caption = My.Resources.Resources.PlannerHeadingAsap
        GanttDataGrid1.TaskColumns("EndDate").Caption = My.Resources.Resources.PlannerHeadingEndDate
        GanttDataGrid1.TaskColumns("EndTime").Caption = My.Resources.Resources.PlannerHeadingEndTime
        GanttDataGrid1.TaskColumns("Duration").Caption = My.Resources.Resources.PlannerHeadingDuration
        GanttDataGrid1.TaskColumns("MyDuration").Caption = My.Resources.Resources.PlannerHeadingTaskDuration
        GanttDataGrid1.TaskColumns("PercentDone").Caption = My.Resources.Resources.PlannerHeadingDone
        GanttDataGrid1.TaskColumns("Owner").Caption = My.Resources.Resources.PlannerHeadingOwner
        GanttDataGrid1.TaskColumns("Key").Caption = My.Resources.Resources.PlannerHeadingKey
        GanttDataGrid1.TaskColumns("TaskType").Caption = My.Resources.Resources.PlannerHeadingTaskType
        GanttDataGrid1.TaskColumns("Milestone").Caption = My.Resources.Resources.PlannerHeadingMilestone

        ' Runs after the captions are set and is given the estimate this form shows.
        QDAPI.Common.AdaptAllGanttProperties(MatchingEstimate)
    End Sub

    ''' <summary>
    ''' Prepares the form after it is created. Every step runs inside one Try, so a failure is
    ''' reported through MyError and the rest of the setup is skipped, including Loaded = True.
    ''' </summary>
    Public Sub FormLoad()
        Try
            'localize GUI
            Localize()

            TimeUsedTimer.Enabled = True
            TreeViewSplitter.Visible = False

            ' DisplayFormTimer is kept off while the form is set up and is given a 1000 ms
            ' interval. It is switched on only after the menus that depend on the version have
            ' been adjusted.
            DisplayFormTimer.Enabled = False
            DisplayFormTimer.Interval = 1000

            ' Automatic background recalculation of the BoQ view is switched off when the form
            ' loads.
            wbViewBoQ.BackgroundCalculation = False

            ' SplitRows = 2 with SplitColumns = 0 splits the first worksheet below its top two
            ' rows and not across any columns. Pane 0 is activated before FreezePanes is set, so
            ' those two rows stay in view while scrolling.
            wbViewBoQ.ActiveWorkbook.Worksheets(0).WindowInfo.SplitRows = 2
            wbViewBoQ.ActiveWorkbook.Worksheets(0).WindowInfo.SplitColumns = 0
            wbViewBoQ.ActiveWorkbook.Worksheets(0).WindowInfo.Panes(0).Activate()
            wbViewBoQ.ActiveWorkbook.Worksheets(0).WindowInfo.FreezePanes = True

            ' Tab pages are shown or hidden before their colors are set below.
            HideOrShowTabPages()


            ' The colors are stored options read as integers. Color.FromArgb takes alpha, red,
            ' green and blue from that single 32-bit value, and the minutes, database and
            ' overhead-minute pages share the minutes color.
            TabPage3.BackColor = Color.FromArgb(GetGlobalOptionValue("MinutesTaskColor", True))
            TabPage9.BackColor = Color.FromArgb(GetGlobalOptionValue("MinutesTaskColor", True))
            TabPage10.BackColor = Color.FromArgb(GetGlobalOptionValue("MinutesTaskColor", True))
            TabPage4.BackColor = Color.FromArgb(GetGlobalOptionValue("NomenclaturesTaskColor", True))

            'TabLeftBoQ color will always be white
            TabLeftMinutes.BackColor = Color.FromArgb(GetGlobalOptionValue("WBSMinutesTaskColor", True))
            TabRightPlannerMinutes.BackColor = Color.FromArgb(GetGlobalOptionValue("GanttTaskColor", True))
            TabRightMinutes.BackColor = Color.FromArgb(GetGlobalOptionValue("MinutesTaskColor", True))
            TabRightHat.BackColor = Color.FromArgb(GetGlobalOptionValue("MinutesTaskColor", True))
            TabRightNomen.BackColor = Color.FromArgb(GetGlobalOptionValue("NomenclaturesTaskColor", True))

            TabControl1.ShowToolTips = True

            ' PlannerTab is pointed at TabRightPlanner before any planner tabs are removed below.
            PlannerTab = TabRightPlanner
            'delete tabpage Resourcegram and Resource list and Gantt List
            If MyAPI.Mainform.Version < BuildVersion.ComputationEngine Then
                TabControlPlanner.Controls.Remove(TabRightResourceChart)
                TabControlPlanner.Controls.Remove(TabRightResources)
                TabControlPlanner.Controls.Remove(TabRightSkills)
                'delete menu that edit resources
                EditWBSVariablesMinutesToolStripMenuItem.Visible = False
                EditWBSVariablesMinutesToolStripMenuItem.Enabled = False
                EditWBSVariablesWBSToolStripMenuItem.Visible = False
                EditWBSVariablesWBSToolStripMenuItem.Enabled = False
                WBSVariablesToolStripMenuItem3.Visible = False
                WBSVariablesToolStripMenuItem3.Enabled = False
            End If

            ' Builds older than ProjectManagement also hide these items: the formula editor, the
            ' Gantt task item, the column insert and remove items, the database disconnect item,
            ' and the row copy and paste items.
            If MyAPI.Mainform.Version < BuildVersion.ProjectManagement Then
                FormulaEditorToolStripMenuItem.Visible = False
                FormulaEditorFromWBSToolStripMenuItem.Visible = False

                GanttTaskToolStripMenuItem.Visible = False
                ToolStripSeparator50.Visible = False

                InsertColumnsToolStripMenuItem.Visible = False
                InsertFreeColumnsToolStripMenuItem.Visible = False
                InsertColumnFromExpandedWBSToolStripMenuItem.Visible = False
                InsertSpecialColumnToolStripMenuItem.Visible = False
                RemoveColumnsToolStripMenuItem.Visible = False
                ToolStripSeparator12.Visible = False
                DisconnectFromDatabaseOfEstimateToolStripMenuItem.Visible = False

                cmCopyFirstRow.Visible = False
                PasteToolStripMenuItem1.Visible = False
                CopyDownToolStripMenuItem.Visible = False
            End If

            Select Case MyAPI.Mainform.Version
                Case > 65
            End Select

            ' The timer starts here; the remaining steps run while it is already enabled.
            DisplayFormTimer.Enabled = True

            ' A second ComputationEngine check hides one more WBS variables menu item and disables
            ' it.
            If MyAPI.Mainform.Version < BuildVersion.ComputationEngine Then
                WBSVariablesToolStripMenuItem.Visible = False
                WBSVariablesToolStripMenuItem.Enabled = False
            End If

            ' The earlier collapse state of the tree is restored first. After that, the task
            ' stored in the user settings is selected again, but only if the stored index is not
            ' empty.
            CollapseBranchesAsBefore()

            If MyUserSettings.TaskIndex <> "" Then
                TreeViewAdapt(MyUserSettings.TaskIndex, "", 0, False, False)
            End If

            ' Loaded becomes True only when every setup step above has succeeded.
            Loaded = True

            ' The browser timer is started last, after the form has been marked as loaded.
            startTimerForQDVBrowser()

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub


    Private Sub FormEstimate_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub
End Class
End Namespace
