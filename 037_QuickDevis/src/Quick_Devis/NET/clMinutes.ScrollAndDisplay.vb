' Handles vertical scrolling, cursor moves, view-option toggles and rebuilding of the minutes
' sheet view. Scrollbar events set the top row of pane 3, while step moves shift the selection and
' may extend the visible range. Each option toggle sets its flag, stores it as a double through
' estimate.SetInformation, then calls RepaintView, which reopens the view between TaskIndexTop and
' TaskindexBottom. State acts as a reentrancy guard: most toggles run only when Idle. Columns 1001
' and 1002 hold a row's index and a marker used to find a block's first and last rows.
Imports Elegant.Ui
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic.FileIO

Namespace Quick_Devis.NET
Partial Class clMinutes
    Implements MelneRia.IEditColumns

    ''' <summary>
    ''' Walks upward from currentRow while column 1001 still equals currentIndex and returns the
    ''' first row whose column 1002 is 0. It returns 0 if a different index is met first or no
    ''' marker is found. Example: rows 5 to 8 share index "A" and row 5 holds 0, so starting at 8
    ''' returns 5.
    ''' </summary>
    Private Function getthetopRow(currentIndex As String, currentRow As Integer) As Integer

        getthetopRow = 0

        For i = currentRow To 0 Step -1
            If wsheet.Cells(i, 1001).Value = currentIndex Then
                If wsheet.Cells(i, 1002).Value = 0 Then
                    getthetopRow = i
                    Exit For
                End If
            Else
                Exit For
            End If
        Next i
    End Function
    ''' <summary>
    ''' Mirror of getthetopRow: walks downward, at most to UsedRange.RowCount - 1, and returns the
    ''' first row of the same index whose column 1002 is -1, else 0.
    ''' </summary>
    Private Function getthebottomRow(currentIndex As String, currentRow As Integer) As Integer

        getthebottomRow = 0

        For i = currentRow To wsheet.UsedRange.RowCount - 1
            If wsheet.Cells(i, 1001).Value = currentIndex Then
                If wsheet.Cells(i, 1002).Value = -1 Then
                    getthebottomRow = i
                    Exit For
                End If
            Else
                Exit For
            End If
        Next i
    End Function
    Friend Sub ScrollPositionChanged()
        ' Busy blocks re-entry while VScrollInit updates the form scrollbar, and Finally always
        ' restores Idle.
        If State = ClassState.Busy Then Exit Sub
        State = ClassState.Busy
        Try
            ' Passes LastRow, 2, half of RowsOnScreen and 1, plus the current top row of pane 3.
            ' CInt rounds to even, so 25 rows on screen gives 12.
            frmEstimate.VScrollInit(LastRow, 2, CInt(RowsOnScreen / 2), 1, wsheet.WindowInfo.Panes(3).ScrollRow)
            If frmEstimate.frmAllVersions IsNot Nothing Then
                ' Keeps the all-versions view scrolled to the same horizontal column as this view.
                frmEstimate.frmAllVersions.wbView.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn = wbView.ActiveWorksheetWindowInfo.Panes(3).ScrollColumn
            End If
        Catch ex As Exception
            MyError(ex, True)
        Finally
            State = ClassState.Idle
        End Try

    End Sub
    Friend Sub ScrollPos(ScrollInfo As ScrollEventArgs)

        Dim NewValue As Integer = ScrollInfo.NewValue
        Dim ScrollType As ScrollEventType = ScrollInfo.Type

        ' CheckExtension is true only for the final event of a scroll, not for the intermediate
        ' ones.
        If ScrollType = ScrollEventType.EndScroll Then
            CheckExtension = True
        Else
            CheckExtension = False
        End If

        Try
            wsheet.WindowInfo.Panes(3).ScrollRow = NewValue
        Catch ex As Exception
            MyError(ex, True)
        End Try

    End Sub
    Friend Sub Scroll(Positions As Integer)

        If IsEmbeddedWorkbook Then Exit Sub

        ' The static flag persists across calls, so a nested call made during the move returns at
        ' once.
        Static Busy As Boolean = False

        If Busy Then Exit Sub
        Busy = True
        frmEstimate.UnprotectBOQ()
        Try
            Dim newSelection As SpreadsheetGear.IRange = wbView.RangeSelection
            If Positions > 0 Then
                ' Moving down is clamped to LastRow. When clamped, a range extension that returns
                ' more than 0 ends the move early; Finally still reprotects and clears Busy.
                If wbView.ActiveCell.Row + Positions <= LastRow Then
                    newSelection = wsheet.Cells(wbView.ActiveCell.Row + Positions, wbView.ActiveCell.Column)
                Else
                    newSelection = wsheet.Cells(LastRow, wbView.ActiveCell.Column)
                    If ExtendVisibleRangeIfNeeded(wsheet.Cells(LastRow, CInt(FirstVisiblecolumn)), True) > 0 Then
                        Exit Sub
                    End If
                End If
            Else
                ' Moving up is clamped to row 2. Example: active row 10 with Positions -15 selects
                ' row 2.
                If wbView.ActiveCell.Row + Positions >= 2 Then
                    newSelection = wsheet.Cells(wbView.ActiveCell.Row + Positions, wbView.ActiveCell.Column)
                Else
                    newSelection = wsheet.Cells(2, wbView.ActiveCell.Column)
                    If ExtendVisibleRangeIfNeeded(wsheet.Cells(1, CInt(FirstVisiblecolumn)), True) > 0 Then
                        Exit Sub
                    End If
                End If
            End If

            wsheet.WindowInfo.SetSelection(newSelection, newSelection, 0)
            AdaptVerticalScrollPos()

            ' Exiting inside Try still runs Finally, so protection and the Busy flag are always
            ' restored.
            Exit Sub

        Catch ex As Exception
            MyError(ex, True)
        Finally
            frmEstimate.ProtectBOQ()
            Busy = False
        End Try
    End Sub
    Friend Sub ShowGridlines(show As Boolean)

        If State <> ClassState.Idle Then Exit Sub
        MinutesGridlines = show
        estimate.SetInformation("MinutesGridlines", CDbl(show), "", True, True)
        RepaintView()

    End Sub
    ''' <summary>
    ''' Toggles freezing. When not frozen and the selection has a column, it freezes at that column.
    ''' Otherwise it unfreezes back to one split column. Two split rows are kept in both cases.
    ''' </summary>
    Friend Sub FreezePanes()

        If State = ClassState.Idle Then

            Dim SelRng As SpreadsheetGear.IRange = wbView.RangeSelection

            Dim SplitColumns As Integer = wsheet.WindowInfo.SplitColumns

            If Not MinutesFreezePanes And wbView.RangeSelection.Column > 0 Then
                MinutesFreezePanes = True
                MinutesSplitColumns = wbView.RangeSelection.Column
                estimate.SetInformation("MinutesFreezePanes", CDbl(MinutesFreezePanes), "", True, True)
                estimate.SetInformation("MinutesSplitColumns", MinutesSplitColumns, "", True, True)
                wsheet.WindowInfo.SplitColumns = wbView.RangeSelection.Column
                wsheet.WindowInfo.SplitRows = 2

            Else
                MinutesFreezePanes = False
                MinutesSplitColumns = 1
                estimate.SetInformation("MinutesFreezePanes", CDbl(MinutesFreezePanes), "", True, True)
                estimate.SetInformation("MinutesSplitColumns", MinutesSplitColumns, "", True, True)
                wsheet.WindowInfo.SplitColumns = 1
                wsheet.WindowInfo.SplitRows = 2
            End If

            wsheet.WindowInfo.FreezePanes = True
            ' Restores the selection captured before the split settings changed.
            wbView.RangeSelection = SelRng

            ' After unfreezing, the view returns to column 1 and the horizontal scrollbar is
            ' resynchronised.
            If Not MinutesFreezePanes Then
                wsheet.WindowInfo.Panes(3).ScrollColumn = 1
                AdaptHorizontalScrollPos()
            End If

        End If

        ' Runs even when not Idle. It calls the private overload directly, skipping the
        ' Initialized check, and forces column re-initialisation.
        RepaintView(True, Nothing)

    End Sub
    ''' <summary>
    ''' If already frozen, the first FreezePanes call unfreezes and the second refreezes at the
    ''' current selection column. The net effect moves the freeze to the selected column.
    ''' </summary>
    Friend Sub FreezeLeftColumns()

        If MinutesFreezePanes Then
            FreezePanes()
        End If

        FreezePanes()

    End Sub
    Friend Sub ShowAllLines(show As Boolean)

        If State <> ClassState.Idle Then Exit Sub
        MinutesShowAll = show
        estimate.SetInformation("MinutesShowAll", CDbl(show), "", True, True)
        ' Show-all implies showing the first row, while ShowFirstRow turns show-all off, so the
        ' two flags stay consistent.
        If show Then
            MinutesShowFirstRow = show
            estimate.SetInformation("MinutesShowFirstRow", CDbl(show), "", True, True)
        End If
        RepaintView()

    End Sub
    Friend Sub ShowFirstRow(show As Boolean)

        If State <> ClassState.Idle Then Exit Sub
        MinutesShowFirstRow = show
        estimate.SetInformation("MinutesShowFirstRow", CDbl(show), "", True, True)
        If show Then
            MinutesShowAll = False
            estimate.SetInformation("MinutesShowAll", 0, "", True, True)
        End If
        RepaintView()

    End Sub
    Friend Sub ShowTotals(show As Boolean)

        If State <> ClassState.Idle Then Exit Sub
        MinutesShowTotal = show
        estimate.SetInformation("MinutesShowTotal", CDbl(show), "", True, True)
        RepaintView()

    End Sub
    ''' <summary>
    ''' AdaptRibbon runs even when RepaintGroupedOrUngrouped refuses the change.
    ''' </summary>
    Friend Sub ToggleGroupedOrUngrouped()
        RepaintGroupedOrUngrouped(Not MinutesGrouped)
        AdaptRibbon()
    End Sub
    Friend Sub RepaintGroupedOrUngrouped(grouped As Boolean)

        ' Grouping cannot change while ShowAlwaysExpanded is set; the user is warned and nothing
        ' is stored.
        If frmEstimate.ShowAlwaysExpanded Then
            MdlCommonQDV.MsgBox(My.Resources.Resources.FindIsOpen, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
            Exit Sub
        End If

        MinutesGrouped = grouped
        estimate.SetInformation("MinutesGrouped", CDbl(MinutesGrouped), "", True, False)
        RepaintView()

    End Sub
    Friend Sub RepaintView(Optional ReInitCols As Boolean = False)

        If Not Initialized Then Exit Sub
        RepaintView(ReInitCols, Nothing)

    End Sub
    Private Sub RepaintView(ReInitCols As Boolean, Posinfo As PositionInfo)

        ' ReinitFlag is only ever set here, never cleared, so a pending re-initialisation survives
        ' later repaints without it.
        If ReInitCols = True Then
            ReinitFlag = True
        End If

        OpenView(TaskIndexTop, True, TaskindexBottom, Posinfo, False, StoredArticleName)


    End Sub
    ''' <summary>
    ''' Resets the maximum column for the current view type, then returns the ColumnIds of every
    ''' definition placed at a user or system position. Values stay Nothing; only the keys matter.
    ''' Duplicate ids are skipped.
    ''' </summary>
    Private Function GetRelevantCols() As Dictionary(Of String, Dictionary(Of Integer, Object))

        If ActualViewType = ViewType.Database Then
            MaxcolB = Nothing
        ElseIf ActualViewType = ViewType.Hat Then
            MaxcolH = Nothing
        Else
            MaxcolN = Nothing
        End If
        GetRelevantCols = New Dictionary(Of String, Dictionary(Of Integer, Object))

        For Each Coldef In VarColsMinutes.Values
            With Coldef
                If .PositionOfField > 0 Or .SystemPositionOfField > 0 Then
                    If Not GetRelevantCols.ContainsKey(.ColumnId) Then GetRelevantCols.Add(.ColumnId, Nothing)
                    ' Only user positions before FirstSysCol that the estimate's features allow
                    ' widen the view. Example: PositionOfField 4 with NrOfPositions 3 spans
                    ' columns 4 to 6, so the maximum becomes at least 6.
                    If (.PositionOfField > 0 And .PositionOfField < FirstSysCol) AndAlso
                        FieldAllowedAccordingToFeatures(estimate, Coldef, ActualViewType) Then
                        Select Case ActualViewType
                            Case ViewType.Normal
                                MaxcolN = Math.Max(MaxcolN, .PositionOfField + .NrOfPositions - 1)
                            Case ViewType.Database
                                MaxcolB = Math.Max(MaxcolB, .PositionOfField + .NrOfPositions - 1)
                            Case ViewType.Hat
                                MaxcolH = Math.Max(MaxcolH, .PositionOfField + .NrOfPositions - 1)
                        End Select
                    End If
                    ' A forced companion field is also collected, so it counts as relevant even
                    ' without a position of its own.
                    Dim TakeForcedField As String = estimate.GetTakeForcedField(CType(Coldef, QDAPI.ColumnDefiner))
                    If TakeForcedField <> "" Then
                        If Not GetRelevantCols.ContainsKey(TakeForcedField) Then GetRelevantCols.Add(TakeForcedField, Nothing)
                    End If
                End If
            End With
        Next
    End Function

End Class
End Namespace
