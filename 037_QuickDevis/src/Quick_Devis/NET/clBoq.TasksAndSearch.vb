Imports QDAPI.Common
Imports QDAPI.Interop.ColumnDefiner
Imports LorsaTro.Common
Imports LorsaTro.ManagementBridge

Imports System.Data.SQLite
Imports System.Drawing

Imports SG = SpreadsheetGear
Imports SGDrawing = SpreadsheetGear.Drawing
Imports SGAdvancedCells = SpreadsheetGear.Advanced.Cells

Imports Ixdaza.Macro

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands





#Region "Navigation in BoQ"
    ''' <summary>
    ''' Brings the user to a given task
    ''' </summary>
    Friend Sub NavigateToTaskAndRow(ByVal taskindex As String, ByVal row As Integer, Optional ColumnRef As Integer = -1, Optional ByVal OnTotalRow As Boolean = False, Optional ByVal ForBookmarks As Boolean = False)
        Dim WhereAmI As String

        WhereAmI = frmEstimate.WhereAmI(False, False)
        Select Case WhereAmI
            Case "A"
                ' A ColumnRef of 0 or more forces the jump even inside the same task. The expanded
                ' case below tests <> -1 instead.
                If GetTaskOfActiveCell(0) <> taskindex Or ColumnRef >= 0 Then
                    'Jumping in the Condensed sheet only if the current row is in a different task or requesting to jump to another column
                    wbView.ActiveTabIndex = 0
                    ' Column indices of 300 or more are ignored, and the active column is kept.
                    If ColumnRef >= 0 And ColumnRef < 300 Then
                        CondensedWorksheet.Cells(row, ColumnRef).Activate()
                    Else
                        CondensedWorksheet.Cells(row, CondensedWorksheet.WindowInfo.ActiveCell.Column).Activate()
                    End If
                    If CondensedWorksheet.Cells(row, 0).EntireRow.Hidden Then CondensedWorksheet.Cells(row, 0).EntireRow.Hidden = False
                    _ActualTaskIndex = taskindex
                    AdaptRibbon()
                End If
            Case "B", "C1"
                If GetTaskOfActiveCell(1) <> taskindex Or ColumnRef <> -1 Then
                    'Jumping in the Expanded sheet only if the current row is in a different task or requesting to jump to another column
                    Dim ExpandedRow As Integer = 0

                    ' Column 226 holds a one-based expanded row. A 0 there gives -1, and then
                    ' nothing is done.
                    ExpandedRow = CondensedWorksheet.Cells(row, 226).Value - 1
                    If ExpandedRow <> -1 Then
                        If OnTotalRow Then
                            ' For a row with 0 in column 221, the target is the total row from
                            ' column 228 instead of the first row.
                            If CondensedWorksheet.Cells(row, 221).Value = 0 Then
                                ExpandedRow = CondensedWorksheet.Cells(row, 228).Value - 1
                            End If
                        End If

                        Dim columnsel As Integer = ExpandedWorksheet.WindowInfo.ActiveCell.Column
                        Dim entirerow As Boolean = ForBookmarks
                        If ColumnRef <> -1 Then
                            If ColumnRefs.ContainsKey(ColumnRef) Then
                                columnsel = ColumnRefs(ColumnRef)
                                ' For bookmarks the whole row is selected unless the mapped column
                                ' is visible in the expanded sheet.
                                If ForBookmarks AndAlso Not Me.ExpandedWorksheet.Cells(0, ColumnRefs(ColumnRef)).EntireColumn.Hidden Then
                                    entirerow = False
                                End If
                            ElseIf Not ForBookmarks Then
                                MdlCommonQDV.MsgBox(My.Resources.Resources.RequestedColumnDoesNotExist, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                            End If

                        End If


                        wbView.ActiveTabIndex = 1
                        If entirerow Then
                            wbView.RangeSelection = ExpandedWorksheet.Cells(ExpandedRow, columnsel).EntireRow
                        Else
                            Dim SelectedCell As SG.IRange = ExpandedWorksheet.Cells(ExpandedRow, columnsel)
                            Dim SelectedRow As SG.IRange = SelectedCell.EntireRow

                            wbView.RangeSelection = SelectedRow
                            ' Selects the whole row while keeping the requested cell active.
                            wbView.ActiveWorksheetWindowInfo.SetSelection(SelectedRow, SelectedCell, 0)
                        End If

                        If Me.frmEstimate.frmAllVersionsWBS IsNot Nothing Then
                            ShowAllVersions()
                        End If

                        _ActualTaskIndex = taskindex
                        AdaptRibbon()
                    End If
                End If
        End Select
    End Sub



    ''' <summary>
    ''' Places the proper formula in the BOQ records of all the parents of the record at the given row
    ''' </summary>
    ''' <param name="StartingRow">First row at which the formula needs to be copied. The records above it will be looped up in order to find which records to fill in</param>
    Private Sub PlaceFormulasInAllParents(ByVal StartingRow As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim row As Integer

        Dim ReducedCode As String
        Dim ActualCode As String = QDAPI.Common.SignificantPart(CondensedWorksheet.Cells(StartingRow, 220).Text)

        row = StartingRow - 1
        ' Each level of the code takes three characters, so this loop runs once per level; j
        ' itself is never read. For "001002003" the upward scan first meets the nearest row with 0
        ' in column 221 whose code is a prefix, such as "001002", and then continues above it for
        ' "001".
        For j = Len(ActualCode) To 3 Step -3
            ' Rows 0 and 1 are never examined. After a match, the next level's scan starts just
            ' above the row found, so no row gets its formula twice.
            For i = row To 2 Step -1
                If CondensedWorksheet.Cells(i, 221).Value = 0 Then
                    ReducedCode = QDAPI.Common.SignificantPart(CondensedWorksheet.Cells(i, 220).Text)

                    If ReducedCode = Left(ActualCode, Len(ReducedCode)) Then
                        PlaceProperFormulaInBOQBranch(i)
                        row = i - 1

                        Exit For
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Tells whether a zero-based expanded row is a total row.
    ''' </summary>
    Private Function ItsATotalRow(ByVal Row As Integer) As Boolean
        Dim FoundTheTotalRowOK As Boolean = False

        ' Column 228 of condensed row 2 holds a one-based expanded row. With VAT enabled, the two
        ' rows after it also count as total rows.
        If CondensedValues.Item(2, 228).Number - 1 = Row Then
            FoundTheTotalRowOK = True
        ElseIf frmEstimate.VATEnabled AndAlso (CondensedValues.Item(2, 228).Number = Row Or CondensedValues.Item(2, 228).Number + 1 = Row) Then
            FoundTheTotalRowOK = True
        ElseIf Not IsNothing(ExpandedWorksheet.Cells.Item(Row, 5).Value) AndAlso CondensedWorksheet.Cells.Item(ExpandedWorksheet.Cells.Item(Row, 5).Value - 1, 228).Value = Row + 1 Then
            FoundTheTotalRowOK = True
        Else
            FoundTheTotalRowOK = False
        End If

        ItsATotalRow = FoundTheTotalRowOK
    End Function

