' Sets how the overhead workbook view behaves as the user moves and edits, and handles freezing
' panes and restoring selections for undo and redo. On each selection change,
' RangeSelectionChanged reads the sheet-kind text in cell IV2 and the selected row and column.
' From these it picks validation lists, edit mode, double-click and formula-bar state, then
' refreshes the context menus and ribbon. RangeChanged refreshes user columns and cleans up
' planner comments after edits. GetPositionInfo records a selection that SetPosition later
' restores. The freeze routines check per-sheet limits before toggling the window's freeze state.
Imports SpreadsheetGear.Drawing
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear

Imports LorsaTroAPI
Imports Ixdaza.CommonApi
Imports QdvUserApi
Imports QDAPI
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class clOverhead

    'all references to FM-01-07
    'all reference to SQL-01-05
    'all references to MAT-01-13
    ' all refrence to TF-01-01
    'all references to WF-01-01
    'all refrences to CC-01-10

#Region "Selection Change"

    ''' <summary>
    ''' Called on every selection change, and guarded by the busy flag so a change raised inside
    ''' this handler does not run it again. Settings are collected on a copy of the view behavior
    ''' and take effect only when SetBehavior is called near the end, so an early exception leaves
    ''' the previous behavior in place.
    ''' </summary>
    Friend Sub RangeSelectionChanged()
        If Not Initialized Then Exit Sub
        If estimate._BlockAllEventsFromMacro Then Exit Sub
        If busy Then Exit Sub
        Try
            busy = True
            ' An open formula editor that belongs to the overhead is closed whenever the selection
            ' moves.
            If frmEstimate.FormulaEditor IsNot Nothing Then
                If frmEstimate.FormulaEditor.ForOverhead Then frmEstimate.FormulaEditor.Dispose()
            End If
            Dim vb = wbView.GetBehavior()
            vb.AllowFormatPainting = False
            ' The text in cell IV2 tells what kind of sheet is active, and every branch below
            ' depends on it.
            Dim wa As String = wbView.ActiveWorksheet.Cells("IV2").Text
            ' Format painting stays disabled for every sheet kind except those that reach Case
            ' Else.
            Select Case wa
                Case "CASHDATA"
                    wbView.ValidationList = Nothing
                    vb.OwnEdit = False
                    vb.NoDoubleClick = False
                    frmEstimate.FormulaBar2.Enabled = True
                Case "SUMMARY", "CURRENCIES", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "FAMILIES", "PLANNER", "MANUFACTURERS", "SUPPLIERS", "USER DEFINED FIELDS", "CUSTOM COLUMNS", "LIST BOX", "WBS"
                    'FM-01-07, SQL-01-05, MAT-01-13, TF-01-01, WF-01-01

                    If wbView.RangeSelection.Row < 4 Then
                        'CC-01-10
                        wbView.ValidationList = Nothing
                        ' Selection rows are zero-based: rows 0 to 3 get OwnEdit, rows 4 to 9 get
                        ' plain editing, and rows from 10 down get per-column rules.
                        vb.OwnEdit = True
                        vb.NoDoubleClick = False
                        frmEstimate.FormulaBar2.Enabled = True
                    ElseIf wbView.RangeSelection.Row < 10 Then
                        wbView.ValidationList = Nothing
                        vb.OwnEdit = False
                        vb.NoDoubleClick = False
                        frmEstimate.FormulaBar2.Enabled = True
                    Else
                        Dim _column As Integer = wbView.RangeSelection.Column
                        vb.OwnEdit = False
                        wbView.ValidationList = Nothing
                        frmEstimate.FormulaBar2.Enabled = True

                        ' Material columns 5, 8 and 9 are locked against double-click and the
                        ' formula bar when the cell formula points to the summary cell D36. Column
                        ' 5 is always locked, whatever its formula.
                        If (wbView.ActiveWorksheet.Cells("IV2").Text = "MATERIAL") _
                                And (_column = 5 Or _column = 8 Or _column = 9) Then
                            'MAT-01-13
                            If wbView.ActiveCell.Formula.Contains(TabNameSummary & "!$D$36") Or _column = 5 Then
                                vb.NoDoubleClick = True
                                frmEstimate.FormulaBar2.Enabled = False
                            Else
                                vb.NoDoubleClick = False
                                frmEstimate.FormulaBar2.Enabled = True
                            End If
                        ElseIf (wbView.ActiveWorksheet.Cells("IV2").Text = "WORKFORCE") _
                                And (_column = 2 Or _column = 3 Or _column = 5 Or _column = 9 Or _column = 15 Or _column = 16) Then
                            If _column = 2 Then
                                ' The key of the sorted list is the column that gets the
                                ' drop-down.
                                Dim _fbList As New SortedList(Of Integer, List(Of String))
                                Dim litemp = New List(Of String)(WorkforceUnits.ToList)
                                ' Moves the item at index 8 to index 4. For units u0..u9,
                                ' inserting u8 at 4 shifts the original u8 to index 9, and
                                ' RemoveAt(9) then drops it, giving u0..u3,u8,u4..u7,u9.
                                ' WorkforceUnits needs at least nine items or Insert throws, and
                                ' the exception goes to MyError.
                                litemp.Insert(4, litemp(8))
                                litemp.RemoveAt(9)
                                _fbList.Add(2, litemp)
                                wbView.ValidationList = MyWorkbookView.ConvertToValidationListInfos(_fbList)
                                vb.OwnEdit = True
                            End If
                            If _column = 5 Then
                                Dim _fbList As New SortedList(Of Integer, List(Of String))
                                _fbList.Add(5, Currencies)
                                wbView.ValidationList = MyWorkbookView.ConvertToValidationListInfos(_fbList)
                                vb.OwnEdit = True
                            End If
                            If _column = 3 Then
                                vb.OwnEdit = True
                            End If
                            ' Workforce column 9 is always locked, like material column 5. Other
                            ' workforce columns are locked only when they reference summary D36.
                            If wbView.ActiveCell.Formula.Contains(TabNameSummary & "!$D$36") Or _column = 9 Then
                                vb.NoDoubleClick = True
                                frmEstimate.FormulaBar2.Enabled = False
                            Else
                                vb.NoDoubleClick = False
                                frmEstimate.FormulaBar2.Enabled = True
                            End If
                        ElseIf (wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEW") _
                                And (_column = 2 Or _column = 3 Or _column = 4 Or _column = 5) Then
                            ' Same unit list reordering as the workforce sheet, but here
                            ' currencies sit in column 4 and the mixed time-frame row types in
                            ' column 5.
                            If _column = 2 Then
                                Dim _fbList As New SortedList(Of Integer, List(Of String))
                                Dim litemp = New List(Of String)(WorkforceUnits.ToList)
                                litemp.Insert(4, litemp(8))
                                litemp.RemoveAt(9)
                                _fbList.Add(2, litemp)
                                wbView.ValidationList = MyWorkbookView.ConvertToValidationListInfos(_fbList)
                                vb.OwnEdit = True
                            ElseIf _column = 4 Then
                                Dim _fbList As New SortedList(Of Integer, List(Of String))
                                _fbList.Add(4, Currencies)
                                wbView.ValidationList = MyWorkbookView.ConvertToValidationListInfos(_fbList)
                                vb.OwnEdit = True
                            ElseIf _column = 3 Then
                                vb.OwnEdit = True
                            ElseIf _column = 5 Then
                                Dim _fbList As New SortedList(Of Integer, List(Of String))
                                _fbList.Add(5, RowTypesForMixedTimeFrames.ToList)
                                wbView.ValidationList = MyWorkbookView.ConvertToValidationListInfos(_fbList)
                                vb.OwnEdit = True
                            End If
                            ' Unlike material and workforce, time-frame columns never lock
                            ' double-click or the formula bar.
                            vb.NoDoubleClick = False
                            frmEstimate.FormulaBar2.Enabled = True
                        Else
                            'SQL-01-05
                            vb.NoDoubleClick = False
                        End If
                    End If
                ' Sheet kinds not listed above, including user sheets, get plain editing and are
                ' the only ones where format painting is turned back on.
                Case Else
                    'FM-01-07
                    wbView.ValidationList = Nothing
                    vb.OwnEdit = False
                    vb.NoDoubleClick = False
                    frmEstimate.FormulaBar2.Enabled = True
                    vb.AllowFormatPainting = True
            End Select
            ' Applies everything set on vb above. Menus and ribbon are refreshed after this so
            ' they reflect the new behavior.
            wbView.SetBehavior(vb)
            AdaptContextMenus()
            AdaptRibbon()
            ' A click on a cell turns off the format painter's active state. If the painter
            ' command is still on, the copied format is pasted at the new selection and the ribbon
            ' is refreshed again.
            If Elegant.Ui.MainForm.FormatPainterCellClicked Then Elegant.Ui.MainForm.FormatPainterActive = False
            If Elegant.Ui.ApplicationCommands.FormatPainter.Data Then
                If Elegant.Ui.MainForm.FormatPainterCellClicked Then
                    Paste(CType(4, SpreadsheetGear.PasteType), SpreadsheetGear.PasteOperation.None, False, False)
                    'QDV-01-86
                    AdaptRibbon()
                End If
            End If
        Catch ex As Exception
            ' Errors are reported and the Finally block still clears busy, so later selection
            ' changes are not blocked.
            MyError(ex, True)
        Finally
            busy = False
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Only refreshes the ribbon, and does so through the same routine as selection changes.
    ''' </summary>
    Public Sub AdaptRefreshText()
        AdaptRibbon()
    End Sub

    ''' <summary>
    ''' The overhead context menu is attached on each selection change. When WhereAmI returns "C1",
    ''' its WBS, Gantt and condensed items are hidden. Otherwise their visibility follows the
    ''' estimate's WBS and Gantt features.
    ''' </summary>
    Private Sub AdaptContextMenus()
        wbView.ContextMenuStrip = frmEstimate.ContextMenuOverhead
        Dim _where As String = frmEstimate.WhereAmI(True, False)
        If _where = "C1" Then
            frmEstimate.WBSToolStripMenuItem4.Visible = False
            frmEstimate.GanttToolStripMenuItem4.Visible = False
            frmEstimate.CondensedToolStripMenuItem4.Visible = False
        Else
            frmEstimate.WBSToolStripMenuItem4.Visible = estimate.WBSFeature
            frmEstimate.GanttToolStripMenuItem4.Visible = estimate.GanttFeature <> QDAPI.Estimate.EGantt.None
            frmEstimate.CondensedToolStripMenuItem4.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' User sheets are left alone here and keep whatever protection they already have.
    ''' </summary>
    Friend Sub ProtectSheet()
        If IsUserSheet(wbView.ActiveWorksheet) Then Exit Sub
        wbView.ActiveWorksheet.Protect("")
    End Sub

    Friend Sub UnprotectSheet()
        If IsUserSheet(wbView.ActiveWorksheet) Then Exit Sub
        wbView.ActiveWorksheet.Unprotect("")
    End Sub

#Region "Range Changed"

    ''' <summary>
    ''' Handles edits to cells. It reacts only to the workbook named "Overhead" and does nothing
    ''' while macros block events.
    ''' </summary>
    Friend Sub RangeChanged(ByVal range As IRange)

        If Not Initialized Then Exit Sub

        If estimate._BlockAllEventsFromMacro Then Exit Sub

        If range.Worksheet.Workbook.Name <> "Overhead" Then Exit Sub

        ' User columns are refreshed unless another action, the shape explorer or a
        ' display-reference refresh is in progress. The second flag is True only when the changed
        ' range is one registered for spinner or scroll controls.
        If Initialized And Not ActionBusy And Not frmEstimate.ShapeExplorerBusy And Not AdaptDispRefBusy Then
            If ListOfSpinnerAndScrollControls.Contains(range) Then
                ShowHideInUserColumns(False, True)
            Else
                ShowHideInUserColumns(False, False)
            End If
        End If

        ' On the planner sheet, clearing a cell in zero-based row 10 removes the comment shapes in
        ' that column for the planner data rows. With 5 data rows, rows 13 through 17 are cleared.
        If (Initialized AndAlso range.Worksheet.Cells("IV2").Text = "PLANNER") And Not AdaptDispRefBusy Then
            For Each irg As IRange In range.Cells
                If irg.Row = 10 And irg.Text = System.String.Empty Then
                    Dim iNewRG As Integer = irg.Column
                    Dim nbRowsInPlannerDataSheet As Integer = frmEstimate.EstimateCalc.GetNbRowsInPlannerDataSheet
                    For i As Integer = 13 To 13 + nbRowsInPlannerDataSheet - 1
                        If Not range.Worksheet.Cells(i, iNewRG).Comment Is Nothing Then
                            If Not range.Worksheet.Cells(i, iNewRG).Comment.Shape Is Nothing Then
                                range.Worksheet.Cells(i, iNewRG).Comment.Shape.Delete()
                            End If
                        End If
                    Next
                End If
            Next

        End If

    End Sub

#End Region

#Region "Undo/Redo Position"

    ''' <summary>
    ''' Undo and redo both point to SetPosition, so either direction restores the same view. With a
    ''' Cell, the range and the active cell are that one cell. Without one, the current selection
    ''' and active cell are captured.
    ''' </summary>
    Private Function GetPositionInfo(Optional ByVal Cell As IRange = Nothing) As clUndoBase2.PositionInfo
        Dim Pos_Info As New clUndoBase2.PositionInfo
        Pos_Info.UndoFunction = New clUndoBase2.UndoRedoFunction(AddressOf SetPosition)
        Pos_Info.RedoFunction = New clUndoBase2.UndoRedoFunction(AddressOf SetPosition)
        If Cell IsNot Nothing Then
            Pos_Info.SelectedTab = Cell.Worksheet.Index
            Pos_Info.SelectedRange = Cell
            Pos_Info.SelectedCell = Cell
        Else
            Pos_Info.SelectedTab = wbView.ActiveSheet.Index
            Pos_Info.SelectedRange = wbView.RangeSelection
            Pos_Info.SelectedCell = wbView.ActiveCell
        End If
        Return Pos_Info
    End Function

    Friend Sub SetPosition(ByVal Pos_Info As clUndoBase2.PositionInfo)
        Dim PI As clUndoBase2.PositionInfo = Pos_Info
        ' Switches to the overhead first, because the sheet and selection below are set on its
        ' view.
        frmEstimate.SwitchToOverhead()

        wbView.ActiveSheet = wbView.ActiveWorkbook.Sheets(PI.SelectedTab)

        ' The final active sheet is the one that owns the stored cell.
        wbView.ActiveSheet = PI.SelectedCell.Worksheet

        ' Runs a start-edit and end-edit pair only when no edit is in progress and the sheet is
        ' not a user sheet.
        If (Not CurrentlyEditing) And Not (CurrentlyEditingNonEdit) And Not IsUserSheet(wbView.ActiveWorksheet) Then
            StartEditEndEdit(wbView.ActiveWorksheet, True, True, True)
            StartEditEndEdit(wbView.ActiveWorksheet, False, True, True)
        End If

        ' Rebuilds the stored range on the active sheet from its first row and column and its
        ' size. A range starting at row 12, column 3 that spans 4 rows and 2 columns becomes rows
        ' 12 to 15 and columns 3 to 4.
        Dim RS1 As IRange = wbView.ActiveWorksheet.Cells(PI.SelectedRange.Row, PI.SelectedRange.Column, PI.SelectedRange.Row + PI.SelectedRange.RowCount - 1, PI.SelectedRange.Column + PI.SelectedRange.ColumnCount - 1)
        Dim RS2 As IRange = wbView.ActiveWorksheet.Cells(PI.SelectedCell.Row, PI.SelectedCell.Column)
        wbView.ActiveWorksheet.WindowInfo.SetSelection(RS1, RS2, 0)

        ' Data is reloaded when the restored cell lands on material column 5, workforce column 9,
        ' or a coefficient column of a lookup sheet. The column's header text in row 7 is looked
        ' up in VarCols to find its hard column name.
        Select Case wbView.ActiveWorksheet.Cells("IV2").Text
            Case "MATERIAL"
                If RS2.Column = 5 Then
                    LoadData(True)
                End If
            Case "WORKFORCE"
                If RS2.Column = 9 Then
                    LoadData(True)
                End If
            Case "MANUFACTURERS", "FAMILIES", "SUPPLIERS", "USER DEFINED FIELDS"
                Dim ColName As String = wbView.ActiveWorksheet.Cells(7, RS2.Column).Text
                If VarCols.ContainsKey(ColName) Then
                    Dim HardColName As String = VarCols(ColName).HardColumnName
                    If HardColName = "CoefficientMT" OrElse HardColName = "CoefficientMTPct" OrElse HardColName = "CoefficientWF" OrElse HardColName = "CoefficientWFPct" Then
                        LoadData(True)
                    End If
                End If

        End Select

    End Sub

#End Region

    ''' GRIDLINES

    Friend Sub ShowGridlines(show As Boolean)
        ' Changes gridlines for the active sheet's window only.
        wbView.ActiveWorksheetWindowInfo.DisplayGridlines = show
    End Sub

#Region "FREEZE PANES"

    ''' <summary>
    ''' User sheets can be frozen anywhere. Other sheets reject an active cell at or beyond the
    ''' zero-based row and column limits, which default to 11 and 8 and are changed per sheet kind.
    ''' ColsOnly skips the row test and RowsOnly skips the column test. For example, on MATERIAL an
    ''' active cell in column 3 is refused while column 2 is allowed.
    ''' </summary>
    Private Function CheckIfFreezeAllowedHere(ByVal Check As ECheckfreeze) As Boolean

        If IsUserSheet(wbView.ActiveWorksheet) Then
            Return True
        End If

        Dim _NoFreezeBelowRow As Integer = 11
        Dim _NoFreezeRightOfColumn As Integer = 8

        Select Case wbView.ActiveWorksheet.Cells("IV2").Text
            Case "CURRENCIES"
                _NoFreezeRightOfColumn = 5
            Case "MATERIAL"
                _NoFreezeRightOfColumn = 3
            Case "WORKFORCE"
                _NoFreezeRightOfColumn = 7
            Case "TIMEFRAMEM"
                _NoFreezeRightOfColumn = 9
            Case "TIMEFRAMEW"
                _NoFreezeRightOfColumn = 13
            Case "FAMILIES", "MANUFACTURERS", "SUPPLIERS", "USER DEFINED FIELDS", "CUSTOM COLUMNS"
                _NoFreezeRightOfColumn = 6
            Case "LIST BOX"
                _NoFreezeRightOfColumn = 6
            Case "PLANNER"
                _NoFreezeBelowRow = 13
                _NoFreezeRightOfColumn = 4
            Case "CASHDATA"
                _NoFreezeRightOfColumn = 19
            Case "WBS"
                _NoFreezeBelowRow = 13
                _NoFreezeRightOfColumn = 6
        End Select

        If wbView.ActiveCell.Row >= _NoFreezeBelowRow And (Check <> ECheckfreeze.ColsOnly) Then
            MsgBox(String.Format(My.Resources.Resources.MaxRowToFreeze, _NoFreezeBelowRow), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Return False
        ElseIf wbView.ActiveCell.Column >= _NoFreezeRightOfColumn And (Check <> ECheckfreeze.RowsOnly) Then
            MsgBox(String.Format(My.Resources.Resources.MaxColToFreeze, QDAPI.Common.GetColumnAsLetters(_NoFreezeRightOfColumn - 2)), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
            Return False
        Else
            Return True
        End If

    End Function

    Friend Sub FreezePanes()
        ' Unfreezing needs no check. Freezing needs CheckIfFreezeAllowedHere to pass. When panes
        ' are unfrozen, the split counts are reset to 0 so no split stays behind.
        If wbView.ActiveWorksheetWindowInfo.FreezePanes OrElse CheckIfFreezeAllowedHere(ECheckfreeze.Both) Then
            wbView.ActiveWorksheetWindowInfo.FreezePanes = Not wbView.ActiveWorksheetWindowInfo.FreezePanes
            If Not wbView.ActiveWorksheetWindowInfo.FreezePanes Then
                wbView.ActiveWorksheetWindowInfo.SplitColumns = 0
                wbView.ActiveWorksheetWindowInfo.SplitRows = 0
            End If
            AdaptRibbon()
        End If
    End Sub

    ''' <summary>
    ''' Any current freeze is removed first. Scrolling to the top-left and selecting row 0 of the
    ''' active column makes the freeze fall left of that column with no frozen rows. The user's
    ''' selection is put back afterwards.
    ''' </summary>
    Friend Sub FreezeLeftColumns()
        If Not CheckIfFreezeAllowedHere(ECheckfreeze.ColsOnly) Then Exit Sub
        If wbView.ActiveWorksheetWindowInfo.FreezePanes Then Call FreezePanes()
        Dim org As IRange = wbView.RangeSelection
        wbView.ActiveWorksheetWindowInfo.ScrollColumn = 0
        wbView.ActiveWorksheetWindowInfo.ScrollRow = 0
        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(0, wbView.ActiveCell.Column)
        Call FreezePanes()
        wbView.RangeSelection = org
    End Sub

    ''' <summary>
    ''' Mirrors FreezeLeftColumns: it selects column 0 of the active row so only the rows above are
    ''' frozen.
    ''' </summary>
    Friend Sub FreezeTopRows()
        If Not CheckIfFreezeAllowedHere(ECheckfreeze.RowsOnly) Then Exit Sub
        If wbView.ActiveWorksheetWindowInfo.FreezePanes Then Call FreezePanes()
        Dim org As IRange = wbView.RangeSelection
        wbView.ActiveWorksheetWindowInfo.ScrollColumn = 0
        wbView.ActiveWorksheetWindowInfo.ScrollRow = 0
        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, 0)
        Call FreezePanes()
        wbView.RangeSelection = org

    End Sub

#End Region

#Region "Allow to add/cut objects"

    ''' <summary>
    ''' Returns True only for an unprotected user sheet. A protected user sheet shows a warning
    ''' first. Non-user sheets return False without a message.
    ''' </summary>
    Public Function IsNotProtectedUserSheet() As Boolean
        If IsUserSheet(wbView.ActiveWorksheet) Then
            If wbView.ActiveWorksheet.ProtectContents Then
                MsgBox(My.Resources.Resources.Overhead_Msg_ProtectedUserSheet, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, 0)
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the sheet has the visible-area name, it resolves to a range, and that
    ''' range does not intersect the given range. If the name is missing or unresolved, the range
    ''' counts as inside.
    ''' </summary>
    Public Function IsOutSideVisibleArea(ByVal range As IRange) As Boolean
        Dim VisibleArea = wbView.ActiveWorksheet.Names("QDV_System_VisibleArea")
        If VisibleArea IsNot Nothing Then
            If VisibleArea.RefersToRange IsNot Nothing Then
                If VisibleArea.RefersToRange.Intersect(range) Is Nothing Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

#End Region

End Class
End Namespace
