' Validates and normalises a cell entry when an edit ends on an overhead worksheet, choosing its
' checks from the sheet-kind text stored in cell IV2. EndEdit may rewrite Entry, and it sets
' Cancel to reject the edit. On factor and quantity columns it records its own undo step or
' applies a coefficient to a whole block of rows. Only when nothing cancelled the edit and no
' branch took over undo recording does it pass the cell to clGuiConnector.EndEdit, and it may then
' copy the committed formula to other rows. It sets or reads shared members such as
' SkipConsistencyCheck, SheetEdited, PassedPaintingData, Editing_Timer and
' MustCheckOutlineAndFormulas.
Imports QDAPI
Imports QDAPI.Estimate
Imports QDAPI.Formulas
Imports QDAPI.GlobalVariables
Imports QDAPI.UDF
Imports SpreadsheetGear

Namespace Quick_Devis.NET
Partial Public Class clOverhead



    ''' <summary>
    ''' Row and Column are SpreadsheetGear zero-based indexes, so Row 10 is the sheet's eleventh
    ''' row. Entry is rewritten in place, and Cancel set to True rejects the edit. ShowMessages only
    ''' controls the confirmation prompts of the coefficient branches; validation warnings are shown
    ''' either way. HasValidationProblem is passed through to clGuiConnector.EndEdit.
    ''' </summary>
    Private Sub EndEdit(Sheet As IWorksheet, Row As Integer, Column As Integer, ByRef Entry As String, ByRef Cancel As Boolean, ByVal ShowMessages As Boolean, ByRef HasValidationProblem As Boolean)
        ' Branches that record their own undo entry, or that apply a coefficient to several rows,
        ' clear this flag. That skips the generic commit through clGuiConnector.EndEdit at the end
        ' of the method.
        Dim AllowToAddTransformToUndoRedo = True

        ' These run before any validation, so even an edit that is later cancelled leaves
        ' SheetEdited set and the header marked as manually edited.
        SkipConsistencyCheck = False
        SheetEdited = True
        MarkHeaderIsManualEdited(Sheet, Row, Column)

        ' On the planner sheet, row index 10 takes a payment-mode keyword and row index 11 takes a
        ' day count. Other rows pass through unchanged.
        If Sheet.Cells("IV2").Text = "PLANNER" Then
            If Row = 10 Then

                ' An empty entry is accepted as is, so the cell can be cleared. Matching ignores
                ' case and surrounding spaces, and "x" is shorthand for Cash. For example, " LIST
                ' " becomes "List", while any other word blanks the entry and cancels the edit.
                If Entry <> "" Then
                    Select Case Entry.ToLower.Trim
                        Case "cash", "x"
                            Entry = "Cash"
                        Case "list"
                            Entry = "List"
                        Case "breakdown"
                            Entry = "Breakdown"
                        Case Else
                            Entry = ""
                            MsgBox(String.Format(My.Resources.OnlyCashListBreakdown, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                            Cancel = True
                    End Select
                End If
            ElseIf Row = 11 Then
                ' Accepts a whole number of days from 0 to 365, optionally followed by "EOM" in
                ' any case. The text before EOM is checked and everything after it is dropped, so
                ' "30 eom" becomes "30 EoM". An empty entry fails IsNumeric, so this cell cannot
                ' be cleared. CInt rounds fractional input, so "12.6" is stored as "13".
                Dim Val1 As String
                Dim Val2 As String
                Val1 = Trim(Entry)
                Val2 = Val1
                Dim MoreRange As Boolean = False
                If InStr(UCase(Val1), "EOM") > 0 Then
                    MoreRange = True
                    Val2 = Trim(Left(Val1, InStr(UCase(Val1), "EOM") - 1))
                End If
                If Not IsNumeric(Val2) Then
                    MsgBox(My.Resources.OnlyNumericValuesAllowed, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Cancel = True
                Else
                    If CInt(Val2) < 0 OrElse CInt(Val2) > 365 Then
                        MsgBox(My.Resources.OnlyNumericValuesAllowed, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Cancel = True
                    Else
                        If MoreRange Then
                            Entry = CInt(Val2).ToString & " EoM"
                        Else
                            Entry = CInt(Val2).ToString
                        End If
                    End If
                End If
            End If
        ElseIf Sheet.Cells("IV2").Text = "CASHDATA" And Column = 18 Then
            If Sheet.Cells(Row, 8).Text = "FORMULA" Then
                ' Possible impact on the Payments Data sheets
                estimate.MustReFreshCashDataSheets = True
                AdaptRibbon()
            End If
        End If

        ' Handles the material, workforce and the two timeframe sheet kinds, for rows below index
        ' 9 only. The quantity and factor handling after the inner checks applies to all four
        ' kinds.
        If Row > 9 And (Sheet.Range("IV2").Text = "MATERIAL" OrElse Sheet.Range("IV2").Text = "WORKFORCE" OrElse Sheet.Range("IV2").Text = "TIMEFRAMEM" OrElse Sheet.Range("IV2").Text = "TIMEFRAMEW") Then
            ' Special checks for fields with "WORKFORCE" or "TIMEFRAMEW"
            If Sheet.Range("IV2").Text = "WORKFORCE" OrElse Sheet.Range("IV2").Text = "TIMEFRAMEW" Then
                ' Typing in column 0 of a workforce or TIMEFRAMEW row fills that row's empty cells
                ' with defaults. Column 4 gets the currency from the currency tab's F3, but only
                ' on TIMEFRAMEW. Column 5 gets the first mixed-timeframe row type on TIMEFRAMEW,
                ' or that currency on WORKFORCE. Column 5 is filled before the description and
                ' quantity checks because they read it.
                If Column = 0 Then
                    If Not Sheet.Range("IV2").Text = "WORKFORCE" Then
                        ' Default Currency
                        If Sheet.Cells(Row, 4).Text = "" Then
                            Sheet.Cells(Row, 4).Value = wbView.ActiveWorkbook.Worksheets(TabNameCurrency).Cells("$F$3").Value
                        End If
                    End If
                    ' Default Currency
                    If Sheet.Cells(Row, 5).Text = "" Then
                        If Not Sheet.Range("IV2").Text = "WORKFORCE" Then
                            Sheet.Cells(Row, 5).Value = RowTypesForMixedTimeFrames(0)
                        Else
                            Sheet.Cells(Row, 5).Value = wbView.ActiveWorkbook.Worksheets(TabNameCurrency).Cells("$F$3").Value
                        End If
                    End If
                    ' DESCRIPTION
                    If Sheet.Cells(Row, 2).Text = "" Then
                        ' On WORKFORCE the default unit comes from I3. On TIMEFRAMEW it comes from
                        ' H3, and only when column 5 holds the first row type, so a row typed
                        ' differently keeps an empty column 2.
                        If Sheet.Cells("IV2").Text = "WORKFORCE" Then
                            Sheet.Cells(Row, 2).Value = Sheet.Cells("$I$3").Value
                        ElseIf Sheet.Cells(Row, 5).Text = RowTypesForMixedTimeFrames(0) Then
                            Sheet.Cells(Row, 2).Value = Sheet.Cells("$H$3").Value
                        End If
                    End If
                    ' QTY
                    If Sheet.Cells(Row, 3).Text = "" Then
                        If Sheet.Cells("IV2").Text = "WORKFORCE" Then
                            Sheet.Cells(Row, 3).Value = 1
                        ElseIf Sheet.Cells(Row, 5).Text = RowTypesForMixedTimeFrames(0) Then
                            Sheet.Cells(Row, 3).Value = 1
                        End If
                    End If
                End If
                ' AdaptTimePerUnit may rewrite Entry or set Cancel. When it accepts, the time-unit
                ' change is recorded by clUndo.TimeUnit, and the generic undo path is turned off
                ' so the change is not recorded twice.
                If Column = 2 Then
                    '*** check de Time
                    AdaptTimePerUnit(Sheet.Cells(Row, Column), Sheet.Cells(Row, Column).Text, Entry, Cancel)

                    ' Leaving here also skips the factor, quantity and generic commit handling
                    ' further down.
                    If Cancel Then
                        Exit Sub

                    Else
                        ' Undo / Redo
                        clUndo.TimeUnit(Sheet.Cells(Row, Column), Entry)

                        AllowToAddTransformToUndoRedo = False
                    End If
                End If

                If Column = 3 Then
                    '*** Controle des QTE pour conversion...
                    Dim UN1_Unite As String = ""

                    If Sheet.Cells("IV2").Text = "WORKFORCE" Then
                        UN1_Unite = Sheet.Cells("$I$3").Text
                    Else
                        UN1_Unite = Sheet.Cells("$H$3").Text
                    End If

                    Dim UN2_Unite As String = Sheet.Cells(Row, 2).Text

                    If WorkforceUnits.Contains(UN1_Unite) And WorkforceUnits.Contains(UN2_Unite) Then
                        Dim TimeUnit1ID = Array.IndexOf(WorkforceUnits, UN2_Unite)
                        Dim TimeUnit2ID = Array.IndexOf(WorkforceUnits, UN1_Unite)

                        If WorkforceUnitInHour(TimeUnit1ID) > 1.0 And WorkforceUnitInHour(TimeUnit2ID) > 1.0 Then
                        End If

                    End If
                End If


                ' Columns 8 and 10 on TIMEFRAMEW are flags: any non-empty entry is stored as "x",
                ' and an empty entry clears the flag.
                If Sheet.Range("IV2").Text = "TIMEFRAMEW" And (Column = 8 Or Column = 10) Then
                    If Entry <> "" Then
                        Entry = "x"
                    End If
                ElseIf Sheet.Range("IV2").Text = "TIMEFRAMEW" And Column = 5 Then
                    ' Column 5 on TIMEFRAMEW is never rejected. An entry that does not exactly
                    ' match a known row type is replaced by the first row type.
                    If Not RowTypesForMixedTimeFrames.Contains(Entry) Then
                        Entry = RowTypesForMixedTimeFrames(0)
                    End If
                ElseIf Sheet.Range("IV2").Text = "TIMEFRAMEW" And Column = 9 Then
                    ' FK specific data type
                    Dim Val1 As String
                    Dim Val2 As String
                    ' Same day-count rule as planner row 11: 0 to 365, with an optional EOM suffix
                    ' normalised to " EoM". A non-numeric or out-of-range value cancels the edit.
                    Val1 = Trim(Entry)
                    Val2 = Val1
                    Dim MoreRange As Boolean = False
                    If InStr(UCase(Val1), "EOM") > 0 Then
                        MoreRange = True
                        Val2 = Trim(Left(Val1, InStr(UCase(Val1), "EOM") - 1))
                    End If

                    If Not IsNumeric(Val2) Then
                        MsgBox(My.Resources.OnlyNumericValuesAllowed, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                        Cancel = True

                    Else
                        If CInt(Val2) < 0 OrElse CInt(Val2) > 365 Then
                            MsgBox(My.Resources.OnlyNumericValuesAllowed, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                            Cancel = True
                        Else
                            If MoreRange Then
                                Entry = CInt(Val2).ToString & " EoM"
                            Else
                                Entry = CInt(Val2).ToString
                            End If
                        End If
                    End If
                End If
            ElseIf Sheet.Range("IV2").Text = "TIMEFRAMEM" And (Column = 3 Or Column = 4) Then
                If Entry <> "" Then
                    Entry = "x"
                End If
            End If

            ' Data rows run from index 11 to 10 + LastRow. For example, with 5 rows the range is
            ' 11 through 15, and only edits inside that range trigger factor or quantity handling
            ' below.
            Dim LastRow As Integer = estimate.GetNbOfRows(Sheet)
            Dim QuantityColumn = 0
            Dim FactorColumn1 = 0
            Dim FactorColumn2 = 0

            ' GetFactorColumns fills the three ByRef indexes, and 0 means the column is absent.
            ' Factor handling needs both factor columns to be present, and the quantity branch is
            ' tried only when the edit is not in a factor column.
            GetFactorColumns(Sheet, QuantityColumn, FactorColumn1, FactorColumn2)

            If FactorColumn1 > 0 And FactorColumn2 > 0 And (Column = FactorColumn1 Or Column = FactorColumn2) Then
                ' Managing factors
                If wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("O3").Value = 2 Then
                    If Row >= 11 And Row <= 10 + LastRow Then
                        ' Undo / Redo
                        clUndo.ExcelEditFactor(Sheet.Cells(Row, Column), Entry)

                        AllowToAddTransformToUndoRedo = False

                        ' Repainting is deferred to Editing_Timer. If the edit is on another sheet
                        ' than the current selection, only this row is repainted. Otherwise the
                        ' whole selected row span is repainted, and the timer starts only when the
                        ' last selected row is edited. For example, with rows 12 to 14 selected
                        ' (Row 12, RowCount 3), EndRow is 14, so edits to rows 12 and 13 do not
                        ' start it.
                        If Not Sheet Is wbView.RangeSelection.Worksheet Then
                            PassedPaintingData.MySheet = Sheet
                            PassedPaintingData.StartRow = Row
                            PassedPaintingData.EndRow = Row
                            Editing_Timer.Enabled = True
                        Else
                            PassedPaintingData.MySheet = Sheet
                            PassedPaintingData.StartRow = wbView.RangeSelection.Row
                            PassedPaintingData.EndRow = wbView.RangeSelection.Row + wbView.RangeSelection.RowCount - 1

                            If Row = PassedPaintingData.EndRow Then
                                Editing_Timer.Enabled = True
                            End If
                        End If
                    End If
                End If

            ElseIf QuantityColumn > 0 And Column = QuantityColumn Then
                ' In the quantity column, the value typed on a row is not stored there. It is read
                ' as a coefficient and applied to that row and the rows nested under it.
                If Row >= 11 And Row <= 10 + LastRow Then
                    Dim ManageRes = 0

                    If Sheet.Range("IV2").MergeArea.Text = "MATERIAL" Then
                        AllowToAddTransformToUndoRedo = False
                        Dim ManageVal As Double = 0.0
                        Dim FailedDuringConversion As Boolean = False
                        Try
                            ' A trailing % means the number is taken as a percent as typed.
                            ' Without it, the number is scaled by 100 when the display shows
                            ' percentages. In percent mode "0.1" and "10%" both give 10. In
                            ' coefficient mode "1.2" gives 1.2, but "120%" gives 120 and then
                            ' fails the 0.05 to 5 range.
                            If Entry.EndsWith("%") Then
                                ManageVal = CType(Entry.Replace("%", ""), Double)
                            Else
                                ManageVal = CType(Entry, Double) * If(estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.MaterialIsInPercent), 100, 1)
                            End If
                        Catch
                            FailedDuringConversion = True
                        End Try

                        ' Percent mode accepts -400 to 95 and coefficient mode accepts 0.05 to 5.
                        ' A value that could not be parsed gets the same range message and cancels
                        ' the edit.
                        If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.MaterialIsInPercent) Then
                            If FailedDuringConversion Or ManageVal < -400.0 Or ManageVal > 95.0 Then
                                MsgBox(My.Resources.Overhead_Msg_ValueMustRangePct, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                Cancel = True
                                Exit Sub
                            End If
                        Else
                            If FailedDuringConversion Or ManageVal < 0.05 Or ManageVal > 5.0 Then
                                MsgBox(My.Resources.Overhead_Msg_ValueMustRangeCoeff, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                Cancel = True
                                Exit Sub
                            End If
                        End If

                        ' 1 matches MsgBoxResult.Ok, so when ShowMessages is False the change goes
                        ' ahead without a prompt.
                        ManageRes = 1

                        If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.MaterialIsInPercent) Then
                            If ShowMessages Then
                                ManageRes = MsgBox(String.Format(My.Resources.Overhead_Msg_AreYouSureToSetPercent, Format(ManageVal, "0.00\%"), Sheet.Range(Row, 0).Text), MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Resources.Overhead_Msg_SetFactorsOnAllRwos, MsgBoxResult.Ok)
                            End If
                            ' A percent becomes a multiplier as 1 - p/100. For example, 10 gives
                            ' 0.9, 95 gives 0.05 and -400 gives 5, so both entry modes end up in
                            ' the same 0.05 to 5 range.
                            ManageVal = 1.0 - ManageVal / 100.0
                        Else
                            If ShowMessages Then
                                ManageRes = MsgBox(String.Format(My.Resources.Overhead_Msg_AreYouSureToSetFactor, Format(ManageVal, "0.00"), Sheet.Range(Row, 0).Text), MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Resources.Overhead_Msg_SetFactorsOnAllRwos, MsgBoxResult.Ok)
                            End If
                        End If

                        If ManageRes <> 1 Then
                            Cancel = True
                            Exit Sub
                        Else
                            ' Entry is set back to the cell's existing formula, so the quantity
                            ' cell keeps its content while the coefficient goes to the rows.
                            Entry = Sheet.Cells(Row, Column).Formula
                            ' The loop starts at the edited row and continues while the following
                            ' rows have a deeper outline level, stopping at the next row at the
                            ' same or a shallower level, or past 10 + LastRow. For example, with
                            ' level 1 at row 11, level 2 at rows 12 and 13, and level 1 at row 14,
                            ' rows 11 to 13 are processed. Row is used as the loop cursor, and
                            ' nothing after this branch reads it.
                            Dim TransformOutlineLevel = Sheet.Cells(Row, 0).EntireRow.OutlineLevel
                            While Row <= 10 + LastRow
                                ' Rows whose column 6 holds a formula keep it. On every other row,
                                ' column 6 gets column 4 times the multiplier, with one undo entry
                                ' per row and the sheet unprotected only for the write.
                                If Not Sheet.Cells(Row, 6).HasFormula Then

                                    ' Undo / Redo
                                    clUndo.AdaptNegotiation(Sheet.Range("IV4").Text, "MaterialKindID", Sheet.Cells(Row, 0).Text, ManageVal)
                                    Dim QtyMaterial As Double = CDbl(Sheet.Cells(Row, 4).Value) * ManageVal

                                    Sheet.Unprotect("")
                                    Sheet.Cells(Row, 6).Value = QtyMaterial
                                    Sheet.Protect("")
                                End If
                                Row += 1
                                If Sheet.Cells(Row, 0).EntireRow.OutlineLevel <= TransformOutlineLevel Then
                                    Exit While
                                End If
                            End While
                        End If

                    ElseIf Sheet.Range("IV2").MergeArea.Text = "WORKFORCE" Then
                        AllowToAddTransformToUndoRedo = False

                        Dim ManageVal As Double = 0.0
                        Dim FailedDuringConversion As Boolean = False

                        Try
                            If Entry.EndsWith("%") Then
                                ManageVal = CType(Entry.Replace("%", ""), Double)
                            Else
                                ManageVal = CType(Entry, Double) * If(estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.ValueOfTimeIsPercent), 100, 1)
                            End If
                        Catch ex As Exception
                            FailedDuringConversion = True
                        End Try

                        If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.ValueOfTimeIsPercent) Then
                            If FailedDuringConversion Or ManageVal < -400.0 Or ManageVal > 95.0 Then
                                MsgBox(My.Resources.Overhead_Msg_ValueMustRangePct, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                Cancel = True
                                Exit Sub
                            End If
                        Else
                            If FailedDuringConversion Or ManageVal < 0.05 Or ManageVal > 5.0 Then
                                MsgBox(My.Resources.Overhead_Msg_ValueMustRangeCoeff, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                Cancel = True
                                Exit Sub
                            End If
                        End If

                        ManageRes = 1
                        If estimate.DisplayOptions.GetFlag(clDisplayOptions.FL.ValueOfTimeIsPercent) Then
                            If ShowMessages Then
                                ManageRes = MsgBox(String.Format(My.Resources.Overhead_Msg_AreYouSureToSetPercent, Format(ManageVal, "0.00\%"), Sheet.Range(Row, 0).Text), MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Resources.Overhead_Msg_SetFactorsOnAllRwos, MsgBoxResult.Ok)
                            End If
                            ManageVal = 1.0 - ManageVal / 100.0
                        Else
                            If ShowMessages Then
                                ManageRes = MsgBox(String.Format(My.Resources.Overhead_Msg_AreYouSureToSetFactor, Format(ManageVal, "0.00"), Sheet.Range(Row, 0).Text), MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Resources.Overhead_Msg_SetFactorsOnAllRwos, MsgBoxResult.Ok)
                            End If
                        End If

                        If ManageRes <> 1 Then
                            Cancel = True
                            Exit Sub
                        Else
                            Entry = Sheet.Cells(Row, Column).Formula
                            Dim TransformOutlineLevel = Sheet.Cells(Row, 0).EntireRow.OutlineLevel

                            While Row <= 10 + LastRow
                                If Not Sheet.Cells(Row, 11).HasFormula Then

                                    ' Undo / Redo
                                    clUndo.AdaptEfficiency(Sheet.Range("IV4").Text, "TimeKindID", Sheet.Cells(Row, 0).Text, ManageVal)

                                    Dim QtyWF As Double = CDbl(Sheet.Cells(Row, 8).Value)

                                    Sheet.Unprotect("")
                                    Sheet.Cells(Row, 11).Value = QtyWF * ManageVal
                                    Sheet.Protect("")
                                End If

                                Row += 1
                                If Sheet.Cells(Row, 0).EntireRow.OutlineLevel <= TransformOutlineLevel Then
                                    Exit While
                                End If
                            End While
                        End If
                    End If
                End If
            End If
        ElseIf Row > 9 And (Sheet.Range("IV2").Text = "MANUFACTURERS" OrElse Sheet.Range("IV2").Text = "FAMILIES" OrElse Sheet.Range("IV2").Text = "SUPPLIERS" OrElse Sheet.Range("IV2").Text = "USER DEFINED FIELDS") Then
            Dim ColumnTitle = Sheet.Cells(7, Column).Text
            If VarCols.ContainsKey(ColumnTitle) Then
                Dim ColumnDefinition As ColumnDefiner = VarCols.Item(ColumnTitle)
                Dim LastRow As Integer = estimate.GetNbOfRows(Sheet)
                ' The Pct variants take the entry as a percent and convert it to a multiplier. The
                ' plain variants take it as a direct coefficient in the 0.05 to 5 range.
                Select Case ColumnDefinition.HardColumnName
                    Case "CoefficientMT", "CoefficientMTPct"
                        If Row >= 11 And Row <= 10 + LastRow Then

                            ' Process factor
                            Dim ManageRes = 0
                            AllowToAddTransformToUndoRedo = False

                            Dim ManageVal As Double = 0.0
                            Dim FailedDuringConversion As Boolean = False

                            Try
                                If Entry.EndsWith("%") Then
                                    ManageVal = CType(Entry.Replace("%", ""), Double)
                                Else
                                    ManageVal = CType(Entry, Double) * If(ColumnDefinition.HardColumnName = "CoefficientMTPct", 100, 1)
                                End If
                            Catch ex As Exception
                                FailedDuringConversion = True
                            End Try
                            If ColumnDefinition.HardColumnName = "CoefficientMTPct" Then
                                If FailedDuringConversion Or ManageVal < -400.0 Or ManageVal > 95.0 Then
                                    MsgBox(My.Resources.Overhead_Msg_ValueMustRangePct, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                    Cancel = True
                                    Exit Sub
                                End If
                            Else
                                If FailedDuringConversion Or ManageVal < 0.05 Or ManageVal > 5.0 Then
                                    MsgBox(My.Resources.Overhead_Msg_ValueMustRangeCoeff, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                    Cancel = True
                                    Exit Sub
                                End If
                            End If

                            ManageRes = 1
                            ' The "not mentioned" label is replaced by an empty string, so the
                            ' prompt, the undo entry and AdaptFieldsAccordingToFactor all receive
                            ' an empty field label for that row.
                            Dim FieldLabelForFormula As String = Sheet.Range(Row, 0).Text
                            If FieldLabelForFormula = My.Resources.OVHXLS_not_mentioned Then FieldLabelForFormula = ""
                            If ColumnDefinition.HardColumnName = "CoefficientMTPct" Then
                                If ShowMessages Then
                                    ManageRes = MsgBox(String.Format(My.Resources.Overhead_Msg_AreYouSureToSetPercent, Format(ManageVal, "0.00\%"), FieldLabelForFormula), MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Resources.Overhead_Msg_SetFactorsOnAllRwos, MsgBoxResult.Ok)
                                End If
                                ManageVal = 1.0 - ManageVal / 100.0
                            Else
                                If ShowMessages Then
                                    ManageRes = MsgBox(String.Format(My.Resources.Overhead_Msg_AreYouSureToSetFactor, Format(ManageVal, "0.00"), FieldLabelForFormula), MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Resources.Overhead_Msg_SetFactorsOnAllRwos, MsgBoxResult.Ok)
                                End If
                            End If

                            If ManageRes <> 1 Then
                                Cancel = True
                                Exit Sub
                            Else
                                Entry = Sheet.Cells(Row, Column).Formula
                                ' Undo / Redo
                                clUndo.AdaptNegotiation(ColumnDefinition.SetOfFields, GetByColumnID(Sheet), FieldLabelForFormula, ManageVal)
                                AdaptFieldsAccordingToFactor(Sheet, Row, ColumnDefinition, ManageVal)
                            End If
                        End If

                    ' Same flow as the material coefficient above, but undo is recorded through
                    ' AdaptEfficiency and the percent switch is the CoefficientWFPct column name.
                    Case "CoefficientWF", "CoefficientWFPct"
                        If Row >= 11 And Row <= 10 + LastRow Then
                            ' Process factor
                            Dim ManageRes = 0
                            AllowToAddTransformToUndoRedo = False
                            Dim ManageVal As Double = 0.0
                            Dim FailedDuringConversion As Boolean = False
                            Try
                                If Entry.EndsWith("%") Then
                                    ManageVal = CType(Entry.Replace("%", ""), Double)
                                Else
                                    ManageVal = CType(Entry, Double) * If(ColumnDefinition.HardColumnName = "CoefficientWFPct", 100, 1)
                                End If
                            Catch ex As Exception
                                FailedDuringConversion = True
                            End Try
                            If ColumnDefinition.HardColumnName = "CoefficientWFPct" Then
                                If FailedDuringConversion Or ManageVal < -400.0 Or ManageVal > 95.0 Then
                                    MsgBox(My.Resources.Overhead_Msg_ValueMustRangePct, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                    Cancel = True
                                    Exit Sub
                                End If
                            Else
                                If FailedDuringConversion Or ManageVal < 0.05 Or ManageVal > 5.0 Then
                                    MsgBox(My.Resources.Overhead_Msg_ValueMustRangeCoeff, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                    Cancel = True
                                    Exit Sub
                                End If
                            End If

                            ManageRes = 1
                            Dim FieldLabelForFormula As String = Sheet.Range(Row, 0).Text
                            If FieldLabelForFormula = My.Resources.OVHXLS_not_mentioned Then FieldLabelForFormula = ""
                            If ColumnDefinition.HardColumnName = "CoefficientWFPct" Then
                                If ShowMessages Then ManageRes = MsgBox(String.Format(My.Resources.Overhead_Msg_AreYouSureToSetPercent, Format(ManageVal, "0.00\%"), FieldLabelForFormula), MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Resources.Overhead_Msg_SetFactorsOnAllRwos, MsgBoxResult.Ok)
                                ManageVal = 1.0 - ManageVal / 100.0
                            Else
                                If ShowMessages Then ManageRes = MsgBox(String.Format(My.Resources.Overhead_Msg_AreYouSureToSetFactor, Format(ManageVal, "0.00"), FieldLabelForFormula), MsgBoxStyle.OkCancel + MsgBoxStyle.Question, My.Resources.Overhead_Msg_SetFactorsOnAllRwos, MsgBoxResult.Ok)
                            End If

                            If ManageRes <> 1 Then
                                Cancel = True
                                Exit Sub
                            Else
                                Entry = Sheet.Cells(Row, Column).Formula
                                ' Undo / Redo
                                clUndo.AdaptEfficiency(ColumnDefinition.SetOfFields, GetByColumnID(Sheet), FieldLabelForFormula, ManageVal)
                                AdaptFieldsAccordingToFactor(Sheet, Row, ColumnDefinition, ManageVal)
                            End If
                        End If

                End Select

            End If
        End If

        ' The generic commit runs only if nothing has cancelled the edit and no branch above has
        ' already recorded it.
        If Not Cancel Then
            If AllowToAddTransformToUndoRedo Then
                Try
                    Select Case Sheet.Cells("IV2").Text
                        Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"
                            ' Mark any numeric value in column 0 as text
                            If Column = 0 And IsNumeric(Entry) Then
                                Entry = "'" & Entry
                            End If
                    End Select

                    Select Case Sheet.Cells("IV2").Text
                        Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"
                            If Row > 10 Then
                                ' For factor columns in data rows, the text three rows below the
                                ' last row controls formulas. Unless that text is "NoFormula",
                                ' only an entry starting with "=" is accepted.
                                If estimate.GetColumnKind(Sheet, Column) = Estimate.SortOfColumn.Factor Then
                                    Dim LastRow = Estimate.GetLastRow(Sheet)
                                    Dim CopyPermited = Sheet.Cells(LastRow + 3, Column).Text
                                    If CopyPermited <> "NoFormula" AndAlso Not Entry.StartsWith("=") Then
                                        MsgBox(My.Resources.OnlyFormulaAllowed, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                                        Cancel = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                    End Select

                    ' A False return from clGuiConnector.EndEdit rejects the edit.
                    If clGuiConnector.EndEdit(Sheet.Cells(Row, Column), Entry, HasValidationProblem) Then
                        ' Wrong GlobalVar name leads to a Wrong formula being input
                        If Sheet.Cells(Row, Column).ValueType = SpreadsheetGear.ValueType.Error AndAlso Sheet.Cells(Row, Column).Value = ValueError.Name Then
                            Dim TempFormula = Sheet.Cells(Row, Column).Formula.ToUpper
                            If TempFormula.Contains("GLV_") OrElse TempFormula.Contains("SYS_") OrElse TempFormula.Contains("PMP_") OrElse TempFormula.Contains("MGT_") Then
                                MsgBox(My.Resources.BoQ_Msg_GlobalVariableInFormula, MsgBoxStyle.Information, My.Resources.General_Information)
                            End If
                        End If
                        Select Case Sheet.Cells("IV2").Text
                            ' On WBS sheets, a formula can be copied from the active cell to rows
                            ' 12 through LastRow - 2 if the user agrees. This happens only when
                            ' LoopSize exceeds 12. For example, with LastRow 20 the formula is
                            ' pasted into rows 12 to 18.
                            Case "WBS"
                                If Entry.StartsWith("=") Then
                                    Dim AskUser = MsgBox(My.Resources.BoQ_Msg_ShouldTheFormula, MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.General_Question, MsgBoxResult.No)
                                    If AskUser = MsgBoxResult.Yes Then
                                        Dim LastRow = Estimate.GetLastRow(Sheet)
                                        Dim LoopSize = LastRow - 2
                                        If LoopSize > 12 Then
                                            clGuiConnector.commandLauncher.ExcelCopy(wbView.ActiveCell)
                                            clGuiConnector.commandLauncher.ExcelPasteSpecial(Sheet.Cells(12, Column, LoopSize, Column), PasteType.Formulas, PasteOperation.None, False, False)
                                        End If
                                    End If
                                End If
                            ' The factor formula is pasted into three blocks spaced LastBoqRow + 3
                            ' rows apart. With 5 data rows the blocks are 11 to 16, 19 to 24 and
                            ' 27 to 32. With "FormulaInTotal", each block extends one row further:
                            ' 11 to 17, 19 to 25 and 27 to 33.
                            Case "MATERIAL", "WORKFORCE", "TIMEFRAMEM", "TIMEFRAMEW", "LIST BOX"
                                If Row > 10 Then
                                    If estimate.GetColumnKind(Sheet, Column) = Estimate.SortOfColumn.Factor Then
                                        Dim LastRow = Estimate.GetLastRow(Sheet)
                                        Dim CopyPermited = Sheet.Cells(LastRow + 3, Column).Text
                                        If CopyPermited <> "NoFormula" Then
                                            Dim LastBoqRow = estimate.GetNbOfRows(Sheet)
                                            clGuiConnector.commandLauncher.ExcelCopy(wbView.ActiveCell)
                                            ' Finally re-protects the sheet even if a paste
                                            ' throws.
                                            Sheet.Unprotect("")
                                            Try
                                                Dim FromRow = 11
                                                Dim ToRow = FromRow + LastBoqRow
                                                If CopyPermited = "FormulaInTotal" Then
                                                    ToRow += 1
                                                End If
                                                clGuiConnector.commandLauncher.ExcelPasteSpecial(Sheet.Cells(FromRow, Column, ToRow, Column), PasteType.Formulas, PasteOperation.None, False, False)
                                                FromRow += LastBoqRow + 3
                                                ToRow += LastBoqRow + 3
                                                clGuiConnector.commandLauncher.ExcelPasteSpecial(Sheet.Cells(FromRow, Column, ToRow, Column), PasteType.Formulas, PasteOperation.None, False, False)
                                                FromRow += LastBoqRow + 3
                                                ToRow += LastBoqRow + 3
                                                clGuiConnector.commandLauncher.ExcelPasteSpecial(Sheet.Cells(FromRow, Column, ToRow, Column), PasteType.Formulas, PasteOperation.None, False, False)

                                                ' "SumInTotal" sets a flag so the outline and
                                                ' formulas are checked again later.
                                                If CopyPermited = "SumInTotal" Then
                                                    MustCheckOutlineAndFormulas = True
                                                End If
                                            Finally
                                                Sheet.Protect("")
                                            End Try
                                        End If
                                    End If
                                End If
                        End Select
                    Else
                        Cancel = True
                    End If
                Catch ex As Exception
                    MsgBox(My.Resources.BoQ_Msg_InvalidFormula, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    Cancel = True
                End Try
            End If
        End If
    End Sub

End Class
End Namespace
