' Sends ribbon commands and macro calls to whichever view is active. These cover curves, row
' sources, articles and rows, references, pane freezing, nomenclature views, tree expansion,
' bookmarks and reindexing. Almost every method asks WhereAmI for a level code and uses Select
' Case to pass the request to the matching controller, such as clMinutes, clNomen, clBoq, clGantt,
' clWBSMinutes, clOverhead or clReports; level codes with no case do nothing. Many commands come
' in pairs: a private _Executed or _DataChanged handler wired to the ribbon, and a public method
' implementing QDAPI.IMacrosFrmEstimate that holds the dispatch, so macros and the ribbon share
' one path. The ribbon data handlers skip their call while MDIChildHandler.AdaptRibbonBusy is set,
' but macro calls to the public methods are not gated by that flag.
Imports Elegant.Ui
Imports LorsaTroAPI
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits Form
    Implements IEstimateOptions, QDAPI.IMacrosFrmEstimate, QDVUserAPI.IExecutionContextProvider

#Region "Remove curve from current control"
    ''' <summary>
    ''' Only the "O" level has a curve to remove; any other level code lands in the empty Case Else,
    ''' and the call returns without effect.
    ''' </summary>
    Public Sub RemoveCurve()
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "O"
                clOverhead.RemoveRepartitionCurve()
            Case Else
        End Select
    End Sub
#End Region

#Region "Insert Slope curve"
    ''' <summary>
    ''' Acts only at level "O", where clOverhead builds a repartition curve;
    ''' SetDistributionCurve_Executed below makes the same call, so both ribbon commands give the
    ''' same result.
    ''' </summary>
    Private Sub Setcurve_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "O"
                clOverhead.RepartitionCurve()
            Case Else
        End Select
    End Sub

    Private Sub SetDistributionCurve_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "O"
                clOverhead.RepartitionCurve()
            Case Else
        End Select
    End Sub
#End Region

#Region "Insert Cash flow curve"
    ''' <summary>
    ''' Inserts a cash curve through clOverhead when the level code is "O"; every other code is
    ''' ignored.
    ''' </summary>
    Private Sub CashFlowCurve_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "O"
                clOverhead.InsertCashCurve()

            Case Else

        End Select
    End Sub

#End Region

#Region "Arrange along curve"
    ''' <summary>
    ''' Arranges overhead items through clOverhead.ArrangeItems, again only at level "O".
    ''' </summary>
    Private Sub ArrangeItems_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "O"
                clOverhead.ArrangeItems()
            Case Else
        End Select
    End Sub
#End Region

#Region "Open all databases"
    Private Sub OpenAllDatabases_Executed(sender As Object, e As CommandExecutedEventArgs)

    End Sub
#End Region

#Region "Open source of current row"
    ''' <summary>
    ''' Shows the wait cursor while the active controller looks up the database source of its
    ''' current row. The Finally block restores the default cursor on every exit, including the Exit
    ''' Sub in Case Else and any exception thrown by a lookup. Four level codes are handled, and
    ''' each call passes the same four arguments.
    ''' </summary>
    Private Sub OpenSourceOfRow_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            Cursor = Cursors.WaitCursor
            Dim CurrentLevel As String = WhereAmI(False, False)
            Select Case CurrentLevel
                Case "C2"
                    clWBSMinutes.DbaseFindCurrentRow(Nothing, False, "", True)
                Case "M"
                    clMinutes.DbaseFindCurrentRow(Nothing, False, "", True)
                Case "N"
                    clNomen.DbaseFindCurrentRow(Nothing, False, "", True)
                Case "P2"
                    clGantt.DbaseFindCurrentRow(Nothing, False, "", True)
                Case Else
                    Exit Sub
            End Select
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "Update Database over the web"
    Private Sub UpdateOverTheWeb_Executed(sender As Object, e As CommandExecutedEventArgs)

    End Sub
#End Region

#Region "Set remote site"
    Private Sub SetRemoteSite_Executed(sender As Object, e As CommandExecutedEventArgs)

    End Sub
#End Region

#Region "Open discounts list"
    Private Sub OpenDiscountsList_Executed(sender As Object, e As CommandExecutedEventArgs)

    End Sub

    Private Sub SetRebatesContext_Executed(sender As Object, e As CommandExecutedEventArgs)

    End Sub
#End Region

