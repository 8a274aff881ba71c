' Works out which editing context the current worksheet selection falls in, and sets up the
' estimate form's right-click menus to match. GetContext classifies column-level selections by the
' header text in row 0 of the expanded sheet, by the free area and by the description columns.
' GetContext2 classifies single-row selections from flag columns of the condensed or expanded
' sheet, and looks one step ahead into the next condensed row. GetDetailedContext swaps some
' contexts for their _Detailed variants when editing is off. Helper lookups link the two sheets:
' column 226 of a condensed row holds an expanded-sheet row plus one, and expanded task rows carry
' a 24-character key in column 0.
Imports Elegant.Ui
Imports SpreadsheetGear
Imports QDAPI
Imports QDAPI.Common
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class clBoq

    Implements ISpecialCommands


    ''' <summary>
    ''' Picks the context menu strip for the workbook view from GetRangeType and sets the visibility
    ''' and enabled state of the form's menu items. Most items copy the Enabled flag of the matching
    ''' ApplicationCommands entry, so they show whatever state those commands hold when this runs.
    ''' </summary>
    Private Sub AdaptContextMenus(context As Common.Context, context2 As Common.Context)

        Dim tor As TypeOfRange = GetRangeType()
        Dim WhereIAM As String = frmEstimate.WhereAmI(True, False)

        ' At location "C1" the WBS, Gantt and Condensed items are hidden. Elsewhere WBS follows
        ' the estimate's WBS feature, Gantt shows for any nonzero GanttFeature value, and
        ' Condensed always shows.
        If WhereIAM = "C1" Then
            frmEstimate.WBSToolStripMenuItem7.Visible = False
            frmEstimate.GanttToolStripMenuItem7.Visible = False
            frmEstimate.CondensedToolStripMenuItem7.Visible = False
        Else
            frmEstimate.WBSToolStripMenuItem7.Visible = estimate.WBSFeature
            frmEstimate.GanttToolStripMenuItem7.Visible = estimate.GanttFeature <> 0
            frmEstimate.CondensedToolStripMenuItem7.Visible = True
        End If

        With wbView
            ' Enabled only on tab 1 for a single cell. The cell's column must be a key of
            ' WBSMinutesPrio, and that entry must contain the text found in column 0 of the
            ' selected row.
            If .ActiveTabIndex = 1 AndAlso
            .RangeSelection.CellCount = 1 AndAlso
            WBSMinutesPrio.ContainsKey(.RangeSelection.Column) AndAlso
            WBSMinutesPrio(.RangeSelection.Column).Contains(.RangeSelection.EntireRow(0, 0).Text) Then
                frmEstimate.RemoveAllDerogationsToolStripMenuItem.Enabled = True
            Else
                frmEstimate.RemoveAllDerogationsToolStripMenuItem.Enabled = False
            End If


            Select Case tor

                ' Single cells, spacing-row cells and multi-cell selections get the BoQ menu. Its
                ' task/branch and cell clipboard items mirror their commands, while both Gantt
                ' items follow GanttInWBS instead of a command.
                Case TypeOfRange.CellInBoQ, TypeOfRange.CellInSpacingRow, TypeOfRange.MultipleCells
                    .ContextMenuStrip = frmEstimate.ContextMenuBoQ

                    frmEstimate.CutATaskOrABranchToolStripMenuItem1.Enabled = ApplicationCommands.CutTaskOrBranch.Enabled
                    frmEstimate.CopyATaskOrABranchToolStripMenuItem1.Enabled = ApplicationCommands.CopyTaskOrBranch.Enabled
                    frmEstimate.PasteATaskOrABranchToolStripMenuItem1.Enabled = ApplicationCommands.PasteTaskOrBranchNextLevel.Enabled
                    frmEstimate.NewTaskToolStripMenuItem1.Enabled = ApplicationCommands.InsertTask.Enabled
                    frmEstimate.NewSubTaskToolStripMenuItem1.Enabled = ApplicationCommands.InsertSubTask.Enabled
                    frmEstimate.RemoveTaskOrBranchToolStripMenuItem1.Enabled = ApplicationCommands.DeleteTaskOrBranch.Enabled
                    frmEstimate.InsertRowsToolStripMenuItem.Enabled = ApplicationCommands.InsertRowBefore.Enabled
                    frmEstimate.RemoveRowsToolStripMenuItem.Enabled = ApplicationCommands.DeleteRows.Enabled
                    frmEstimate.RenumberAllTasksToolStripMenuItem1.Enabled = ApplicationCommands.NumberEntireEstimate.Enabled
                    frmEstimate.SummaryToolStripMenuItem2.Enabled = ApplicationCommands.BreakdownSelection.Enabled
                    frmEstimate.GanttTaskToolStripMenuItem.Enabled = estimate.GanttInWBS
                    frmEstimate.GanttToolStripMenuItem1.Enabled = estimate.GanttInWBS

                    frmEstimate.CutToolStripMenuItem1.Enabled = ApplicationCommands.CutCells.Enabled
                    frmEstimate.CopyToolStripMenuItem2.Enabled = ApplicationCommands.CopyCells.Enabled
                    frmEstimate.PasteToolStripMenuItem2.Enabled = ApplicationCommands.PasteCells.Enabled
                    frmEstimate.EraseToolStripMenuItem1.Enabled = ApplicationCommands.ClearCellsContent.Enabled
                    frmEstimate.PasteSpecialToolStripMenuItem.Enabled = ApplicationCommands.PasteSpecial.Enabled

                    ' The tree items are only touched on tab 1. On other tabs they keep whatever
                    ' state they had before.
                    If .ActiveTabIndex = 1 Then frmEstimate.EnableContextMenuOfTree()

                ' Whole-column selections get the header menu. Almost every item mirrors a column
                ' command.
                Case TypeOfRange.Columns

                    .ContextMenuStrip = frmEstimate.ContextMenuBoqHeaders
                    frmEstimate.InsertColumnFromExpandedWBSToolStripMenuItem.Enabled = ApplicationCommands.InsertFreeField.Enabled
                    ' Properties is enabled only on tab 1, whatever the command states are.
                    frmEstimate.PropertiesToolStripMenuItem.Enabled = (.ActiveTabIndex = 1)
                    frmEstimate.InsertColumnsToolStripMenuItem.Enabled = ApplicationCommands.AddColumns.Enabled
                    frmEstimate.InsertFreeColumnsToolStripMenuItem.Enabled = ApplicationCommands.InsertFreeField.Enabled
                    frmEstimate.InsertSpecialColumnToolStripMenuItem.Enabled = ApplicationCommands.InsertSpecialColumn.Enabled
                    frmEstimate.RemoveColumnsToolStripMenuItem.Enabled = ApplicationCommands.DeleteSelectedColumns.Enabled
                    frmEstimate.ColumnWidthToolStripMenuItem1.Enabled = ApplicationCommands.ColumnWidth.Enabled
                    frmEstimate.FormatCellsToolStripMenuItem.Enabled = ApplicationCommands.FormatCells.Enabled
                    frmEstimate.BoqConditionalFormatToolStripMenuItem.Enabled = ApplicationCommands.ConditionalFormat.Enabled
                    frmEstimate.MoveColumnsLeftToolStripMenuItem.Enabled = ApplicationCommands.MoveSelectedColumnLeft.Enabled
                    frmEstimate.MoveColumnsRightToolStripMenuItem.Enabled = ApplicationCommands.MoveSelectedColumnRight.Enabled
                    frmEstimate.HideColumnsToolStripMenuItem.Enabled = ApplicationCommands.HideColumns.Enabled
                    frmEstimate.UnhideColumnsToolStripMenuItem.Enabled = ApplicationCommands.UnhideColumns.Enabled

                    ' WhereAmI is queried again here. The import item and its separator are
                    ' visible only at location "B".
                    If frmEstimate.WhereAmI(True, False) = "B" Then
                        frmEstimate.ToolStripSeparator63.Visible = True
                        frmEstimate.ImportAllColumnValuesFromColumnToolStripMenuItem.Visible = True
                    Else
                        frmEstimate.ToolStripSeparator63.Visible = False
                        frmEstimate.ImportAllColumnValuesFromColumnToolStripMenuItem.Visible = False
                    End If

                    ' Enabled state first copies the HideColumns command. The next line then
                    ' forces it off whenever the matching estimate has a non-empty UserPath, so
                    ' the order of these two lines matters.
                    frmEstimate.ImportAllColumnValuesFromColumnToolStripMenuItem.Enabled = ApplicationCommands.HideColumns.Enabled

                    If frmEstimate.MatchingEstimate.UserPath <> "" Then frmEstimate.ImportAllColumnValuesFromColumnToolStripMenuItem.Enabled = False

                    ' Needs both an empty UserPath on this estimate and an enabled
                    ' DeleteSelectedColumns command. Both operands are evaluated because And is
                    ' used, but they are plain property reads.
                    frmEstimate.RemoveValuesAtBranchesToolStripMenuItem.Enabled = (estimate.UserPath = "" And ApplicationCommands.DeleteSelectedColumns.Enabled)

                    frmEstimate.NativeColumnTitlesToolStripMenuItem.Enabled = ApplicationCommands.DeleteSelectedColumns.Enabled
                    frmEstimate.NativeColumnTitlesmultilanguageToolStripMenuItem.Enabled = ApplicationCommands.DeleteSelectedColumns.Enabled
                    frmEstimate.ShowColumnWhenColumnsAreCollapsedToolStripMenuItem1.Visible = True
                    frmEstimate.TruePlanningToolStripMenuItem.Visible = True
                    frmEstimate.RemoveValuesAtBranchesToolStripMenuItem.Visible = True
                    frmEstimate.ToolStripSeparator99.Visible = True

                ' Whole-sheet selections and any other range type remove the context menu
                ' altogether.
                Case TypeOfRange.Sheet
                    .ContextMenuStrip = Nothing
                Case Else
                    .ContextMenuStrip = Nothing
            End Select

            ' The Condensed and BoQ F4 items always end up in opposite enabled states, keyed on
            ' whether tab 1 is active.
            If .ActiveTabIndex = 1 Then
                frmEstimate.CondensedToolStripMenuItem7.Enabled = True
                frmEstimate.BoQF4ToolStripMenuItem6.Enabled = False
            Else
                frmEstimate.CondensedToolStripMenuItem7.Enabled = False
                frmEstimate.BoQF4ToolStripMenuItem6.Enabled = True
            End If

        End With
    End Sub


    ''' <summary>
    ''' Return the Task where the active cell is located.
    ''' </summary>
    Friend Function GetTaskOfActiveCell(Optional TabIndex As Integer = -1) As String

        Dim res As String = ""
        Dim i As Integer

        ' A TabIndex of -1, the default, means the tab currently active in the view.
        If TabIndex = -1 Then
            TabIndex = wbView.ActiveTabIndex
        End If

        Select Case TabIndex

            ' On tab 0 the key is read straight from column 220 of the active cell's row. No check
            ' is made on its length.
            Case 0

                res = CondensedWorksheet.Cells(CondensedWorksheet.WindowInfo.ActiveCell.Row, 220).Value

            Case 1

                ' !!!!!!!!!! Active cell is not necessarily the selected cell !!!!!!!!!
                ' If the selected cell has vertical alignment different from the default one, the active cell is the first row of the cell's area

                i = ExpandedWorksheet.WindowInfo.ActiveCell.Row
                ' On tab 1, walks upward from the active row, stopping at row 12. The first row
                ' whose column 0 value is exactly 24 characters long gives the task.
                Do While i >= 12
                    If Len(ExpandedWorksheet.Cells(i, 0).Value) = 24 Then
                        res = ExpandedWorksheet.Cells(i, 0).Value
                        Exit Do
                    End If
                    i -= 1
                Loop
                ' If no key is found down to row 12, i ends at 11 and the result falls back to
                ' "001" padded with zeros to 24 characters: "001000000000000000000000".
                If i < 12 Then res = "001".PadRight(24, "0"c)

        End Select
        ' Any tab index other than 0 or 1 leaves res as the empty string.
        Return res

    End Function

    ''' <summary>
    ''' For an expanded-sheet row, scans upward to FirstRowInExpanded for a 24-character key in
    ''' column 0, giving taskindex and firstrow. It then scans downward to LastRowInExpanded for the
    ''' first locked cell in the description column, giving lastrow. The starting row counts in both
    ''' scans. Any ByRef output is left unchanged when its scan finds nothing.
    ''' </summary>
    Private Sub GetInfoOfDetailedRow(RowInDetailed As Integer, ByRef taskindex As String, Optional ByRef firstrow As Integer = 0, Optional ByRef lastrow As Integer = 0)
        Dim ri As RowInfo = GetRowsInfo()
        Dim row As Integer
        For row = RowInDetailed To ri.FirstRowInExpanded Step -1
            If Len(ExpandedWorksheet.Cells(row, 0).Value) = 24 Then
                taskindex = ExpandedWorksheet.Cells(row, 0).Value
                firstrow = row
                Exit For
            End If
        Next
        For row = RowInDetailed To ri.LastRowInExpanded
            If ExpandedWorksheet.Cells(row, ColumnDesc).Locked Then
                lastrow = row
                Exit For
            End If
        Next
    End Sub

    Friend Function GetTaskOfScrollRow() As String
        ' Reads column 220 of the condensed sheet at the top visible row of pane 1, so the result
        ' follows scrolling rather than the selection.
        Return CondensedWorksheet.Cells(CondensedWorksheet.WindowInfo.Panes(1).ScrollRow, 220).Value
    End Function

    Friend Function GetTaskOfRow(row As Integer) As String
        ' Same lookup as GetTaskOfScrollRow, but for an explicit condensed row index.
        Return CondensedWorksheet.Cells(row, 220).Value
    End Function

    Private Function GetValueFromExpanded(taskindex As String, row As Integer, ColumnRef As Integer) As Object

        ' The expanded row is the column 226 value minus one. For example, 40 gives expanded row
        ' 39. When column 221 is 0 and ColumnRef is above 1, column 228 minus one is used instead.
        Dim refrow As Integer = CondensedWorksheet.Cells(row, 226).Value - 1
        If CondensedWorksheet.Cells(row, 221).Value = 0 AndAlso ColumnRef > 1 Then
            refrow = CondensedWorksheet.Cells(row, 228).Value - 1
        End If

        ' ColumnRefs maps a condensed column reference to an expanded column. An unmapped
        ' reference returns Nothing rather than raising an error.
        If ColumnRefs.ContainsKey(ColumnRef) Then
            Dim refcol As Integer = ColumnRefs(ColumnRef)
            GetValueFromExpanded = ExpandedWorksheet.Cells(refrow, refcol).Value
        Else
            GetValueFromExpanded = Nothing
        End If
    End Function

    Private Function SelectionContainsColumns(typeofColumns As TypeOfCols, Optional range As IRange = Nothing) As Boolean

        If range Is Nothing Then
            range = wbView.RangeSelection
        End If

        ' Only single-area ranges on the expanded sheet (index 1) are examined. Anything else
        ' returns False.
        If range.Worksheet.Index = 1 And range.AreaCount = 1 Then
            Dim i As Integer
            For i = range.Column To range.Column + range.ColumnCount - 1
                ' Only columns headed "Condensed" in row 0 that also have a CondensedRefs entry
                ' can match. The first match returns True. For example, a column mapped to
                ' reference 16 satisfies SellingPriceColumns, and one mapped to 5 satisfies both
                ' colour checks.
                If ExpandedWorksheet.Cells(0, i).Text = "Condensed" AndAlso CondensedRefs.ContainsKey(i) Then
                    Select Case typeofColumns
                        Case TypeOfCols.SellingPriceColumns
                            Select Case CondensedRefs(i)
                                Case 7, 8, 15, 16, 18, 19
                                    Return True
                            End Select
                        Case TypeOfCols.SystemColoredBackground
                            Select Case CondensedRefs(i)
                                Case 4 To 8
                                    Return True
                            End Select
                        Case TypeOfCols.SystemColoredForeground
                            Select Case CondensedRefs(i)
                                Case 4 To 8
                                    Return True
                            End Select
                    End Select
                End If
            Next
        End If
        Return False
    End Function

    Private Function GetContext(range As IRange) As Context
        ' Shorthand for classifying an explicit range: not cell-based, all description columns,
        ' normal rather than detailed context.
        Return GetContext(False, 0, True, False, range)
    End Function

    Private Function GetContext(Optional CellBased As Boolean = False,
                            Optional ByRef firstrow As Integer = 0,
                            Optional AllDescColumns As Boolean = True,
                            Optional DetailedContext As Boolean = False,
                            Optional Range As IRange = Nothing) As Common.Context
        '...........................................................................................................
        '
        ' Calculates the context, corresponding to the passed range (or current selection if no range is passed,
        ' or cell) according to the different areas in the WorkBook.
        '
        ' If AllDescColumns then both column descriptions are supposed to be the same
        '
        ' If DetailedContext = True then the special Detailed context that corresponds to disabled editor commands
        ' is applied, else the normal one which is supposed to be editor-independant
        '
        ' If CellBased or Range.Row = 0, then the range can include different contexts
        '
        '...........................................................................................................
        Dim res As Common.Context = Context.NotDefined

        If Range Is Nothing Then
            Range = wbView.RangeSelection
        End If

        ' GetFreeArea returns Nothing when there is no free area, so it is tested before every
        ' Subtract or Intersect.
        Dim FreeArea As IRange = GetFreeArea()

        ' Subtract returning Nothing means the range lies wholly inside the free area.
        If Not FreeArea Is Nothing AndAlso Range.Subtract(FreeArea) Is Nothing Then

            res = Context.CopyPasteFreeCols

        ElseIf Not Range.IsEntireColumns AndAlso Not FreeArea Is Nothing AndAlso Not Range.Intersect(FreeArea) Is Nothing Then
            ' Reached when a range that is not made of whole columns only partly overlaps the free
            ' area. NotDefined returns at once, skipping both the priced-cell test and the
            ' detailed mapping.
            Return res

        ElseIf RangeIsDescription(firstrow, AllDescColumns, Range) Then

            res = Context.C3

        ElseIf Range.Worksheet.Index = 1 _
            And Range.AreaCount = 1 _
            And (CellBased Or Range.Row = 0) _
            And Range.Column <> ColumnDesc _
            And Not (AllDescColumns AndAlso ColumnDescLanguages.ContainsKey(Range.Column)) Then

            '
            ' The range is either a COLUMN or a CELL. Selection must be explored to
            ' detect the context (Condensed, Expanded, FreeArea ...)
            ' Here the exploration checks the first row of the selection.
            '
            For col As Integer = Range.Column To Range.Column + Range.ColumnCount - 1

                ' First pass: the first column whose row-0 header is recognised sets the context,
                ' and later columns are ignored. For headers "Field","User" this gives
                ' ColumnInExpanded. The owner resource text and "Guid" count as user columns here
                ' only.
                If res <> Context.NotDefined Then Exit For

                Select Case ExpandedWorksheet.Cells(0, col).Text
                    Case "Condensed" : res = Context.ColumnInCondensed
                    Case "Field" : res = Context.ColumnInExpanded
                    Case "User", My.Resources.Resources.BoQXLS_Owner, "Guid" : res = Context.ColumnInUser
                    Case "Expanded", "ExpandedField" : res = Context.ColumnInFreeArea
                End Select
            Next

            ' Second pass: every column must agree with the first-pass context, and any
            ' disagreement gives RangeInWBS. "Field" and "User" columns may be mixed unless
            ' CellBased. For example, "User","Field" when not cell-based stays ColumnInUser, but
            ' becomes RangeInWBS when CellBased is set.
            For col As Integer = Range.Column To Range.Column + Range.ColumnCount - 1

                Select Case ExpandedWorksheet.Cells(0, col).Text

                    Case "Condensed"

                        If Not res = Context.ColumnInCondensed Then
                            res = Context.RangeInWBS
                            Exit For
                        End If

                    Case "Field"

                        If Not res = Context.ColumnInExpanded Then
                            If Not res = Context.ColumnInUser Or CellBased Then
                                res = Context.RangeInWBS
                                Exit For
                            End If
                        End If

                    Case "User"

                        If Not res = Context.ColumnInUser Then
                            If Not res = Context.ColumnInExpanded Or CellBased Then
                                res = Context.RangeInWBS
                                Exit For
                            End If
                        End If

                    Case "Expanded", "ExpandedField"

                        If Not res = Context.ColumnInFreeArea Then
                            res = Context.RangeInWBS
                            Exit For
                        End If

                End Select
            Next

        ElseIf Range.Row = 0 Then

            ' Other row-0 selections get RangeInWBS. These are ones on another sheet, with several
            ' areas, or on a description column.
            res = Context.RangeInWBS

        Else

            res = Context.NotDefined

        End If

        ' Only a single-cell, single-area range that is still undefined, outside cell-based mode,
        ' is tested as a priced cell.
        If res = Context.NotDefined And CellBased = False AndAlso Range.AreaCount = 1 Then
            If Range.CellCount = 1 Then
                If IsPricedCell(Range) Then
                    res = Context.ItsAPricedCell
                End If
            End If
        End If

        ' The detailed mapping runs last, so it applies to whichever context was found above.
        If DetailedContext Then
            Return GetDetailedContext(res)
        Else
            Return res
        End If

    End Function

    Private Function GetFreeArea() As IRange
        Dim FreeAreaR As IRange
        ' With a positive FreeAreaSize, the area is the whole rows of the expanded sheet from
        ' ri.FreeArea through the row just above OptionHeaderRow.
        If frmEstimate.FreeAreaSize > 0 Then
            Dim ri As RowInfo = GetRowsInfo()
            FreeAreaR = ExpandedWorksheet.Range(ri.FreeArea, 0, ri.OptionHeaderRow - 1, 0).EntireRow
        Else
            FreeAreaR = Nothing
        End If
        Return FreeAreaR
    End Function

    Private Function IsOwned(range As IRange) As Boolean

        ' With no user path, or when the form's OnlyOwned flag is set, every range counts as
        ' owned, and no cell is read.
        If estimate.UserPath = "" Then Return True
        If frmEstimate.OnlyOwned Then Return True

        Dim row As Integer
        Try
            ' Resolves an expanded-sheet row. On the condensed sheet it is column 226 of the same
            ' row minus one. On the expanded sheet it goes through GetRowInCondensed first, and a
            ' result of 0 or less means not owned.
            Select Case range.Worksheet.Index
                Case 0
                    If CondensedWorksheet.Cells(range.Row, 226).Value Is Nothing Then
                        Return False
                    Else
                        row = CondensedWorksheet.Cells(range.Row, 226).Value - 1
                    End If
                Case 1
                    Dim RowInCondensed As Integer = GetRowInCondensed(range.Row)
                    If RowInCondensed > 0 Then
                        If CondensedWorksheet.Cells(RowInCondensed, 226).Value Is Nothing Then
                            Return False
                        Else
                            row = CondensedWorksheet.Cells(RowInCondensed, 226).Value - 1
                        End If
                    Else
                        Return False
                    End If
            End Select
            ' Ownership is a prefix test on the owner column. For example, UserPath "A.B" matches
            ' an owner "A.B.C". Any exception during the lookup also returns False.
            If ExpandedWorksheet.Cells(row, ColumnOwner).Text.StartsWith(estimate.UserPath) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    Friend Function GetContext2(Optional Range As IRange = Nothing,
                                Optional Final As Boolean = False,
                                Optional ExtraRowsAllowed As Boolean = False) As Common.Context

        If Range Is Nothing Then
            Range = wbView.RangeSelection
        End If

        ' UnReliable is the default result. It is returned for multiple areas, multi-row or
        ' unowned ranges, and rows with no usable task key.
        Dim CCF As Common.Context = Context.UnReliable
        Dim TaskRow As Boolean
        Dim NextContext As Common.Context

        If Range.AreaCount <= 1 Then
            If Range.Worksheet.Index = 1 Then
                ' "$11:$12" is A1 notation, so it covers zero-based rows 10 and 11. A selection
                ' lying entirely there, or entirely on the option header row, is a column header
                ' context.
                If Range.Subtract(ExpandedWorksheet.Cells("$11:$12")) Is Nothing Then
                    CCF = Context.WBS_COL_HD
                    Return CCF
                End If

                Dim ri As RowInfo = GetRowsInfo()

                If Range.Subtract(ExpandedWorksheet.Cells(ri.OptionHeaderRow, 0).EntireRow) Is Nothing Then
                    CCF = Context.WBS_COL_HD
                    Return CCF
                End If
            End If

            ' Only single-row ranges that pass IsOwned are classified further.
            If Range.RowCount <= 1 AndAlso IsOwned(Range) Then

                Select Case Range.Worksheet.Index
                    Case 0 ' Condensed worksheet

                        ' A condensed row needs a 24-character value in column 220. Columns 231
                        ' and 221 are then each compared with 1, and a missing value counts as not
                        ' 1.
                        If CondensedWorksheet.Cells(Range.Row, 220).Value IsNot Nothing Then
                            If CondensedWorksheet.Cells(Range.Row, 220).Value.ToString.Length = 24 Then

                                If If(CondensedWorksheet.Cells(Range.Row, 231).Value IsNot Nothing, CondensedWorksheet.Cells(Range.Row, 231).Value = 1, False) Then

                                    If If(CondensedWorksheet.Cells(Range.Row, 221).Value IsNot Nothing, CondensedWorksheet.Cells(Range.Row, 221).Value = 1, False) Then

                                        ' When both flags are 1, the form's ForcedEnabled and
                                        ' SubtasksEnabled settings choose among the four editable
                                        ' contexts.
                                        If frmEstimate.ForcedEnabled And frmEstimate.SubtasksEnabled Then
                                            CCF = Context.ForcTasksNSubTasksEditable
                                        Else
                                            If frmEstimate.ForcedEnabled Then
                                                CCF = Context.ForcTasksEditable
                                            ElseIf frmEstimate.SubtasksEnabled Then
                                                CCF = Context.SubTasksEditable
                                            Else
                                                CCF = Context.TasksEditable
                                            End If
                                        End If

                                    Else

                                        ' The look-ahead checks the next condensed row with Final
                                        ' set, so recursion goes only one level deep. If that row
                                        ' is open or owned-open, the result is
                                        ' OwnedOpenTasksEditableOrNew.
                                        If Final Then
                                            CCF = Context.OptTasksEditable
                                        Else
                                            NextContext = GetContext2(CondensedWorksheet.Cells(Range.Row + 1, Range.Column), True)
                                            CCF = If(NextContext = Context.OpenTasksEditable OrElse NextContext = Context.OwnedOpenTasksEditable, Context.OwnedOpenTasksEditableOrNew, Context.OptTasksEditable)
                                        End If

                                    End If

                                Else

                                    ' When column 231 is not 1, column 221 alone decides between
                                    ' owned-open and open.
                                    If If(CondensedWorksheet.Cells(Range.Row, 221).Value IsNot Nothing, CondensedWorksheet.Cells(Range.Row, 221).Value = 1, False) Then
                                        CCF = Context.OwnedOpenTasksEditable
                                    Else
                                        CCF = Context.OpenTasksEditable
                                    End If

                                End If
                            End If
                        End If

                    ' On the expanded sheet, columns 13 and 1 of the task row are tested the same
                    ' way that condensed columns 231 and 221 are.
                    Case 1  ' Expanded Worksheets

                        Dim TaskRow1 As Integer = Range.Row()

                        If ExpandedWorksheet.Cells(TaskRow1, 0).Value IsNot Nothing Then
                            If ExpandedWorksheet.Cells(TaskRow1, 0).Value.ToString.Length = 24 Then
                                TaskRow = True
                            Else
                                TaskRow = False
                            End If
                        Else
                            TaskRow = False
                        End If

                        ' A row without a key gives UnReliable unless ExtraRowsAllowed is set. In
                        ' that case the nearest task row above is used instead.
                        If Not TaskRow Then

                            If Not ExtraRowsAllowed Then Return CCF

                            GetRowInCondensed(2)

                            ' Walks up to the nearest task row. When no 24-character key is found,
                            ' the loop leaves TaskRow1 at 11, which ends in the UnReliable return
                            ' below. A key found at row 12 itself is accepted.
                            For TaskRow1 = TaskRow1 To 12 Step -1

                                If Len(CStr(ExpandedWorksheet.Cells(TaskRow1, 0).Value)) = 24 Then Exit For

                            Next

                            If TaskRow1 < 12 Then Return CCF

                        End If

                        If If(ExpandedWorksheet.Cells(TaskRow1, 13).Value IsNot Nothing, ExpandedWorksheet.Cells(TaskRow1, 13).Value = 1, False) Then

                            If If(ExpandedWorksheet.Cells(TaskRow1, 1).Value IsNot Nothing, ExpandedWorksheet.Cells(TaskRow1, 1).Value = 1, False) Then

                                If frmEstimate.ForcedEnabled And frmEstimate.SubtasksEnabled Then
                                    CCF = Context.ForcTasksNSubTasksEditable
                                Else
                                    If frmEstimate.ForcedEnabled Then
                                        CCF = Context.ForcTasksEditable
                                    ElseIf frmEstimate.SubtasksEnabled Then
                                        CCF = Context.SubTasksEditable
                                    Else
                                        CCF = Context.TasksEditable
                                    End If
                                End If

                            Else

                                ' Total rows get their own contexts. In both branches the
                                ' look-ahead maps the task row to condensed with GetRowInCondensed
                                ' and checks the next condensed row in column 0 with Final set.
                                If ItsATotalRow(TaskRow1) Then
                                    If Final Then
                                        CCF = Context.TotalAsATaskNoTasksEditable
                                    Else
                                        NextContext = GetContext2(CondensedWorksheet.Cells(GetRowInCondensed(TaskRow1) + 1, 0), True)
                                        CCF = If(NextContext = Context.OpenTasksEditable OrElse NextContext = Context.OwnedOpenTasksEditable, Context.TotalAsATaskTasksEditable, Context.TotalAsATaskNoTasksEditable)
                                    End If
                                Else
                                    If Final Then
                                        CCF = Context.OptTasksEditable
                                    Else
                                        NextContext = GetContext2(CondensedWorksheet.Cells(GetRowInCondensed(TaskRow1) + 1, 0), True)
                                        CCF = If(NextContext = Context.OpenTasksEditable OrElse NextContext = Context.OwnedOpenTasksEditable, Context.OwnedOpenTasksEditableOrNew, Context.OptTasksEditable)
                                    End If
                                End If
                            End If
                        Else

                            If If(ExpandedWorksheet.Cells(TaskRow1, 1).Value IsNot Nothing, ExpandedWorksheet.Cells(TaskRow1, 1).Value = 1, False) Then

                                CCF = Context.OwnedOpenTasksEditable

                            Else
                                ' When neither flag is 1, a total row is uneditable and any other
                                ' task row is open.
                                If ItsATotalRow(TaskRow1) Then CCF = Context.TotalAsATaskUnEditable Else CCF = Context.OpenTasksEditable
                            End If

                        End If

                End Select
            End If
        End If

        Return CCF

    End Function

    ''' <summary>
    ''' Classifies one column by its row-0 header, like the first pass of GetContext. An
    ''' unrecognised header gives RangeInWBS rather than NotDefined, and only "User" maps to
    ''' ColumnInUser.
    ''' </summary>
    Private Function GetContextOfCol(ColumnRef As Integer, Optional DetailedContext As Boolean = False) As Context
        Dim res As Context = Context.RangeInWBS
        Select Case ExpandedWorksheet.Cells(0, ColumnRef).Text
            Case "Condensed" : res = Context.ColumnInCondensed
            Case "Field" : res = Context.ColumnInExpanded
            Case "User" : res = Context.ColumnInUser
            Case "Expanded", "ExpandedField" : res = Context.ColumnInFreeArea
        End Select
        If DetailedContext Then
            Return GetDetailedContext(res)
        Else
            Return res
        End If
    End Function

    Private Function GetDetailedContext(inputContext As Common.Context) As Common.Context
        ' With editing enabled the context passes through unchanged. Otherwise the seven listed
        ' contexts become their _Detailed variants, and every other context passes through as is.
        If frmEstimate.EditEnabled Then
            Return inputContext
        Else
            Select Case inputContext
                Case Context.ColumnInCondensed : Return Context.ColumnInCondensed_Detailed
                Case Context.C3 : Return Context.C3_Detailed
                Case Context.ColumnInExpanded : Return Context.ColumnInExpanded_Detailed
                Case Context.CopyPasteFreeCols : Return Context.CopyPasteFreeCols_Detailed
                Case Context.RangeInWBS : Return Context.RangeInWBS_Detailed
                Case Context.ColumnInUser : Return Context.ColumnInUser_Detailed
                Case Context.ItsAPricedCell : Return Context.ItsAPricedCell_Detailed
                Case Else : Return inputContext
            End Select
        End If
    End Function

End Class
End Namespace
