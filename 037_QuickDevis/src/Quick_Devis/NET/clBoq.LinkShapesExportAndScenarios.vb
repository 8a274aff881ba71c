' Draws link markers beside tasks that share a parent link, and adds several other grid commands:
' switching edit mode, opening the row-update dialog, building an export copy of the active sheet,
' resetting quantities, adding bookmarks, and applying or editing scenarios. AdaptLinkShapes reads
' the BoQ table through the estimate's SQLite connection, then draws dark red line shapes on
' whichever tab is active and passes a summed value to the estimate form's tooltip. All methods
' share the partial class's workbook view, its condensed and expanded worksheets, the estimate and
' its form. AdaptLinkShapes first deletes every shape named "LinkedTask", so each call redraws the
' markers from scratch.
Imports SpreadsheetGear.Shapes
Imports System.Data.SQLite
Imports SpreadsheetGear
Imports Ixdaza.Macro
Imports Ixdaza.UserApi
Imports Qdv.ObjectModel.Snapshot

Imports Qdv.WordInterop
Imports GemBox.Document

Imports Qdv.Common
Imports S3Graphos
Imports Qdv.Common.ResourcesBridge
Imports Qdv.Modules
Imports Qdv.Modules.Estimates
Imports Qdv.Temporary.Calculator
Imports Qdv.Modules.Common
Imports Ixdaza.CommonApi
Imports QDAPI
Imports Qdv.Dispatcher
Imports Qdv.GUI
Imports Qdv.GUI.WorkbookView
Imports Qdv.GUI.UniversalControls
Imports Qdv.WbsExchange

Namespace Quick_Devis.NET
Partial Public Class clBoq
    Implements ISpecialCommands

#Region "Private Variables"
#End Region

#Region "Variables for additional columns displayed on screen"

