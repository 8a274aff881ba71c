' Finishes cell edits in the overhead workbook and keeps its sheets consistent. EndEdit wraps the
' sheet, row and column overload of EndEdit in an undo transaction. It commits when cancel stays
' False and rolls back when cancel is set or an exception is thrown, keeping ActionBusy True
' throughout. The helpers tell sheet kinds apart by the text in cell IV2. Protected sheets are
' unprotected only around each write and protected again right after.
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports QDAPI

Namespace Quick_Devis.NET
Partial Public Class clOverhead

    ''' <summary>
    ''' Compares D19 and D36 on the summary sheet with the expected ratio formula, built with
    ''' QDAPI.Common.ListSeparator so it matches the current locale. A cell is rewritten only when
    ''' its formula differs, so an unchanged sheet is never unprotected.
    ''' </summary>
    Private Sub fixFormulaIssues()
        'fix EAC
        If wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("D19").Formula = "=IFERROR(IF(C19<>0" & QDAPI.Common.ListSeparator & "F19/C19" & QDAPI.Common.ListSeparator & "0)" & QDAPI.Common.ListSeparator & "0)" Then
        Else
            wbView.ActiveWorkbook.Worksheets(TabNameSummary).Unprotect("")
            wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("D19").Formula = "=IFERROR(IF(C19<>0" & QDAPI.Common.ListSeparator & "F19/C19" & QDAPI.Common.ListSeparator & "0)" & QDAPI.Common.ListSeparator & "0)"
            wbView.ActiveWorkbook.Worksheets(TabNameSummary).Protect("")
        End If
        'fix ETC
        If wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("D36").Formula = "=IFERROR(IF(C36<>0" & QDAPI.Common.ListSeparator & "F36/C36" & QDAPI.Common.ListSeparator & "0)" & QDAPI.Common.ListSeparator & "0)" Then
        Else
            wbView.ActiveWorkbook.Worksheets(TabNameSummary).Unprotect("")
            wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("D36").Formula = "=IFERROR(IF(C36<>0" & QDAPI.Common.ListSeparator & "F36/C36" & QDAPI.Common.ListSeparator & "0)" & QDAPI.Common.ListSeparator & "0)"
            wbView.ActiveWorkbook.Worksheets(TabNameSummary).Protect("")
        End If
    End Sub

    Friend Sub InitializeListOfSpinnerAndScrollControls()
        ListOfSpinnerAndScrollControls = MelneRia.Utility.GetListOfSpinnerAndScrollControls(wbView.ActiveWorkbook)
    End Sub

    ''' <summary>
    ''' Workforce sheets keep their unit in I3 and other sheets in H3. Only column 3 of the edited
    ''' row is written, and only when it holds no formula.
    ''' </summary>
    Friend Sub AdaptTimePerUnit(ByVal Cell As SpreadsheetGear.IRange, ByVal oldUnit As String, ByVal newUnit As String, Optional ByRef Cancel As Boolean = False)
        Dim SheetWorkforceUnit As String = ""
        If Cell.Worksheet.Cells("IV2").Text = "WORKFORCE" Then
            SheetWorkforceUnit = Cell.Worksheet.Cells("$I$3").Text
        Else
            SheetWorkforceUnit = Cell.Worksheet.Cells("$H$3").Text
        End If
        If oldUnit <> newUnit Then
            ' The stored value is the hours of the new unit divided by the hours of the sheet's
            ' unit, not of oldUnit. For example, a new unit of 8 hours on a sheet counted in
            ' 1-hour units writes 8. If newUnit is known but oldUnit or the sheet unit is not,
            ' nothing is changed.
            If WorkforceUnits.Contains(newUnit) And WorkforceUnits.Contains(oldUnit) And WorkforceUnits.Contains(SheetWorkforceUnit) Then
                Dim newUnitIndex As Integer = Array.IndexOf(WorkforceUnits, newUnit)
                Dim oldUnitIndex As Integer = Array.IndexOf(WorkforceUnits, oldUnit)
                Dim SheetWorkforceUnitIndex As Integer = Array.IndexOf(WorkforceUnits, SheetWorkforceUnit)
                Dim oldUnitValue As Double = WorkforceUnitInHour(SheetWorkforceUnitIndex)
                Dim newUnitValue As Double = WorkforceUnitInHour(newUnitIndex)
                Dim result As Double = CDbl(Cell.Worksheet.Cells(Cell.Row, 3).Value)
                result = WorkforceUnitInHour(newUnitIndex) / WorkforceUnitInHour(SheetWorkforceUnitIndex)

                If Not (Cell.Worksheet.Cells(Cell.Row, 3).HasFormula) Then Cell.Worksheet.Cells(Cell.Row, 3).Value = result
            ElseIf Not (WorkforceUnits.Contains(newUnit) OrElse newUnit.StartsWith("=")) Then
                If (Cell.Worksheet.Cells("IV2").Text = "WORKFORCE") OrElse (Cell.Worksheet.Cells(Cell.Row, 5).Value = RowTypesForMixedTimeFrames(0)) Then
                    Cancel = True
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Records manual edits to header rows 4 to 6 on non-user sheets. An "X" goes into the same
    ''' column of a marker block starting 6 rows below the last row. For example, with a last row of
    ''' 50, editing row 5 marks row 57.
    ''' </summary>
    Private Sub MarkHeaderIsManualEdited(ByVal Sheet As IWorksheet, ByVal Row As Integer, ByVal Column As Integer)
        If Not IsUserSheet(Sheet) Then
            If Row >= 4 And Row <= 6 Then
                Dim marker As Integer
                marker = QDAPI.Estimate.GetLastRow(Sheet) + 6

                Sheet.Unprotect("")

                Sheet.Cells(marker + Row - 4, Column).Value = "X"

                Sheet.Protect("")
            End If
        End If
    End Sub

    Public Sub EndEdit(ByVal Cell As SpreadsheetGear.IRange, ByRef entry As String, ByRef cancel As Boolean)
        clUndo.BeginTransaction(String.Format(My.Resources.Resources.Undo_Entry, entry), GetPositionInfo(Cell), False)

        Try
            ActionBusy = True
            Dim ValidationErrorOK As Boolean = False

            ' The last flag is True when the Validation editing option is off. ValidationErrorOK
            ' comes back True when the overload refused the entry over a validation rule.
            EndEdit(Cell.Worksheet, Cell.Row, Cell.Column, entry, cancel, Not estimate.EditingOptions.GetFlag(clEditingOptions.FL.Validation), ValidationErrorOK)

            If Not cancel Then 'no error in validation and so on

                clUndo.CommitTransaction(Nothing)
                SetCurrentlyEditingIfUserSheet(Cell.Worksheet)

            Else
                clUndo.RollBackTransaction()

                ' If the rule shows an error and AlertStyle is 0, cancel is cleared so the edit is
                ' kept. Any other style, or a rule with no error display, shows a warning instead.
                If ValidationErrorOK Then
                    If Cell.Validation.ShowError Then
                        Dim bepa = Cell.Validation.AlertStyle
                        Select Case bepa
                            Case 0
                                cancel = False
                            Case Else
                                MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.WrongAlertStyle, Cell.Validation.AlertStyle, vbNewLine), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                        End Select
                    Else
                        MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.NoAlertStyle, Cell.Validation.AlertStyle, vbNewLine), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Rolling back here keeps a failed edit from leaving a half-written change on the undo
            ' stack.
            clUndo.RollBackTransaction()
            cancel = True
            MdlCommonQDV.MyError(ex, True)
        Finally
            ActionBusy = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" for any IV2 tag not listed, including an empty cell.
    ''' </summary>
    Private Function GetByColumnID(Sheet As SpreadsheetGear.IWorksheet) As String 'return the "by xxxx" string used in ribbon, used in ColumnIsEmpty
        Select Case Sheet.Cells("IV2").Text
            Case "MANUFACTURERS"
                Return "Manufacturer"
            Case "FAMILIES"
                Return "Family"
            Case "SUPPLIERS"
                Return "Supplier"
            Case "USER DEFINED FIELDS"
                Return "UserDefinedField"
            Case Else
                Return ""
        End Select
    End Function

End Class
End Namespace
