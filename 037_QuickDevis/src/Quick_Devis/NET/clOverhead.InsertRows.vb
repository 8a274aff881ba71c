' Inserts rows into the active worksheet of the workbook view, and the text in the merged area at
' IV2 decides how. On estimate-style sheets it finds the TOTAL CORE ESTIMATE, TOTAL OVERHEAD TASK
' and TOTAL OPTIONAL AREA markers in column 255. It then inserts the same rows in the option,
' overhead and core sections, working from the bottom up, copies row formats, rebuilds DUPLICATE
' column formulas and redraws borders through RepaintHorizontalBox. On CASHDATA sheets it inserts
' whole rows and pushes cash formulas into them, and other sheets are handed to clGuiConnector.
' Once the sheet is unprotected for the edit, Finally blocks reprotect it and reset the undo
' stack.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Namespace Quick_Devis.NET
Partial Public Class clOverhead

    ''' <summary>
    ''' Returns False when the selection can't be read or a check rejects the insertion, and True
    ''' otherwise. CalledFromRibbon only matters for sheets that fall into Case Else.
    ''' </summary>
    Function InsertRows(CalledFromRibbon As Boolean) As Boolean
        Dim SelectedRange As IRange = Nothing

        ' Reading the selection can throw. That exit returns before BeginUpdate, so no EndUpdate
        ' is owed.
        Try
            SelectedRange = wbView.RangeSelection
        Catch
            MsgBox(My.Resources.Resources.CannotInsertInSelectedArea, MsgBoxStyle.Exclamation)
            Return False
        End Try
        ' The EndUpdate in the outer Finally balances this call, and that Finally also runs on
        ' every Return False below.
        wbView.BeginUpdate()
        Try
            Dim MergeAreaText As String
            Dim SelectionFirstRow As Integer        'ligne de la #1 du range sélectionné
            Dim SelectionLastRow As Integer         'ligne de la #n du range sélectionné
            Dim EmptyRowsInSelection As Integer
            Dim TotalCoreEstimate As Integer        'ligne de "TOTAL CORE ESTIMATE"
            Dim TotalOverhead As Integer            'ligne de "TOTAL OVERHEAD TASK"
            Dim TotalOptionArea As Integer          'ligne de "TOTAL OPTIONAL AREA"
            Dim FirstTaskInEstimate As Integer
            Dim OverheadOffset As Integer           '-1 quand on est dans currencies
            Dim row As Integer
            Dim Delta As Integer
            Dim NewFirstRow, NewLastRow As Integer
            Dim OutlineLevel As Integer
            Dim MergeAreaEnd As Integer
            Dim Values As IValues
            Dim ColFormula As String
            Dim RowFormula As Integer
            Dim TotoalRowOpt2 As Integer
            Dim col As Integer

            ' Zero-based, cell IV2 is column 255, row 1, so the marker scans below read the same
            ' column that holds this tag.
            MergeAreaText = wbView.ActiveWorksheet.Range("IV2").MergeArea.Text
            Select Case MergeAreaText
                Case "LIST BOX", "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "CURRENCIES"
                    If CheckIfSharedList() Then
                        Return False
                    End If
                    If Not MelneRia.OverheadUtilities.CanSetRowsInSheet(wbView.ActiveWorksheet) Then
                        MsgBox(My.Resources.Resources.Overhead_Msg_CannotSetNbOfRows, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                        Return False
                    End If

                    ' Zero-based index of the first task row; the scans start one row above it.
                    ' CURRENCIES sheets start one row higher, and their OverheadOffset of -1
                    ' shifts the section-start tests below.
                    FirstTaskInEstimate = 12
                    OverheadOffset = 0
                    If wbView.ActiveWorksheet.Range("IV2").MergeArea.Text = "CURRENCIES" Then
                        FirstTaskInEstimate = 11
                        OverheadOffset = -1
                    End If

                    ' Unprotected only after all the early checks have passed; the inner Finally
                    ' reprotects it.
                    wbView.ActiveWorksheet.Unprotect("")

                    Try
                        TotalCoreEstimate = 0
                        TotalOverhead = 0
                        TotalOptionArea = 0
                        ' Rows up to UsedRange.RowCount - 1 are scanned. A marker that isn't found
                        ' keeps 0, which makes the order test below fail, so nothing is inserted.
                        For row = FirstTaskInEstimate - 1 To wbView.ActiveWorksheet.UsedRange.RowCount - 1
                            If wbView.ActiveWorksheet.Cells(row, 255).Text = "TOTAL CORE ESTIMATE" Then
                                TotalCoreEstimate = row
                            ElseIf wbView.ActiveWorksheet.Cells(row, 255).Text = "TOTAL OVERHEAD TASK" Then
                                TotalOverhead = row
                            ElseIf wbView.ActiveWorksheet.Cells(row, 255).Text = "TOTAL OPTIONAL AREA" Then
                                TotalOptionArea = row
                            End If
                        Next
                        SelectionFirstRow = SelectedRange.Row
                        SelectionLastRow = SelectedRange.Row + SelectedRange.RowCount - 1

                        ' A selection that starts on or below the core total is pulled up to the
                        ' last core row. For example, with the core total at 40, a selection of
                        ' 45..47 becomes 39..47.
                        If SelectionFirstRow > TotalCoreEstimate - 1 Then
                            SelectionFirstRow = TotalCoreEstimate - 1
                        End If

                        ' Hidden rows only shorten the range from the bottom, whichever rows they
                        ' are. For example, 20..24 with two hidden rows gives 20..22.
                        EmptyRowsInSelection = 0
                        For row = SelectionFirstRow To SelectionLastRow
                            If wbView.ActiveWorksheet.Range(row, 0).EntireRow.Hidden Then
                                EmptyRowsInSelection += 1
                            End If
                        Next
                        SelectionLastRow -= EmptyRowsInSelection
                        If SelectionLastRow < SelectionFirstRow Then
                            MsgBox(My.Resources.Resources.WrongSelection, MsgBoxStyle.Exclamation)
                            Return False
                        End If
                        ' Caps the core section at 2500 rows, counting existing rows from row 11.
                        ' For example, a core total at 40 means 29 existing rows, so adding 3 more
                        ' is allowed.
                        If SelectionLastRow - SelectionFirstRow + 1 + (TotalCoreEstimate - 11) > 2500 Then
                            MsgBox(My.Resources.Resources.SelectionTooLarge, MsgBoxStyle.Exclamation)
                            Return False
                        End If

                        ' The three markers must appear in this order. Otherwise no rows are
                        ' inserted, but the Finally blocks still run and SheetEdited is still set.
                        If TotalCoreEstimate > FirstTaskInEstimate - 1 And TotalOverhead > TotalCoreEstimate And TotalOptionArea > TotalOverhead Then
                            ' The offsets from the core total to each later total place the same
                            ' relative rows in each section. For example, totals at 40, 60 and 80
                            ' with a selection of 20..22 insert at 60..62, 40..42 and 20..22.
                            Delta = TotalOverhead - TotalCoreEstimate
                            Dim Delta2 As Integer = TotalOptionArea - TotalCoreEstimate

                            'inserer les lignes en partant d'en bas
                            NewFirstRow = 0
                            NewLastRow = 0

                            'options
                            NewFirstRow = SelectionFirstRow + Delta2
                            NewLastRow = SelectionLastRow + Delta2
                            MustCheckOutlineAndFormulas = True

                            frmEstimate.MatchingEstimate.InsertRowsAndAdaptFormulas(wbView.ActiveWorksheet, NewFirstRow, NewLastRow, TotalCoreEstimate - 1)
                            ' Picks the format source row. If the block starts on the section's
                            ' first task row, the row just below the block is used; if it starts
                            ' on the total row, the row two above; otherwise the row directly
                            ' above. The other two passes follow the same rule.
                            If NewFirstRow = TotalOverhead + 3 + OverheadOffset Then
                                wbView.ActiveWorksheet.Range(NewFirstRow + (NewLastRow - NewFirstRow + 1), 0, NewFirstRow + (NewLastRow - NewFirstRow + 1), 254).Copy(wbView.ActiveWorksheet.Range(NewFirstRow, 0, NewLastRow, 254), PasteType.Formats, PasteOperation.None, False, False)
                            ElseIf NewFirstRow = TotalOptionArea Then
                                wbView.ActiveWorksheet.Range(NewFirstRow - 2, 0, NewFirstRow - 2, 254).Copy(wbView.ActiveWorksheet.Range(NewFirstRow, 0, NewLastRow, 254), PasteType.Formats, PasteOperation.None, False, False)
                            Else
                                wbView.ActiveWorksheet.Range(NewFirstRow - 1, 0, NewFirstRow - 1, 254).Copy(wbView.ActiveWorksheet.Range(NewFirstRow, 0, NewLastRow, 254), PasteType.Formats, PasteOperation.None, False, False)
                            End If

                            'overhead
                            NewFirstRow = SelectionFirstRow + Delta
                            NewLastRow = SelectionLastRow + Delta

                            ' Gets the same last argument as the options pass. Only the core pass
                            ' below adds the inserted row count to it.
                            frmEstimate.MatchingEstimate.InsertRowsAndAdaptFormulas(wbView.ActiveWorksheet, NewFirstRow, NewLastRow, TotalCoreEstimate - 1)
                            If NewFirstRow = TotalCoreEstimate + 3 + OverheadOffset Then
                                wbView.ActiveWorksheet.Range(NewFirstRow + (NewLastRow - NewFirstRow + 1), 0, NewFirstRow + (NewLastRow - NewFirstRow + 1), 254).Copy(wbView.ActiveWorksheet.Range(NewFirstRow, 0, NewLastRow, 254), PasteType.Formats, PasteOperation.None, False, False)
                            ElseIf NewFirstRow = TotalOverhead Then
                                wbView.ActiveWorksheet.Range(NewFirstRow - 2, 0, NewFirstRow - 2, 254).Copy(wbView.ActiveWorksheet.Range(NewFirstRow, 0, NewLastRow, 254), PasteType.Formats, PasteOperation.None, False, False)
                            Else
                                wbView.ActiveWorksheet.Range(NewFirstRow - 1, 0, NewFirstRow - 1, 254).Copy(wbView.ActiveWorksheet.Range(NewFirstRow, 0, NewLastRow, 254), PasteType.Formats, PasteOperation.None, False, False)
                            End If

                            'estimate core
                            NewFirstRow = SelectionFirstRow
                            NewLastRow = SelectionLastRow

                            ' Read before insertion from the first selected row and forced to 1
                            ' when outside 1..8. It is then applied to every new row.
                            OutlineLevel = wbView.ActiveWorksheet.Cells(NewFirstRow, 0).EntireRow.OutlineLevel
                            If OutlineLevel < 1 Or OutlineLevel > 8 Then OutlineLevel = 1

                            frmEstimate.MatchingEstimate.InsertRowsAndAdaptFormulas(wbView.ActiveWorksheet, NewFirstRow, NewLastRow, TotalCoreEstimate - 1 + (NewLastRow - NewFirstRow + 1))
                            ' On CURRENCIES sheets, column 247 of the new rows gets the value held
                            ' in row 2 of that column.
                            If wbView.ActiveWorksheet.Range("IV2").MergeArea.Text = "CURRENCIES" Then
                                wbView.ActiveWorksheet.Cells(NewFirstRow, 247, NewLastRow, 247).Value = wbView.ActiveWorksheet.Cells(2, 247).Value
                            End If

                            wbView.ActiveWorksheet.Cells(NewFirstRow, 0, NewLastRow, 0).EntireRow.OutlineLevel = OutlineLevel
                            If NewFirstRow = FirstTaskInEstimate Then
                                wbView.ActiveWorksheet.Range(NewFirstRow + (NewLastRow - NewFirstRow + 1), 0, NewFirstRow + (NewLastRow - NewFirstRow + 1), 254).Copy(wbView.ActiveWorksheet.Range(NewFirstRow, 0, NewLastRow, 254), PasteType.Formats, PasteOperation.None, False, False)
                            ElseIf NewFirstRow = TotalCoreEstimate Then
                                wbView.ActiveWorksheet.Range(NewFirstRow - 2, 0, NewFirstRow - 2, 254).Copy(wbView.ActiveWorksheet.Range(NewFirstRow, 0, NewLastRow, 254), PasteType.Formats, PasteOperation.None, False, False)
                            Else
                                wbView.ActiveWorksheet.Range(NewFirstRow - 1, 0, NewFirstRow - 1, 254).Copy(wbView.ActiveWorksheet.Range(NewFirstRow, 0, NewLastRow, 254), PasteType.Formats, PasteOperation.None, False, False)
                            End If
                            ' Bold is cleared from the copied formats before ApplyFonts restyles
                            ' the new rows.
                            wbView.ActiveWorksheet.Range(NewFirstRow, 0, NewLastRow, 254).Font.Bold = False
                            ApplyFonts(Nothing, NewFirstRow, NewLastRow, False)

                            TotoalRowOpt2 = 0
                            ' Every marker has moved down, so the scan is repeated. TotoalRowOpt2
                            ' is the row just below TOTAL OPTIONAL AREA and stays 0 if that marker
                            ' isn't found.
                            For row = FirstTaskInEstimate - 1 To wbView.ActiveWorksheet.UsedRange.RowCount - 1
                                If wbView.ActiveWorksheet.Cells(row, 255).Text = "TOTAL CORE ESTIMATE" Then
                                    TotalCoreEstimate = row
                                ElseIf wbView.ActiveWorksheet.Cells(row, 255).Text = "TOTAL OVERHEAD TASK" Then
                                    TotalOverhead = row
                                ElseIf wbView.ActiveWorksheet.Cells(row, 255).Text = "TOTAL OPTIONAL AREA" Then
                                    TotalOptionArea = row
                                    TotoalRowOpt2 = row + 1
                                End If
                            Next
                            If TotoalRowOpt2 > 0 Then
                                Values = wbView.ActiveWorksheet
                                col = 0
                                Do
                                    ' A "DUPLICATE" tag in that row marks a column whose overhead
                                    ' and option task rows mirror the core rows. Each section's
                                    ' first task row gets a formula pointing to row 12 of the
                                    ' column, the next row to row 13, and so on.
                                    If wbView.ActiveWorksheet.Range(TotoalRowOpt2, col).Text = "DUPLICATE" Then
                                        ColFormula = QDAPI.Common.GetColumnAsLetters(col)
                                        ' RowFormula is a one-based A1 row number, so 12 is
                                        ' zero-based row 11.
                                        RowFormula = 12
                                        For row = TotalCoreEstimate + 2 To TotalOverhead - 1
                                            Values.SetFormula(row, col, "=" & ColFormula & RowFormula.ToString)
                                            RowFormula += 1
                                        Next
                                        RowFormula = 12
                                        For row = TotalOverhead + 2 To TotalOptionArea - 1
                                            Values.SetFormula(row, col, "=" & ColFormula & RowFormula.ToString)
                                            RowFormula += 1
                                        Next
                                    End If
                                    col += 1
                                Loop While col <= 254
                                FirstTaskInEstimate = 11

                                ' Borders are redrawn over the three task blocks only when a last
                                ' column is found, and they stop one column before it.
                                MergeAreaEnd = QDAPI.Estimate.GetLastColumn(wbView.ActiveWorksheet)
                                If MergeAreaEnd > 0 Then
                                    RepaintHorizontalBox(11, TotalCoreEstimate - 1, MergeAreaEnd - 1)
                                    RepaintHorizontalBox(TotalCoreEstimate + 2, TotalOverhead - 1, MergeAreaEnd - 1)
                                    RepaintHorizontalBox(TotalOverhead + 2, TotalOptionArea - 1, MergeAreaEnd - 1)
                                End If
                            End If
                            ' Runs whenever the markers were in order, whether or not the
                            ' DUPLICATE pass ran.
                            estimate.AlignOutlinesInOptionsAnOverhead(wbView.ActiveWorksheet)
                        End If
                    Finally
                        ' Runs on every exit from the inner Try, including the WrongSelection and
                        ' SelectionTooLarge returns.
                        clUndo.InitUndoStack()
                        wbView.ActiveWorksheet.Protect("")
                        frmEstimate.MatchingEstimate.ShowHideOverheadTaskRows(wbView.ActiveWorksheet)
                        AdaptDisplayReference()
                    End Try
                Case "CASHDATA"
                    Dim CanInsert As Boolean = False
                    Dim CanDelete As Boolean = False
                    Dim CanToggle As Boolean = False
                    Dim ExtraFlag1 As Boolean = False
                    Dim ExtraFlag2 As Boolean = False
                    Dim CashFirstRow, CashLastRow, RowType As Integer
                    Dim Mnemonics As AlroNia.EstimateCalculation.CashMnemonics
                    Dim Reason As String = ""
                    ' All the flags start as False, and only CanInsert is tested afterwards.
                    CanInsertDeleteOrToggleRow(SelectedRange, CanInsert, CanDelete, CanToggle, ExtraFlag1, ExtraFlag2, Reason)
                    If Not CanInsert Then
                        MsgBox(My.Resources.Resources.CannotInsertInSelectedArea, MsgBoxStyle.Exclamation)
                        Return False
                    End If
                    CashFirstRow = SelectedRange.Row
                    CashLastRow = SelectedRange.Row + SelectedRange.RowCount - 1
                    ' At most 100 rows per insertion, counted over the whole selection with hidden
                    ' rows included.
                    If CashLastRow - CashFirstRow + 1 > 100 Then
                        MsgBox(My.Resources.Resources.CannotInsert100Rows, MsgBoxStyle.Exclamation)
                        Return False
                    End If
                    RowType = 0
                    Mnemonics = AlroNia.EstimateCalculation.GetRowMnemonics(wbView.ActiveWorksheet, RowType)
                    ' Only row type 19 accepts the insertion. Any other type shows the same
                    ' message as a refused selection.
                    If RowType = 19 Then
                        wbView.ActiveWorksheet.Unprotect("")
                        ' This is nested inside the outer BeginUpdate. The EndUpdate in the
                        ' Finally below balances only this call.
                        wbView.BeginUpdate()
                        Try
                            ' The range string uses one-based A1 row numbers, hence the +1. For
                            ' example, zero-based rows 5..7 become "6:8", and the original rows
                            ' move down below the new block.
                            wbView.ActiveWorksheet.Range((CashFirstRow + 1) & ":" & (CashLastRow + 1)).EntireRow.Insert(InsertShiftDirection.Down)
                            ' Read again because the insertion moved the section rows that the
                            ' mnemonics hold.
                            Mnemonics = AlroNia.EstimateCalculation.GetRowMnemonics(wbView.ActiveWorksheet, RowType)
                            ' Formats for columns 0..4 come from the row just below the new block,
                            ' which is the first selected row after the shift.
                            wbView.ActiveWorksheet.Range(CashLastRow + 1, 0, CashLastRow + 1, 4).Copy(wbView.ActiveWorksheet.Range(CashFirstRow, 0, CashLastRow, 4), PasteType.Formats, PasteOperation.None, False, False)
                            If RowType = 19 Then
                                For row = CashFirstRow To CashLastRow
                                    Dim IsManualArea As Boolean = False
                                    ' A row counts as manual when it lies outside the
                                    ' additional-liability block and either inside the
                                    ' additional-outcome block past the row after its header, or
                                    ' inside the income block past the row after its header and
                                    ' outside the invoicing block.
                                    If Not (row > Mnemonics.Header_AdditionalLiability And row < Mnemonics.Total_AdditionalLiability) Then
                                        If row > Mnemonics.Header_AdditionalOutcome + 1 And row < Mnemonics.Total_AdditionalOutcome Then
                                            IsManualArea = True
                                        ElseIf Not (row > Mnemonics.Header_Invoicing And row < Mnemonics.Total_Invoicing) AndAlso (row > Mnemonics.Header_Income + 1 And row < Mnemonics.Total_Income) Then
                                            IsManualArea = True
                                        End If
                                    End If
                                    ' Each new row gets the "MANUAL" formulas up to
                                    ' GetLastColumnInCash, with IsManualArea passed through.
                                    frmEstimate.EstimateCalc.PushCashFormulas(wbView.ActiveWorksheet, row, GetLastColumnInCash(), "MANUAL", False, False, IsManualArea)
                                Next
                            End If
                        Finally
                            wbView.EndUpdate()
                            wbView.ActiveWorksheet.Protect("")
                            clUndo.InitUndoStack()
                            AdaptDisplayReference()
                            AdaptRibbon()
                        End Try
                    Else
                        MsgBox(My.Resources.Resources.CannotInsertInSelectedArea, MsgBoxStyle.Exclamation)
                        Return False
                    End If
                Case Else
                    ' Hands off only when the method wasn't called from the ribbon and the sheet
                    ' passes IsUserSheet. Otherwise nothing changes, but True is still returned.
                    If Not CalledFromRibbon AndAlso IsUserSheet(wbView.ActiveWorksheet) Then
                        clGuiConnector.InsertRows()
                    End If
            End Select
            ' Reached by every path that didn't return False, including Case Else with no
            ' hand-off.
            SheetEdited = True
            Return True
        Finally
            ' Balances the BeginUpdate before the outer Try and refreshes the ribbon on every exit
            ' after it.
            wbView.EndUpdate()
            AdaptRibbon()
        End Try
    End Function
    ''' <summary>
    ''' Draws thin continuous left and right edges and hairline inner vertical lines over rows
    ''' StartRow..LastRow and columns 0..LastColumn. Top, bottom and inner horizontal borders are
    ''' left as they are.
    ''' </summary>
    Private Sub RepaintHorizontalBox(StartRow As Integer, LastRow As Integer, LastColumn As Integer)
        wbView.ActiveWorksheet.Range(StartRow, 0, LastRow, LastColumn).Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.Continuous
        wbView.ActiveWorksheet.Range(StartRow, 0, LastRow, LastColumn).Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.Continuous
        wbView.ActiveWorksheet.Range(StartRow, 0, LastRow, LastColumn).Borders(BordersIndex.EdgeLeft).Weight = BorderWeight.Thin
        wbView.ActiveWorksheet.Range(StartRow, 0, LastRow, LastColumn).Borders(BordersIndex.EdgeRight).Weight = BorderWeight.Thin
        wbView.ActiveWorksheet.Range(StartRow, 0, LastRow, LastColumn).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.Continuous
        wbView.ActiveWorksheet.Range(StartRow, 0, LastRow, LastColumn).Borders(BordersIndex.InsideVertical).ColorIndex = 14
        wbView.ActiveWorksheet.Range(StartRow, 0, LastRow, LastColumn).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Hairline
        wbView.ActiveWorksheet.Range(StartRow, 0, LastRow, LastColumn).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.Continuous
    End Sub

End Class
End Namespace