#Region "Record Articles"
    ''' <summary>
    ''' Only level "M" records articles; "N" is listed on its own but exits exactly like Case Else.
    ''' For example, at level "N" the wait cursor is set, Exit Sub runs, and Finally still resets
    ''' the cursor to default.
    ''' </summary>
    Private Sub RecordArticles_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            Cursor = Cursors.WaitCursor
            Dim CurrentLevel As String = WhereAmI(False, False)
            Select Case CurrentLevel
                Case "M"
                    clMinutes.DbaseRecordarticles()
                Case "N"
                    Exit Sub
                Case Else
                    Exit Sub
            End Select
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "Update articles"
    ''' <summary>
    ''' Follows the same pattern as RecordArticles_Executed: only "M" reaches a controller, and the
    ''' cursor is restored in Finally for every level.
    ''' </summary>
    Private Sub UpdateArticles_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            Cursor = Cursors.WaitCursor
            Dim CurrentLevel As String = WhereAmI(False, False)
            Select Case CurrentLevel
                Case "M"
                    clMinutes.DbaseUpdateArticles()
                Case "N"
                    Exit Sub
                Case Else
                    Exit Sub
            End Select
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "Update rows"
    ''' <summary>
    ''' Refreshes rows in the active grid with False passed to UpdateRows; levels "A" and "B" share
    ''' clBoq. The wait cursor is restored in Finally even when Case Else exits early.
    ''' </summary>
    Private Sub UpdateRows_Executed(sender As Object, e As CommandExecutedEventArgs)
        Try
            Cursor = Cursors.WaitCursor
            Dim CurrentLevel As String = WhereAmI(False, False)
            Select Case CurrentLevel
                Case "A", "B"
                    clBoq.UpdateRows(False)
                Case "M"
                    clMinutes.UpdateRows(False)
                Case "N"
                    clNomen.UpdateRows(False)
                Case Else
                    Exit Sub
            End Select
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "Update whole rows"
    ''' <summary>
    ''' Uses the same dispatch as UpdateRows_Executed but passes True. It has no "N" case, so at
    ''' level "N" nothing happens, and it leaves the cursor unchanged.
    ''' </summary>
    Private Sub UpdateRowsWhole_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "A", "B"
                clBoq.UpdateRows(True)
            Case "M"
                clMinutes.UpdateRows(True)
            Case Else
                Exit Sub
        End Select
    End Sub
#End Region

#Region "Record set"
    ''' <summary>
    ''' Only level "M" records a group, through clMinutes.RecordGroup.
    ''' </summary>
    Private Sub RecordSet_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "M"
                clMinutes.RecordGroup()
            Case Else
                Exit Sub
        End Select
    End Sub

    Private Sub UpdateSet_Executed(sender As Object, e As CommandExecutedEventArgs)
        MdlCommonQDV.MsgBox("Not developed yet!", MsgBoxStyle.Exclamation, "", CType(0, MsgBoxResult))
    End Sub
#End Region

#Region "Insert Reference"
    Private Sub InsertReference_Executed(sender As Object, e As CommandExecutedEventArgs)
        InsertReference()
    End Sub
    ''' <summary>
    ''' Serves as the macro entry point shared with the ribbon handler above. Level "M" passes 0 to
    ''' clMinutes.InsertReference, while clNomen's version takes no argument.
    ''' </summary>
    Public Sub InsertReference() Implements QDAPI.IMacrosFrmEstimate.InsertReference
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "M"
                clMinutes.InsertReference(0)
            Case "N"
                clNomen.InsertReference()
            Case Else
                Exit Sub
        End Select
    End Sub
#End Region

#Region "Insert Reference from current Estimate"
    Private Sub InsertReferenceFromEstimate_Executed(sender As Object, e As CommandExecutedEventArgs)
        InsertReferenceFromEstimate()
    End Sub

    ''' <summary>
    ''' Level "M" passes Nothing to clMinutes, while level "N" passes True and Nothing to clNomen;
    ''' no other level inserts anything.
    ''' </summary>
    Public Sub InsertReferenceFromEstimate() Implements QDAPI.IMacrosFrmEstimate.InsertReferenceFromEstimate
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "M"
                clMinutes.InsertReferenceFromEstimate(Nothing)
            Case "N"
                clNomen.InsertReferenceFromEstimate(True, Nothing)
            Case Else
                Exit Sub
        End Select
    End Sub