#End Region

#Region "Add/Delete/Backup/Paste Records "


    ''' <summary>
    ''' Makes the changes required in the BoQ after a new task has been created
    ''' </summary>
    ''' <param name="RowToInsertFrom">Row from which the insertion into the BoQ started from</param>
    ''' <param name="RowOfParentNode"> Row index in the condensed sheet of the node used to create the new node. This will be relevant only if VAT is used 
    ''' so we can place a formula in the total row in the case in which the first task is created</param>
    ''' <param name="CurrentNodeId">ID of the node that was selected when a new task was created</param>
    ''' <param name="NewTask">ID of the new task</param>
    Friend Sub NewTaskCreated(ByVal RowToInsertFrom As Integer, ByVal RowOfParentNode As Integer, ByVal CurrentNodeId As String, ByVal NewTask As String)
        wbView.BeginUpdate()

        Try
            Dim TotalRowExpanded As Integer = 0
            ' This is the last expanded row of the task: the first row from column 226 plus the
            ' count in column 227, both made zero-based. With 10 and 2 it is row 10.
            TotalRowExpanded = CondensedWorksheet.Cells(RowToInsertFrom, 226).Value - 1 + CondensedWorksheet.Cells(RowToInsertFrom, 227).Value - 1

            Dim NewRowInExpanded As Integer = 0
            Dim NewRowInCondensed As Integer = 0

            ' From a row with 0 in column 221, the new record goes after everything under the
            ' node. The LIKE count includes the node itself, so RowToInsertFrom plus the count is
            ' the row just past the last descendant. In the expanded sheet the two new rows sit
            ' directly below the total row from column 228.
            If CondensedWorksheet.Cells(RowToInsertFrom, 221).Value = 0 Then
                Dim NumberOfRequiredRows As Integer = 0
                NumberOfRequiredRows = CountRecordsInBOQ("WHERE `BOQHexIndex` LIKE '" & Replace(QDAPI.Common.SignificantPart(CurrentNodeId), "'", "''") & "%'")

                NewRowInCondensed = RowToInsertFrom + NumberOfRequiredRows
                NewRowInExpanded = CondensedWorksheet.Cells(RowToInsertFrom, 228).Value + 1
            Else
                NewRowInCondensed = RowToInsertFrom + 1
                ' With the values from the example above, the new expanded rows are 11 and 12.
                NewRowInExpanded = TotalRowExpanded + 2
            End If

            'Inserting a blank row in both the expanded and condensed sheets
            CondensedWorksheet.Range(NewRowInCondensed, 0).EntireRow.Insert()
            ' The new task gets two expanded rows, NewRowInExpanded - 1 and NewRowInExpanded,
            ' against a single condensed row.
            ExpandedWorksheet.Range(NewRowInExpanded - 1, 0, NewRowInExpanded, 0).EntireRow.Insert()


            'Inserting the data for the new task in the new blank row
            Dim rsNewTaskDetailsInfo As New DataTable
            Dim NewTaskData As DataRow

            wbView.ActiveWorkbookSet.Calculate()

            rsNewTaskDetailsInfo = OpenRecordset("WHERE `BOQHexIndex` = '" & Replace(NewTask, "'", "''") & "'")
            ' Rows(0) throws when the new task is not found. The catch then reports it, and the
            ' blank rows already inserted remain.
            NewTaskData = rsNewTaskDetailsInfo.Rows(0)
            ' A sibling is written with SignificantLevel(CurrentNodeId) - 1. The subtask path
            ' passes the level unchanged.
            WriteRowToWorkbook(NewRowInCondensed, NewTaskData, QDAPI.Common.SignificantLevel(CurrentNodeId) - 1, (NewRowInExpanded), 65536, -1, False)
            ResetRangeInWbs(NewRowInCondensed, NewRowInCondensed, NewRowInExpanded - 1, NewRowInExpanded)

            SetRowHeight(NewRowInExpanded - 1, NewRowInExpanded)
            wbView.ActiveWorkbookSet.Calculate()
            ' In minute-font mode the font size is 8. Otherwise it is one more than the value in
            ' column 2 of the new row.
            FormatRow(NewRowInExpanded, NewRowInExpanded, If(frmEstimate.BoQFontsMinuteMode, 8, ExpandedWorksheet.Cells(NewRowInExpanded, 2).Value + 1), True, False, False, True)

            FormatAsMinute(NewRowInCondensed, NewRowInExpanded)

            'We add the formulas for the interface columns into the new row created
            For i = 26 To MaxCol
                Dim FieldName As String = ExpandedWorksheet.Cells(7, i).Text
                ' Row 0 marks user columns, and row 7 holds the field name. "Description".ToUpper
                ' gives "DESCRIPTION", so only field names starting with upper-case DESCRIPTION_
                ' or UNIT_ are excluded.
                If ExpandedWorksheet.Cells(0, i).Text = "User" AndAlso MinutesFields.ContainsKey(FieldName) AndAlso Not FieldName.StartsWith("Description".ToUpper & "_") AndAlso Not FieldName.StartsWith("Unit".ToUpper & "_") Then
                    AdaptWBSColumnInExpanded(NewTask, i, FieldName)
                End If
            Next

            'We add the Gantt information in the column dedicated to that in Expanded so there is consistency with the Condensed Sheet
            If estimate.GanttInWBS Then
                frmEstimate.EstimateCalc.AdaptAllGanttInfoInWBS()
            End If


            If RowOfParentNode > 0 Then
                PlaceProperFormulaInBOQBranch(RowOfParentNode)
            Else
                'PlaceProperFormulaInBOQBranch cannot work with a row of 0, so the user is warned instead
                MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.BoQ_Msg_CannotCreateNewTask, vbCrLf & vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Error, 0)
            End If

            ApplyConditionalFormattingToRow(NewRowInExpanded)

            AdaptDisplayReference()


        Catch ex As Exception
            MyError(ex, True)
        Finally
            ' Runs after an error as well, so the view never stays in update mode.
            wbView.EndUpdate()
            wbView.Refresh()
        End Try
    End Sub

    Friend Sub NewSubTaskCreated(ByVal RowToInsertFrom As Integer, ByVal CurrentNodeId As String, ByVal NewTask As String)
        wbView.BeginUpdate()

        Try

            Dim NewTotalRowInExpanded As Integer = 0
            Dim NewTotalRowInCondensed As Integer = 0
            Dim TotalRowExpanded As Integer = 0

            Dim rsBelowRows As New DataTable
            rsBelowRows = OpenRecordset("WHERE `BOQHexIndex` LIKE '" & Replace(QDAPI.Common.SignificantPart(CurrentNodeId), "'", "''") & "%'")

            Dim NewTaskExpandedData, NewTaskData As DataRow

            NewTaskExpandedData = rsBelowRows.Rows(0)    'The first record returned represent the task selected

            NewTotalRowInCondensed = RowToInsertFrom

            TotalRowExpanded = CondensedWorksheet.Cells(RowToInsertFrom, 226).Value - 1

            NewTotalRowInExpanded = TotalRowExpanded + CondensedWorksheet.Cells(RowToInsertFrom, 227).Value - 1

            ' Two records means the selected task plus the new subtask only. The task had no
            ' children before, so its rows are rebuilt rather than a single row being inserted.
            If rsBelowRows.Rows.Count = 2 Then      'the task was empty
                Dim Repport As String

                Repport = CondensedWorksheet.Cells(RowToInsertFrom, 220).Text

                Dim DoNotCreateNewTask As Boolean = False

                ' The root code keeps its condensed row, and FillInBooks is told not to create a
                ' new task for it.
                If CurrentNodeId <> "001000000000000000000000" Then
                    ' String.Format here only turns the number into text. As a one-based A1 row,
                    ' NewTotalRowInCondensed + 1 addresses the selected task's own condensed row,
                    ' which FillInBooks then refills from Repport.
                    CondensedWorksheet.Range(String.Format(NewTotalRowInCondensed + 1, "0") & ":" & String.Format(NewTotalRowInCondensed + 1, "0")).EntireRow.Delete()
                Else
                    DoNotCreateNewTask = True
                End If
                ' Removes the task's expanded rows from its first row through one row past its
                ' last, so FillInBooks can rebuild them starting at TotalRowExpanded.
                ExpandedWorksheet.Range(String.Format(TotalRowExpanded + 1, "0") & ":" & String.Format(NewTotalRowInExpanded + 1 + 1, "0")).EntireRow.Delete()

                FillInBooks(Repport, NewTotalRowInCondensed, TotalRowExpanded, 10, DoNotCreateNewTask, True)

                SetRowHeight(NewTotalRowInCondensed)
                PlaceFormulasInAllParents(RowToInsertFrom + 1)
            Else
                ' The task already has children, so the new row goes directly under it. Only this
                ' parent's formula is refreshed below.
                Dim NewRowInCondensed As Integer = RowToInsertFrom + 1
                Dim NewRowInExpanded As Integer = NewTotalRowInExpanded + 2

                CondensedWorksheet.Range(NewRowInCondensed, 0).EntireRow.Insert()
                ExpandedWorksheet.Range(NewRowInExpanded - 1, 0, NewRowInExpanded, 0).EntireRow.Insert()
                wbView.ActiveWorkbookSet.Calculate()
                ResetRangeInWbs(NewRowInCondensed, NewRowInCondensed, NewRowInExpanded - 1, NewRowInExpanded)

                rsBelowRows = OpenRecordset("WHERE `BOQHexIndex` LIKE '" & Replace(SignificantPart(NewTask), "'", "''") & "%'")
                NewTaskData = rsBelowRows.Rows(0)

                ' The level is passed unchanged, one deeper than a sibling written by
                ' NewTaskCreated.
                WriteRowToWorkbook(NewRowInCondensed, NewTaskData, SignificantLevel(CurrentNodeId), (NewRowInExpanded), 65536, -1, False)
                SetRowHeight(NewRowInExpanded - 1, NewRowInExpanded)

                FormatAsMinute(NewRowInCondensed, NewRowInExpanded)
                FormatRow(NewRowInExpanded, NewRowInExpanded, If(frmEstimate.BoQFontsMinuteMode, 8, ExpandedWorksheet.Cells(NewRowInExpanded, 2).Value + 1), True, False, False, True)
                PlaceProperFormulaInBOQBranch(RowToInsertFrom)
                ApplyConditionalFormattingToRow(NewRowInExpanded)

            End If
            For i = 26 To MaxCol
                Dim FieldName As String = ExpandedWorksheet.Cells(7, i).Text
                If ExpandedWorksheet.Cells(0, i).Text = "User" AndAlso MinutesFields.ContainsKey(FieldName) AndAlso Not FieldName.StartsWith("Description".ToUpper & "_") AndAlso Not FieldName.StartsWith("Unit".ToUpper & "_") Then
                    AdaptWBSColumnInExpanded(NewTask, i, FieldName)
                End If
            Next

            'We add the Gantt information in the column dedicated to that in Expanded so there is consistency with the Condensed Sheet
            If estimate.GanttInWBS Then
                frmEstimate.EstimateCalc.AdaptAllGanttInfoInWBS()
            End If

            ReFormat()

            AdaptDisplayReference()

        Catch ex As Exception
            MyError(ex, True)
        Finally
            wbView.EndUpdate()
            wbView.Refresh()
        End Try

    End Sub

    ''' <summary>
    ''' Makes the required changes in the BoQ after a task/branch has been deleted
    ''' </summary>
    ''' <param name="FirstRowToDelete">Index Of the first row that was delete</param>
    ''' <param name="LastRowToDelete">Index of the last row deleted</param>
    ''' <param name="DeletingABranch">True if the node deleted was a branch containing some task</param>
    Friend Sub DeleteTheTaskOrBranch(ByVal FirstRowToDelete As Integer, ByVal LastRowToDelete As Integer, ByVal LastInBranch As Boolean, ByVal DeletingABranch As Boolean, ByVal ParentNodeID As String)
        wbView.BeginUpdate()
        ' Calculation stays manual through all deletes and is restored in Finally. There is no
        ' Catch, so an error still propagates once the view is restored.
        wbView.ActiveWorkbookSet.Calculation = SG.Calculation.Manual


        Try
            Dim TotalRowExpanded As Integer = 0
            TotalRowExpanded = CondensedWorksheet.Cells(FirstRowToDelete, 226).Value - 1 'First row appearing

            Dim LastDeletedTotalRowInExpanded As Integer = 0
            LastDeletedTotalRowInExpanded = TotalRowExpanded + CondensedWorksheet.Cells(FirstRowToDelete, 227).Value - 1


            Dim PreviousValidTotalRowExpanded As Integer = 0

            ' The previous total row is looked up only when the zero-based total row read from
            ' condensed row 2 is past row 7. Otherwise it stays 0, and only the deleted block is
            ' removed.
            If LastInBranch And CondensedValues.Item(2, 228).Number - 1 > 7 Then
                PreviousValidTotalRowExpanded = CondensedWorksheet.Cells(FirstRowToDelete - 1, 228).Value - 1
            End If

            If DeletingABranch Then
                ' For a branch, the deleted range ends at its total row from column 228.
                LastDeletedTotalRowInExpanded = CondensedWorksheet.Cells(FirstRowToDelete, 228).Value - 1
            End If

            If PreviousValidTotalRowExpanded = 0 Then
                ' Rows in an A1 address are one-based, so this removes zero-based rows
                ' TotalRowExpanded - 1 through LastDeletedTotalRowInExpanded. With 11 in column
                ' 226 and 2 in column 227 the address is "10:12", which removes rows 9 to 11.
                ExpandedWorksheet.Range(String.Format(TotalRowExpanded, "0") & ":" & String.Format(LastDeletedTotalRowInExpanded + 1, "0")).EntireRow.Delete()
            ElseIf PreviousValidTotalRowExpanded < TotalRowExpanded Then
                ExpandedWorksheet.Range(String.Format(TotalRowExpanded, "0") & ":" & String.Format(LastDeletedTotalRowInExpanded + 1, "0")).EntireRow.Delete()
                ' "n:n+1" removes zero-based rows n - 1 and n.
                ExpandedWorksheet.Range(String.Format(PreviousValidTotalRowExpanded, "0") & ":" & String.Format(PreviousValidTotalRowExpanded + 1, "0")).EntireRow.Delete()
            Else

                ExpandedWorksheet.Range(String.Format(PreviousValidTotalRowExpanded, "0") & ":" & String.Format(PreviousValidTotalRowExpanded + 1, "0")).EntireRow.Delete()
                ExpandedWorksheet.Range(String.Format(TotalRowExpanded, "0") & ":" & String.Format(LastDeletedTotalRowInExpanded + 1, "0")).EntireRow.Delete()
            End If

            ' Removes zero-based condensed rows FirstRowToDelete through LastRowToDelete
            ' inclusive.
            CondensedWorksheet.Range(String.Format(FirstRowToDelete + 1, "0") & ":" & String.Format(LastRowToDelete + 1, "0")).EntireRow.Delete()


            wbView.ActiveWorkbookSet.Calculate()

            ' The row at FirstRowToDelete - 1 lost its last child, so it is rewritten from the
            ' database. Its column 226 is read again after the recalculation because the deletes
            ' moved the rows.
            If LastInBranch Then
                Dim rsNewTaskData As New DataTable
                rsNewTaskData = OpenRecordset("WHERE `BOQHexIndex` = '" & Replace(ParentNodeID, "'", "''") & "'")
                If rsNewTaskData.Rows.Count > 0 Then
                    TotalRowExpanded = CondensedWorksheet.Cells(FirstRowToDelete - 1, 226).Value - 1
                    WriteRowToWorkbook(FirstRowToDelete - 1, rsNewTaskData.Rows.Item(0), SignificantLevel(ParentNodeID) - 1, (TotalRowExpanded), 65536, -1, False)
                End If
                wbView.ActiveWorkbookSet.Calculate()

                ' Runs even when the parent record was not found above.
                WriteRowToWorkbook(ParentNodeID, False, False, False)

                ' If the parent was not found, TotalRowExpanded still holds the value read before
                ' the deletes.
                FormatAsMinute(FirstRowToDelete - 1, TotalRowExpanded)
            End If

            AdaptValues("")

            AdaptDisplayReference()
            AdaptRibbon()

            wbView.AdaptThumbNailLevel(CondensedWorksheet)
        Finally
            wbView.ActiveWorkbookSet.Calculation = SG.Calculation.Automatic
            wbView.EndUpdate()
            wbView.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' After a copy paste in the BoQ we make the required changes
    ''' </summary>
    ''' <param name="RowToInsertFrom">Index of the row after which the branch pasted was inserted in in the condensed version</param>
    ''' <param name="CurrentNodeHasChildren">True if the record where the branch was pasted has one or more children records ( immediate or a lower level)</param>
    ''' <param name="PasteAsSubTask">True if the branch was pasted by selecting Paste as sub task mode</param>
    ''' <param name="CurrentNodeID">ID of the record selected when this command was used</param>
    ''' <param name="IDofFirstNodePasted">ID of the record that was pasted as a child of the CUrrentNodeID </param>
    Friend Sub PasteABranch(ByVal RowToInsertFrom As Integer, ByVal CurrentNodeHasChildren As Boolean, ByVal PasteAsSubTask As Boolean, ByVal CurrentNodeID As String, ByVal IDofFirstNodePasted As String)

        Dim RowToStartFrom As Integer = RowToInsertFrom

        Dim TotalRowExpanded As Integer
        TotalRowExpanded = CondensedWorksheet.Cells(RowToInsertFrom, 226).Value - 1
        Dim LastTotalRowExpanded As Integer = TotalRowExpanded + CondensedWorksheet.Cells(RowToInsertFrom, 227).Value - 1
        Dim DoNotCreateNewTask As Boolean = False

        Dim FirstSelectedNodeRow As Integer = RowToInsertFrom + 1       'We are assuming here that we are pasting into non empty task thus the copy of the first node will be in tehrow just after the current one

        If CurrentNodeHasChildren And PasteAsSubTask Then 'In paste as a subtask if the selected node has children then we just put at the end of the list
            'of its children the branch copied

            If CountRecordsInBOQ("WHERE `BOQHexIndex` LIKE '" & Replace(QDAPI.Common.SignificantPart(CurrentNodeID), "'", "''") & "%'") > 1 Then
                Dim rsBelowRows As New DataTable
                rsBelowRows = OpenRecordset("WHERE `BOQHexIndex` LIKE '" & Replace(QDAPI.Common.SignificantPart(CurrentNodeID), "'", "''") & "%'")
                Dim BookCode As String = rsBelowRows.Rows(1).Item("BOQHexIndex")

                FillInBooks(BookCode, RowToStartFrom + 1, LastTotalRowExpanded + 2, 100, False, False)
                FirstSelectedNodeRow = RowToStartFrom + 1
            End If

        ElseIf PasteAsSubTask Then
            If CurrentNodeID <> "001000000000000000000000" Then
                ' When the node had no children, its own condensed row is removed unless it is the
                ' root code. FillInBooks then refills the branch from the node.
                CondensedWorksheet.Range(String.Format(RowToStartFrom + 1, "0") & ":" & String.Format(RowToStartFrom + 1, "0")).EntireRow.Delete()
            Else
                DoNotCreateNewTask = True
            End If
            ' Removes zero-based expanded rows TotalRowExpanded - 1 through LastTotalRowExpanded.
            ExpandedWorksheet.Range(String.Format(TotalRowExpanded, "0") & ":" & String.Format(LastTotalRowExpanded + 1, "0")).EntireRow.Delete()

            FillInBooks(CurrentNodeID, RowToStartFrom, TotalRowExpanded, 100, DoNotCreateNewTask, False)

            FirstSelectedNodeRow = RowToStartFrom

        Else
            Dim NewRowInCondensed As Integer = 0
            Dim NewRowInExpanded As Integer = 0

            ' Same placement as in NewTaskCreated: after all records under a node with children,
            ' otherwise directly below the node's own rows.
            If CurrentNodeHasChildren Then
                Dim NumberOfRequiredRows As Integer = 0
                NumberOfRequiredRows = CountRecordsInBOQ("WHERE `BOQHexIndex` LIKE '" & Replace(QDAPI.Common.SignificantPart(CurrentNodeID), "'", "''") & "%'")
                NewRowInCondensed = RowToStartFrom + NumberOfRequiredRows
                NewRowInExpanded = CondensedWorksheet.Cells(RowToStartFrom, 228).Value + 1
            Else
                NewRowInCondensed = RowToStartFrom + 1
                NewRowInExpanded = LastTotalRowExpanded + 2
            End If

            FillInBooks(IDofFirstNodePasted, NewRowInCondensed, NewRowInExpanded, 100, False, False)
            FirstSelectedNodeRow = NewRowInCondensed

        End If


        ' Parent formulas are refreshed upward from the first pasted row in every mode.
        PlaceFormulasInAllParents(FirstSelectedNodeRow)

        ReFormat()

        AdaptValues("")
        AdaptDisplayReference()
    End Sub

