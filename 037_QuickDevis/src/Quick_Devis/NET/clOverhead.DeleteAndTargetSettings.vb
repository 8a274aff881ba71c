' Handles a delete request in the overhead workbook view, tracks mouse hover, and clears target
' settings on the summary sheet. Delete reads the marker text in cell IV2 to learn which kind of
' sheet is active. On factor, negotiation or coefficient columns it resets values to their
' defaults inside an undo transaction, and sets a flag so the ordinary clear is skipped. Otherwise
' it refuses to clear calculated columns that carry a formula, then hands the clear to
' clGuiConnector. The mouse-move handler remembers the last hovered cell between calls, arms
' HoverTimer over commented planner cells and closes tinyCurve elsewhere.
Imports MelneRia
Imports Quick_Devis.NET.Common
Imports QDAPIC = AlroNia
Imports QDV = Quick_Devis.NET
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class clOverhead

    ''' <summary>
    ''' ClearAll picks between clGuiConnector.ClearAll and ClearCellContents, but only when no
    ''' special reset handled the delete first.
    ''' </summary>
    Friend Sub Delete(ClearAll As Boolean)
        Dim ws = wbView.ActiveWorksheet
        ' Set by every branch that replaces the delete with a factor or coefficient reset, so the
        ' generic clear at the end of the method does not also run.
        Dim MustReturnNextFocustoCellContent As Boolean = False

        ' The sheet-specific handling below only runs while an edit is in progress. Otherwise the
        ' method goes straight to the generic clear check.
        If CurrentlyEditing Or CurrentlyEditingNonEdit Then
            If ws.Range("IV2").Text = "CASHDATA" Then
                Dim iR As Integer
                ' Looks only at selections that span column index 18. Any selected row with
                ' "FORMULA" in column 8 marks the cash data sheets for refresh, and the loop stops
                ' at the first match.
                If wbView.RangeSelection.Column <= 18 And wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1 >= 18 Then
                    For iR = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                        If wbView.RangeSelection.Worksheet.Cells(iR, 8).Text = "FORMULA" Then
                            estimate.MustReFreshCashDataSheets = True
                            AdaptRibbon()
                            Exit For
                        End If
                    Next
                End If
            ElseIf ws.Range("IV2").Text = "WORKFORCE" Then

            End If
            ' For TIMEFRAMEM only the selection's first column is tested, against 3 to 4.
            ' TIMEFRAMEW below does the same with 9 to 10.
            If ws.Range("IV2").Text = "TIMEFRAMEM" Then
                If wbView.RangeSelection.Column >= 3 And wbView.RangeSelection.Column <= 4 Then
                    estimate.MustReFreshCashDataSheets = True
                    AdaptRibbon()
                End If
            End If
            If ws.Range("IV2").Text = "TIMEFRAMEW" Then
                If wbView.RangeSelection.Column >= 9 And wbView.RangeSelection.Column <= 10 Then
                    estimate.MustReFreshCashDataSheets = True
                    AdaptRibbon()
                End If
            End If
            If ws.Range("IV2").MergeArea.Text = "MATERIAL" Or ws.Range("IV2").MergeArea.Text = "WORKFORCE" Then
                Dim iRowMax As Integer = estimate.GetNbOfRows(ws)
                Dim iColNego As Integer
                Dim iColFactorAbs As Integer
                Dim iColFactorRel As Integer
                ' Fills the three column indices by reference. A value of 0 or less means the
                ' sheet has no such column, and the checks that follow rely on that.
                GetFactorColumns(ws, iColNego, iColFactorAbs, iColFactorRel)
                If iColFactorAbs > 0 And iColFactorRel > 0 And (wbView.ActiveCell.Column = iColFactorAbs Or wbView.ActiveCell.Column = iColFactorRel) Then
                    ' Row factors are reset only when the summary sheet's O3 cell holds 2, and
                    ' only if the whole selection lies in the data rows 11 to 10 + iRowMax.
                    If wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("O3").Value = 2 Then
                        'Reset the ROwFactor to 1
                        If (wbView.ActiveCell.Column = iColFactorAbs Or wbView.ActiveCell.Column = iColFactorRel) AndAlso wbView.RangeSelection.Row >= 11 And wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1 <= 10 + iRowMax Then
                            MustReturnNextFocustoCellContent = True
                            clUndo.BeginTransaction(String.Format(My.Resources.Undo_DeleteFactor, wbView.ActiveCell.Text), GetPositionInfo(Nothing), False)
                            Try
                                Dim iR As Integer
                                ' A row set to ABSOLUTE gets its relative column pointed back at
                                ' the summary D36 cell. A RELATIVE row gets its absolute column
                                ' set to 1. Rows whose mode matches the active column are left as
                                ' they are.
                                For iR = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                                    If ws.Range(iR, 245).Value = "ABSOLUTE" And wbView.ActiveCell.Column = iColFactorRel Then
                                        ws.Unprotect("")
                                        clUndo.ExcelEditFactor(wbView.ActiveWorksheet.Cells(iR, wbView.ActiveCell.Column), "=" & TabNameSummary & "!$D$36")
                                        ' Recomputes the factors of just this row right after the
                                        ' edit, while the sheet is still unprotected.
                                        AssignFactors(ws, True, iR, iR)

                                        ws.Protect("")
                                    ElseIf ws.Range(iR, 245).Value = "RELATIVE" And wbView.ActiveCell.Column = iColFactorAbs Then
                                        ws.Unprotect("")
                                        clUndo.ExcelEditFactor(wbView.ActiveWorksheet.Cells(iR, wbView.ActiveCell.Column), "1")
                                        AssignFactors(ws, True, iR, iR)
                                        ws.Protect("")
                                    End If
                                Next
                                clUndo.CommitTransaction(Nothing)
                            Catch ex As Exception
                                clUndo.RollBackTransaction()
                                MyError(ex, True)
                            End Try
                        End If
                    End If
                ElseIf iColNego > 0 And wbView.ActiveCell.Column = iColNego AndAlso wbView.RangeSelection.Row >= 11 And wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1 <= 10 + iRowMax Then
                    Dim MessageAnswer As MsgBoxResult = MsgBoxResult.Ok
                    If Not estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.DoNotShowRevertToDefaultFactorDeleteContent) Then
                        MessageAnswer = MsgBox(
                                    String.Format(
                                        My.Resources.Overhead_Msg_AreYouSureToReSetFactor,
                                        ws.Range(wbView.ActiveCell.Row, 0).Text),
                                        MsgBoxStyle.Question + MsgBoxStyle.OkCancel,
                                        My.Resources.Overhead_Msg_ReSetFactorsOnAllRwos,
                                        MsgBoxResult.Ok)
                    End If
                    If MessageAnswer = MsgBoxResult.Ok Then
                        Select Case ws.Range("IV2").MergeArea.Text
                            Case "MATERIAL"
                                Try
                                    clUndo.BeginTransaction(My.Resources.Undo_AdaptNegotiation, GetPositionInfo(Nothing), False)
                                    ' Starts at 10 so that any real outline level in the selection
                                    ' lowers it. It ends up as the shallowest level among the
                                    ' selected rows.
                                    Dim minLevel = 10
                                    Dim iR As Integer = 0
                                    For iR = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                                        Dim lev = wbView.ActiveWorksheet.Cells(iR, 0).EntireRow.OutlineLevel
                                        If lev < minLevel Then minLevel = lev
                                    Next
                                    ' After the previous loop, iR is one past the last selected
                                    ' row. The scan stops at the first later row that is not
                                    ' deeper than minLevel, so child rows below the selection are
                                    ' included. For example, selecting row 12 at level 2 with rows
                                    ' 13 and 14 at level 3 and row 15 at level 2 stops at 15 and
                                    ' processes 12 to 14.
                                    For iR = iR To 10 + iRowMax
                                        If wbView.ActiveWorksheet.Cells(iR, 0).EntireRow.OutlineLevel <= minLevel Then
                                            Exit For
                                        End If
                                    Next
                                    ' If no stopping row is found, iR ends at 11 + iRowMax and
                                    ' every row down to 10 + iRowMax is processed.
                                    For iR = wbView.RangeSelection.Row To iR - 1
                                        ' Rows whose column 6 holds a formula are skipped. For the
                                        ' others, a negotiation factor of 1 is recorded through
                                        ' the undo layer, and column 4's value is copied into
                                        ' column 6.
                                        If Not ws.Cells(iR, 6).HasFormula Then
                                            clUndo.AdaptNegotiation(ws.Range("IV4").Text, "MaterialKindID", ws.Cells(iR, 0).Text, 1)
                                            Dim v As Double = ws.Cells(iR, 4).Value
                                            ws.Unprotect("")
                                            ws.Cells(iR, 6).Value = v
                                            ws.Protect("")
                                        End If
                                    Next
                                    clUndo.CommitTransaction(Nothing)
                                Catch ex As Exception
                                    clUndo.RollBackTransaction()
                                    MyError(ex, True)
                                End Try
                            Case "WORKFORCE"
                                Try
                                    clUndo.BeginTransaction(My.Resources.Undo_AdaptEfficiency, GetPositionInfo(Nothing), False)
                                    Dim minLevel = 10
                                    Dim iR As Integer = 0
                                    For iR = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                                        Dim lev = wbView.ActiveWorksheet.Cells(iR, 0).EntireRow.OutlineLevel
                                        If lev < minLevel Then minLevel = lev
                                    Next
                                    ' Same extension as in the MATERIAL case: the selection grows
                                    ' to cover deeper outline rows that follow it.
                                    For iR = iR To 10 + iRowMax
                                        If wbView.ActiveWorksheet.Cells(iR, 0).EntireRow.OutlineLevel <= minLevel Then
                                            Exit For
                                        End If
                                    Next
                                    For iR = wbView.RangeSelection.Row To iR - 1
                                        ' Workforce rows use column 11 as the target and column 8
                                        ' as the source, and record an efficiency of 1 instead of
                                        ' a negotiation.
                                        If Not ws.Cells(iR, 11).HasFormula Then
                                            clUndo.AdaptEfficiency(ws.Range("IV4").Text, "TimeKindID", ws.Cells(iR, 0).Text, 1)
                                            Dim v As Double = ws.Cells(iR, 8).Value
                                            ws.Unprotect("")
                                            ws.Cells(iR, 11).Value = v
                                            ws.Protect("")
                                        End If
                                    Next
                                    clUndo.CommitTransaction(Nothing)
                                Catch ex As Exception
                                    clUndo.RollBackTransaction()
                                    MyError(ex, True)
                                End Try
                        End Select
                    End If
                    ' Set even when the user cancels, so cancelling the prompt does not fall
                    ' through to clearing the cell.
                    MustReturnNextFocustoCellContent = True
                End If
            ElseIf ws.Cells("IV2").Text = "MANUFACTURERS" OrElse ws.Cells("IV2").Text = "FAMILIES" OrElse ws.Cells("IV2").Text = "SUPPLIERS" OrElse ws.Cells("IV2").Text = "USER DEFINED FIELDS" Then

                ' The transaction is opened lazily, at the first coefficient cell met. One
                ' confirmation and one undo step then cover the whole selection.
                Dim begintransaction = False
                Try
                    Dim ic As Integer
                    For ic = wbView.RangeSelection.Column To wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1
                        ' Row 7 holds the column name used to look up the column's description in
                        ' VarCols. Columns not found there are ignored.
                        Dim ColumnName = ws.Cells(7, ic).Text
                        If VarCols.ContainsKey(ColumnName) Then
                            Dim ColDescr = VarCols(ColumnName)
                            Dim ir As Integer
                            For ir = wbView.RangeSelection.Row To wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1
                                Dim RowName As String = ""
                                ' Rows 11 and above get an empty RowName. Other rows are named by
                                ' their column 0 text.
                                If ir > 11 Then
                                    RowName = ws.Cells(ir, 0).Text
                                End If
                                Select Case ColDescr.HardColumnName
                                    Case "CoefficientMT", "CoefficientMTPct"
                                        Dim MessageAnswer As MsgBoxResult
                                        If Not begintransaction Then
                                            MessageAnswer = MsgBoxResult.Ok
                                            If Not estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.DoNotShowRevertToDefaultFactorDeleteContent) Then
                                                MessageAnswer = MsgBox(String.Format(My.Resources.Overhead_Msg_AreYouSureToReSetFactor, RowName), MsgBoxStyle.Question + MsgBoxStyle.OkCancel, My.Resources.Overhead_Msg_ReSetFactorsOnAllRwos, MsgBoxResult.Ok)
                                            End If
                                            If MessageAnswer = MsgBoxResult.Ok Then
                                                clUndo.BeginTransaction(My.Resources.Undo_AdaptNegotiation, GetPositionInfo(Nothing), False)
                                                begintransaction = True
                                            Else
                                                ' Cancelling before any transaction is open leaves
                                                ' the method with nothing changed. The Finally block
                                                ' does not commit, because begintransaction is still
                                                ' False.
                                                Exit Sub
                                            End If
                                        End If
                                        ' Resets the stored negotiation to 1 for this row, then
                                        ' updates the row's dependent fields to match that factor.
                                        clUndo.AdaptNegotiation(ColDescr.SetOfFields, GetByColumnID(ws), RowName, 1)
                                        AdaptFieldsAccordingToFactor(ws, ir, ColDescr, 1)

                                    Case "CoefficientWF", "CoefficientWFPct"
                                        Dim MessageAnswer As MsgBoxResult
                                        If Not begintransaction Then
                                            MessageAnswer = MsgBoxResult.Ok
                                            If Not estimate.EditingOptions.GetFlag(QDAPI.clEditingOptions.FL.DoNotShowRevertToDefaultFactorDeleteContent) Then
                                                MessageAnswer = MsgBox(String.Format(My.Resources.Overhead_Msg_AreYouSureToReSetFactor, RowName), MsgBoxStyle.Question + MsgBoxStyle.OkCancel, My.Resources.Overhead_Msg_ReSetFactorsOnAllRwos, MsgBoxResult.Ok)
                                            End If
                                            If MessageAnswer = MsgBoxResult.Ok Then
                                                clUndo.BeginTransaction(My.Resources.Undo_AdaptEfficiency, GetPositionInfo(Nothing), False)
                                                begintransaction = True
                                            Else
                                                Exit Sub
                                            End If
                                        End If
                                        clUndo.AdaptEfficiency(ColDescr.SetOfFields, GetByColumnID(ws), RowName, 1)
                                        AdaptFieldsAccordingToFactor(ws, ir, ColDescr, 1)
                                End Select
                            Next
                        End If
                    Next
                Catch ex As Exception
                    clUndo.RollBackTransaction()
                    ' Cleared so that the Finally block does not commit a transaction that was
                    ' just rolled back.
                    begintransaction = False
                    MyError(ex, True)
                Finally
                    ' Commits once, after all columns and rows are processed.
                    If begintransaction Then clUndo.CommitTransaction(Nothing)

                End Try
                MustReturnNextFocustoCellContent = True
            End If
        End If

        ' Reached when no special reset took over the delete. The clear runs only on an editable,
        ' unlocked sheet.
        If Not MustReturnNextFocustoCellContent Then
            If IsEditableSheet(wbView.ActiveWorksheet) AndAlso Not IsLocked() Then
                Select Case ws.Cells("IV2").Text
                    Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"
                        Dim endRow As Integer = QDAPI.Estimate.GetLastRow(ws)
                        For Each c As SpreadsheetGear.IRange In wbView.RangeSelection.Cells
                            Dim ir As Integer = c.Row
                            Dim ic As Integer = c.Column
                            ' Rows 10 and above are header rows and are not checked.
                            If ir <= 10 Then

                            Else
                                If estimate.GetColumnKind(ws, ic) = QDAPI.Estimate.SortOfColumn.ManFloatFromCalc Then
                                    'Cela concerne les colonnes calculées
                                    Dim Str = ws.Cells(endRow + 3, ic).Text
                                    If Str <> "NoFormula" Then
                                        MsgBox(My.Resources.DeleteFieldsHavingFormula, MsgBoxStyle.Exclamation, My.Resources.General_Warning, 0)
                                        Exit Sub
                                    End If
                                End If
                            End If

                        Next
                End Select
                If ClearAll Then
                    clGuiConnector.ClearAll()
                Else
                    clGuiConnector.ClearCellContents()
                End If

                ' Runs after the clear so the editing state matches the active worksheet again.
                SetCurrentlyEditingIfUserSheet(Nothing)
            End If

        End If
    End Sub
    Private Sub wbView_MouseMove(sender As Object, e As System.EventArgs)
        ' Only the instance currently held by frmEstimate reacts to mouse movement. Any other
        ' instance returns at once.
        If Me Is frmEstimate.clOverhead Then
        Else
            Exit Sub
        End If
        ' Static, so it keeps the last hovered cell address between calls. The body runs only when
        ' the cursor enters a different cell.
        Static ce As String = ""
        Dim pt As System.Drawing.Point = wbView.PointToClient(System.Windows.Forms.Cursor.Position)
        Dim iRng As SpreadsheetGear.IRange = wbView.LocationToRange(pt)
        If iRng IsNot Nothing Then
            If iRng.ToString <> ce Then
                ce = iRng.ToString

                If iRng.Worksheet.Cells("IV2").Text = "PLANNER" Then
                    ' Over a single commented cell on a PLANNER sheet, the timer is armed for 300
                    ' ms and the cell is kept for it. The method returns without closing
                    ' tinyCurve.
                    If iRng.CellCount = 1 Then
                        If iRng.Comment IsNot Nothing Then
                            HoverTimer.Interval = 300
                            HoverTimer.Enabled = True
                            RepartitionCell = iRng
                            Exit Sub
                        End If
                    End If
                End If
                ' Moving to any other cell, or off the grid entirely (below), stops the timer and
                ' closes an open tinyCurve.
                If tinyCurve IsNot Nothing Then
                    HoverTimer.Enabled = False
                    tinyCurve.Close()
                    tinyCurve = Nothing
                End If
            End If
        Else
            If tinyCurve IsNot Nothing Then
                HoverTimer.Enabled = False
                tinyCurve.Close()
                tinyCurve = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets Q3 on the summary sheet to 1 and hides zero-based rows 19 to 21. The sheet is
    ''' unprotected for these writes and protected again afterwards.
    ''' </summary>
    Public Sub RemoveTargetSettings(ByRef SummarySheet As SpreadsheetGear.IWorksheet)
        SummarySheet.Unprotect("")
        SummarySheet.Cells("Q3").Value = 1
        SummarySheet.Range(19, 1, 21, 1).Rows.EntireRow.Hidden = True
        SummarySheet.Protect("")
    End Sub
    Sub RemoveTargetRow()
        ' Passes True to the estimate's own reset of the target row. This form does no other work
        ' here.
        estimate.ResetTargetRow(True)
    End Sub


End Class
End Namespace