#End Region

#Region "Insert Reference according to a prefix"
    Private Sub InsertReferenceUsingAPrefix_Executed(sender As Object, e As CommandExecutedEventArgs)
        InsertReferenceUsingAPrefix()
    End Sub

    ''' <summary>
    ''' Only levels "M" and "N" support inserting by prefix; each controller's parameterless
    ''' InsertReferenceUsingPrefix does the work.
    ''' </summary>
    Public Sub InsertReferenceUsingAPrefix() Implements QDAPI.IMacrosFrmEstimate.InsertReferenceUsingAPrefix
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "M"
                clMinutes.InsertReferenceUsingPrefix()
            Case "N"
                clNomen.InsertReferenceUsingPrefix()
            Case Else
                Exit Sub
        End Select
    End Sub
#End Region

#Region "To estimate"
    ''' <summary>
    ''' Six level codes ("A", "B", "M", "N", "P1", "O") all run the same OpenListFileToEstimate
    ''' call, so the level decides only whether the command runs, not what it does.
    ''' </summary>
    Private Sub ToEstimate_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "A", "B", "M", "N", "P1", "O"
                OpenListFileToEstimate()
            Case Else
                Exit Sub
        End Select
    End Sub
#End Region

#Region "Freeze panes"
    ''' <summary>
    ''' Ignores the ribbon event while AdaptRibbonBusy is true; macros calling FreezeOrUnfreezePanes
    ''' directly are not held back by this check.
    ''' </summary>
    Private Sub FreezePanes_Executed(sender As Object, e As CommandExecutedEventArgs)
        If Not (MDIChildHandler.AdaptRibbonBusy) Then FreezeOrUnfreezePanes()
    End Sub
    ''' <summary>
    ''' Picks a target in priority order. Level "O" goes to clOverhead even when CurrentConnector is
    ''' set. Otherwise a non-Nothing CurrentConnector handles the toggle for every level. Only when
    ''' neither applies does the per-level switch run, and it calls WhereAmI a second time.
    ''' </summary>
    Public Sub FreezeOrUnfreezePanes() Implements QDAPI.IMacrosFrmEstimate.FreezeOrUnfreezePanes
        Dim CurrentLevel As String = WhereAmI(False, False)
        If CurrentLevel = "O" Then
            clOverhead.FreezePanes()
        ElseIf CurrentConnector IsNot Nothing Then
            CurrentConnector.FreezeOrUnfreezePanes()
        Else
            Select Case WhereAmI(False, False)
                ' Case "A" has an empty body, and VB Select Case never falls through, so level "A"
                ' freezes nothing; only "B" reaches clBoq.
                Case "A"
                Case "B"
                    clBoq.FreezePanes()

                Case "C2"
                    clWBSMinutes.FreezePanes()

                Case "M"
                    clMinutes.FreezePanes()

                Case "N"
                    clNomen.FreezePanes()

                Case "P2"
                    clGantt.FreezePanes()

                ' Reports are the only controller here that receives an argument (True).
                Case "R"
                    clReports.FreezePanes(True)
            End Select
        End If
    End Sub
#End Region

#Region "Freeze left columns"
    Private Sub FreezeLeftColumns_Executed(sender As Object, e As CommandExecutedEventArgs)
        If Not (MDIChildHandler.AdaptRibbonBusy) Then FreezeLeftColumns()
    End Sub
    ''' <summary>
    ''' Unlike FreezeOrUnfreezePanes, this skips any CurrentConnector check: each level goes
    ''' straight to its controller, "O" included. Level "A" and unlisted codes do nothing.
    ''' </summary>
    Public Sub FreezeLeftColumns() Implements QDAPI.IMacrosFrmEstimate.FreezeLeftColumns
        Select Case WhereAmI(False, False)
            Case "A"

            Case "B"
                clBoq.FreezeLeftColumns()

            Case "C2"
                clWBSMinutes.FreezeLeftColumns()

            Case "M"
                clMinutes.FreezeLeftColumns()

            Case "N"
                clNomen.FreezeLeftColumns()

            Case "P2"
                clGantt.FreezeLeftColumns()

            Case "O"
                clOverhead.FreezeLeftColumns()

            Case "R"
                clReports.FreezeLeftColumns()
        End Select
    End Sub
#End Region

#Region "Freeze top rows"
    Private Sub FreezeTopRows_Executed(sender As Object, e As CommandExecutedEventArgs)
        If Not (MDIChildHandler.AdaptRibbonBusy) Then FreezeTopRows()
    End Sub
    ''' <summary>
    ''' Only levels "B", "O" and "R" freeze top rows; "A", "M" and "N" have empty cases and behave
    ''' like any unlisted code.
    ''' </summary>
    Public Sub FreezeTopRows() Implements QDAPI.IMacrosFrmEstimate.FreezeTopRows
        Select Case WhereAmI(False, False)
            Case "A"

            Case "B"
                clBoq.FreezeTopRows()

            Case "M", "N"

            Case "O"
                clOverhead.FreezeTopRows()

            Case "R"
                clReports.FreezeTopRows()
        End Select
    End Sub
#End Region

#Region "Group By"
    ''' <summary>
    ''' e.Command.Data carries the chosen grouping string, which is forwarded only when
    ''' AdaptRibbonBusy is false; the sort, filter, colour and mode handlers below follow the same
    ''' rule.
    ''' </summary>
    Private Sub NomenclaturesGroupBy_DataChanged(sender As Object, e As CommandDataEventArgs)
        If Not (MDIChildHandler.AdaptRibbonBusy) Then NomenGroupBy(e.Command.Data)
    End Sub
    ''' <summary>
    ''' Four levels accept the grouping. For "R", clReports is used only when it is a
    ''' clReportsNomen; for any other report type TryCast gives Nothing and the grouping is dropped
    ''' without error. The same "C2"/"N"/"P2"/"R" dispatch repeats below for sorting, filtering,
    ''' colour and display mode.
    ''' </summary>
    Public Sub NomenGroupBy(GroupBy As String) Implements QDAPI.IMacrosFrmEstimate.NomenGroupBy
        Select Case WhereAmI(False, False)
            Case "C2"
                clWBSMinutes.GroupByChanged(GroupBy)

            Case "N"
                clNomen.GroupByChanged(GroupBy)

            Case "P2"
                clGantt.GroupByChanged(GroupBy)

            Case "R"
                Dim X As clReportsNomen = TryCast(clReports, clReportsNomen)
                If X IsNot Nothing Then
                    X.GroupByChanged(GroupBy)
                End If
        End Select
    End Sub
