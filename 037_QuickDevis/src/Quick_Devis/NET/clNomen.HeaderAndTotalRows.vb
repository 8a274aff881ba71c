' Builds the header, subtotal, spacing and grand-total rows of the nomenclature worksheet, and
' handles entry validation, scrolling and refresh detection for it. FillHeaderRow writes headers
' before a data row and calls FillTotalRow to close the group that ended and FillSpacingRow to
' separate groups. Both receive ActualRow ByRef and advance it past each row they append, so rows
' are added in sheet order. Zero-based column 1003 holds a row-type marker: 3 for total rows, 4
' for the grand total, 5 for spacing rows, and 6 marks the group start that FillTotalRow searches
' for. Sum formulas add only the rows marked 1, and column 1009 holds hierarchy levels when
' overhead order is used.
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Controls
Imports SpreadsheetGear.Windows.Forms
Imports MelneRia

Namespace Quick_Devis.NET
Partial Public Class clNomen
    Implements IEditColumns

    ''' <summary>
    ''' Keyed by worksheet column position, with each list holding the accepted entries for that
    ''' column. ValidationCheck reads it: a column with no entry accepts any text, and a list
    ''' containing "[FreeInput]" accepts anything as well.
    ''' </summary>
    Private ValidationList As SortedList(Of Integer, List(Of String)) 'Store the validationlist for each column to avoid generating them at each entry of text

    ''' <summary>
    ''' Writes header rows before a data row and advances ActualRow past them. With overhead order,
    ''' it walks up the level hierarchy from the row's Ovh_Position and writes every ancestor not
    ''' yet shown, outermost first. Otherwise it closes the previous group with a total, adds a
    ''' spacing row and writes one header carrying Groupname. Errors go to MyError instead of being
    ''' thrown.
    ''' </summary>
    Private Sub FillHeaderRow(ByVal Groupname As String, ByRef ActualRow As Integer, drow As DataRow)
        ' Static keeps the previous group name between calls, so the total written when a new
        ' group starts is labelled with the group that just ended. It is empty for the first
        ' group.
        Static PreviousGroupName As String = ""
        ' Linear mode has no headers at all, and the expanded level-pricing mode only gets them
        ' when overhead order is used.
        Select Case NomenclaturesMode
            Case QDAPI.Estimate.NomenModeIds.Linear
                Exit Sub
            Case QDAPI.Estimate.NomenModeIds.ByLevelPricingExpanded
                If Not UseOverheadOrder Then
                    Exit Sub
                End If
        End Select

        Try
            If UseOverheadOrder Then
                If LevelsByRow.ContainsKey(drow("Ovh_Position")) Then

                    'Display sub totals
                    Dim pos As Integer = drow("Ovh_Position")
                    ' A position of 0 is read from the entry at 11, which is the lowest position
                    ' the upward search below reaches.
                    If pos = 0 Then pos = 11

                    Dim LevelToReach As Integer = LevelsByRow(pos).Level
                    'Go up in factor/task hierarchy to find each parent
                    Dim LookForRow As Integer = pos
                    ' In expanded mode the row's own level is skipped, so the search starts one
                    ' level up and one position above.
                    If NomenclaturesMode = QDAPI.Estimate.NomenModeIds.ByLevelPricingExpanded Then
                        LevelToReach -= 1
                        LookForRow -= 1
                    End If

                    Dim ListRowToDisplay As New List(Of Integer)
                    ' Each pass searches upward from the current position for the nearest position
                    ' at the wanted level, then moves up one level. Meeting a parent that is
                    ' already shown stops the whole walk. Example: position 15 at level 3,
                    ' position 14 at level 2 and position 12 at level 1, none shown: the list
                    ' receives 14, then 12.
                    Do While LevelToReach > 0
                        ' The loop variable is reused, so the search for the next level resumes
                        ' from the position just found, not from the start.
                        For LookForRow = LookForRow To 11 Step -1
                            If LevelsByRow(LookForRow).Level = LevelToReach Then
                                If LevelsByRow(LookForRow).AlreadyShown Then 'We already display this parent 
                                    Exit Do
                                Else
                                    ListRowToDisplay.Add(LookForRow)
                                    Exit For
                                End If
                            End If
                        Next
                        LevelToReach -= 1
                    Loop
                    ' Ascending positions put the outermost parent first, so the headers appear
                    ' top-down in the sheet.
                    ListRowToDisplay.Sort()
                    For i As Integer = 0 To ListRowToDisplay.Count - 1
                        LookForRow = ListRowToDisplay(i)
                        If Me.ColDesc > 0 Then
                            Cells.SetText(ActualRow, Me.ColDesc, LevelsByRow(LookForRow).Description)
                        End If
                        Me.FormatAsHeaderRow(ActualRow)
                        ' Column 1009 stores the header's level. FillTotalRow compares it with the
                        ' row above to decide which open levels to close.
                        Cells.SetNumber(ActualRow, 1009, LevelsByRow(LookForRow).Level)
                        ' The row outline level follows the hierarchy level, so the sheet can
                        ' collapse each group.
                        wsheet.Cells(ActualRow, 0).EntireRow.OutlineLevel = LevelsByRow(LookForRow).Level
                        Dim lb As GroupByInfo = LevelsByRow(LookForRow)
                        lb.AlreadyShown = True 'Register that a subtotal row has been displayed for this parent so that in further row it won't be shown 
                        ' The changed value is written back into LevelsByRow, so the AlreadyShown
                        ' flag holds for later rows.
                        LevelsByRow(LookForRow) = lb
                        ' Totals are closed only once, on the first new header and after its level
                        ' is in column 1009. That stored level is what FillTotalRow compares
                        ' against the previous row.
                        If i = 0 Then
                            Me.FillTotalRow("", ActualRow)
                        End If

                        ActualRow += 1
                    Next

                End If
            Else
                ' FillTotalRow and FillSpacingRow both skip row 2, so nothing is written before a
                ' group header placed there.
                Me.FillTotalRow(PreviousGroupName, ActualRow)
                PreviousGroupName = Groupname
                Me.FillSpacingRow(ActualRow)
                ' If we have just closed a team, we build the team header
                If Me.ColDesc > 0 Then Cells.SetText(ActualRow, Me.ColDesc, Groupname)
                Me.FormatAsHeaderRow(ActualRow)
                ActualRow += 1
            End If
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Closes an open group by writing sum and formula cells for it. Level modes put the formulas
    ''' into the group's start row. Overhead and quantity-per-task modes append a separate labelled
    ''' total row and advance ActualRow. Overhead order can close several nested levels at once.
    ''' Linear mode and row 2 are skipped.
    ''' </summary>
    Private Sub FillTotalRow(Groupname As String, ByRef ActualRow As Integer)

        If Me.NomenclaturesMode = QDAPI.Estimate.NomenModeIds.Linear Then Exit Sub
        If ActualRow = 2 Then
            Exit Sub
        End If
        Dim CustomColor As System.Drawing.Color
        ' Any other view type leaves CustomColor at its default value.
        Select Case ViewType
            Case QDAPI.Estimate.ViewType.Nomenclatures
                CustomColor = System.Drawing.Color.FromArgb(frmEstimate.NomenclaturesTaskColor)
            Case QDAPI.Estimate.ViewType.Gantt
                CustomColor = System.Drawing.Color.FromArgb(frmEstimate.GanttTaskColor)
            Case QDAPI.Estimate.ViewType.WorkBreakdownMinute
                CustomColor = System.Drawing.Color.FromArgb(frmEstimate.WBSMinutesTaskColor)
        End Select
        Dim ChoosenForeColor As System.Drawing.Color = Utility.GetMatchingForeColor(CustomColor)
        Dim FormulaInfos As New List(Of FormulaInfo)
        Try
            If Not Me.UseOverheadOrder Then
                Select Case Me.NomenclaturesMode
                    Case QDAPI.Estimate.NomenModeIds.ByLevel, QDAPI.Estimate.NomenModeIds.ByLevelPricing
                        Dim iRow As Integer
                        iRow = ActualRow - 1
                        ' Scans up to the nearest row marked 6 in column 1003, the start of the
                        ' open group. The loop has no lower bound, so such a marker must exist
                        ' above.
                        Do While Cells(iRow, 1003).Number <> 6
                            iRow -= 1
                        Loop
                        Dim nRowsLookBackOn As Integer
                        ' Example: marker at row 10, ActualRow 15: nRowsLookBackOn 4, EndRow 14,
                        ' StartRow 11. Here the formulas go into the marked row itself and no row
                        ' is added.
                        nRowsLookBackOn = ActualRow - iRow - 1
                        Dim fi As New FormulaInfo
                        fi.EndRow = ActualRow - 1
                        fi.StartRow = fi.EndRow - nRowsLookBackOn + 1
                        fi.RowToStore = iRow
                        FormulaInfos.Add(fi)
                    Case QDAPI.Estimate.NomenModeIds.OverHead, QDAPI.Estimate.NomenModeIds.QuantityPerTask
                        If Me.ColDesc > 0 Then
                            Cells.SetText(ActualRow, Me.ColDesc, String.Format(My.Resources.Nomen_TotalRow, Groupname))
                            wsheet.Cells(ActualRow, Me.ColDesc).HorizontalAlignment = HAlign.Right
                        End If
                        wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Locked = True
                        wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Validation.Delete()
                        If MaxCol > 0 Then
                            wsheet.Cells(ActualRow, 1, ActualRow, Me.MaxCol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(CustomColor)
                            wsheet.Cells(ActualRow, 1, ActualRow, Me.MaxCol).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ChoosenForeColor)
                        End If
                        wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Bold = True
                        Select Case Me.ViewType
                            Case QDAPI.Estimate.ViewType.Nomenclatures
                                wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Size = Me.frmEstimate.NomenclaturesFontSize
                            Case QDAPI.Estimate.ViewType.Gantt
                                wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Size = Me.frmEstimate.GanttFontSize
                            Case QDAPI.Estimate.ViewType.WorkBreakdownMinute
                                wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Size = Me.frmEstimate.WBSMinutesFontSize
                        End Select

                        ' Marker 3 tags a total row. The SUMIF formulas test this column for 1, so
                        ' total rows are never added into later sums.
                        Cells.SetNumber(ActualRow, 1000, 0)
                        Cells.SetNumber(ActualRow, 1003, 3)
                        Dim iRow As Integer
                        iRow = ActualRow - 1
                        Do While Cells(iRow, 1003).Number <> 6
                            iRow -= 1
                        Loop
                        Dim nRowsLookBackOn As Integer
                        ' Unlike the level modes, the range here starts at the marked row itself
                        ' and the result goes into a new row. Example: marker at row 10 and
                        ' ActualRow 15 give nRowsLookBackOn 5, EndRow 14 and StartRow 10; the
                        ' formulas go into row 15 and ActualRow becomes 16.
                        nRowsLookBackOn = ActualRow - iRow
                        Dim fi As New FormulaInfo
                        fi.EndRow = ActualRow - 1
                        fi.StartRow = fi.EndRow - nRowsLookBackOn + 1
                        fi.RowToStore = ActualRow
                        FormulaInfos.Add(fi)
                        ActualRow += 1
                End Select
            Else
                If ActualRow = 2 Then
                    Exit Sub
                End If

                Dim CurrRowLevel As Integer = Cells(ActualRow, 1009).Number
                Dim PrevRowLevel As Integer = Cells(ActualRow - 1, 1009).Number
                Dim ptrow As Integer = ActualRow - 1
                ' Closes every level from one above the previous row's level down to the new row's
                ' level. Example: previous row at level 3 and new header at level 1: the nearest
                ' row above at level 2, then the nearest at level 1, each get formulas over the
                ' rows below them up to ActualRow - 1. If the new level is not lower than the
                ' previous one, nothing is closed.
                For LevelToSearchFor As Integer = PrevRowLevel - 1 To CurrRowLevel Step -1
                    ' ptrow is not reset between levels, so each outer level is searched above the
                    ' inner one just found. A level with no match down to row 2 adds nothing, and
                    ' neither do the levels after it.
                    Do While ptrow >= 2
                        If Cells(ptrow, 1009).Number = LevelToSearchFor Then
                            Dim fi As New FormulaInfo
                            fi.StartRow = ptrow + 1
                            fi.EndRow = ActualRow - 1
                            fi.RowToStore = ptrow
                            FormulaInfos.Add(fi)

                            Exit Do
                        End If
                        ptrow -= 1
                    Loop
                Next
            End If

            ' For each closed range, Currency or Decimal columns listed in SumList get a guarded
            ' SUMIF total. Other columns with a row formula get that formula only if they are
            ' coefficient columns or display-without-sum columns.
            For Each fi As FormulaInfo In FormulaInfos
                For Each VarIndex As Integer In Me.VarInfoOnPosition.Keys
                    Dim col As QDAPI.ColumnDefiner = VarColsNomen(VarInfoOnPosition(VarIndex).ColumnID)
                    If (col.FieldFormat = Ixdaza.CommonApi.FieldFormat.Currency Or col.FieldFormat = Ixdaza.CommonApi.FieldFormat.Decimal) AndAlso Me.SumList.ContainsKey(col.ColumnId) Then
                        ' R1C1 indexes are 1-based, hence the +1 on the zero-based rows. C1004 is
                        ' zero-based column 1003, so only rows whose marker there is 1 are added.
                        ' The bare C refers to the formula's own column.
                        Dim SumPart As String = "SUMIF(" &
                               "R" & fi.StartRow + 1 & "C1004:R" & fi.EndRow + 1 & "C1004" &
                               QDAPI.Common.ListSeparator & """=1""" & QDAPI.Common.ListSeparator & "R" & fi.StartRow + 1 & "C:R" & fi.EndRow + 1 & "C)"

                        ' If any cell in the range is text containing '#', the cell shows the text
                        ' "#N/A" instead of the sum.
                        Dim str As String = "=IF(COUNTIF(R" & fi.StartRow + 1 & "C:R" & fi.EndRow + 1 & "C" & QDAPI.Common.ListSeparator & " ""*#*"") = 0 " & QDAPI.Common.ListSeparator & SumPart & QDAPI.Common.ListSeparator & """#N/A"")"
                        wsheet.Cells(fi.RowToStore, VarIndex).FormulaR1C1 = str
                    ElseIf FormulasAll.ContainsKey(col.ColumnId) Then
                        Dim DoWrite As Boolean = False
                        Select Case col.HardColumnName
                            Case "CoefficientMT", "CoefficientMTPct", "CoefficientWF", "CoefficientWFPct"
                                DoWrite = True
                            Case Else
                                If col.SumType = QDAPI.ColumnDefiner.ESumType.Display_No_Sum Then DoWrite = True
                        End Select
                        If DoWrite Then
                            ' The stored formula is a template whose {0} becomes the 1-based row
                            ' of the target, so it evaluates against the total row itself.
                            Dim strf As String = String.Format(FormulasAll(col.ColumnId), (fi.RowToStore + 1).ToString)
                            Cells.SetFormula(fi.RowToStore, VarIndex, strf)
                        End If
                    End If
                Next
            Next

        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one spacing row between groups and advances ActualRow. It is skipped at row 2 and in
    ''' linear and level modes, so only the other modes get it.
    ''' </summary>
    Private Sub FillSpacingRow(ByRef ActualRow As Integer)
        'Insert a spacing row to group the nomenclature by subgroups
        If ActualRow = 2 Then Exit Sub
        Select Case NomenclaturesMode
            Case QDAPI.Estimate.NomenModeIds.Linear, QDAPI.Estimate.NomenModeIds.ByLevelPricingExpanded, QDAPI.Estimate.NomenModeIds.ByLevel, QDAPI.Estimate.NomenModeIds.ByLevelPricing
                Exit Sub
        End Select

        If MaxCol > 0 Then
            ' Only columns 1 to MaxCol are coloured; column 0 keeps its own colour.
            wsheet.Cells(ActualRow, 1, ActualRow, MaxCol).Interior.Color = Colors.LightGray
            wsheet.Cells(ActualRow, 1, ActualRow, MaxCol).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
            wsheet.Cells(ActualRow, 1, ActualRow, MaxCol).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Double
            wsheet.Cells(ActualRow, 1, ActualRow, MaxCol).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Double
            wsheet.Cells(ActualRow, 1, ActualRow, MaxCol).Borders(BordersIndex.EdgeTop).Color = Colors.Black
            wsheet.Cells(ActualRow, 1, ActualRow, MaxCol).Borders(BordersIndex.EdgeBottom).Color = Colors.Black
        End If
        wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Bold = False
        Select Case Me.ViewType
            Case QDAPI.Estimate.ViewType.Nomenclatures
                wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Size = Me.frmEstimate.NomenclaturesFontSize
            Case QDAPI.Estimate.ViewType.Gantt
                wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Size = Me.frmEstimate.GanttFontSize
            Case QDAPI.Estimate.ViewType.WorkBreakdownMinute
                wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Size = Me.frmEstimate.WBSMinutesFontSize
        End Select
        wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Locked = True
        wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Validation.Delete()
        Cells.SetNumber(ActualRow, 1000, 0)
        ' Marker 5 tags a spacing row. Like every marker other than 1, it keeps the row out of the
        ' SUMIF totals.
        Cells.SetNumber(ActualRow, 1003, 5)

        ActualRow += 1
    End Sub

    ''' <summary>
    ''' Writes the grand total on the given row. ActualRow is passed by value, so the caller's
    ''' position does not move.
    ''' </summary>
    Private Sub FillGrandTotalRow(ByVal ActualRow As Integer)
        Dim CustomColor As System.Drawing.Color
        Select Case ViewType
            Case QDAPI.Estimate.ViewType.Nomenclatures
                CustomColor = System.Drawing.Color.FromArgb(frmEstimate.NomenclaturesTaskColor)
            Case QDAPI.Estimate.ViewType.Gantt
                CustomColor = System.Drawing.Color.FromArgb(frmEstimate.GanttTaskColor)
            Case QDAPI.Estimate.ViewType.WorkBreakdownMinute
                CustomColor = System.Drawing.Color.FromArgb(frmEstimate.WBSMinutesTaskColor)
        End Select
        Dim ChoosenForeColor As System.Drawing.Color = Utility.GetMatchingForeColor(CustomColor)
        Try

            If Me.ColDesc > 0 Then
                Cells.SetText(ActualRow, Me.ColDesc, My.Resources.Nomen_GrandTotalRow)
                wsheet.Cells(ActualRow, Me.ColDesc).HorizontalAlignment = HAlign.Right
            End If
            wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Locked = True
            wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Validation.Delete()
            If MaxCol > 0 Then
                wsheet.Cells(ActualRow, 1, ActualRow, Me.MaxCol).Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(CustomColor)
                wsheet.Cells(ActualRow, 1, ActualRow, Me.MaxCol).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ChoosenForeColor)
            End If
            wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Bold = True
            Select Case Me.ViewType
                Case QDAPI.Estimate.ViewType.Nomenclatures
                    ' Two points above the view's font size, to set the grand total apart from
                    ' group totals.
                    wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Size = Me.frmEstimate.NomenclaturesFontSize + 2
                Case QDAPI.Estimate.ViewType.Gantt
                    wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Size = Me.frmEstimate.GanttFontSize + 2
                Case QDAPI.Estimate.ViewType.WorkBreakdownMinute
                    wsheet.Cells(ActualRow, 0, ActualRow, Me.MaxCol).Font.Size = Me.frmEstimate.WBSMinutesFontSize + 2
            End Select
            Cells.SetNumber(ActualRow, 1000, 0)
            ' Marker 4 tags the grand total row.
            Cells.SetNumber(ActualRow, 1003, 4)
            For Each VarIndex As Integer In Me.VarInfoOnPosition.Keys
                Dim col As QDAPI.ColumnDefiner = VarColsNomen(VarInfoOnPosition(VarIndex).ColumnID)
                If (col.FieldFormat = Ixdaza.CommonApi.FieldFormat.Currency Or col.FieldFormat = Ixdaza.CommonApi.FieldFormat.Decimal) AndAlso Me.SumList.ContainsKey(col.ColumnId) Then
                    Dim SumPart As String
                    ' Linear mode writes no header, total or spacing rows, so a plain sum from row
                    ' 3 (zero-based row 2, the first data row) to the row above is enough. Other
                    ' modes sum only rows marked 1 in zero-based column 1003, which leaves out
                    ' headers and subtotals.
                    If NomenclaturesMode = QDAPI.Estimate.NomenModeIds.Linear Then
                        SumPart = "SUM(R3C:R[-1]C)"
                    Else
                        SumPart = "SUMIF(R1C1004:R[-1]C1004" &
                           QDAPI.Common.ListSeparator & """=1""" & QDAPI.Common.ListSeparator & "R1C:R[-1]C)"
                    End If
                    Dim str As String = "=IF(COUNTIF(R1C:R[-1]C" & QDAPI.Common.ListSeparator & """*#*"") = 0" & QDAPI.Common.ListSeparator & SumPart & QDAPI.Common.ListSeparator & " ""#N/A"")"
                    wsheet.Cells(ActualRow, VarIndex).FormulaR1C1 = str
                ElseIf Me.FormulasAll.ContainsKey(col.ColumnId) Then
                    Dim DoWrite As Boolean = False
                    Select Case col.HardColumnName
                        Case "CoefficientMT", "CoefficientMTPct", "CoefficientWF", "CoefficientWFPct"
                            DoWrite = True
                        Case Else
                            If col.SumType = QDAPI.ColumnDefiner.ESumType.Display_No_Sum Then DoWrite = True
                    End Select
                    If DoWrite Then
                        Dim strf As String = String.Format(Me.FormulasAll(col.ColumnId), (ActualRow + 1).ToString)
                        Cells.SetFormula(ActualRow, VarIndex, strf)
                    End If
                End If
            Next

        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try

    End Sub

    ''' <summary>
    ''' Estimates how many rows fit in the view by dividing its height by the gap between the
    ''' positions returned for rows 2 and 3. Example: a height of 800 and a gap of 20 give 40. A
    ''' zero gap makes the division infinite or NaN, CInt throws, and the catch falls back to 40.
    ''' </summary>
    Private Function RowsOnScreen() As Integer
        Dim NRows As Integer
        Dim TotalHeight As Integer = Me.wbView.Height
        Try
            Dim ptop As Double
            Dim pbottom As Double
            Me.wbView.RangeToLocation(2, FirstVisibleColumn, ptop, pbottom, RangeLocationFlags.InvariantPosition)
            Dim ptop2 As Double
            Dim pbottom2 As Double
            Me.wbView.RangeToLocation(3, FirstVisibleColumn, ptop2, pbottom2, RangeLocationFlags.InvariantPosition)
            NRows = CInt(TotalHeight / (pbottom2 - pbottom))
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
            NRows = 40
        End Try
        Return NRows
    End Function

    ''' <summary>
    ''' Pane 3 is the scrolling pane. Taking the minimum only ever scrolls up, so the active row is
    ''' never above the first visible row.
    ''' </summary>
    Private Sub AdaptVerticalScrollPos()
        ' On s'assure que la ligne active est affichée au moins partiellement
        ' Le scroll vertical est le scroll des 1ères colonnes. S'il y a un
        ' split une seconde série de colonnes (hors 1ères colonnes) peut se déplacer
        ' On peut changer de ligne active avec le scroll horizontal : pas la bonne approche
        Me.wsheet.WindowInfo.Panes(3).ScrollRow = Math.Min(Me.wsheet.WindowInfo.Panes(3).ScrollRow, Me.wbView.ActiveCell.Row)

    End Sub

    ''' <summary>
    ''' First clamps the scroll column between the split column count and the active column. Then it
    ''' moves the scroll column right one step at a time until the measured width condition holds,
    ''' for at most 101 steps.
    ''' </summary>
    Private Sub AdaptHorizontalScrollPos()
        ' On s'assure que la colonne active est affichée au moins partiellement
        ' Le scroll vertical est le scroll des 1ères colonnes. S'il y a un
        ' split une seconde série de colonnes (hors 1ères colonnes) peut se déplacer
        ' On peut changer de ligne active avec le scroll horizontal : pas la bonne approche
        Me.wsheet.WindowInfo.Panes(3).ScrollColumn = Math.Max(Math.Min(Me.wsheet.WindowInfo.Panes(3).ScrollColumn, Me.wbView.ActiveCell.Column), Me.wsheet.WindowInfo.SplitColumns)
        ' On cherche la position maximale pour le scroll : la position la plus à gauche pour avoir encore tout l'écran rempli d'information
        ' Avancer doucement dans la feuille jusqu'à ce qu'on trouve cette position : C'est là que ça rame si l'écran est large et qu'on a sélectionné une ligne avec beaucoup de formules irrationelles
        Dim totalWidth As Double
        Dim totaltop As Double
        Dim x As Double
        Dim y As Double
        Dim left As Double
        Dim top As Double
        ' Position of the cell one row below and one column right of the active cell, i.e. where
        ' the active cell ends.
        Me.wbView.RangeToLocation(Me.wbView.ActiveCell.Row + 1, Me.wbView.ActiveCell.Column + 1, left, top, RangeLocationFlags.InvariantPosition)
        ' Position, on row 2, of the first column after the split.
        Me.wbView.RangeToLocation(2, Me.wsheet.WindowInfo.SplitColumns, totalWidth, totaltop, RangeLocationFlags.InvariantPosition)
        Dim i As Integer = 0 ' Indicateur de sécurité : on ne passera pas cette limite : ça doit déjà être le premier tour de boucle qui nous sort de là et les autres tours ne vont montrer que des colonnes inutiles
        Do
            Me.wbView.RangeToLocation(Me.wsheet.WindowInfo.Panes(3).ScrollRow, Me.wsheet.WindowInfo.Panes(3).ScrollColumn, x, y)
            ' Exits when the space left after the active cell exceeds the remaining sheet width,
            ' or after more than 100 steps, so the loop always ends.
            If totalWidth - x < Me.wbView.Width - left Or i > 100 Then Exit Do
            Me.wsheet.WindowInfo.Panes(3).ScrollColumn += 1
            i += 1
        Loop

    End Sub

    ''' <summary>
    ''' When ColumnWidthMode is on, gives a zero-width column a width of 1. It then passes the range
    ''' to ColumnsWidthStore with False in every case.
    ''' </summary>
    Friend Sub RangeChanged(range As IRange)
        ' On donne de la largeur aux colonnes
        ' Si elles en ont déjà on ne touche pas aux variables de classes regroupant les informations de largeur de colonnes
        ' Cependant, si on modifie des colonnes et qu'on quitte la feuille avant le calcul, il ne faudra pas demander leur sauvegarde à ce moment lié au chargement seulement
        If Me.ColumnWidthMode And range.ColumnWidth = 0 Then
            range.ColumnWidth = 1
        End If
        Me.ColumnsWidthStore(range, False)
    End Sub

    ''' <summary>
    ''' Does nothing: cells hold static values, so no locks or validations are recomputed when
    ''' editing starts.
    ''' </summary>
    Friend Sub BeginEdit()
        'Similaire à @Spécif, mais plus besoin de calculer les verrous et validations (les données dans les cellules sont statiques (i.e. on affiche le résultat et pas les formules)
        ' Everything has already been done
    End Sub

    ''' <summary>
    ''' Returns True when the column has no validation list, when the text matches a list entry
    ''' (Index then gets that entry's position), or when the list holds "[FreeInput]". Otherwise it
    ''' queues a delayed message, except for the StartPeriod column, and returns False. Index is
    ''' changed only on an exact match.
    ''' </summary>
    Friend Function ValidationCheck(ByVal column As Integer, text As String, ByRef Index As Integer) As Boolean
        If Me.ValidationList.ContainsKey(column) Then
            Dim flist As List(Of String) = Me.ValidationList(column)
            Dim col As QDAPI.ColumnDefiner
            ' A new definer is used when VarColsNomen has no entry for the column, so the
            ' HardColumnName check below still has an object to read.
            col = New QDAPI.ColumnDefiner
            If VarColsNomen.ContainsKey(VarInfoOnPosition(column).ColumnID) Then
                col = VarColsNomen(VarInfoOnPosition(column).ColumnID)
                If col.HardColumnName = "FullNameMT" OrElse col.HardColumnName = "FullNameWF" OrElse col.ListBox = QDAPI.ColumnDefiner.eListBoxIds.CWF Then
                    ' A run of 100 spaces before "[" is collapsed to two spaces, the form the text
                    ' is compared in against the list.
                    text = text.Replace((" ").PadRight(100) & "[", "  [")
                End If
            End If
            If flist.Contains(text) Then
                Index = flist.IndexOf(text)
                Return True
            ElseIf flist.Contains("[FreeInput]") = True Then
                Return True
            Else
                If col.HardColumnName <> "StartPeriod" Then
                    frmEstimate.DelayedMessage(My.Resources.Minutes_Msg_EnteredTextNotValid)
                End If
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sets NeedsRefresh when the edited fields can change grouping or sort order; it never clears
    ''' the flag. fields is keyed by field id, and rows minrow to maxrow are scanned inclusively.
    ''' </summary>
    Private Sub HandleRefreshButton(fields As Generic.Dictionary(Of String, Object), minrow As Integer, maxrow As Integer)
        Dim NeedsRework As Boolean = False


        ' On regarde si des données sont modifiées qui fassent que la nomenclature devienne fausse
        Select Case ViewType
            Case QDAPI.Estimate.ViewType.Gantt
                If fields.ContainsKey("TaskInGantt") Then NeedsRework = True
                If fields.ContainsKey("KeyInGantt") Then NeedsRework = True
            Case QDAPI.Estimate.ViewType.WorkBreakdownMinute
                If fields.ContainsKey(Me.ReferenceColumnID) Then NeedsRework = True
            Case QDAPI.Estimate.ViewType.Nomenclatures
        End Select


        If fields.ContainsKey(frmEstimate.NomenclaturesGroupBy) Then NeedsRework = True


        If fields.ContainsKey(frmEstimate.NomenclaturesSortBy) Then NeedsRework = True

        If fields.ContainsKey("Quantity") Then NeedsRework = True


        ' When no direct field matched, a group-by or sort-by column fed from a lookup or
        ' translator table, or allowing list entry, triggers a row scan instead.
        If Not NeedsRework Then
            ' On regarde si dans les triks et autres sortby, on modifie ce qu'on filtre. Si c'est le cas, le groupement va changer et il faudra rafraichir le document
            Dim LookForScopesColumns As Boolean = False
            If Me.VarColsNomen.ContainsKey(frmEstimate.NomenclaturesGroupBy) Then
                Dim col As QDAPI.ColumnDefiner = Me.VarColsNomen(frmEstimate.NomenclaturesGroupBy)
                If col.FromWhichTable = QDAPI.FromWhichTableEnum.Lookup OrElse col.FromWhichTable = QDAPI.FromWhichTableEnum.Translator OrElse (col.AllowEntryDef And QDAPI.ColumnDefiner.eAllowEntry.List) <> 0 Then
                    LookForScopesColumns = True
                End If
            End If
            If Me.VarColsNomen.ContainsKey(frmEstimate.NomenclaturesSortBy) Then
                Dim col As QDAPI.ColumnDefiner = Me.VarColsNomen(frmEstimate.NomenclaturesSortBy)
                If col.FromWhichTable = QDAPI.FromWhichTableEnum.Lookup OrElse col.FromWhichTable = QDAPI.FromWhichTableEnum.Translator OrElse (col.AllowEntryDef And QDAPI.ColumnDefiner.eAllowEntry.List) <> 0 Then
                    LookForScopesColumns = True
                End If
            End If
            If LookForScopesColumns Then
                For r As Integer = minrow To maxrow
                    ' One row in the range with 2 in column 1005, or whose first cell is not light
                    ' gray, is enough to force the refresh.
                    If Cells(r, 1005).Number = 2 OrElse wsheet.Cells(r, 0).Interior.Color <> Colors.LightGray Then
                        NeedsRework = True
                        Exit For
                    End If
                Next
            End If
        End If
        If NeedsRework Then
            Me.NeedsRefresh = True
        End If
    End Sub

End Class
End Namespace
