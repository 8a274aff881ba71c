Imports QDAPI
Imports QDAPI.Estimate
Imports QDAPI.Common
Imports SpreadsheetGear
Imports System.Drawing
Imports system.ComponentModel
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Calculation
Imports System.Threading
Imports System.Data.SQLite
Imports MelneRia
Imports Microsoft.Office.Interop

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands


#Region "Options"

    '''<summary>
    ''' Will Move options in expanded, if options after total, then false and if all task are done in condensed mode
    ''' </summary>
    Friend Sub MoveAllOptions()

        Try

            ' Protection is lifted for the whole pass and restored in Finally, even when a move
            ' throws.
            frmEstimate.UnprotectBOQ()

            Dim RowsInfo As RowInfo = GetRowsInfo()

            For Condensedrow As Integer = RowsInfo.FirstRowInCondensed To RowsInfo.LastRowInCondensed
                Dim Taskindex As String = GetTaskOfRow(Condensedrow)
                ' Only full 24-character task indexes are handled; any other row is skipped.
                If Taskindex IsNot Nothing AndAlso Taskindex.Length = 24 Then
                    If CondensedWorksheet.Cells(Condensedrow, Column.IsAnOption).Value = 1 Then
                        MoveOptionsInExpanded(Taskindex)
                    End If
                End If
            Next

        Catch ex As Exception
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
        End Try

    End Sub

    ''' <summary>
    ''' Clor options in expanded
    ''' </summary>
    ''' <param name="TaskIndex"></param>
    ''' <param name="CheckSubBranchesAndMinutes"></param>
    ''' <remarks></remarks>
    Friend Sub MoveOptionsInExpanded(ByVal TaskIndex As String, Optional CheckSubBranchesAndMinutes As Boolean = False)

        Dim RowsInfo As RowInfo = GetRowsInfo()

        Dim RowInCondensed As Integer
        Dim ActualTaskIndex As String = CommonFunctions.GetSignificantPart(TaskIndex)

        For Condensedrow As Integer = RowsInfo.FirstRowInCondensed To RowsInfo.LastRowInCondensed

            Dim TaskIndex2 As String = GetTaskOfRow(Condensedrow)
            If TaskIndex2 <> "" Then 'actually new implemented, difficult to tell what could happen 
                If TaskIndex2 = TaskIndex Then

                    'we found the correct option
                    'we determine the destination

                    'We add the row at the correct position in expanded

                    Dim boolActualValue As Boolean = CondensedWorksheet.Cells(Condensedrow, Column.IsAnOption).Value > 0 '0 if no value at all

                    Dim boolWasNotAnOption As Boolean = CondensedWorksheet.Cells(Condensedrow, Column.IsAMinute).Value = 1
                    Dim StartTopLevel As Integer = CondensedWorksheet.Cells(Condensedrow, Column.TopLevelInCondensed).Value

                    Dim lastrow As Integer
                    ' Scans forward to the first row whose level is not deeper than the start row.
                    ' The row before it is the last one of the block. If no row stops the scan,
                    ' the counter ends at LastRowInCondensed and the block ends one row above it.
                    For lastrow = Condensedrow + 1 To RowsInfo.LastRowInCondensed - 1
                        If CondensedWorksheet.Cells(lastrow, Column.TopLevelInCondensed).Value <= StartTopLevel Then
                            Exit For
                        End If
                    Next
                    lastrow = lastrow - 1

                    'Paint Everything Blue
                    CondensedWorksheet.Cells(Condensedrow, 0, lastrow, Column.currencyLast).Interior.Color = If(boolActualValue = True, SpreadsheetGear.Colors.LightBlue, SpreadsheetGear.Colors.Transparent)
                    'paint Text Blue
                    CondensedWorksheet.Cells(Condensedrow, 0, lastrow, 3).EntireRow.Font.Color = If(boolActualValue = True, SpreadsheetGear.Colors.DarkBlue, SpreadsheetGear.Colors.Black)
                    'Paint Italic
                    CondensedWorksheet.Cells(Condensedrow, 0, lastrow, 3).EntireRow.Font.Italic = boolActualValue

                    Dim DecimalsToKeep() As Integer = New Integer() {5, 8, 16, 19, 21, 23, 25, 27}
                    For Row As Integer = Condensedrow To lastrow

                        'Paint the Margin column
                        If boolActualValue Then
                            ' On option rows the margin column blends the row's outline colour
                            ' with light blue. Otherwise the outline colour is copied back
                            ' unchanged.
                            CondensedWorksheet.Cells(Row, 1).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(QDAPI.clColorMixer.MixColors(SpreadsheetGear.Drawing.Color.GetDrawingColor(CondensedWorksheet.Cells(Row, Column.HistoOutlineInCondensed).Interior.Color), System.Drawing.Color.LightBlue))
                        Else
                            CondensedWorksheet.Cells(Row, 1).Interior.Color = CondensedWorksheet.Cells(Row, Column.HistoOutlineInCondensed).Interior.Color
                        End If

                        Dim ActualRowIsAnOption As Integer = CondensedWorksheet.Cells(Row, Column.IsAnOption).Value
                        'Put parenthese
                        For Each dete As Integer In DecimalsToKeep
                            Dim ActualFormat As String = CondensedWorksheet.Cells(Condensedrow, dete).NumberFormat
                            ' TrimStart and TrimEnd drop every leading "(" and trailing ")". So
                            ' "#,##0.00" and "(#,##0.00)" both reduce to "#,##0.00", and repeated
                            ' calls never stack parentheses. The base format always comes from the
                            ' block's first row, while each row gets parentheses only from its own
                            ' IsAnOption flag.
                            Dim CleanedFormat As String = ActualFormat.TrimStart("(").TrimEnd(")") 'To be sure that parenthese will not be duplicated

                            If ActualRowIsAnOption = 1 Then
                                CleanedFormat = "(" & CleanedFormat & ")"
                            End If
                            CondensedWorksheet.Cells(Row, dete).NumberFormat = CleanedFormat
                        Next
                        If CondensedWorksheet.Cells(Row, Column.IsAMinute).Value = 1 Then
                            Dim DetailRowInExpanded As Integer = CondensedWorksheet.Cells(Row, Column.ExpandedIndexInCondensed).Value - 1 'We are making a big assumption. Expanded details come directly afterwards Total rows.
                            FormatAsMinute(Row, DetailRowInExpanded)
                        End If

                    Next

                    ' Zero-based row of this task in the expanded sheet. Toplevel below holds the
                    ' bottom row of the block to move, not a level.
                    RowInCondensed = CondensedWorksheet.Cells(Condensedrow, Column.ExpandedIndexInCondensed).Value - 1
                    Dim Toplevel As Integer
                    If CondensedWorksheet.Cells(Condensedrow, Column.IsAMinute).Value = 0 Then
                        Toplevel = CondensedWorksheet.Cells(Condensedrow, Column.ExpandedLastChildRowIndexInCondensed).Value - 1
                    Else
                        ' A minute spans its quantity rows. Example: expanded row 40 with 3
                        ' quantity rows gives bottom row 42.
                        Toplevel = RowInCondensed + CondensedWorksheet.Cells(Condensedrow, Column.QuantityRowsCount).Value - 1 'rowInExpanded - 1 (it has been decremented already when retrieving the value at the prior lines of code
                    End If

                    Dim DestinationInExpanded As Integer = 0
                    If (boolActualValue = True) Then

                        ' Once the item becomes an option, its sub rows move with it in one block,
                        ' so children get no separate pass.
                        CheckSubBranchesAndMinutes = False

                        ' A row already below the option header is in the options section, so
                        ' nothing is moved and the search ends.
                        If RowInCondensed > RowsInfo.OptionHeaderRow Then ' > and not >= because if it is = , the option will be added before the uppler row of the option header.
                            'NOTHING TO DO
                            Exit For
                        Else
                            ' When LastRowInExpanded equals OptionHeaderRow + 2, the options
                            ' section holds no item, so the block goes straight to its end.
                            If RowsInfo.LastRowInExpanded = RowsInfo.OptionHeaderRow + 2 Then
                                DestinationInExpanded = RowsInfo.LastRowInExpanded
                            Else
                                'look for the row
                                Dim LocalTargetPosition As Object = CondensedWorksheet.Cells(Condensedrow, 225).Value 'Conversion is not precise enough
                                ' Finds the first option row whose position is greater than the
                                ' item's stored position, which keeps the options section in
                                ' position order. The result is capped at LastRowInExpanded.
                                For DestinationInExpanded = RowsInfo.OptionHeaderRow + 2 To RowsInfo.LastRowInExpanded
                                    If IsNumeric(ExpandedWorksheet.Cells(DestinationInExpanded, Column.PositionS).Value) AndAlso LocalTargetPosition < ExpandedWorksheet.Cells(DestinationInExpanded, Column.PositionS).Value Then
                                        Exit For
                                    End If
                                Next
                                'if only 1 total in expanded, and we enter the function twice because it checks minutes, we end up with DestinationInExpanded > LastRowInExpanded
                                If DestinationInExpanded > RowsInfo.LastRowInExpanded Then DestinationInExpanded = RowsInfo.LastRowInExpanded
                            End If
                        End If
                    Else
                        ' Only items at or below the option header are moved back. Items already
                        ' among normal rows keep their place.
                        If (RowInCondensed >= RowsInfo.OptionHeaderRow) Then
                            'Rank of Detail in its total branch
                            Dim TargetPosition As Object = CondensedWorksheet.Cells(Condensedrow, 225).Value 'Conversion is not precise enough

                            Dim NextTotalToCheck As Integer = RowsInfo.FirstRowInExpanded
                            ' Finds the first normal row whose position is greater than the
                            ' item's. Meanwhile NextTotalToCheck remembers the last row passed
                            ' whose level is one above the item's.
                            For DestinationInExpanded = RowsInfo.FirstRowInExpanded To RowsInfo.TotalHeaderRow
                                If IsNumeric(ExpandedWorksheet.Cells(DestinationInExpanded, Column.PositionS).Value) Then
                                    If TargetPosition < ExpandedWorksheet.Cells(DestinationInExpanded, Column.PositionS).Value Then
                                        Exit For
                                    Else
                                        If StartTopLevel = ExpandedWorksheet.Cells(DestinationInExpanded, Column.TopLevel).Value + 1 Then
                                            NextTotalToCheck = DestinationInExpanded
                                        End If
                                    End If
                                End If
                            Next
                            ' When the stop row is shallower than a nested item, the item goes to
                            ' the remembered row one level up instead. Only a one-level difference
                            ' is covered. The result is capped at TotalHeaderRow.
                            If StartTopLevel > 1 And StartTopLevel > ExpandedWorksheet.Cells(DestinationInExpanded, Column.TopLevel).Value Then 'Red based only on one TopLevel'' We came to an end, add item at last of the parent (does not handle twolevels difference)
                                DestinationInExpanded = NextTotalToCheck
                            End If
                            If DestinationInExpanded > RowsInfo.TotalHeaderRow Then
                                DestinationInExpanded = RowsInfo.TotalHeaderRow
                            End If
                        End If
                    End If

                    ' A destination of 0 means no move is needed for this item.
                    If DestinationInExpanded > 0 Then
                        Me.frmEstimate.UnprotectBOQ()
                        MoveOptionsInExpanded2(RowInCondensed, Toplevel, DestinationInExpanded)
                        Me.frmEstimate.ProtectBOQ()
                    End If


                    ' Without the recursive flag only the first matching row is handled.
                    If CheckSubBranchesAndMinutes = False Then
                        Exit For
                    End If

                ElseIf CheckSubBranchesAndMinutes Then

                    ' Recurses only into direct children, whose significant part is exactly three
                    ' characters longer than the parent's.
                    If TaskIndex2.StartsWith(ActualTaskIndex) Then
                        Dim SubTaskIndex As String = CommonFunctions.GetSignificantPart(TaskIndex2)
                        If SubTaskIndex.Length = ActualTaskIndex.Length + 3 Then
                            MoveOptionsInExpanded(TaskIndex2, True)
                        End If
                    End If
                End If
            End If
        Next

    End Sub

    Private Sub MoveOptionsInExpanded2()
        MoveOptionsInExpanded2(MoveOptionsTopRow, MoveOptionsBottomRow, MoveOptionsDestination)
    End Sub

    ''' <summary>
    ''' Move options in expanded
    ''' </summary>
    ''' <param name="TopRowInDetailed">Top row to cut from</param>
    ''' <param name="BottomRowInDetailed">Last row to cut</param>
    ''' <param name="Destination">Where to paste</param>
    ''' <remarks></remarks>
    Private Sub MoveOptionsInExpanded2(ByVal TopRowInDetailed As Integer, ByVal BottomRowInDetailed As Integer, ByVal Destination As Integer)

        ' The cut and paste below only run on an STA thread. From an MTA thread the work goes to a
        ' new STA thread that re-enters this method. The arguments travel through the MoveOptions
        ' fields because the thread entry point takes none. Join keeps the caller waiting until
        ' the move is done.
        If System.Threading.Thread.CurrentThread.GetApartmentState() = ApartmentState.MTA Then
            Dim THO As New System.Threading.Thread(AddressOf MoveOptionsInExpanded2)
            THO.Name = "MoveOptionsInExpanded2"
            THO.SetApartmentState(ApartmentState.STA)
            MoveOptionsTopRow = TopRowInDetailed
            MoveOptionsBottomRow = BottomRowInDetailed
            MoveOptionsDestination = Destination
            THO.Start()
            THO.Join()
        Else

            ' The block runs from TopRowInDetailed to BottomRowInDetailed + 1 inclusive, which is
            ' why 2 is added. Example: rows 20 and 24 passed in give rows 20 to 25, six rows.
            Dim RowsCount As Integer = BottomRowInDetailed - TopRowInDetailed + 2

            ' Empty rows are inserted at the destination first, so the cut block is pasted into
            ' its own space and does not overwrite existing rows.
            ExpandedWorksheet.Range(Destination, Column.Realization, Destination + RowsCount - 1, Column.Realization).EntireRow.Insert()

            Dim ActiveCellRow As Integer = Destination
            ' Inserting above the source pushes the source down by RowsCount, so its bounds are
            ' shifted. Inserting below leaves the source in place, but deleting it afterwards
            ' pulls the destination up by RowsCount, and the selected row must follow.
            If Destination < TopRowInDetailed Then
                TopRowInDetailed = TopRowInDetailed + RowsCount
                BottomRowInDetailed = BottomRowInDetailed + RowsCount
            Else
                ActiveCellRow -= RowsCount
            End If

            Dim cmd As New SpreadsheetGear.Commands.CommandRange.Cut(ExpandedWorksheet.Range(TopRowInDetailed, Column.Realization, BottomRowInDetailed + 1, Column.Realization).EntireRow)
            If wbView.ActiveCommandManager.Execute(cmd) Then
                Dim pst As New SpreadsheetGear.Commands.CommandRange.PasteSpecial(ExpandedWorksheet.Range(Destination, Column.Realization, Destination + RowsCount - 1, Column.Realization).EntireRow, SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)
                ' The source rows are deleted only when both the cut and the paste report success.
                ' Otherwise the inserted empty rows remain.
                If wbView.ActiveCommandManager.Execute(pst) Then
                    'row in Expanded
                    ExpandedWorksheet.Range(TopRowInDetailed, Column.Realization, BottomRowInDetailed + 1, Column.Realization).EntireRow.Delete()
                End If
            End If

            If wbView.ActiveTabIndex = 1 Then wbView.RangeSelection = ExpandedWorksheet.Cells(ActiveCellRow, ColumnDesc)

        End If

    End Sub