#End Region

#Region "Sort By"
    Private Sub NomenclaturesSortBy_DataChanged(sender As Object, e As CommandDataEventArgs)
        If Not (MDIChildHandler.AdaptRibbonBusy) Then NomenSortBy(e.Command.Data)
    End Sub
    Public Sub NomenSortBy(SortBy As String) Implements QDAPI.IMacrosFrmEstimate.NomenSortBy
        Select Case WhereAmI(False, False)
            Case "C2"
                clWBSMinutes.SortByChanged(SortBy)

            Case "N"
                clNomen.SortByChanged(SortBy)

            Case "P2"
                clGantt.SortByChanged(SortBy)

            Case "R"
                Dim X As clReportsNomen = TryCast(clReports, clReportsNomen)
                If X IsNot Nothing Then
                    X.SortByChanged(SortBy)
                End If
        End Select
    End Sub
#End Region

#Region "Filter"
    Private Sub NomenclaturesFilter_DataChanged(sender As Object, e As CommandDataEventArgs)
        If Not (MDIChildHandler.AdaptRibbonBusy) Then NomenFilter(e.Command.Data)
    End Sub
    ''' <summary>
    ''' Each controller receives the filter string through its Filter1Changed method.
    ''' </summary>
    Public Sub NomenFilter(Filter As String) Implements QDAPI.IMacrosFrmEstimate.NomenFilter
        Select Case WhereAmI(False, False)
            Case "C2"
                clWBSMinutes.Filter1Changed(Filter)

            Case "N"
                clNomen.Filter1Changed(Filter)

            Case "P2"
                clGantt.Filter1Changed(Filter)

            Case "R"
                Dim X As clReportsNomen = TryCast(clReports, clReportsNomen)
                If X IsNot Nothing Then
                    X.Filter1Changed(Filter)
                End If
        End Select
    End Sub
#End Region

#Region "Color"
    Private Sub NomenclaturesColor_DataChanged(sender As Object, e As CommandDataEventArgs)
        If Not (MDIChildHandler.AdaptRibbonBusy) Then NomenColor(e.Command.Data)
    End Sub
    ''' <summary>
    ''' For "R" the colour goes to ViewColorChanged, while the other three levels receive it through
    ''' ColorChanged.
    ''' </summary>
    Public Sub NomenColor(Color As String) Implements QDAPI.IMacrosFrmEstimate.NomenColor
        Select Case WhereAmI(False, False)
            Case "C2"
                clWBSMinutes.ColorChanged(Color)

            Case "N"
                clNomen.ColorChanged(Color)

            Case "P2"
                clGantt.ColorChanged(Color)

            Case "R"
                Dim X As clReportsNomen = TryCast(clReports, clReportsNomen)
                If X IsNot Nothing Then
                    X.ViewColorChanged(Color)
                End If
        End Select
    End Sub
#End Region

#Region "Mode affichage"
    Private Sub NomenclaturesMode_DataChanged(sender As Object, e As CommandDataEventArgs)
        If Not (MDIChildHandler.AdaptRibbonBusy) Then NomenMode(e.Command.Data)
    End Sub
    Public Sub NomenMode(Mode As String) Implements QDAPI.IMacrosFrmEstimate.NomenMode
        Select Case WhereAmI(False, False)
            Case "C2"
                clWBSMinutes.ModeChanged(Mode)

            Case "N"
                clNomen.ModeChanged(Mode)

            Case "P2"
                clGantt.ModeChanged(Mode)

            Case "R"
                Dim X As clReportsNomen = TryCast(clReports, clReportsNomen)
                If X IsNot Nothing Then
                    X.ModeChanged(Mode)
                End If
        End Select
    End Sub
#End Region

#Region "Task"
    ''' <summary>
    ''' Opens the task tree dialog modally. On OK, the selected task and its text are read before
    ''' the dialog is disposed. The text then goes to MainForm.FillNomenTask, which the ?. operator
    ''' skips when MainForm is Nothing, and both values go to the "N" or "R" controller. Cancelling
    ''' disposes the dialog and changes nothing.
    ''' </summary>
    Private Sub NomenclaturesTask_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim val As String = ""
        Dim Selected As String = ""
        Dim FTV = New frmTreeViewNomen(Me)
        If FTV.ShowDialog() = DialogResult.OK Then
            val = FTV.GetSelectedTask
            Selected = FTV.GetSelectedText
            MainForm?.FillNomenTask(Selected)
            FTV.Dispose()
            ' Levels other than "N" and "R" still update the main form's task field through
            ' FillNomenTask but reach no controller.
            Select Case WhereAmI(False, False)
                Case "N"
                    clNomen.TaskChanged(val, Selected)
                Case "R"
                    Dim X As clReportsNomen = TryCast(clReports, clReportsNomen)
                    If X IsNot Nothing Then
                        X.TaskChanged(val, Selected)
                    End If
            End Select
        Else
            FTV.Dispose()
        End If
    End Sub
#End Region

#Region "Expand all branches"
    Private Sub ExpandAllBranches_Executed(sender As Object, e As CommandExecutedEventArgs)
        ExpandAllBranches()
    End Sub
    ''' <summary>
    ''' Passes True as WhereAmI's second argument, unlike the commands above, and checks the codes
    ''' "PRC", "PR" and "PSK", which appear nowhere else in this file. The five planner codes go to
    ''' clPlanner and "D" and "H" to their own tree views. Every other code expands TreeView1 and
    ''' the outline of the first worksheet in wbViewBoQ.
    ''' </summary>
    Public Sub ExpandAllBranches() Implements QDAPI.IMacrosFrmEstimate.ExpandAllBranches
        Select Case WhereAmI(False, True)
            Case "P1", "PRC", "PR", "PSK", "P2"
                clPlanner.ExpandAll()
            Case "D"
                TreeView3.ExpandAll()
            Case "H"
                TreeView4.ExpandAll()
            Case Else
                TreeView1.ExpandAll()
                wbViewBoQ.BeginUpdate()
                ' ShowLevels receives 10 here and 1 in CollapseBranches, with 0 as the second
                ' argument both times; BeginUpdate and EndUpdate bracket the outline change.
                wbViewBoQ.ActiveWorkbook.Worksheets(0).Outline.ShowLevels(10, 0)
                wbViewBoQ.EndUpdate()
        End Select
    End Sub
#End Region

#Region "Collapse all branches"
    Private Sub CollapseBranches_Executed(sender As Object, e As CommandExecutedEventArgs)
        CollapseBranches()
    End Sub
    ''' <summary>
    ''' Mirrors ExpandAllBranches with the same level mapping and WhereAmI arguments, collapsing
    ''' instead of expanding.
    ''' </summary>
    Public Sub CollapseBranches() Implements QDAPI.IMacrosFrmEstimate.CollapseBranches
        Select Case WhereAmI(False, True)
            Case "P1", "PRC", "PR", "PSK", "P2"
                clPlanner.CollapseAll()
            Case "D"
                TreeView3.CollapseAll()
            Case "H"
                TreeView4.CollapseAll()
            Case Else
                TreeView1.CollapseAll()
                wbViewBoQ.BeginUpdate()
                wbViewBoQ.ActiveWorkbook.Worksheets(0).Outline.ShowLevels(1, 0)
                wbViewBoQ.EndUpdate()
        End Select
    End Sub
#End Region

#Region "Find word"
    ''' <summary>
    ''' Find and Replace share Search and differ only in the Boolean passed: False here, True for
    ''' Replace.
    ''' </summary>
    Private Sub Find_Executed(sender As Object, e As CommandExecutedEventArgs)
        Search(False)
    End Sub
#End Region

#Region "Replace word"
    Private Sub Replace_Executed(sender As Object, e As CommandExecutedEventArgs)
        Search(True)
    End Sub
#End Region

#Region "Add bookmark"
    ''' <summary>
    ''' Levels "A" and "B" share clBoq for adding. RemoveBookmark_Executed below handles only "M",
    ''' so that command cannot remove a bookmark added at "A" or "B".
    ''' </summary>
    Private Sub AddBookmark_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "A", "B"
                clBoq.AddBookmark()
            Case "M"
                clMinutes.AddBookmark()
            Case Else
                Exit Sub
        End Select
    End Sub
#End Region

#Region "Remove bookmark"
    Private Sub RemoveBookmark_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim CurrentLevel As String = WhereAmI(False, False)
        Select Case CurrentLevel
            Case "M"
                clMinutes.RemoveBookmark()
            Case Else
                Exit Sub
        End Select
    End Sub
#End Region

#Region "List bookmarks"
    Friend Sub ListBookmark_Executed(sender As Object, e As CommandExecutedEventArgs)
        ListBookmark()
    End Sub
#End Region

#Region "Create test estimate"
    ''' <summary>
    ''' Shows the test estimate dialog modally, with this form passed to its constructor, and
    ''' disposes it once it closes.
    ''' </summary>
    Private Sub CreateTestEstimate_Executed(sender As Object, e As CommandExecutedEventArgs)
        Dim FCT As New frmCreateTestEstimate(Me)
        FCT.ShowDialog()
        FCT.Dispose()
    End Sub
#End Region

#Region "Declare Estimate if not already"
    Private Sub DeclareEstimate_Executed(sender As Object, e As CommandExecutedEventArgs)

    End Sub
#End Region

#Region "ReOrder Forms according to another language"
    Private Sub ShowLanguage_Executed(sender As Object, e As CommandExecutedEventArgs)

    End Sub
#End Region

#Region "Reindex estimate"
    Friend Sub ReindexEstimate_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        ReindexEstimate()
    End Sub

    ''' <summary>
    ''' When the fResourceMgr calculation flag is clear, MustRecalcPLDetails is set on
    ''' MatchingEstimate before ReIndexAll runs, so the value is already true during reindexing.
    ''' When the flag is set, MustRecalcPLDetails keeps whatever value it had.
    ''' </summary>
    Public Sub ReindexEstimate() Implements QDAPI.IMacrosFrmEstimate.ReindexEstimate
        If Not (MatchingEstimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.fResourceMgr)) Then _
            MatchingEstimate.MustRecalcPLDetails = True
        Call ReIndexAll(False, Nothing)
    End Sub
#End Region

#Region "Reset Profile"
    Private Sub ResetProfile_Executed(sender As Object, e As Elegant.Ui.CommandExecutedEventArgs)
        ResetProfile()
    End Sub
#End Region
End Class
End Namespace
