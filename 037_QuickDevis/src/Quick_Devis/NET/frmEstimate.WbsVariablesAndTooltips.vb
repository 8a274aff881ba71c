' Runs several estimate-window actions: a workbook editor for the variables of a 24-character WBS
' task index, an editor for the estimate tree spreadsheet stored as a blob in the estimate, a jump
' from a minutes line number to its article in the database view, and floating tooltips.
' WhereAmI's codes ("M", "A", "B") pick which branch applies. Both editors run as modal dialogs
' and refresh the views once they close. The tooltip helpers share FloattingTooltipTimer: the WBS
' tooltip starts it at 2000 ms, a click on a floating label restarts it at 15000 ms, and each tick
' stops it and hides both tooltip controls.
Imports MelneRia
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class frmEstimate
    Inherits System.Windows.Forms.Form
    Implements IEstimateOptions, QDAPI.IMacrosFrmEstimate
    Implements QDVUserAPI.IExecutionContextProvider


    ''' <summary>
    ''' Takes the WBS index from the minutes context when WhereAmI returns "M", and from
    ''' clBoq.ActualTaskIndex otherwise. After the modal dialog closes, the expanded BoQ state is
    ''' refreshed and the view is repainted, whether or not the dialog threw.
    ''' </summary>
    Friend Sub EditVariablesWorkbookFromWBS()
        Dim WBSIndex$ = ""
        Dim AddWBSVariablesToBoQ As frmHeadingWorkbook

        Select Case WhereAmI(False, False)
            Case "M"
                Dim context As ContextForMinutes = GetContextForMinutes()
                If IsNothing(context) Then
                    Exit Sub
                End If
                ' Any context index that is not exactly 24 characters long ends the call silently,
                ' for example an empty one.
                If context.taskIndex.Length <> 24 Then
                    Exit Sub
                Else
                    WBSIndex = context.taskIndex
                End If
            Case Else
                WBSIndex = clBoq.ActualTaskIndex
        End Select

        ' The BoQ branch is not checked earlier, so a task index that is not 24 characters long
        ' skips everything below without a message.
        If (WBSIndex.Length = 24) Then

            ' When the estimate is not set up to write workbooks to WBS variables, only a warning
            ' is shown, with "FORMULA_FOR_QUANTITY" inserted into the resource text.
            If (MatchingEstimate.mustHandleWorkbookWrittingToWBSVariables = False) Then
                MsgBox(String.Format(My.Resources.CannotEditWBSVariablesWorkbooks, "FORMULA_FOR_QUANTITY"),
                       MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            AddWBSVariablesToBoQ = New frmHeadingWorkbook(MatchingEstimate, TreeView1, ImageList2, WBSIndex, MainForm)

            ' The form is registered before it is shown and unregistered in Finally, so the
            ' registration never outlives the dialog.
            AssignFormToEditUnderExcel(AddWBSVariablesToBoQ)

            Try
                AddWBSVariablesToBoQ.ShowDialog()
            Catch ex As Exception
                MsgBox("Error: " & ex.Message & "!", MsgBoxStyle.Critical)
            Finally
                If Not IsNothing(frmEditWorkbookForWBSVariables) Then
                    AddWBSVariablesToBoQ.Dispose()
                End If
                AddWBSVariablesToBoQ = Nothing
                AssignFormToEditUnderExcel(Nothing)
            End Try

            clBoq.AdaptHasVariablesWorkbookInExpanded("")
            RepaintCurrentView(False, True, True)
        End If
    End Sub

    Private Sub EditWBSVariablesWBSToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EditWBSVariablesWBSToolStripMenuItem.Click
        EditWBSVariablesFromWBS()
    End Sub

    Private Sub EditTreeStructureToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EditTreeStructureToolStripMenuItem.Click
        Try
            ' The tree is kept as a blob under "#DatabaseOfEstimateTree#". When no blob exists, a
            ' new empty workbook is used, so the editor starts blank.
            Dim BlobDatabaseOfEstimateTree() As Byte = MatchingEstimate.GetBlobFromEnviron("#DatabaseOfEstimateTree#", 0, False)
            Dim DatabaseOfEstimateTree As IWorkbook
            Dim wsTree As IWorksheet
            Dim wbSet As IWorkbookSet = Factory.GetWorkbookSet()
            If Not IsNothing(BlobDatabaseOfEstimateTree) Then
                DatabaseOfEstimateTree = wbSet.Workbooks.OpenFromMemory(BlobDatabaseOfEstimateTree)
            Else
                DatabaseOfEstimateTree = wbSet.Workbooks.Add
            End If
            wsTree = DatabaseOfEstimateTree.ActiveWorksheet
            ' Holds whether the sheet already had more than one used row. The confirmation below
            ' is asked only when a tree that had no such rows gains them.
            Dim TreeStructureBound As Boolean = (wsTree.UsedRange.RowCount > 1)
            Using EditTree As New frmEditTree(wsTree, DbaseTreeBound, MyAPI.CommonSettings.UserInterfaceLanguageCode, True)
            If EditTree.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' On OK, the stored sheet is wiped and the editor's active sheet is pasted as
                ' values only, starting at cell (0,0).
                wsTree.Cells.ClearContents()
                EditTree.ww.ActiveWorksheet.UsedRange.Copy(wsTree.Cells(0, 0), PasteType.Values, PasteOperation.None, False, False)
                ' If the user declines, the method leaves before saving. The rewritten sheet
                ' exists only in this local workbook, so the edit is discarded.
                If TreeStructureBound = False AndAlso wsTree.UsedRange.RowCount > 1 AndAlso
                    MsgBox(String.Format(My.Resources.CreateTreeConfirmation, vbNewLine),
                           MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.General_Confirmation) <>
                    MsgBoxResult.Yes Then
                    Exit Sub
                End If
                DbaseTreeBound = EditTree.TreeStructureBound
                MatchingEstimate.SetInformation("DbaseTreeBound", DbaseTreeBound, "", False, True)
                ' The sheet is written back as Excel8 under the same key. Setting DbaseTree to
                ' Nothing makes the tree get rebuilt before TreeView3 and the database view are
                ' refilled.
                BlobDatabaseOfEstimateTree = DatabaseOfEstimateTree.SaveToMemory(FileFormat.Excel8)
                MatchingEstimate.SaveBlobToEnviron("#DatabaseOfEstimateTree#", BlobDatabaseOfEstimateTree, 0, False)
                'Reload and reinit tree
                MatchingEstimate.DbaseTree = Nothing
                FillTreeView3AndSelectNode(WantedArticleInDatabaseView)
                clMinutes.OpenView(clMinutes.ViewType.Database, WantedArticleInDatabaseView, True, True)
            End If
            End Using
        Catch ex As Exception
            Utility.MyError(ex, True)
        End Try
    End Sub


    Private Sub ExpandAllBranchesToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ExpandAllBranchesToolStripMenuItem2.Click
        ' BeginUpdate and EndUpdate stop the tree from repainting once per node while every branch
        ' expands.
        TreeView3.BeginUpdate()
        TreeView3.ExpandAll()
        TreeView3.EndUpdate()
    End Sub

    Private Sub CollapseAllBranchesToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles CollapseAllBranchesToolStripMenuItem2.Click
        TreeView3.CollapseAll()
    End Sub

    ''' <summary>
    ''' Turns a minutes line number into an article name and opens the database view on it. When
    ''' DbaseTree is not loaded yet, GetDatabaseofEstimateTree loads it, and that load can renumber
    ''' lines. So the row's RowID is read first and then used to read back its current LineNumber.
    ''' </summary>
    Friend Sub ShowLineInDbase(LineNumber As Integer)
        'Get name from article
        Dim ArticleName$ = ""
        If IsNothing(MatchingEstimate.DbaseTree) Then
            Dim DbAse As New SQLite.SQLiteCommand("", MatchingEstimate.EstimateConnection)
            Try
                'Get RowID for TaskIndex=24 Y's from DB
                DbAse.CommandText = "Select RowID from Minutes" &
                                    " Where ProgressStatementItBelongs = @ProgressStatement" &
                                    " AND TaskIndex = 'YYYYYYYYYYYYYYYYYYYYYYYY' AND Linenumber = @LineNumber"
                DbAse.Parameters.AddWithValue("@ProgressStatement", MatchingEstimate.ProgressStatement)
                DbAse.Parameters.AddWithValue("@LineNumber", LineNumber)
                ' Matches the row with this line number in the current progress statement whose
                ' task index is the all-"Y" marker.
                Dim RowIDForLineNumber As Long = DbAse.ExecuteScalar()
                'see if tree is bound (in this case line number are modified in DB)
                Dim DetectModif As Boolean = False
                MatchingEstimate.GetDatabaseofEstimateTree(DbaseTreeBound, DetectModif)
                ' Only when the load reports a change is the undo stack reset and the line number
                ' read again by RowID.
                If DetectModif Then
                    clUndo.InitUndoStack()
                    DbAse.Parameters.Clear()
                    DbAse.CommandText = "Select LineNumber from Minutes Where RowID = @RowID"
                    DbAse.Parameters.AddWithValue("@RowID", RowIDForLineNumber)
                    LineNumber = CInt(DbAse.ExecuteScalar)
                End If
                ArticleName = MatchingEstimate.DbaseTree.GetArticleNameFromLineNr(LineNumber)
                ' Only this branch refills TreeView3, because the tree was just loaded. When the
                ' tree is already present, only the view is opened.
                FillTreeView3AndSelectNode(ArticleName)
            Finally
                DbAse.Dispose()
            End Try
        Else
            ArticleName = MatchingEstimate.DbaseTree.GetArticleNameFromLineNr(LineNumber)
        End If
        clMinutes.OpenView(clMinutes.ViewType.Database, ArticleName, False, True)
    End Sub

    ''' <summary>
    ''' Hides the floating panel at once. FloattingTooltipDelayStart is re-armed only in the "M"
    ''' view and only when formula-on-quantity or throughput handling is active. Disabling it first
    ''' means each call starts the delay over.
    ''' </summary>
    Friend Sub DisplayToolTipIfNeeded()
        If Loaded = False Then
            Exit Sub
        End If
        FloattingTooltipDelayStart.Enabled = False
        If Not IsNothing(MatchingEstimate) Then
            Dim Where$ = WhereAmI(False, False)
            If Where = "M" Then
                If MatchingEstimate.mustHandleFormulaOnQuantity Or MatchingEstimate.mustHandleThroughPut Then
                    FloattingTooltipDelayStart.Enabled = True
                End If
            End If
        End If
        PanelFloattingToolTip.Visible = False
    End Sub

    ''' <summary>
    ''' Acts only in the "A" or "B" views with a selection. The label shows BoQQuantity, plus a
    ''' second line when someOptions is True.
    ''' </summary>
    Friend Sub DisplayToolTipInWBSIfNeeded(BoQQuantity As Double, someOptions As Boolean)
        If Loaded = False Then
            Exit Sub
        End If
        Dim WhereAmIAmRes As Boolean = False
        If Not IsNothing(MatchingEstimate) Then
            Dim Where$ = WhereAmI(False, False)
            Select Case Where
                Case "A"
                    WhereAmIAmRes = True
                Case "B"
                    WhereAmIAmRes = True
            End Select
            If (WhereAmIAmRes) Then
                If Not IsNothing(wbViewBoQ.RangeSelection) Then
                    Dim cellLeft As Integer, cellRight As Integer, cellTop As Integer, cellBottom As Integer
                    wbViewBoQ.GetCoordinatesOfActivecell(cellLeft, cellRight, cellTop, cellBottom, Nothing)
                    LabelToolTipLink.AutoSize = True
                    LabelToolTipLink.Text = My.Resources.SumOfLink & " " & BoQQuantity.ToString
                    If (someOptions) Then
                        LabelToolTipLink.Text &= vbNewLine & "+ " & My.Resources.SomeOptionalTasks
                    End If
                    LabelToolTipLink.TextAlign = ContentAlignment.MiddleLeft
                    LabelToolTipLink.Parent = wbViewBoQ

                    LabelToolTipLink.BackColor = SystemColors.Info
                    ' Sits 6 px left of the active cell and overlaps its top by 6 px; for example,
                    ' cellTop 100 and label height 20 give Top 86.
                    LabelToolTipLink.Left = cellLeft - 6
                    LabelToolTipLink.Top = cellTop - LabelToolTipLink.Height + 6
                    LabelToolTipLink.BringToFront()
                    LabelToolTipLink.Visible = True
                    LabelToolTipLink.Enabled = True
                    ' The label hides itself after 2 seconds unless a click extends the time.
                    FloattingTooltipTimer.Interval = 2000
                    FloattingTooltipTimer.Enabled = True
                End If
            End If
        End If

    End Sub

    Private Sub FloattingTooltipTimer_Tick(sender As Object, e As EventArgs) Handles FloattingTooltipTimer.Tick
        FloattingTooltipTimer.Enabled = False
        PanelFloattingToolTip.Visible = False
        LabelToolTipLink.Visible = False
    End Sub

    ''' <summary>
    ''' Clicking either floating label keeps the tooltips up for 15 seconds. Turning Enabled off and
    ''' back on restarts the countdown from zero.
    ''' </summary>
    Private Sub LabelFloattingTooltip_Click(sender As Object, e As EventArgs) Handles LabelFloattingTooltip.Click, LabelFloattingTooltip2.Click
        FloattingTooltipTimer.Enabled = False
        FloattingTooltipTimer.Interval = 15000
        FloattingTooltipTimer.Enabled = True
    End Sub
End Class
End Namespace