#End Region


#Region "Search"
    ''' <summary>
    ''' Search that can be done in the BoQ window
    ''' </summary>
    Friend Function Search(ByVal sdata As SearchData, Optional ByVal FromStart As Boolean = False) As Boolean
        Dim row As Integer
        Dim col As Integer
        Dim found As Boolean = False

        'We save the search data so we can redo the query with SearchNext
        StoredSearchData = sdata

        'PrimaryUsedColumns, the columns the user will get to see immediately flipping between Condensed and expanded modes. 
        'Use a limit we get when the columns with important data are over
        Dim PrimaryUsedColumns As New List(Of Integer) From {0, 1, 2, 3, 4, 5, 7, 8}
        Dim SearchableColumns As New List(Of Integer)
        Dim ri As RowInfo
        Dim cols As Integer()
        Dim stopAtRow As Integer
        Dim skipcheck As Boolean
        Dim ColumnIndex As Integer


        ' CondensedRefs keys are expanded columns and its values condensed columns. An expanded
        ' column is searched only when it maps to a primary column and is not hidden.
        For Each col In CondensedRefs.Keys
            If PrimaryUsedColumns.Contains(CondensedRefs(col)) Then
                If Not Me.ExpandedWorksheet.Cells(0, col).EntireColumn.Hidden Then
                    SearchableColumns.Add(col)
                End If
            End If
        Next

        ' Sorted so the scan runs left to right.
        SearchableColumns.Sort()

        ri = GetRowsInfo()
        ' The condensed tab searches the primary columns directly.
        cols = If(wbView.ActiveTabIndex = 0, PrimaryUsedColumns.ToArray, SearchableColumns.ToArray)
        stopAtRow = If(wbView.ActiveTabIndex = 0, ri.LastRowInCondensed, ri.LastRowInExpanded)

        row = If(FromStart, If(wbView.ActiveTabIndex = 0, ri.FirstRowInCondensed, ri.FirstRowInExpanded), wbView.ActiveCell.Row)
        col = If(FromStart, cols(0), wbView.ActiveCell.Column)

        found = False
        ' The first cell visited is never checked, so a repeated search moves past the current
        ' hit. This also applies when starting from the top.
        skipcheck = True

        For ColumnIndex = 0 To UBound(cols)
            If cols(ColumnIndex) = col Then
                Exit For
            End If
        Next

        ' An active column outside the list starts the scan at the first searchable column.
        If ColumnIndex > UBound(cols) Then
            ColumnIndex = 0
        End If

        If Not sdata.ByColumns Then

            For row = row To stopAtRow
                For ColumnIndex = ColumnIndex To UBound(cols)
                    col = cols(ColumnIndex)
                    If skipcheck = False Then
                        If SearchCheck(row, col) Then
                            Me.wbView.RangeSelection = Me.wbView.ActiveWorksheet.Cells(row, col)
                            found = True
                            Exit For
                        End If
                    Else
                        skipcheck = False
                    End If
                Next
                If found Then Exit For
                ' Later rows start again from the first column.
                ColumnIndex = 0
            Next
        Else
            For ColumnIndex = ColumnIndex To UBound(cols)
                col = cols(ColumnIndex)
                For row = row To stopAtRow
                    If skipcheck = False Then
                        If SearchCheck(row, col) Then
                            Me.wbView.RangeSelection = Me.wbView.ActiveWorksheet.Cells(row, col)
                            found = True
                            Exit For
                        End If
                    Else
                        skipcheck = False
                    End If
                Next
                If found Then Exit For
                ' Later columns restart at the first data row.
                row = If(wbView.ActiveTabIndex = 0, ri.FirstRowInCondensed, ri.FirstRowInExpanded)
            Next
        End If

        ' One wrap-around only. The recursive call has FromStart set, so it cannot recurse again,
        ' and only that call shows the not-found message.
        If Not found And Not FromStart Then
            found = Search(sdata, True)
        End If

        If Not found And FromStart Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.General_NoCorrespondingData, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
        End If

        Return found
    End Function

    Friend Sub SearchNext()
        ' Reuses the criteria of the last Search call and continues from the active cell.
        Search(StoredSearchData, False)
    End Sub

    Private Function SearchCheck(ByVal row As Integer, ByVal col As Integer) As Boolean
        Dim ShownValues As SGAdvancedCells.IValues
        ' Locations "B" and "C1" read the detailed values; every other location reads the condensed
        ' ones.
        Dim Location As String = frmEstimate.WhereAmI(False, False)
        ShownValues = IIf(Location = "B" OrElse Location = "C1", DetailedValues, CondensedValues)

        If StoredSearchData.TextSearch Then

            If Not ShownValues.Item(row, col) Is Nothing AndAlso Not ShownValues.Item(row, col).Text Is Nothing Then
                Dim celltxt As String = ShownValues.Item(row, col).Text
                Dim SearchedText As String = StoredSearchData.Text

                ' Case is ignored unless OptionMatch is set.
                If Not StoredSearchData.OptionMatch Then
                    celltxt = celltxt.ToLower
                    SearchedText = SearchedText.ToLower
                End If

                ' With OptionWholeWord set, only a cell equal to the whole text matches; otherwise
                ' any cell containing the text does.
                If celltxt = SearchedText Then
                    Return True
                ElseIf Not StoredSearchData.OptionWholeWord AndAlso celltxt.Contains(SearchedText) Then
                    Return True
                End If
            End If
        ElseIf IsNumeric(StoredSearchData.Text) AndAlso Not ShownValues.Item(row, col) Is Nothing AndAlso ShownValues.Item(row, col).Number = StoredSearchData.Text Then
            Return True
        End If

        Return False
    End Function

#End Region

End Class


End Namespace