#End Region


    Friend Sub SetUnitTotal(ByVal ByTotal As Boolean)

        stopWatch = Stopwatch.StartNew

        If frmEstimate.TreeView1.SelectedNode Is Nothing Then
            MsgBox(My.Resources.Estimate_Msg_SelectATaskFirst, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
            frmEstimate.AdaptRibbonDelayed()
            Exit Sub
        End If

        Dim taskInfo As New Estimate.TaskInfo
        Dim taskMask As New Estimate.TaskMask
        taskMask.ByTotal = True
        taskMask.IsAMinute = True
        taskMask.Quantity = True 'in case of a branch (only quantity can change)
        taskInfo.TaskMaskObject = taskMask
        taskInfo.UseTaskMask = True

        ' The selected node's tag is cut to 24 characters. Anything shorter is a header in the
        ' tasklist and nothing is done.
        Dim ActualTaskIndex As String = Left(CStr(frmEstimate.TreeView1.SelectedNode.Tag), 24)
        If ActualTaskIndex.Length = 24 Then 'if not a task but a header in the tasklist, nothing to do

            Dim TaskList As Dictionary(Of String, String) = estimate.GetParenttaskList

            Dim ParentTaskIndex As String = ActualTaskIndex
            ' All tasks sharing the selected task's parent are changed together. A task missing
            ' from the parent list is added as its own parent.
            If TaskList.ContainsKey(ActualTaskIndex) Then
                ParentTaskIndex = TaskList(ActualTaskIndex)
            Else
                TaskList.Add(ActualTaskIndex, ActualTaskIndex)
            End If

            Dim boolAlreadyAWarning As Boolean = False
            ' Every task of the group is checked before anything is written. Any branch cancels
            ' the whole action, and so does a zero quantity when setting by total. The progress
            ' statement question is asked once at most.
            For Each Taskindex As String In TaskList.Keys
                If TaskList(Taskindex) = ParentTaskIndex Then
                    estimate.GetTaskInfo(Taskindex, taskInfo)
                    If taskInfo.IsAMinute = False Then
                        MsgBox(My.Resources.BoQ_Msg_ActionNotAllowedOnBranches, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
                        frmEstimate.AdaptRibbonDelayed()
                        Exit Sub
                    End If

                    If (taskInfo.Quantity = 0) And ByTotal = True Then
                        MsgBox(My.Resources.CannotSetByTotalWhenQty0, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
                        frmEstimate.AdaptRibbonDelayed()
                        Exit Sub
                    End If

                    If estimate.TaskHasProgressStatement(Taskindex) Then
                        If boolAlreadyAWarning = False Then
                            If MsgBox(My.Resources.ProgressAndByTotal, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, My.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.No Then
                                frmEstimate.AdaptRibbonDelayed()
                                Exit Sub
                            Else
                                boolAlreadyAWarning = True
                            End If
                        End If
                    End If
                End If
            Next
            taskInfo.ByTotal = ByTotal
            ' Quantity and IsAMinute were masked in only for the checks above. Clearing them
            ' leaves ByTotal as the only field written for each task.
            taskMask.IsAMinute = False
            taskMask.Quantity = False
            ' All writes and the recalculation form one undo transaction, rolled back as a whole
            ' if anything throws.
            clUndo.BeginTransaction(My.Resources.SetResetTotal, GetPositionInfo, False)
            Try
                Dim listOfTasks As New List(Of String)
                For Each Taskindex As String In TaskList.Keys
                    If TaskList(Taskindex) = ParentTaskIndex Then
                        listOfTasks.Add(Taskindex)
                        clUndo.WriteTaskInfo(taskInfo, Taskindex, False, True, False)
                    End If
                Next
                Me.RecalcAllOrWriteRowsOnly(listOfTasks, True)
                clUndo.CommitTransaction(Nothing)
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            End Try

            estimate.CompensateTargetValueInWBS()
            AdaptLinkShapes()
            ' The undo stack is reset once the user has accepted the progress statement warning.
            If boolAlreadyAWarning Then
                clUndo.InitUndoStack() 'Resetting undo, clearing memory
            End If

            AdaptProgressInExpanded()

            Me.frmEstimate.ComputeAllIfNeeded()

        End If

    End Sub

    Friend Sub SetResetForced(ByVal Forced As Boolean)

        Dim taskInfo As New TaskInfo
        Dim taskMask As New TaskMask
        taskMask.ForcedMode = True
        taskMask.IsAMinute = True
        taskInfo.TaskMaskObject = taskMask
        taskInfo.UseTaskMask = True

        estimate.GetTaskInfo(ActualTaskIndex, taskInfo)

        If taskInfo.IsAMinute = False Then
            MsgBox(My.Resources.BoQ_Msg_ActionNotAllowedOnBranches, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)

        ElseIf Forced = True Then

            ' Forcing needs exactly one unlocked cell in the total, unit price or expression
            ' column. Its current value is then passed to EndEditBOQ as an edit.
            If wbView.RangeSelection.CellCount <> 1 OrElse wbView.RangeSelection.Locked Then
                MsgBox(My.Resources.BoQ_Msg_ForceAPrice, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
            Else

                Dim Col As Integer
                Dim cellContent As String
                Dim boolControl As Boolean 'not in cell

                If wbView.ActiveTabIndex = 0 Then
                    'Condensed

                    Col = wbView.ActiveCell.Column

                    Select Case Col
                        Case Column.Total, Column.UnitPrice, Column.jsExpression

                            cellContent = wbView.ActiveCell.Value.ToString()
                            boolControl = False
                            EndEditBOQ(wbView.ActiveCell.Row, wbView.ActiveCell.Column, cellContent, boolControl, False, "", Nothing, False, False)

                        Case Else
                            MsgBox(My.Resources.BoQ_Msg_ForceAPrice, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)

                    End Select
                Else

                    ' The expanded column is mapped to its condensed column through CondensedRefs
                    ' before the column is checked.
                    Col = CondensedRefs.Item(wbView.ActiveCell.Column)

                    Select Case Col
                        Case Column.Total, Column.UnitPrice, Column.jsExpression

                            cellContent = wbView.ActiveCell.Value.ToString()
                            boolControl = False
                            EndEditBOQ(wbView.ActiveCell.Row, wbView.ActiveCell.Column, cellContent, boolControl, False, "", Nothing, False, False)

                        Case Else
                            MsgBox(My.Resources.BoQ_Msg_ForceAPrice, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)

                    End Select
                End If
            End If
        Else

            ' Only False reaches this branch, so ForcedMode is written as CInt(False) = 0.
            ' Clearing the IsAMinute mask leaves ForcedMode as the only field written.
            taskInfo.ForcedMode = CInt(Forced)
            taskMask.IsAMinute = False
            clUndo.BeginTransaction(My.Resources.ResetForced, GetPositionInfo, False)
            Try
                clUndo.WriteTaskInfo(taskInfo, ActualTaskIndex, False, True, False)

                RecalcAllOrWriteRowsOnly(ActualTaskIndex)

                clUndo.CommitTransaction(Nothing)
            Catch ex As Exception
                clUndo.RollBackTransaction()
                MyError(ex, True)
            End Try
            estimate.CompensateTargetValueInWBS()
        End If

        frmEstimate.ComputeAllIfNeeded()
        frmEstimate.AdaptRibbonDelayed()

    End Sub

    ''' <summary>
    ''' Hides the detailed lines of the branch
    ''' </summary>
    ''' <param name="RowInCondensed"></param>
    ''' <remarks></remarks>
    Friend Sub CollapseBranch(ByVal RowInCondensed As Integer)

        If IsNumeric(CondensedWorksheet.Cells(RowInCondensed, Column.ExpandedIndexInCondensed).Value) AndAlso IsNumeric(CondensedWorksheet.Cells(RowInCondensed, Column.ExpandedLastChildRowIndexInCondensed).Value) Then 'Against the frequent bug where a branch is collapsed just addafter a new a branch added in menu
            Dim FirstRowDetailed As Integer = CondensedWorksheet.Cells(RowInCondensed, Column.ExpandedIndexInCondensed).Value - 1 'The -1 is added because ExpandedIndexInCondensed is the 1st row in Condensed Task which is about the same task in expanded mode. 
            Dim LastRowDetailed As Integer = CondensedWorksheet.Cells(RowInCondensed, Column.ExpandedLastChildRowIndexInCondensed).Value - 1 'The -1 is added to include the header of the branch within the collapsed branch.
            If FirstRowDetailed >= 13 AndAlso LastRowDetailed > FirstRowDetailed + 1 Then 'We check the 13 value in against the Free Area.
                Me.frmEstimate.UnprotectBOQ()
                ' Rows between the branch header and its last row are hidden, and both end rows
                ' stay visible. Example: first 20 and last 25 hide rows 21 to 24. The condition
                ' above requires at least one row in between.
                ExpandedWorksheet.Cells(FirstRowDetailed + 1, 0, LastRowDetailed - 1, 0).EntireRow.Hidden = True
                Me.frmEstimate.ProtectBOQ()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Display the detailed lines of the branch
    ''' </summary>
    ''' <param name="RowInCondensed"></param>
    ''' <remarks></remarks>
    Friend Sub ExpandBranch(ByVal RowInCondensed As Integer)

        If IsNumeric(CondensedWorksheet.Cells(RowInCondensed, Column.ExpandedIndexInCondensed).Value) AndAlso IsNumeric(CondensedWorksheet.Cells(RowInCondensed, Column.ExpandedLastChildRowIndexInCondensed).Value) Then 'Against the frequent bug where a branch is collapsed just addafter a new a branch added in menu
            Dim FirstRowDetailed As Integer = CondensedWorksheet.Cells(RowInCondensed, Column.ExpandedIndexInCondensed).Value - 1 'The -1 is added because ExpandedIndexInCondensed is the 1st row in Condensed Task which is about the same task in expanded mode. 
            Dim LastRowDetailed As Integer = CondensedWorksheet.Cells(RowInCondensed, Column.ExpandedLastChildRowIndexInCondensed).Value - 1 'The -1 is added to include the header of the branch within the collapsed branch.
            If FirstRowDetailed >= 13 AndAlso LastRowDetailed > FirstRowDetailed + 1 Then 'We check the 13 value in against the Free Area.
                Me.frmEstimate.UnprotectBOQ()
                ' The same rows that CollapseBranch hides are shown again.
                ExpandedWorksheet.Cells(FirstRowDetailed + 1, 0, LastRowDetailed - 1, 0).EntireRow.Hidden = False
                Me.frmEstimate.ProtectBOQ()
            End If
        End If

    End Sub

    Friend Sub CollapseBranches(ByVal CollapsedBranches As List(Of String))

        If CollapsedBranches Is Nothing Then Exit Sub

        ExpandBranch(2) 'Expand bt WBS, CollapsedBranch removes this row from the hidden rows to be reapplied at the end

        Dim RowsInfo As clBoq.RowInfo = GetRowsInfo()

        For Condensedrow As Integer = RowsInfo.FirstRowInCondensed To RowsInfo.LastRowInCondensed
            ' Only branch rows whose task index text is in the list are collapsed. Minutes are
            ' never collapsed here.
            If CondensedWorksheet.Cells(Condensedrow, Column.IsAMinute).Value = 0 AndAlso CollapsedBranches.Contains(CondensedWorksheet.Cells(Condensedrow, Column.TaskIndexInCondensed).Text) Then
                CollapseBranch(Condensedrow)
            End If
        Next

    End Sub

#Region "Find & Replace"

    Private Enum ValidRangeType
        All
        ForMoveColumns
        AllExceptFreeArea
        NormalRowsAndTotals
        NormalRowsAndSubTotals
        FreeArea
    End Enum

    ''' <summary>
    ''' Returns the range from the range selection which are in a data area. Null if not possible (not in Expanded/Detailed, in header area, etc...)
    ''' </summary>
    ''' <returns>The range from the range selection which are in a data area</returns>
    ''' <remarks></remarks>
    Private Function GetValidRange(ByVal Rangetype As ValidRangeType, Optional ByVal Range As SpreadsheetGear.IRange = Nothing) As IRange
        If Range Is Nothing Then
            Range = wbView.RangeSelection
        End If
        ' A range in WBS is returned whole, limited only to the used range.
        If GetContext2(Range, False, False) = Context.CELLS_RANGE_IN_WBS Then
            Return Range
        ElseIf Range.Worksheet.Index = 1 Then

            ' On the worksheet at index 1 the selection is cut down to the rows of the chosen
            ' area.
            Dim RowsInfo As RowInfo = GetRowsInfo()
            Dim BigArea As IRange = Nothing
            'Special case for Delete calls to this function
            If GetContext(Range) <> Context.HELP_MESSAGE_DIALOG Then

                ' The areas differ only at their edges. ForMoveColumns starts at row 0, and
                ' AllExceptFreeArea keeps the option header row. NormalRowsAndTotals and
                ' NormalRowsAndSubTotals start one row below that header, and
                ' NormalRowsAndSubTotals stops at LastNormalRow. FreeArea spans from FreeArea to
                ' just above the option header.
                Select Case Rangetype
                    Case ValidRangeType.All
                        'detail + Total    
                        BigArea = ExpandedWorksheet.Range(RowsInfo.FirstRowInExpanded, Column.Realization, RowsInfo.LastRowInExpanded, Column.Realization).EntireRow
                    Case ValidRangeType.ForMoveColumns
                        'Detail in desc and BoQ
                        'details + total (only Options)
                        BigArea = ExpandedWorksheet.Range(0, Column.Realization, RowsInfo.FreeArea - 1, Column.Realization).EntireRow
                        BigArea = BigArea.Union(ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow, Column.Realization, RowsInfo.LastRowInExpanded, Column.Realization).EntireRow)
                    Case ValidRangeType.AllExceptFreeArea
                        'Detail in desc and BoQ
                        'details + total (only Options)
                        BigArea = ExpandedWorksheet.Range(RowsInfo.FirstRowInExpanded, Column.Realization, RowsInfo.FreeArea - 1, Column.Realization).EntireRow
                        BigArea = BigArea.Union(ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow, Column.Realization, RowsInfo.LastRowInExpanded, Column.Realization).EntireRow)
                    Case ValidRangeType.NormalRowsAndTotals
                        'Detail in desc and BoQ
                        'details + total (except Options)
                        BigArea = ExpandedWorksheet.Range(RowsInfo.FirstRowInExpanded, Column.Realization, RowsInfo.FreeArea - 1, Column.Realization).EntireRow
                        BigArea = BigArea.Union(ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow + 1, Column.Realization, RowsInfo.LastRowInExpanded, Column.Realization).EntireRow)
                    Case ValidRangeType.NormalRowsAndSubTotals
                        'Detail in desc and BoQ
                        'details + total (except Options)
                        BigArea = ExpandedWorksheet.Range(RowsInfo.FirstRowInExpanded, Column.Realization, RowsInfo.LastNormalRow, Column.Realization).EntireRow
                        BigArea = BigArea.Union(ExpandedWorksheet.Range(RowsInfo.OptionHeaderRow + 1, Column.Realization, RowsInfo.LastRowInExpanded, Column.Realization).EntireRow)
                    Case ValidRangeType.FreeArea
                        'Detail in desc and BoQ
                        'details + total (except Options)
                        BigArea = ExpandedWorksheet.Range(RowsInfo.FreeArea, Column.Realization, RowsInfo.OptionHeaderRow - 1, Column.Realization).EntireRow
                End Select
                Range = Range.Intersect(BigArea)
            End If
        End If
        ' Whatever the sheet, the result is limited to the used range.
        If Range IsNot Nothing Then Range = Range.Intersect(Range.Worksheet.UsedRange)
        Return Range

    End Function

#End Region

    Friend Sub RemoveValuesAtBranches()

        If wbView.ActiveTabIndex <> 1 Then Exit Sub 'not implemented here in WBS


        Dim CurrentContext As Context = GetContext(True, 0, False, False, Nothing)
        If CurrentContext = Context.CELLS_RANGE_IN_BOQ Then
            ' One command is reused for every column of the selection, so its parameters are
            ' cleared before each run.
            Using cmd As New SQLiteCommand("", estimate.EstimateConnection)
                For CurrentColumn As Integer = wbView.RangeSelection.Column To wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1
                    Select Case CurrentColumn
                        Case ColumnOwner
                            Dim boolControl As Boolean
                            ' Row 13 is passed so the value is not written into the total column
                            ' of the expanded view, as with total columns below.
                            EndEditBOQ(13, CurrentColumn, "", boolControl, False, "", Nothing, True, False)
                        Case ColumnGuid
                            'Unchanged
                        Case Else
                            Dim Fieldname As String = ExpandedWorksheet.Cells(Common.Row.FieldnameOrTaskInfo, CurrentColumn).Text
                            Select Case Fieldname
                                Case "TaskInGantt"
                                    'Delete Condensed only
                                    cmd.CommandText = "Update BoQ Set BoQKeyInGantt = '' Where ProgressStatementItBelongs = @ProgressStatement AND BOQIsAMinute = 0"
                                    cmd.Parameters.Clear()
                                    cmd.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
                                    ' Clears the Gantt key on every branch row of the current
                                    ' progress statement, not only the selected cells. The Gantt
                                    ' info in WBS is then refreshed.
                                    cmd.ExecuteNonQuery()
                                    frmEstimate.EstimateCalc.AdaptAllGanttInfoInWBS()

                                Case "_Document", "_Workbook", "_HasWBSVariables", "_VariablesWorkbook"
                                    'no action

                                Case Else
                                    'Expanded
                                    'Total, prices and minutes on quantity only
                                    'Quantity : update then recompute (that is why we check the second column
                                    If GetContextOfCol(CurrentColumn, False) = Context.CELLS_RANGE_IN_BOQ Then
                                        Dim TimeSpecification As String = ""
                                        ' Only total-type special columns are cleared. Minutes
                                        ' columns and all other types are left unchanged.
                                        Select Case frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(Common.Row.FieldnameOrTaskInfo, CurrentColumn).Text, TimeSpecification)
                                            Case frmSpecialColumn.SpecialColumnType.ColumnTotal
                                                Dim boolControl As Boolean
                                                EndEditBOQ(13, CurrentColumn, "", boolControl, False, "", Nothing, True, False) 'The 13 is to signify we are not writing in the total column of the Expanded view.
                                            Case frmSpecialColumn.SpecialColumnType.ColumnNormalMinutes, frmSpecialColumn.SpecialColumnType.ColumnAlternateMinutes 'case minutes because of "quantity"
                                            Case Else
                                        End Select
                                    End If
                            End Select
                    End Select
                Next
            End Using
        Else
            MsgBox(My.Resources.OnlyAllowedForUserColumns, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
        End If

    End Sub

End Class
End Namespace
