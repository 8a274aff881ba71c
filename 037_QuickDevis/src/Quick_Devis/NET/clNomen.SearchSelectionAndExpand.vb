' Handles the search, selection and row expand/collapse behaviour of the clNomen grid. Cells at
' column positions 1000 and above hold technical data: column 1000 is a row's detail count, 1003
' is its row type and 1005 is a further type code. Search walks the mapped columns in
' VarInfoOnPosition and stores its criteria so that SearchNext and SearchCheck can reuse them.
' RangeSelectionChanged classifies each new selection with RangeType and then widens or clamps it.
' ExpandOrCollapseRow and ExpandRowForFormulas show or fill the hidden detail rows under a group
' row. The font handlers persist a per-view font setting and then repaint.
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells

Imports SG = SpreadsheetGear
Imports MelneRia

Namespace Quick_Devis.NET
    Partial Public Class clNomen
        Implements IEditColumns

        ''' <summary>
        ''' Filled elsewhere. When any selected column is among a group's VisibleCols,
        ''' RangeSelectionChanged adds that group's whole FirstCol..LastCol span to the selection.
        ''' </summary>
        Private CollapsedCols As List(Of WbkViewUtility.CollapsedColInfo)
        ''' <summary>
        ''' Overwritten by every Search call. SearchCheck reads its criteria from here rather than
        ''' from a parameter, so Search must store them before its first SearchCheck call, and
        ''' SearchNext replays whatever was stored last.
        ''' </summary>
        Private StoredSearchData As SearchData
        ''' <summary>
        ''' Set to the current time at the end of every ExpandOrCollapseRow call, whichever way the
        ''' row toggled.
        ''' </summary>
        Private LastMajorChange As Date

        ''' <summary>
        ''' Does nothing unless column-width mode is on or the caller forces it. Once either holds,
        ''' ReinitFlag is set afterwards whether the store succeeded, failed or had nothing to
        ''' store.
        ''' </summary>
        Private Sub ColumnsWidthStore(rangeChanged As IRange, Optional forced As Boolean = False)
            If ColumnWidthMode Or forced Then
                Try
                    Dim singleRange As IRange
                    ' Column 0 is taken out of the changed range. For example, columns 0..3 leave
                    ' 1..3. A change that touches only column 0 leaves Nothing, and no widths are
                    ' stored.
                    singleRange = rangeChanged.Subtract(rangeChanged.Worksheet.Cells(0, 0).EntireColumn)
                    If singleRange IsNot Nothing Then
                        ' The width update runs inside one undo transaction. An exception rolls
                        ' back any partial change before the error is reported.
                        clUndo.BeginTransaction("", Nothing, False)
                        WbkViewColumns.ColumnsWidthStore(wbView, VarColsNomen, AddressOf estimate.SetColumnDefinition, ViewForColumnDefs, singleRange, VarInfoOnPosition)
                        clUndo.CommitTransaction(Nothing)
                    End If
                Catch ex As Exception
                    clUndo.RollBackTransaction()
                    MyError(ex, True)
                End Try
                ReinitFlag = True
            End If
        End Sub
        '
        Friend Sub FontNameChanged(Fontname As String)
            ' Each view type stores its font under its own setting name, and only when that view's
            ' user-profile Formatting flag allows it. The repaint below runs even when the profile
            ' blocked the change.
            Select Case ViewType
                Case QDAPI.Estimate.ViewType.BOQ
                    If frmEstimate.clUserProfile.GetTabProfile("N", False).Formatting Then
                        frmEstimate.NomenclaturesFontName = Fontname
                        ' The name goes in the text argument with 0 as the number. FontSizeChanged
                        ' does the reverse, passing the size as the number with empty text.
                        estimate.SetInformation("NomenclaturesFontName", 0, Fontname, True, True)
                    End If
                Case QDAPI.Estimate.ViewType.Gantt
                    If frmEstimate.clUserProfile.GetSheetProfile("P", "", "", "", False).Formatting Then
                        frmEstimate.GanttFontName = Fontname
                        estimate.SetInformation("GanttFontName", 0, Fontname, True, True)
                    End If
                Case QDAPI.Estimate.ViewType.WBS
                    If frmEstimate.clUserProfile.GetSheetProfile("C", "", "", "", False).Formatting Then
                        frmEstimate.WBSMinutesFontName = Fontname
                        estimate.SetInformation("WBSMinutesFontName", 0, Fontname, True, True)
                    End If
            End Select
            RepaintView(False, False, True)
        End Sub
        '
        Friend Sub FontSizeChanged(Fontsize As Integer)
            ' Same dispatch as FontNameChanged, but it persists the size through the numeric
            ' argument of SetInformation.
            Select Case ViewType
                Case QDAPI.Estimate.ViewType.BOQ
                    If frmEstimate.clUserProfile.GetTabProfile("N", False).Formatting Then
                        frmEstimate.NomenclaturesFontSize = Fontsize
                        estimate.SetInformation("NomenclaturesFontSize", Fontsize, "", True, True)
                    End If
                Case QDAPI.Estimate.ViewType.Gantt
                    If frmEstimate.clUserProfile.GetSheetProfile("P", "", "", "", False).Formatting Then
                        frmEstimate.GanttFontSize = Fontsize
                        estimate.SetInformation("GanttFontSize", Fontsize, "", True, True)
                    End If
                Case QDAPI.Estimate.ViewType.WBS
                    If frmEstimate.clUserProfile.GetSheetProfile("C", "", "", "", False).Formatting Then
                        frmEstimate.WBSMinutesFontSize = Fontsize
                        estimate.SetInformation("WBSMinutesFontSize", Fontsize, "", True, True)
                    End If
            End Select
            RepaintView(False, False, True)
        End Sub
        '
        Friend Function Search(sdata As SearchData, Optional FromStart As Boolean = False) As Boolean
            ' First makes the scan skip the very first cell it would test. A search from the
            ' active cell therefore does not re-match that cell, and a search from the start also
            ' skips its first candidate cell.
            Try
                Dim First As Boolean = True
                StoredSearchData = sdata
                ' A search from the start begins at row 1 and column position 0. Otherwise it
                ' starts at the active cell. Row 0 is never searched.
                Dim i As Integer = CInt(IIf(FromStart, 1, wbView.ActiveCell.Row))
                Dim j As Integer = CInt(IIf(FromStart, 0, wbView.ActiveCell.Column))
                Dim Found As Boolean = False
                Dim FoundIdx As Integer
                ' FoundIdx is an index into the sorted position keys. If the start column is not a
                ' mapped position, scanning begins at the first mapped column.
                If VarInfoOnPosition.ContainsKey(j) Then
                    FoundIdx = VarInfoOnPosition.IndexOfKey(j)
                Else
                    FoundIdx = 0
                End If
                ' Row-major order: the mapped columns are scanned across each row, and FoundIdx
                ' returns to 0 for every following row.
                If Not sdata.ByColumns Then
                    While i <= LastRow
                        For FoundIdx = FoundIdx To VarInfoOnPosition.Count - 1
                            j = VarInfoOnPosition.Keys(FoundIdx)
                            ' Positions of 1000 or more are technical columns. They are never
                            ' tested and never consume the First skip.
                            If j < 1000 Then
                                If Not First Then
                                    If SearchCheck(i, j) Then
                                        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(i, j)
                                        Found = True
                                        Exit For
                                    End If
                                End If
                                First = False
                            End If
                        Next
                        If Found Then Exit While
                        FoundIdx = 0
                        i += 1
                    End While
                Else
                    ' Column-major order: each mapped column is scanned downward from the current
                    ' row, then the row restarts at 1 for the next column.
                    For FoundIdx = FoundIdx To VarInfoOnPosition.Count - 1
                        j = VarInfoOnPosition.Keys(FoundIdx)
                        If j < 1000 Then
                            While i <= LastRow
                                If Not First Then
                                    If SearchCheck(i, j) Then
                                        wbView.RangeSelection = wbView.ActiveWorksheet.Cells(i, j)
                                        Found = True
                                        Exit For
                                    End If
                                End If
                                First = False
                                i += 1
                            End While
                            If Found Then Exit For
                            ' Example: active cell at row 5 in the column with key index 2. Rows
                            ' 6..LastRow of that column are tested, then rows 1..LastRow of each
                            ' later mapped column.
                            i = 1
                        End If
                    Next
                End If
                ' A miss from the active cell retries once from the start, and the result of that
                ' retry is returned. Only the retry shows the warning, so a total miss produces
                ' one message box.
                If Not Found And Not FromStart Then
                    Found = Me.Search(sdata, True)
                End If
                If Not Found And FromStart Then
                    MsgBox(My.Resources.Resources.General_NoCorrespondingData, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                End If
                Return Found
            Catch ex As Exception
                ' Any exception is reported and treated as "not found".
                MyError(ex, True)
                Return False
            End Try
        End Function
        '
        Friend Sub SearchNext()
            ' Repeats the stored criteria from the current active cell. Because of the First skip
            ' in Search, that cell itself is stepped over.
            Search(StoredSearchData)
        End Sub
        '
        Friend Function SearchCheck(row As Integer, col As Integer) As Boolean
            With Cells
                ' Text mode trims leading whitespace from the cell text only. Both sides are
                ' lowercased unless OptionMatch is set. Whole-word mode accepts only equality of
                ' the whole cell. Example: cell "  Concrete slab" and text "slab" without
                ' OptionMatch gives "concrete slab", which contains "slab", so True; with
                ' OptionWholeWord it gives False.
                If StoredSearchData.TextSearch Then
                    ' Empty cells, or cells without text, never match.
                    If .Item(row, col) Is Nothing OrElse .Item(row, col).Text Is Nothing Then Return False
                    Dim CellText As String = .Item(row, col).Text.TrimStart()
                    Dim SearchText As String = StoredSearchData.text
                    If Not StoredSearchData.OptionMatch Then
                        CellText = CellText.ToLower()
                        SearchText = SearchText.ToLower()
                    End If
                    If CellText = SearchText Then
                        Return True
                    ElseIf StoredSearchData.OptionWholeWord Then
                        Return False
                    ElseIf CellText.Contains(SearchText) Then
                        Return True
                    End If
                Else
                    ' Number mode compares the cell's Number exactly with the parsed text.
                    ' Non-numeric search text matches nothing, so such a search always ends with
                    ' the warning.
                    If Not IsNumeric(StoredSearchData.text) Then Return False
                    If .Item(row, col) IsNot Nothing Then
                        If .Item(row, col).Number = CDbl(StoredSearchData.text) Then Return True
                    End If
                End If
                Return False
            End With
        End Function
        '
        Friend Sub DoubleClick()
            Try
                frmEstimate.UnprotectBOQ()
                ' Acts only on a single area exactly MaxCol columns wide. This is the shape
                ' RangeSelectionChanged gives to row selections (columns 1..MaxCol).
                If wbView.RangeSelection.AreaCount = 1 And wbView.RangeSelection.ColumnCount = MaxCol Then
                    Dim Line As Integer = wbView.RangeSelection.Row
                    ' Requires a detail count above 1. Detail rows get 1 in column 1000 from
                    ' ExpandRowForFormulas, so they never toggle here.
                    If Cells(Line, 1000).Number > 1 Then
                        stopWatch = Stopwatch.StartNew()
                        ExpandOrCollapseRow(Line)
                    End If
                End If
            Catch ex As Exception
                MyError(ex, True)
            Finally
                ' Protection is restored in Finally, so it comes back even when the toggle fails.
                frmEstimate.ProtectBOQ()
            End Try
        End Sub
        '
        Friend Function RangeSelectionChanged() As String
            ' Before initialisation, and whenever the class is not Idle, this returns at once.
            ' Nested calls raised while it changes the selection itself are therefore ignored.
            If Not Initialized Then Return ""

            Dim CurrentRange As IRange = wbView.RangeSelection
            Dim CurrentAdress As String = ""

            If State <> ClassState.Idle Then Return CurrentAdress
            wbView.BeginUpdate()
            frmEstimate.UnprotectBOQ()
            ' Busy is held until the Finally block, which also balances BeginUpdate with EndUpdate
            ' and restores protection even after an exception.
            State = ClassState.Busy
            Try
                wsheet.WindowInfo.DisplayHeadings = False
                ' Any new selection leaves column-width mode.
                If ColumnWidthMode Then
                    ColumnWidthMode = False
                    frmEstimate.ProtectBOQ()
                End If
                ' --- Make sure that the focus is not set to a hidden cell
                Dim TypeofSelection As TypeOfRange
                Dim SelectionIsOneCell As Boolean = wbView.RangeSelection.AreaCount = 1 And wbView.RangeSelection.CellCount = 1
                TypeofSelection = RangeType()
                Select Case TypeofSelection
                    Case TypeOfRange.CellInNomenclatures, TypeOfRange.CellInHeader
                        ' Cells left of FirstVisibleColumn are moved to the same row at
                        ' FirstVisibleColumn, so focus cannot sit in a hidden column.
                        If CurrentRange.Column < FirstVisibleColumn Then
                            wbView.RangeSelection = wsheet.Cells(CurrentRange.Row, FirstVisibleColumn)
                        End If
                    Case TypeOfRange.Columns
                        ' Starts from the user's own columns so the unions below only add to them.
                        Dim DefaultArea As IRange = CurrentRange.EntireColumn
                        For Each Area As IRange In CurrentRange.Areas
                            For col As Integer = Area.Column To Area.Column + Area.ColumnCount - 1
                                If VarInfoOnPosition.ContainsKey(col) Then
                                    Dim ColDef As QDAPI.ColumnDefiner = VarColsNomen(VarInfoOnPosition.Item(col).ColumnID)
                                    ' Every position of the field under a selected column is
                                    ' added. Example: PositionOfField 4 with NrOfPositions 3,
                                    ' selected at column 5, selects columns 4..6.
                                    DefaultArea = DefaultArea.Union(wsheet.Cells(0, ColDef.PositionOfField, 0, ColDef.PositionOfField + ColDef.NrOfPositions - 1).EntireColumn)
                                End If
                                For Each WbkColInfo As WbkViewUtility.CollapsedColInfo In CollapsedCols
                                    If WbkColInfo.VisibleCols.Contains(col) Then
                                        DefaultArea = DefaultArea.Union(wsheet.Cells(0, WbkColInfo.FirstCol, 0, WbkColInfo.LastCol).EntireColumn)
                                    End If
                                Next
                            Next
                        Next
                        wbView.RangeSelection = DefaultArea.EntireColumn
                    Case TypeOfRange.RowsInNomenclatures, TypeOfRange.RowsInHeader, TypeOfRange.RowsNotDefined
                        If MaxCol > 0 Then
                            Dim MajorArea As IRange
                            ' Row selections are redrawn over columns 1..MaxCol of the same rows.
                            ' Column 0 is excluded.
                            MajorArea = wsheet.Cells(CurrentRange.Row, 1, CurrentRange.Row + CurrentRange.RowCount - 1, MaxCol)
                            Dim AcceptableColumn As Integer
                            ' Finds the first non-hidden column from FirstVisibleColumn onwards,
                            ' checked on the first selected row.
                            For AcceptableColumn = FirstVisibleColumn To MaxCol
                                If Not wsheet.Cells(CurrentRange.Row, AcceptableColumn).EntireColumn.Hidden Then
                                    Exit For
                                End If
                            Next
                            Dim MinorArea As IRange
                            ' The active cell stays on its row, at the later of that column and
                            ' the scroll column of the pane at index 3.
                            MinorArea = wsheet.Cells(wbView.ActiveCell.Row, Math.Max(wsheet.WindowInfo.Panes(3).ScrollColumn, AcceptableColumn))
                            wsheet.WindowInfo.SetSelection(MajorArea, MinorArea, 0)
                        End If
                    Case TypeOfRange.Sheet
                        ' We could do some formatting here
                        wbView.RangeSelection = wsheet.Cells(0, 0, 0, MaxCol).EntireColumn
                End Select
                '
                ' ---
                If LastRow > 2 Then
                    ' Prepare the vertical scrollbar
                    frmEstimate.VScrollInit(LastRow, 2, CInt(RowsOnScreen() / 2), 1, wsheet.WindowInfo.Panes(3).ScrollRow)
                End If
                '
                FillOverview()
                AdaptRibbon()
                SetCurrentEnvironment(True)
                '
            Catch ex As Exception
                MyError(ex, True)
            Finally
                State = ClassState.Idle
                frmEstimate.ProtectBOQ()
                wbView.EndUpdate()
            End Try
            ' Set by ExpandOrCollapseRow when AddRowsFromMinutes returns -1. The flag is cleared
            ' before repainting, and the repaint runs only after the state is back to Idle.
            If RePaintNeeded Then
                MsgBox(My.Resources.Resources.Nomen_Msg_NomenclaturesWillBeRepainted, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                RePaintNeeded = False
                RepaintView(False, True, False)
            End If
            ' CurrentAdress is never reassigned, so every path returns an empty string.
            Return CurrentAdress
        End Function
        '
        Private Sub CollapseAll()
            ' Rows 0 and 1 are never examined. Only rows with type 1 in column 1003 that show the
            ' minus sign, meaning they are expanded, are toggled closed.
            For i As Integer = 2 To LastRow
                ' Rows with no value in column 1003 are skipped before Number is read.
                If Cells.Item(i, 1003) Is Nothing Then Continue For
                If Cells(i, 1003).Number = 1 AndAlso Cells(i, 0).Text = My.Resources.Resources.General_SymbolMinus Then
                    ExpandOrCollapseRow(i, False)
                End If
            Next
        End Sub
        '     
        Private Sub ExpandRowForFormulas(row As Integer, DetailRows As DataTable, ByRef DetailIdx As Integer)
            ' Fills the nr detail rows under the group row from DetailRows, starting at DetailIdx.
            ' DetailIdx advances once per row, so the caller can expand successive groups from one
            ' table. The table must hold at least DetailIdx + nr rows.
            Dim nr As Integer = CInt(Cells(row, 1000).Number)
            Dim RecalcDetailNeeded As SortedList = estimate.GetFieldsDependingOnCalcCosts
            Dim RecalcDetailNeededIfBoQChanged As SortedList = estimate.GetFieldsDependingOnCalcSellingPrices
            Dim TaskReferencesForRow As New SortedList(Of Integer, QDAPI.Estimate.TaskReference)
            Dim ParentTaskScheduleReference As Integer = 0
            Dim HasParentTasks As Boolean = False
            For u As Integer = row + 1 To row + nr
                Dim DetailRow As DataRow = Nothing
                DetailRow = DetailRows.Rows(DetailIdx)
                Dim DataIsWrong As Boolean = CBool(DetailRow("DataIsWrong"))
                Dim SellingDataIsWrong As Boolean = CBool(DetailRow("SellingDataIsWrong"))
                Cells.SetNumber(u, 1000, 1)   ' Number of underlying rows, not to harm the position of containing group
                Cells.SetNumber(u, 1003, 2)   ' Row type of detail rows
                If ShowOutline Then
                    ' With outlining on, detail rows copy the group's column-1009 value and
                    ' outline level.
                    Cells.SetNumber(u, 1009, Cells(row, 1009).Number)
                    wsheet.Cells(u, 0).EntireRow.OutlineLevel = wsheet.Cells(row, 0).EntireRow.OutlineLevel
                End If
                Dim taskindex As String = CType(DetailRow.Item("TaskIndex"), String)
                Cells.SetText(u, 1001, taskindex)
                Dim linenr As Integer = CInt(DetailRow.Item("Linenr"))
                Cells.SetNumber(u, 1002, linenr)
                Dim BoQHexIndex As String = CType(DetailRow.Item("BoQHexIndex"), String)
                Cells.SetText(u, 1008, BoQHexIndex)
                ' One detail whose BoQHexIndex is in ParenttaskList is enough to mark the group
                ' row pink at the end.
                If ParenttaskList.ContainsKey(BoQHexIndex) Then HasParentTasks = True
                Dim StartOrScheduleRowInDB As Long = CLng(DetailRow.Item("IdInMinutes"))
                Cells.SetNumber(u, 1004, StartOrScheduleRowInDB)
                Dim QDV_Type As Integer = CInt(DetailRow.Item("QDV_Type"))
                Cells.SetNumber(u, 1005, QDV_Type)
                Dim BaseLineNumber As Integer = CType(DetailRow.Item("BaseLineNumber"), Integer)
                Cells.SetNumber(u, 1006, BaseLineNumber)
                Dim EmbeddedExcel As String = CStr(DetailRow.Item("EmbeddedExcel"))
                Dim KeyInGanttOrWBS As String = ""
                Select Case ViewType
                    Case QDAPI.Estimate.ViewType.Gantt
                        KeyInGanttOrWBS = CStr(DetailRow.Item("KeyInGantt"))  ' This key is used to scroll to the potentially interesting rows for a given group
                        Cells.SetText(u, 1007, KeyInGanttOrWBS)
                    Case QDAPI.Estimate.ViewType.WBS
                        ' In WBS view the scroll key comes from the detail row's reference column.
                        ' In BOQ view the key stays empty and column 1007 is not written.
                        KeyInGanttOrWBS = CStr(DetailRow.Item(ReferenceColumnID))  ' This key is used to scroll to the potentially interesting rows for a given group
                        Cells.SetText(u, 1007, KeyInGanttOrWBS)
                    Case QDAPI.Estimate.ViewType.BOQ
                        ' Nothing
                End Select
                Cells.SetText(u, TechnicalList("EmbeddedExcel"), EmbeddedExcel)
                ' --- Add the row data to the gantt task references collection
                Dim taskreference As New QDAPI.Estimate.TaskReference
                taskreference.Taskindex = taskindex
                taskreference.Linenumber = linenr
                taskreference.BoQHexIndex = BoQHexIndex
                taskreference.KeyInGanttOrWBS = KeyInGanttOrWBS
                taskreference.RowIDInBase = StartOrScheduleRowInDB
                taskreference.BaseLineNumber = BaseLineNumber
                ' References are keyed 0, 1, 2 … in detail order; for nr = 3 the keys are 0..2.
                ' The same list object is registered under the group row on every pass, so the map
                ' ends up with all of them.
                TaskReferencesForRow.Add(ParentTaskScheduleReference, taskreference)
                ParentTaskScheduleReference += 1
                If taskreferences.ContainsKey(row) Then
                    taskreferences.Item(row) = TaskReferencesForRow
                Else
                    taskreferences.Add(row, TaskReferencesForRow)
                End If
                ' --- Fill the row with the data
                For Each varname As String In NeededForCalcul.Keys
                    Dim colposition As Integer = NeededForCalcul.Item(varname)
                    Dim colDef As QDAPI.ColumnDefiner = VarColsNomen.Item(varname)
                    Dim ColId As String = colDef.ColumnId
                    Dim value As Object
                    If Formulas.ContainsKey(ColId) Then
                        ' A formula is hardcoded and does not depend upon the definition of columns in the database
                        Dim formula As String = Formulas.Item(ColId)
                        ' Any {0} placeholder in the formula becomes the 1-based row number.
                        ' Example: u = 10 gives "11".
                        formula = String.Format(formula, (u + 1).ToString)
                        Cells.SetFormula(u, colposition, formula)
                        Continue For
                    Else
                        value = DetailRow.Item(ColId)
                    End If
                    Select Case colDef.FieldFormat   ' This switch mimics what is done in QDAPI.Common.SetValueInCell
                        ' Booleans are written as the text "True" or "False".
                        Case Ixdaza.CommonApi.FieldFormat.BooleanFormat
                            Cells.SetText(u, colposition, CStr(CBool(value)))
                            Continue For
                        Case Ixdaza.CommonApi.FieldFormat.DateFormat
                            ' The stored value is a Julian day. It is converted to a DateTime and
                            ' written as an OLE Automation date serial.
                            Dim localdate As DateTime = QDAPI.Common.DateTimeFromJulianDay(CDbl(value), 0)
                            Dim NumericDate As Double = localdate.ToOADate
                            Cells.SetNumber(u, colposition, NumericDate)
                            Continue For
                        Case Ixdaza.CommonApi.FieldFormat.DayHourMinuteFormat, Ixdaza.CommonApi.FieldFormat.DayTimeFormat
                            ' Duration cells show the N/A symbol when the column depends on cost
                            ' calculation and the data or estimate needs recalculation, or when it
                            ' depends on selling prices and those are stale.
                            If (RecalcDetailNeeded.ContainsKey(colDef.ColumnId) AndAlso (DataIsWrong Or estimate.MustRecalcDetailRows Or estimate.MustReFreshGantt)) Or
                                (RecalcDetailNeededIfBoQChanged.ContainsKey(colDef.ColumnId) AndAlso (SellingDataIsWrong Or estimate.MustRecalcDetailRowsSelling)) Then
                                Cells.SetText(u, colposition, My.Resources.Resources.General_SymbolNA)  ' Filling is not possible at this moment
                            Else
                                Cells.SetNumber(u, colposition, CDbl(value))
                            End If
                            Continue For
                        ' Day-count and string formats fall through to the SetText after the
                        ' Select.
                        Case Ixdaza.CommonApi.FieldFormat.VariableInNumberOfDaysFormat
                        Case Ixdaza.CommonApi.FieldFormat.StringFormat
                            ' Do nothing
                        Case Else
                            ' Every other format leaves the cell unwritten.
                            Continue For
                    End Select
                    Cells.SetText(u, colposition, value.ToString)
                Next
                DetailIdx += 1
            Next
            ' --- Close the expanded rows
            With wsheet.Cells(row + 1, 0, row + nr, 0)
                ' The new detail rows start hidden. ExpandOrCollapseRow unhides them when it
                ' expands.
                .EntireRow.Hidden = True
            End With
            If HasParentTasks Then   ' If the task has parent tasks, this row can be used to indicate this fact
                ' Only column 0 of the group row is coloured.
                wsheet.Cells(row, 0).Interior.Color = Colors.Pink
            End If
        End Sub
        '
        Private Sub ExpandOrCollapseRow(row As Integer, Optional SelectMatchingRow As Boolean = False)
            Dim IdxHidden As New List(Of Integer)   ' Temporary list of indices on which the Index was hidden
            For i As Integer = 0 To MaxCol
                ' Cells that were yellow before the toggle are repainted yellow at the end, after
                ' ColorFieldsInRow has recoloured the row.
                If wsheet.Cells(row, i).Interior.Color = Colors.Yellow Then IdxHidden.Add(i)
            Next
            Dim nr As Integer = CInt(Cells(row, 1000).Number)   ' If 0, the group contains no details
            ' A plus sign means collapsed: the row is expanded. A minus sign means expanded: it is
            ' collapsed. Any other text toggles nothing, but LastMajorChange and the yellow
            ' restore still run.
            If Cells(row, 0).Text = My.Resources.Resources.General_SymbolPlus Then
                With wsheet.Cells(row + 1, 0, row + nr, 0)
                    .EntireRow.Hidden = False
                End With
                With wsheet.Cells(row + 1, 0, row + nr, MaxCol)
                    .Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
                End With
                ' Add the missing group's lines
                If AddRowsFromMinutes(ActualTaskIndex, row + 1, AddType.Expand, SelectMatchingRow, nr) = -1 Then
                    RePaintNeeded = True
                End If
                ' Rows with type code 2 in column 1005 use the Nomenclatures scheme for the group
                ' row and the Planning scheme for the details. All other rows use the Minutes
                ' scheme for both.
                If Cells(row, 1005).Number = 2 Then
                    For idx As Integer = row To row + nr
                        If idx = row Then
                            ColorFieldsInRow(idx, QDAPI.DBidx.Nomenclatures, QDAPI.GroupIdx.EstimateGroup01)
                        Else
                            ColorFieldsInRow(idx, QDAPI.DBidx.Planning, QDAPI.GroupIdx.EstimateGroup02)
                        End If
                    Next
                    ' The expanded block is locked unless the task string begins with this prefix.
                    If Not frmEstimate.NomenclaturesTask.StartsWith("001000") Then
                        If MaxCol > 0 Then
                            wsheet.Cells(row, 1, row + nr, MaxCol).Locked = True
                        End If
                    End If
                Else
                    For idx As Integer = row To row + nr
                        If idx = row Then
                            ColorFieldsInRow(idx, QDAPI.DBidx.Minutes, QDAPI.GroupIdx.EstimateGroup01)
                        Else
                            ColorFieldsInRow(idx, QDAPI.DBidx.Minutes, QDAPI.GroupIdx.EstimateGroup02)
                        End If
                    Next
                End If
                If MaxCol > 0 Then
                    wsheet.Cells(row, 1, row, MaxCol).Font.Bold = True
                End If
                Cells.SetText(row, 0, My.Resources.Resources.General_SymbolMinus)
            ElseIf Cells(row, 0).Text = My.Resources.Resources.General_SymbolMinus Then
                ' Collapsing recolours only the group row with no group scheme, removes its bold,
                ' and hides the details without deleting them.
                If Cells(row, 1005).Number = 2 Then '    Takes the background coding color scheme that corresponds to row type
                    ColorFieldsInRow(row, QDAPI.DBidx.Planning, QDAPI.GroupIdx.None)
                Else
                    ColorFieldsInRow(row, QDAPI.DBidx.Minutes, QDAPI.GroupIdx.None)
                End If
                If MaxCol > 0 Then
                    wsheet.Cells(row, 1, row, MaxCol).Font.Bold = False
                End If
                With wsheet.Cells(row + 1, 0, row + nr, 0)
                    .EntireRow.Hidden = True
                End With
                Cells.SetText(row, 0, My.Resources.Resources.General_SymbolPlus)
            End If
            LastMajorChange = Date.Now
            For Each Idx As Integer In IdxHidden
                wsheet.Cells(row, Idx).Interior.Color = Colors.Yellow
            Next
        End Sub
        ' Returns 1 : Cell in the Nomenclatures
        '         2 : Cell in the Header
        '         3 : Cells for CopyDown (1 for a single cell)
        '         4 : Columns
        '         5 : Rows in the Nomenclatures
        '         6 : Rows in the Header
        '         7 : Rows for which it is impossible to define
        '         8 : Whole Excel Sheet
        '         0 : Range for which it is impossible to define
        Private Function RangeType(Optional range As IRange = Nothing) As TypeOfRange
            ' Checks run in order: nothing selected, an unmapped start column, a selection
            ' starting in the top two rows, several areas, then the row types in column 1003.
            If range Is Nothing Then range = wbView.RangeSelection
            Dim HeaderRowType As RowType = RowType.NotDefined
            If range Is Nothing Then
                ' Casts RowType.NotDefined to TypeOfRange, so the result depends on both enums
                ' sharing that value.
                Return CType(HeaderRowType, TypeOfRange)  ' Nothing selected, so range can not be defined
            ElseIf range.Column <> 0 AndAlso (VarInfoOnPosition Is Nothing OrElse Not VarInfoOnPosition.ContainsKey(range.Column)) Then
                Return TypeOfRange.Sheet    ' We don't know where it should be
            End If
            ' --- To determine if a range passes through the information block
            Dim idx As Integer
            ' Finds the first area that starts below row 1. If there is none, every area starts in
            ' row 0 or 1, which is what selecting through the column headers gives.
            For idx = 0 To range.AreaCount - 1
                If range.Areas(idx).Row > 1 Then Exit For
            Next
            If idx >= range.AreaCount And range.Column > 0 AndAlso Not range.IsEntireRows Then
                Return TypeOfRange.Columns    ' The range is a column
            ElseIf range.Column = 0 And range.Row <= 1 Then
                Return TypeOfRange.Sheet
            ElseIf range.AreaCount > 1 Then
                Return TypeOfRange.CellsNotDefined
            End If
            '
            ' range type can be specified by looking at the values of the variable 1003 (QDAPI.NomenclaturesInfo.RowTypeVarCol) in column 0 of the range
            If Cells(range.Row, 1003) IsNot Nothing Then
                ' The row type of the top row is the reference value for the whole range.
                HeaderRowType = CType(CInt(Cells(range.Row, 1003).Number), RowType)
            ElseIf range.Column = 0 Then  ' logically, such a rang does not exist.
                Return TypeOfRange.RowsNotDefined
            Else
                Return TypeOfRange.CellsNotDefined
            End If
            ' Expanded rows count as group rows, so a mix of the two still gives one type.
            If HeaderRowType = RowType.ExpandedRow Then HeaderRowType = RowType.GroupRow
            ' ---
            For row As Integer = range.Row To range.Row + range.RowCount - 1
                Dim CurrentRowType As Object = Cells(row, 1003).Number
                If CurrentRowType = RowType.ExpandedRow Then CurrentRowType = RowType.GroupRow
                ' Any row with a different type makes the range NotDefined.
                If CurrentRowType <> HeaderRowType Then HeaderRowType = RowType.NotDefined : Exit For
            Next
            ' A full row means either starting at column 0 or covering exactly columns 1..MaxCol.
            If (range.Column = 0 OrElse (range.Column = 1 AndAlso range.ColumnCount = MaxCol)) Then
                ' All the cells in a row are selected
                If HeaderRowType = RowType.TotalRow _
                        OrElse HeaderRowType = RowType.GrandTotalRow _
                        OrElse HeaderRowType = RowType.CategoryTitle Then Return TypeOfRange.RowsInHeader
                If HeaderRowType = RowType.GroupRow OrElse HeaderRowType = RowType.ExpandedRow Then Return TypeOfRange.RowsInNomenclatures
                Return TypeOfRange.RowsNotDefined
            Else
                ' One, several or all cells of one or more columns are selected but less than all cells in each row
                If HeaderRowType = RowType.TotalRow _
                        OrElse HeaderRowType = RowType.GrandTotalRow _
                        OrElse HeaderRowType = RowType.CategoryTitle Then Return TypeOfRange.CellInHeader
                If HeaderRowType = RowType.GroupRow OrElse HeaderRowType = RowType.ExpandedRow Then
                    ' One column across several group rows counts as a copy-down range. Several
                    ' columns return CellsNotDefined.
                    If range.ColumnCount = 1 Then
                        If range.RowCount = 1 Then
                            Return TypeOfRange.CellInNomenclatures
                        Else
                            Return TypeOfRange.CellsForCopyDown
                        End If
                    Else
                        Return TypeOfRange.CellsNotDefined
                    End If
                End If
                Return TypeOfRange.CellsNotDefined
            End If
        End Function
        '
        Private Function CheckSelectionIsOK(ByRef taskindex As String, ByRef firstline As Integer, ByRef NrLines As Integer, Optional AllowPasteOnBottom As Boolean = False) As Boolean
            ' Accepts only a single area whose rows all have a non-negative value in column 1000.
            ' The ByRef arguments are not assigned here.
            Dim MyRange As IRange = wbView.RangeSelection
            If MyRange.AreaCount <> 1 Then Return False
            Dim TopRow As Integer = MyRange.Row
            For i As Integer = TopRow To TopRow + MyRange.RowCount - 1
                If Cells(i, 1000) Is Nothing OrElse Cells(i, 1000).Number < 0 Then
                    Return False
                End If
            Next
            Return True
        End Function
        '
    End Class
End Namespace