#End Region

    ''' <summary>
    ''' Scans the condensed rows reported by GetRowsInfo and compares the text in column 220 with
    ''' the given index. It returns the first matching row, or -1 when no row matches or the range
    ''' is empty; rows whose cell is Nothing are skipped.
    ''' </summary>
    Private Function GetRowInCondensed(ByVal Taskindex As String) As Integer
        Dim ri As RowInfo = GetRowsInfo()
        For i = ri.FirstRowInCondensed To ri.LastRowInCondensed
            If CondensedValues.Item(i, 220) IsNot Nothing AndAlso CondensedValues.Item(i, 220).Text = Taskindex Then
                Return i
            End If
        Next
        Return -1
    End Function

#Region "AdaptLinkShapes"

    ''' <summary>
    ''' Looks up the parent link of the current task, then every BoQ row linked to that parent, and
    ''' draws a marker for each one next to the anchor cell, plus a vertical connector joining them.
    ''' When the anchor column holds quantities, the values of the linked rows are summed for the
    ''' tooltip. It returns True only when at least two rows share the link.
    ''' </summary>
    Private Function AdaptLinkShapes() As Boolean
        Dim topLinkedTask As Double
        Dim botLinkedTask As Double
        Dim hasLinkedTasks As Boolean
        Dim MaxLevel = estimate.MaxDepth
        ' The loop runs backwards because deleting a shape shifts the indexes of the shapes after
        ' it. Only shapes named "LinkedTask" are removed, which are the markers this method drew
        ' on an earlier call.
        For i As Integer = wbView.ActiveWorksheet.Shapes.Count - 1 To 0 Step -1
            Dim shape As IShape = wbView.ActiveWorksheet.Shapes(i)
            If shape.Name = "LinkedTask" Then
                shape.Delete()
            End If
        Next
        Dim IsQuantity As Boolean = False
        Dim WindowInfo As IWorksheetWindowInfo = wbView.ActiveWorksheet.WindowInfo
        Dim FieldMnemonic As String = ""
        ' On the workbook's sheet at index 1, a column counts as a quantity column when it is
        ' ColumnQty. With EditedQtyAsInternal set, it also counts when row 1 of the column holds
        ' the ID of an editable field that has no formula and is either quantitative or a numeric
        ' financial field; that field's mnemonic then switches the second query to the free-column
        ' table.
        If wbView.ActiveWorksheet Is wbView.ActiveWorkbook.Worksheets(1) Then
            If Not IsNothing(wbView.ActiveCell) Then
                If ColumnQty = wbView.ActiveCell.Column Then
                    IsQuantity = True
                ElseIf estimate.EditingOptions.GetFlag(clEditingOptions.FL.EditedQtyAsInternal) Then
                    Dim ColID As Integer = CInt(wbView.ActiveWorksheet.Cells(1, wbView.ActiveCell.Column).Value)
                    Dim FF = estimate.WbsFieldsRepository.GetField(ColID)
                    If Not IsNothing(FF) AndAlso FF.EditAllowed AndAlso Not FF.HasFormula AndAlso
                  ((FF.Kind = WbsFieldKind.Financial AndAlso FF.DataType = WbsFieldDataType.Number) OrElse FF.Kind = WbsFieldKind.Quantitative) Then
                        FieldMnemonic = FF.Mnemonic
                        IsQuantity = True
                    End If
                End If
            End If
        Else
            ' On any other sheet, only column 3 is treated as the quantity column.
            If wbView.ActiveCell.Column = 3 Then
                IsQuantity = True
            End If
        End If
        Dim ActualTaskIdx As String = ActualTaskIndex
        ' While a link is being created or assigned, the child task is used instead of the active
        ' task, so the markers show the group the child will join.
        If CreateLinkBusy Or AssignLinkBusy Then
            ActualTaskIdx = ChildTaskIndex
        End If
        Dim Command As New SQLiteCommand("Select BOQLinkedToParent From BoQ Where ProgressStatementItBelongs = @ProgressStatement AND BOQHexIndex = @HexIndex", estimate.EstimateConnection)
        Command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        Command.Parameters.AddWithValue("@HexIndex", If(ActualTaskIdx, ""))
        ' The If(…, "") on the next parameter turns a Nothing result here into an empty string, so
        ' the second query never binds a null parent.
        Dim ActualTaskParentHexindex As String = CStr(Command.ExecuteScalar)

        ' The same command object is reused, so the old parameters are cleared and the command
        ' text is replaced before the second query runs.
        Command.Parameters.Clear()
        Command.Parameters.AddWithValue("@ProgressStatement", estimate.ProgressStatement)
        Command.Parameters.AddWithValue("@ParentHexIndex", If(ActualTaskParentHexindex, ""))
        If FieldMnemonic = "" Then
            Command.CommandText = "Select BOQHexIndex, BOQPosOnScreen, BoQByTotal, BoQInternalQuantity, BOQIsAnOption From BoQ Where ProgressStatementItBelongs = @ProgressStatement AND BOQLinkedToParent = @ParentHexIndex ORDER BY BOQPosOnScreen"
        Else
            ' The inner join keeps only linked rows that have an entry for this mnemonic in
            ' DataBoQFreeCols. Linked rows with no stored value are therefore neither drawn nor
            ' summed.
            Command.Parameters.AddWithValue("@ColumnID", FieldMnemonic)
            Command.CommandText = "Select BOQHexIndex, BOQPosOnScreen, BoQByTotal, BOQIsAnOption, NumericValues from BOQ b Inner Join DataBoQFreeCols d ON b.RowID = d.IDInBoQ and d.ColumnID = @ColumnID Where b.ProgressStatementItBelongs = @ProgressStatement AND b.BOQLinkedToParent = @ParentHexIndex ORDER BY b.BOQPosOnScreen"
        End If
        Dim LinkedTasksDa As New SQLiteDataAdapter(Command)
        Dim TableLinkedTasks As New DataTable
        LinkedTasksDa.Fill(TableLinkedTasks)
        LinkedTasksDa.Dispose()
        Command.Dispose()
        ' A single row means no other task shares the parent link.
        hasLinkedTasks = (TableLinkedTasks.Rows.Count > 1)
        topLinkedTask = 0
        botLinkedTask = 0
        ' During link creation or assignment, the markers are anchored on the stored link cell
        ' rather than on the active cell.
        Dim cell As IRange = If(CreateLinkBusy = True OrElse AssignLinkBusy = True, Me.CreateLinkCell, wbView.ActiveCell)
        Dim ActiveColumn As Integer = cell.Column
        Dim cumulatedValue As Double = 0
        Dim isOption As Boolean = False
        ' And binds tighter than Or, so this reads (one row And CreateLinkBusy) Or more than one
        ' row. A lone row is drawn only while a link is being created, and nothing is drawn when
        ' the query returns no rows.
        If TableLinkedTasks.Rows.Count = 1 And CreateLinkBusy Or TableLinkedTasks.Rows.Count > 1 Then
            Dim BoqByTotal As Boolean = TableLinkedTasks.Rows(0)("BoQByTotal")
            ' Tab 0 is the condensed view, where a row's screen position maps directly to a
            ' worksheet row.
            If wbView.ActiveTabIndex = 0 Then
                If CondensedWorksheet.Cells(0, ActiveColumn).EntireColumn.Hidden = False Then
                    ' The marker occupies an 8-point band, starting 5 points inside the cell's
                    ' left edge, or ending 5 points inside the right edge when the cell is
                    ' right-aligned. For example, a right-aligned column spanning 100 to 160
                    ' points gives a band from 147 to 155.
                    Dim LeftPosShapes As Double = WindowInfo.ColumnToPoints(ActiveColumn)
                    Dim RightPosShapes = WindowInfo.ColumnToPoints(ActiveColumn + 1)
                    Dim LeftPosShapes2 = If(cell.HorizontalAlignment = HAlign.Right, RightPosShapes - 13, LeftPosShapes + 5)
                    Dim RightPosShapes2 = If(cell.HorizontalAlignment = HAlign.Right, RightPosShapes - 5, LeftPosShapes + 13)
                    For Each row In TableLinkedTasks.Rows
                        ' The worksheet row is the stored screen position plus one.
                        Dim Row1 As Integer = CInt(row("BOQPosOnScreen")) + 1
                        ' The row whose index equals the parent's own index is flagged, so that it
                        ' gets an arrowhead instead of a plain dash.
                        Dim isLinkedTaskInDisplayedBuilding As Integer = If(row("BOQHexIndex") = ActualTaskParentHexindex, 1, 0)
                        If IsQuantity Then
                            If FieldMnemonic = "" Then
                                cumulatedValue += CDbl(row("BoQInternalQuantity"))
                            Else
                                If Not IsDBNull(row("NumericValues")) Then
                                    cumulatedValue += CDbl(row("NumericValues"))
                                End If
                            End If
                        End If
                        ' isOption stays True once any linked row is marked as an option.
                        If Not isOption AndAlso CInt(row("BOQIsAnOption")) > 0 Then isOption = True
                        Dim Top1 As Double = WindowInfo.RowToPoints(Row1)
                        Dim Bot1 As Double = WindowInfo.RowToPoints(Row1 + 1)
                        ' The marker sits at the row's vertical centre, but never more than 7
                        ' points above its bottom edge. For a row from 100 to 130, the centre 115
                        ' loses to 123; for a row from 100 to 112, the centre 106 beats 105.
                        Dim MidPoint As Double = Math.Max((Top1 + Bot1) / 2, Bot1 - 7)
                        ' The flagged parent row gets an arrowhead only when more than one row is
                        ' linked; otherwise it gets the same 3-point dash as the others.
                        If isLinkedTaskInDisplayedBuilding And If(TableLinkedTasks.Rows.Count > 1, 1, 0) Then
                            ' The arrowhead is two 2-point strokes from x+2 to x+10, spreading 3
                            ' points up and down from the midpoint.
                            Dim l1 As IShape = CondensedWorksheet.Shapes.AddLine(LeftPosShapes2 + 2, MidPoint, LeftPosShapes2 + 10, MidPoint + 3)
                            l1.Name = "LinkedTask"
                            l1.Line.ForeColor.RGB = SpreadsheetGear.Color.FromArgb(Drawing.Color.DarkRed.ToArgb)
                            l1.Line.Weight = 2
                            Dim l2 As IShape = CondensedWorksheet.Shapes.AddLine(LeftPosShapes2 + 2, MidPoint, LeftPosShapes2 + 10, MidPoint - 3)
                            l2.Name = "LinkedTask"
                            l2.Line.ForeColor.RGB = SpreadsheetGear.Color.FromArgb(Drawing.Color.DarkRed.ToArgb)
                            l2.Line.Weight = 2
                        Else
                            Dim l As IShape = CondensedWorksheet.Shapes.AddLine(LeftPosShapes2, MidPoint, RightPosShapes2, MidPoint)
                            l.Name = "LinkedTask"
                            l.Line.ForeColor.RGB = SpreadsheetGear.Color.FromArgb(Drawing.Color.DarkRed.ToArgb)
                            l.Line.Weight = 3
                        End If
                        ' A value of 0 means no marker has been seen yet; afterwards these track
                        ' the highest and lowest midpoints, which become the ends of the
                        ' connector.
                        If topLinkedTask = 0 OrElse topLinkedTask > MidPoint Then topLinkedTask = MidPoint
                        If botLinkedTask = 0 OrElse botLinkedTask < MidPoint Then botLinkedTask = MidPoint
                    Next

                    ' During link creation, the connector is stretched by 7 points at each end, so
                    ' it stays visible even when there is only one row and its top equals its
                    ' bottom.
                    If CreateLinkBusy Then
                        topLinkedTask = topLinkedTask - 7
                        botLinkedTask += 7
                    End If
                    ' The vertical connector runs along the left x of the marker band, from the
                    ' topmost midpoint to the lowest one.
                    Dim v As IShape = CondensedWorksheet.Shapes.AddLine(LeftPosShapes2, topLinkedTask, LeftPosShapes2, botLinkedTask)
                    v.Name = "LinkedTask"
                    v.Line.ForeColor.RGB = SpreadsheetGear.Color.FromArgb(Drawing.Color.DarkRed.ToArgb)
                    v.Line.Weight = 3
                End If
            Else
                ' In the expanded view, each row's position is translated through the condensed
                ' sheet before it is placed.
                If ActiveColumn >= 0 Then
                    If Not ExpandedWorksheet.Cells(0, ActiveColumn).EntireColumn.Hidden Then
                        Dim LeftPosShapes As Double = WindowInfo.ColumnToPoints(ActiveColumn)
                        Dim RightPosShapes = WindowInfo.ColumnToPoints(ActiveColumn + 1)
                        Dim LeftPosShapes2 = If(cell.HorizontalAlignment = HAlign.Right, RightPosShapes - 13, LeftPosShapes + 5)
                        Dim RightPosShapes2 = If(cell.HorizontalAlignment = HAlign.Right, RightPosShapes - 5, LeftPosShapes + 13)
                        For Each row In TableLinkedTasks.Rows
                            Dim isLinkedTaskInDisplayedBuilding As Integer = If(row("BOQHexIndex") = ActualTaskParentHexindex, 1, 0)
                            Dim Row1 As Integer = CInt(row("BOQPosOnScreen")) + 1
                            If IsQuantity Then
                                If FieldMnemonic = "" Then
                                    cumulatedValue += CDbl(row("BoQInternalQuantity"))
                                Else
                                    If Not IsDBNull(row("NumericValues")) Then
                                        cumulatedValue += CDbl(row("NumericValues"))
                                    End If
                                End If
                            End If
                            If Not isOption AndAlso CInt(row("BOQIsAnOption")) > 0 Then isOption = True
                            ' Column 226 of the condensed row holds a 1-based row number for the
                            ' expanded sheet; subtracting 1 gives the row used for positioning.
                            Dim Row2 As Integer = CInt(CondensedWorksheet.Cells(Row1, 226).Value - 1)
                            Dim Top1 As Double = WindowInfo.RowToPoints(Row2)
                            Dim Bot1 As Double = WindowInfo.RowToPoints(Row2 + 1)
                            Dim MidPoint As Double = Math.Max((Top1 + Bot1) / 2, Bot1 - 7)
                            If isLinkedTaskInDisplayedBuilding And If(TableLinkedTasks.Rows.Count > 1, 1, 0) Then
                                Dim l1 As IShape = ExpandedWorksheet.Shapes.AddLine(LeftPosShapes2 + 2, MidPoint, LeftPosShapes2 + 10, MidPoint + 3)
                                l1.Name = "LinkedTask"
                                l1.Line.ForeColor.RGB = SpreadsheetGear.Color.FromArgb(Drawing.Color.DarkRed.ToArgb)
                                l1.Line.Weight = 2
                                Dim l2 As IShape = ExpandedWorksheet.Shapes.AddLine(LeftPosShapes2 + 2, MidPoint, LeftPosShapes2 + 10, MidPoint - 3)
                                l2.Name = "LinkedTask"
                                l2.Line.ForeColor.RGB = SpreadsheetGear.Color.FromArgb(Drawing.Color.DarkRed.ToArgb)
                                l2.Line.Weight = 2
                            Else
                                Dim l As IShape = ExpandedWorksheet.Shapes.AddLine(LeftPosShapes2, MidPoint, RightPosShapes2, MidPoint)
                                l.Name = "LinkedTask"
                                l.Line.ForeColor.RGB = SpreadsheetGear.Color.FromArgb(Drawing.Color.DarkRed.ToArgb)
                                l.Line.Weight = 3
                            End If
                            If topLinkedTask = 0 OrElse topLinkedTask > MidPoint Then topLinkedTask = MidPoint
                            If botLinkedTask = 0 OrElse botLinkedTask < MidPoint Then botLinkedTask = MidPoint
                        Next
                        If CreateLinkBusy Then
                            topLinkedTask = topLinkedTask - 7
                            botLinkedTask += 7
                        End If
                        Dim v As IShape = ExpandedWorksheet.Shapes.AddLine(LeftPosShapes2, topLinkedTask, LeftPosShapes2, botLinkedTask)
                        v.Name = "LinkedTask"
                        v.Line.ForeColor.RGB = SpreadsheetGear.Color.FromArgb(Drawing.Color.DarkRed.ToArgb)
                        v.Line.Weight = 3
                    End If
                End If
            End If

            ' The tooltip is shown whenever the quantity test passed, even if the anchor column
            ' was hidden and no shapes were drawn.
            If IsQuantity Then
                frmEstimate.DisplayToolTipInWBSIfNeeded(cumulatedValue, isOption)
            End If
        End If
        Return hasLinkedTasks
    End Function

#End Region
#Region "Additional Methods"

    ''' <summary>
    ''' switch from read only mode to lets enter prices mode
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub StartEditEndEdit(ByVal EditMode As Boolean)
        ' Does nothing when the form is already in the requested mode. Otherwise, the sheet
        ' headings are shown only in edit mode.
        If frmEstimate.EditEnabled = EditMode Then Exit Sub
        Me.frmEstimate.EditEnabled = EditMode
        CondensedWorksheet.WindowInfo.DisplayHeadings = EditMode
        ExpandedWorksheet.WindowInfo.DisplayHeadings = EditMode
        wbView.AdaptThumbNails()
        ' The lock, column-hiding and ribbon changes below are made between UnprotectBOQ and
        ' ProtectBOQ, so protection is back in place when the method returns. Rows 10 and 11 of
        ' the expanded sheet always stay locked.
        frmEstimate.UnprotectBOQ()

        ExpandedWorksheet.Cells(10, 0, 11, 0).EntireRow.Locked = True
        HideColumnsBasedOnProfileAndSettings()
        frmEstimate.ProtectBOQ()
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' Nothing happens unless a tree node is selected. The node tag's first 24 characters are the
    ''' task index, and its last 5 characters plus 2 give the row in CondensedValues; for example, a
    ''' tag ending in "00007" gives row 9.
    ''' </summary>
    Friend Sub UpdateRows(Optional ByVal Whole As Boolean = False)
        Dim ActualTaskIdx As String = ""
        Dim pr As Integer = 0
        If Me.frmEstimate.TreeView1.SelectedNode IsNot Nothing Then
            ActualTaskIdx = Left(CStr(Me.frmEstimate.TreeView1.SelectedNode.Tag), 24)
            pr = CInt(Right(CStr(Me.frmEstimate.TreeView1.SelectedNode.Tag), 5)) + 2
            ' An index starting with "001000" is cleared, so the dialog receives an empty task
            ' index.
            If ActualTaskIdx.StartsWith("001000") Then ActualTaskIdx = ""
            If ActualTaskIdx <> "" Then
                ' A positive value in column 230 of the task's row blocks the update with the
                ' linked-tasks warning.
                If CondensedValues(pr, 230).Number > 0 Then
                    MsgBox(My.Resources.Resources.NoUpdateForLinkedTasks, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                    Exit Sub
                End If
            End If
            Dim frmUpdateRows As New frmUpdateRows(Me.frmEstimate, ActualTaskIdx, Me.GetPositionInfo, 0, 0, Nothing)
            ' Whole only presets the whole-estimate option; the user can still change it in the
            ' dialog.
            frmUpdateRows.btnWholeEstimate.Checked = Whole
            frmUpdateRows.ShowDialog()
            frmUpdateRows.Dispose()
        End If
    End Sub


#Region "Export"

    ''' <summary>
    ''' Builds a new workbook in the same workbook set that holds a values-only copy of the active
    ''' sheet, stripped of helper rows and columns, with everything beyond the data hidden. The
    ''' caller receives the workbook.
    ''' </summary>
    Friend Function GetExportWorkbook() As IWorkbook
        Dim ExportWorkbook As IWorkbook = wbView.ActiveWorkbookSet.Workbooks.Add()
        Dim WsheetImported As IWorksheet = ExportWorkbook.Worksheets(0)
        ' CopyBefore places the copy at index 0 and pushes the new workbook's default sheet to
        ' index 1, which the next line deletes.
        wbView.ActiveWorksheet.CopyBefore(WsheetImported)
        'remove extra sheet:
        ExportWorkbook.Worksheets(1).Delete()
        WsheetImported = ExportWorkbook.Worksheets(0)
        WsheetImported.Unprotect("")
        WsheetImported.Name = wbView.ActiveWorksheet.Name
        WsheetImported.WindowInfo.DisplayHeadings = True
        ' Pasting the used range onto itself as values replaces every formula with its current
        ' result.
        WsheetImported.UsedRange.Copy(WsheetImported.UsedRange, PasteType.Values, PasteOperation.None, False, False)

        If wbView.ActiveTabIndex = 1 Then
            ' On the expanded tab, the first 26 columns and the first 10 rows are removed.
            WsheetImported.Cells(0, 0, 0, 25).EntireColumn.Delete() ' remove all previous added columns
            WsheetImported.Cells(0, 0, 9, 0).EntireRow.Delete() ' remove property grid
        Else
            ' On the condensed tab, every column from 28 to the end of the used range is removed.
            WsheetImported.Cells(0, 28, 0, WsheetImported.UsedRange.Column + WsheetImported.UsedRange.ColumnCount - 1).EntireColumn.Delete() 'remove hidden columns in condensed
        End If

        MelneRia.Utility.RemoveHiddenColumns(WsheetImported)
        'hide extra columns:
        WsheetImported.Cells(0, WsheetImported.UsedRange.Column + WsheetImported.UsedRange.ColumnCount, 0, WsheetImported.WorkbookSet.MaxColumns - 1).EntireColumn.Hidden = True
        WsheetImported.Cells(WsheetImported.UsedRange.Row + WsheetImported.UsedRange.RowCount, 0, WsheetImported.WorkbookSet.MaxRows - 1, 0).EntireRow.Hidden = True


        WsheetImported.Cells("A1").Select()
        WsheetImported.WindowInfo.ScrollRow = 0
        WsheetImported.WindowInfo.ScrollColumn = 0
        Return ExportWorkbook
    End Function

#End Region
    ''' <summary>
    ''' Runs only when the return-quantity column for the current mode (estimate or progress
    ''' statement) is -1. It then writes 1 into column 3 of each condensed row whose column 221 is 1
    ''' under EditedByPercent, or is 0 under EditedQtyAsInternal.
    ''' </summary>
    Friend Sub AdaptQuantitiesTo1WhereNeeded()
        If estimate.IsProgressStatement = False AndAlso ColumnReturnQtyEstimate <> -1 Then Exit Sub
        If estimate.IsProgressStatement = True AndAlso ColumnReturnQtyProgress <> -1 Then Exit Sub
        Dim ri As RowInfo = GetRowsInfo()
        For i = ri.FirstRowInCondensed To ri.LastRowInCondensed
            If CondensedWorksheet.Cells(i, 221).Value = 1 AndAlso estimate.EditingOptions.GetFlag(clEditingOptions.FL.EditedByPercent) Then
                CondensedWorksheet.Cells(i, 3).Value = 1
            ElseIf CondensedWorksheet.Cells(i, 221).Value = 0 AndAlso estimate.EditingOptions.GetFlag(clEditingOptions.FL.EditedQtyAsInternal) Then
                CondensedWorksheet.Cells(i, 3).Value = 1
            End If

        Next
    End Sub

    ''' <summary>
    ''' Records the active task and column as a WBS bookmark. Any exception while reading them, a
    ''' task index that is not 24 characters long, or a negative column shows the cannot-bookmark
    ''' message and stops.
    ''' </summary>
    Friend Sub AddBookmark()
        Dim ActualTaskIdx As String = ""
        Dim ColumnIndex As Integer = -1
        Try
            ActualTaskIdx = GetTaskIndex()
            If wbView.ActiveTabIndex = 1 Then
                ' In the expanded view, the stored column is the ID read from row 1 of the active
                ' column; in the condensed view, it is the column number itself.
                ColumnIndex = CInt(ExpandedWorksheet.Cells(1, wbView.ActiveCell.Column).Value)
            Else
                ColumnIndex = wbView.ActiveCell.Column
            End If

        Catch
            MsgBox(My.Resources.Resources.CannotGetBookmarkOnSelectedRow, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try
        If Len(ActualTaskIdx) <> 24 OrElse ColumnIndex < 0 Then MsgBox(My.Resources.Resources.CannotGetBookmarkOnSelectedRow, MsgBoxStyle.Exclamation) : Exit Sub
        Dim BookmarkTitleHeader As String = ""
        Dim BookmarkTitleFooter As String = ""
        Dim EFromWhere As frmBookMarklist.EFromWhere
        If wbView.ActiveTabIndex = 1 Then
            EFromWhere = frmBookMarklist.EFromWhere.ExpandedWBS
            ' The expanded-view title starts from the default description. If that is empty, the
            ' first non-empty language description is used, and the item text is prefixed when
            ' ColumnItem is set.
            BookmarkTitleHeader = ExpandedWorksheet.Cells(wbView.ActiveCell.Row, ColumnDesc).Text
            'if no value for the default description, loop through all the description columns and use the first
            'non empty value
            If BookmarkTitleHeader = "" Then
                For Each idCol As Integer In ColumnDescLanguages.Keys
                    BookmarkTitleHeader = ExpandedWorksheet.Cells(wbView.ActiveCell.Row, idCol).Text
                    If BookmarkTitleHeader <> "" Then
                        Exit For
                    End If
                Next
            End If

            If ColumnItem > 0 Then BookmarkTitleHeader = ExpandedWorksheet.Cells(wbView.ActiveCell.Row, ColumnItem).Text.Trim & " - " & BookmarkTitleHeader
            ' The footer joins the trimmed texts of the header rows 10 and 11 with "/", reading
            ' the top-left cell of any merged block; for example, "Costs" and "Unit" become
            ' "Costs/Unit".
            BookmarkTitleFooter = ExpandedWorksheet.Cells(10, wbView.ActiveCell.Column).MergeArea.Cells(0, 0).Text.Trim
            If ExpandedWorksheet.Cells(11, wbView.ActiveCell.Column).Text.Trim <> "" Then
                If BookmarkTitleFooter <> "" Then BookmarkTitleFooter &= "/"
                BookmarkTitleFooter &= ExpandedWorksheet.Cells(11, wbView.ActiveCell.Column).Text.Trim

            End If

        Else
            EFromWhere = frmBookMarklist.EFromWhere.CondensedWBS
            ' The condensed-view title joins columns 0 and 1, and its footer is built the same way
            ' from header rows 0 and 1.
            BookmarkTitleHeader = CondensedWorksheet.Cells(wbView.ActiveCell.Row, 0).Text.Trim & " - " & CondensedWorksheet.Cells(wbView.ActiveCell.Row, 1).Text
            BookmarkTitleFooter = CondensedWorksheet.Cells(0, wbView.ActiveCell.Column).MergeArea.Cells(0, 0).Text.Trim
            If CondensedWorksheet.Cells(1, wbView.ActiveCell.Column).Text.Trim <> "" Then
                If BookmarkTitleFooter <> "" Then BookmarkTitleFooter &= "/"
                BookmarkTitleFooter &= CondensedWorksheet.Cells(1, wbView.ActiveCell.Column).Text.Trim

            End If
        End If

        ' The header is cut to 200 characters before the footer is appended, giving a title such
        ' as "Header [Footer]".
        If BookmarkTitleHeader.Length > 200 Then BookmarkTitleHeader = Left(BookmarkTitleHeader, 200)
        Dim BookMarkTitle As String = BookmarkTitleHeader & " [" & BookmarkTitleFooter & "]"
        Dim Context As QDAPI.Common.Context = GetContext2(Nothing, False, False)
        'If we are on a data standard file, we keep info on data standard bookmark
        Dim AddInDataStandardBookmark As Boolean = False
        ' Bookmarks made in a data standard BOQ, PS or TGB context are flagged as data standard
        ' bookmarks.
        If Context = QDAPI.Common.Context.DataStandardBOQ OrElse Context = QDAPI.Common.Context.DataStandardPS OrElse Context = QDAPI.Common.Context.DataStandardTGB Then AddInDataStandardBookmark = True
        ' The bookmark list form is created only on first use and kept on the estimate form for
        ' later calls.
        If Me.frmEstimate.frmBookmarks Is Nothing Then
            Me.frmEstimate.frmBookmarks = New frmBookMarklist(Me.frmEstimate)
        End If
        Me.frmEstimate.frmBookmarks.AddWBSBookmark(ActualTaskIdx, ColumnIndex, BookMarkTitle, AddInDataStandardBookmark, EFromWhere)
    End Sub

    ''' <summary>
    ''' Lists the available scenarios and applies the chosen one to the quantity column. The method
    ''' stops with a message when none are defined, and stops silently when the dialog returns an
    ''' empty ID. Selling prices are reset through SetNAinSellingPrices only after a full or partial
    ''' application.
    ''' </summary>
    Friend Sub ApplyScenario()

        Dim scenarios As New QDAPI.clScenarios(Me.estimate, Nothing)
        Dim dico As Dictionary(Of String, QDAPI.clScenarios.scenarioInfo) = scenarios.GetAvailableScenarios()
        If IsNothing(dico) OrElse dico.Count = 0 Then
            MsgBox(My.Resources.Resources.NoDefinedScenario, MsgBoxStyle.Exclamation, My.Resources.Resources.NoScenarioDefined)
            Exit Sub
        End If
        Dim frmListOfScenarios As New frmListOfScenarios(dico)

        frmListOfScenarios.ShowDialog()
        If IsNothing(frmListOfScenarios) Then Exit Sub
        Dim ScenarioID As String = frmListOfScenarios.selectedScenarioId
        frmListOfScenarios.Dispose()
        If ScenarioID = "" Then Exit Sub

        Select Case scenarios.ApplyScenarioToQuantityColumn(ScenarioID)
            Case ScenarioApplyToQuantityResult.NoScenarioInClipboard
                MsgBox(My.Resources.Resources.NoScenarioFoundInEstimate, MsgBoxStyle.Exclamation)
            Case ScenarioApplyToQuantityResult.ScenarioNotFound
                MsgBox(String.Format(My.Resources.Resources.TheScenarioWasNotFound, dico(ScenarioID).scenarioParentName, dico(ScenarioID).scenarioName), MsgBoxStyle.Exclamation)
            Case ScenarioApplyToQuantityResult.ErrorsFound
                MsgBox(String.Format(My.Resources.Resources.SomeFiguresReturnedErrors, vbCrLf), MsgBoxStyle.Exclamation)
            Case ScenarioApplyToQuantityResult.PartiallyApplied
                SetNAinSellingPrices()
                MsgBox(String.Format(My.Resources.Resources.QuantitiesAppliedButNotAll, vbCrLf), MsgBoxStyle.Exclamation)
            Case ScenarioApplyToQuantityResult.Success
                SetNAinSellingPrices()
                MsgBox(String.Format(My.Resources.Resources.ScenarioHasBeenApplied, dico(ScenarioID).scenarioParentName, dico(ScenarioID).scenarioName), MsgBoxStyle.Information, My.Resources.Resources.ScenarioApplied)
        End Select

    End Sub


#Region "Scenarios"


    ''' <summary>
    ''' Gives the scenario form a copy of the condensed workbook rather than the live one. The copy
    ''' is saved to memory and reopened in a new workbook set with the same culture, unprotected,
    ''' with row 220 task indexes replaced by GUIDs. Selling prices are reset only if the form
    ''' reports that some scenario was applied.
    ''' </summary>
    Friend Sub EditScenarios()
#Region "BOQ saved in a temporary WB to be updated by Scenarios Frm"
        Dim BOQ As Byte() = CondensedWorksheet.Workbook.SaveToMemory(SpreadsheetGear.FileFormat.OpenXMLWorkbook)
        Dim wbSet As IWorkbookSet = SpreadsheetGear.Factory.GetWorkbookSet(estimate.GetWBSWorkbook().WorkbookSet.Culture)
        Dim wbTmp As IWorkbook = wbSet.Workbooks.OpenFromMemory(BOQ)
        Dim oGUIDS As Dictionary(Of String, String) = estimate.GetWBSGUIDsAndHexIndexes(0)
        wbTmp.Worksheets(0).Unprotect("")
        wbTmp.Worksheets(0).Range("A3").Select()
        wbTmp.Worksheets(0).WindowInfo.DisplayHeadings = True
#End Region
        ' The stored scenarios blob is opened in the same workbook set; when no blob exists, the
        ' form receives Nothing.
        Dim ScenarioBlob As Byte() = estimate.GetBlobFromEnviron("#SCENARIOS#", 0, False)
        Dim wbScenarios As IWorkbook = Nothing
        If Not IsNothing(ScenarioBlob) Then
            wbScenarios = wbSet.Workbooks.OpenFromMemory(ScenarioBlob)
        End If
        ' Starting at row 2 skips the header rows. Every 24-character index found in column 220
        ' must exist in the GUID map, because the dictionary indexer throws for a missing key.
        For i As Integer = 2 To wbTmp.Worksheets(0).UsedRange.RowCount - 1
            Dim tsk As String = wbTmp.Worksheets(0).Cells(i, 220).Text
            If tsk.Length = 24 Then
                Dim tskid As String = oGUIDS(tsk)
                wbTmp.Worksheets(0).Cells(i, 220).Value = tskid
            End If
        Next
        Dim frmScenarios As New frmScenarios(wbTmp, estimate, wbScenarios)
        frmScenarios.ShowDialog()
        If IsNothing(frmScenarios) Then Exit Sub
        If frmScenarios.someApplied = True Then
            SetNAinSellingPrices()
        End If

        frmScenarios.Dispose()
    End Sub

#End Region

#End Region
#Region "variables used for Link show"
#End Region

End Class
End Namespace
