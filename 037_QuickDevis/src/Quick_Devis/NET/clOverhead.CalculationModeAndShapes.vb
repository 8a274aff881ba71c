Imports MelneRia.OverheadUtilities
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Windows.Forms

Namespace Quick_Devis.NET
Partial Public Class clOverhead


    ' ****************************************************************************
    '  ChangeCalculationMode
    '
    '   Field "CalcMode" will store one of 4 parameters :
    '   0 = Overhead
    '   1 = Overhead per project lines
    '   2 = Target
    '   3 = Cascade
    'So when switching from one calculation mode to the other, we store old values before, and assign new ones
    ' WhatToDoWithFactors:  0 = Ask ; 1 = Restore ; 2 = Don't restore; 3 = Clear and ask to date
    ' ****************************************************************************
    '
    Public Sub ChangeCalculationMode(ByRef SummarySheet As IWorksheet, WhatToDoWithFactors As Integer, Optional ByRef ThatWasCanceled As Boolean = False)
        Dim OldCalcMode As Integer
        Dim NewCalcMode As Integer
        Dim SheetPointer As IWorksheet
        Dim NeedToReassignFactors As Boolean
        Dim MyAnswer As MsgBoxResult
        Dim TheTargetTableHasToBeCleared As Boolean
        Dim TheFactorsWillBeCleared As Boolean

        ' Just to make sure we can't enter this twice, especially with calcs set to automatic
        Dim OldBusyFlag As Boolean = Me.ActionBusy
        ' The previous flag is put back in Finally rather than cleared, so a caller that already
        ' set it still has it set on return. Exit Sub inside the Try also passes through Finally.
        Me.ActionBusy = True

        Try
            ' Only Cancel at the factors prompt sets this to True. Cancel at the target prompt and
            ' No at the forced-prices prompt both exit with it still False.
            ThatWasCanceled = False
            ' O8 holds the mode last applied and O3 the mode just picked. O8 is written only after
            ' every step succeeds, so any early exit leaves the old mode recorded.
            OldCalcMode = CInt(SummarySheet.Range("O8").Value)
            NewCalcMode = CInt(SummarySheet.Range("O3").Value)

            If NewCalcMode = OldCalcMode Then
                Exit Sub
            End If

            ' This runs before any prompt, so the undo stack is reset even if the user then
            ' cancels.
            clUndo.InitUndoStack()

            ' Starting by changing the flags in case we want to reassign factors
            NeedToReassignFactors = False
            Select Case NewCalcMode
                Case 1
                    ' Overhead per lines : We clear fundings so that all become 0%
                    SheetPointer = Nothing
                    For Each SheetPointer In wbView.ActiveWorkbook.Sheets
                        If SheetPointer.Range("IV2").MergeArea.Text = "MATERIAL" Or SheetPointer.Range("IV2").MergeArea.Text = "WORKFORCE" Then
                            SheetPointer.Unprotect("")
                            AssignFactors(SheetPointer, True, 0, 0)
                            SheetPointer.Protect("")
                        End If
                    Next
                Case 2
                    ' Target method : Need to reassign factors and amounts to D column
                    NeedToReassignFactors = True
                ' Mode 4 is treated as cascade here and at every later check for 3 or 4.
                Case 3, 4
                    ' Cascade : Need to reassign factors and amounts to D column
                    NeedToReassignFactors = True
            End Select

            If NeedToReassignFactors = True Then
                TheTargetTableHasToBeCleared = False
                ' Only mode 3 runs the manual-price and forced-line checks. Mode 4 goes straight
                ' to the factors prompt.
                If NewCalcMode = 3 Then
                    ' Before switching to cascade mode, we need to see if some BoQ lines are set with a manual selling price
                    If SummarySheet.Cells("Q3").Value = 2 Then
                        ' There is one row per Minutes RowID, and only the row count is used. Any
                        ' match triggers the question.
                        Dim MyCommand As New SQLite.SQLiteCommand("Select TaskIndex, LineNumber, CalculatedSellingPricePerUnit, Quantity, BOQInternalQuantity, m.RowID, Count(*) as Cnt from Boq b Inner Join " &
                             "Minutes m ON m.TaskIndex = b.BoQLinkedToParent WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement &
                             " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND substr(Freefield,12,1) = 'X'" &
                             " GROUP BY m.RowID", estimate.EstimateConnection)
                        Dim MyDataAdapter As New System.Data.SQLite.SQLiteDataAdapter(MyCommand)
                        Dim MyTable As New DataTable
                        MyDataAdapter.Fill(MyTable)
                        MyDataAdapter.Dispose()
                        MyCommand.Dispose()
                        If MyTable.Rows.Count > 0 Then
                            ' No keeps the targets but still switches. Cancel puts O3 back so the
                            ' dropdown matches O8.
                            Select Case MsgBox(My.Resources.Resources.RemoveTargetValue, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, My.Resources.Resources.General_Question, MsgBoxResult.Yes)
                                Case MsgBoxResult.No
                                Case MsgBoxResult.Yes
                                    TheTargetTableHasToBeCleared = True
                                Case MsgBoxResult.Cancel
                                    SummarySheet.Range("O3").Value = OldCalcMode
                                    Exit Sub
                            End Select
                        End If
                    End If
                    ' Some lines may have been manually updated only and thus "Target" mode can be retained
                    ' So, we need to change mode anyway
                    ' But in this case, we will have to offer to the user to set all forced modes to automatic
                    Dim MustForceConversionToCascade As Boolean = False
                    ' These are Object because ExecuteScalar can return Nothing or DBNull, which
                    ' are tested before CInt.
                    Dim TargetValueCount, ForcedBoqLinesCount As Object

                    ' Each count runs only when its flag is set, so a cleared flag skips the
                    ' question even if matching rows exist.
                    If estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.FLL_TargetMode) = True Then

                        Using TargetValueCommand As New SQLite.SQLiteCommand("Select Count(*) from Minutes Where " &
                                "ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                " AND TakeForcedSellingPrice = 1 AND Taskindex <> '" & "ZZZZZZZZZZZZZZZZZZZZZZZZ" & "'", estimate.EstimateConnection())
                            TargetValueCount = TargetValueCommand.ExecuteScalar
                        End Using

                        If TargetValueCount IsNot Nothing AndAlso (Not IsDBNull(TargetValueCount)) AndAlso CInt(TargetValueCount) > 0 Then
                            MustForceConversionToCascade = True
                        End If

                    End If

                    If estimate.CalculationFlags.GetFlag(QDAPI.clCalculationFlags.FL.FLL_Forced1) = True Then
                        Using ForcedBoqLinesCommand As New SQLite.SQLiteCommand("Select Count(*) from BoQ Where " &
                                "ProgressStatementItBelongs = " & estimate.ProgressStatement &
                                " AND BOQForcedMode <> 0", estimate.EstimateConnection())
                            ForcedBoqLinesCount = ForcedBoqLinesCommand.ExecuteScalar
                        End Using

                        If ForcedBoqLinesCount IsNot Nothing AndAlso (Not IsDBNull(ForcedBoqLinesCount)) AndAlso CInt(ForcedBoqLinesCount) > 0 Then
                            MustForceConversionToCascade = True
                        End If
                    End If

                    If MustForceConversionToCascade = True Then
                        Dim TodoAboutIndividualLines As MsgBoxResult = MsgBox(String.Format(My.Resources.Resources.ForceAllPricesQuestion, vbNewLine), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes)

                        If TodoAboutIndividualLines = MsgBoxResult.No Then
                            SummarySheet.Range("O3").Value = OldCalcMode
                            Exit Sub
                        End If
                    End If
                End If
                ' Then we ask the user if he wishes to retrieve previous factors, for example if he switched again to first mode
                ' If NO, we will "unassign" factors
                TheFactorsWillBeCleared = False
                ' Any value other than 0, 1 or 3, including 2, behaves as No.
                If WhatToDoWithFactors = 0 Then
                    ' DefaultButton3 makes Cancel the default button.
                    MyAnswer = MsgBox(My.Resources.Resources.Overhead_Msg_DoYouWishToRestoreFactors, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel + MsgBoxStyle.DefaultButton3, My.Resources.Resources.Overhead_Msg_RestoreFactors, MsgBoxResult.Yes)
                ElseIf WhatToDoWithFactors = 1 Then
                    MyAnswer = MsgBoxResult.Yes
                ElseIf WhatToDoWithFactors = 3 Then
                    MyAnswer = MsgBoxResult.Yes
                    TheFactorsWillBeCleared = True
                Else
                    MyAnswer = MsgBoxResult.No
                End If

                ' Target cleanup runs after the factors prompt. Cancelling that prompt therefore
                ' leaves the target table untouched, even if the user said Yes earlier.
                If MyAnswer <> MsgBoxResult.Cancel Then
                    ' Time to clear tables : Target Table, Line Target Value and Time Markers Widths
                    If TheTargetTableHasToBeCleared = True Then
                        RemoveTargetRow()
                        RemoveTargetSettings(SummarySheet)
                    End If
                End If

                ' Then we assign factors depending on answer. Once done, we can store calcflags again
                If MyAnswer = MsgBoxResult.Yes Then
                    ' This runs before any clean or restore, so it sees the sheets as they were
                    ' under the old mode.
                    StoreValuesAndFactorsOfOldMode()
                    If TheFactorsWillBeCleared = True Then
                        CleanFactorsInAllSheets()
                        If NewCalcMode = 3 Or NewCalcMode = 4 Then
                            ' For cascade modes, factor values are copied into the storage column
                            ' after cleaning and before restoring.
                            CopyPasteValuesOfFactors()
                        End If
                        RestoreFactorsToAllSheets(True)
                    Else
                        RestoreFactorsToAllSheets(False)
                    End If
                ElseIf MyAnswer = MsgBoxResult.No Then
                    StoreValuesAndFactorsOfOldMode()
                    CleanFactorsInAllSheets()
                    If NewCalcMode = 3 Or NewCalcMode = 4 Then
                        CopyPasteValuesOfFactors()
                    End If
                Else
                    ThatWasCanceled = True
                    SummarySheet.Range("O3").Value = OldCalcMode
                    Exit Sub
                End If
            Else
                ' No need to reassign factors, so we just store current values
                StoreValuesAndFactorsOfOldMode()
            End If

            ' The sheet is protected again only after O8 has been written.
            wbView.ActiveWorkbook.Worksheets(TabNameSummary).Unprotect("")

            ' Time to react in the Overhead tab :
            If NewCalcMode = 2 Then
                ' Rows 29 and 34 are not unhidden here, so they keep whatever state they had.
                wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range(22, 1, 28, 1).Rows.EntireRow.Hidden = False
                wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range(30, 1, 33, 1).Rows.EntireRow.Hidden = False
                wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range(35, 1, 37, 1).Rows.EntireRow.Hidden = False
                wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range(22, 1, 28, 1).Rows.AutoFit()
                wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range(30, 1, 33, 1).Rows.AutoFit()
                wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range(35, 1, 37, 1).Rows.AutoFit()
            Else
                wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range(22, 1, 37, 1).Rows.EntireRow.Hidden = True
                ' The selection is moved because it may now sit in a hidden row.
                PositionSelectionOnVisibleCell(wbView.ActiveWorkbook.Worksheets(TabNameSummary), False)
            End If

            ' And now, copy either F19 or S4, then paste into the other cell depending on calc mode
            ' If switching to cascade mode from another one
            If NewCalcMode = 3 Or NewCalcMode = 4 Then
                If OldCalcMode <> 3 And OldCalcMode <> 4 Then
                    If Left(wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Formula & " ", 1) = "=" Then
                        wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("S4").Value = " " & wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Formula
                    Else
                        wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("S4").Value = wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Value
                    End If

                    ' In cascade modes F19 is always computed and locked against editing.
                    wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Formula = "=F15+F17"
                    wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Interior.ColorIndex = 36
                    wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Locked = True
                End If
            Else
                ' This runs only when leaving one of the cascade modes. If reading S4 fails, F19 is set to 0.
                If OldCalcMode = 3 Or OldCalcMode = 4 Then
                    Try
                        If Left(wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("S4").Formula & "  ", 2) = " =" Then
                            wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Formula = Trim(wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("S4").Formula)
                        Else
                            wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Value = wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("S4").Value
                        End If
                    Catch ex As Exception
                        wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Value = 0
                    End Try
                    wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Interior.ColorIndex = 2
                    wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("F19").Locked = False
                End If
            End If

            ' And then when everything is done, we can accept NewCalcMode
            SummarySheet.Range("O8").Value = NewCalcMode
            wbView.ActiveWorkbook.Worksheets(TabNameSummary).Protect("")

            ' Updating checked/disabled state of columns in the current estimate :
            SetColumnsVisibility(Me.estimate)

            ' Storing and saving happen only after O8 holds the new mode.
            Me.estimate.OverheadVerifyAndStore(wbView.ActiveWorkbook, Nothing, False, True)
            Me.estimate.SaveOverheadWorkbook()
        Finally
            Me.ActionBusy = OldBusyFlag
        End Try
    End Sub

    Private Sub wbView_ShapeAction(sender As Object, e As ShapeActionEventArgs)
        Dim OldCalculationFlag As SpreadsheetGear.Calculation

        ' Events are handled only for the instance held by frmEstimate, only while no other action
        ' is running, and only when ProgressStatement is 0.
        If Not (Me Is frmEstimate.clOverhead) OrElse Me.ActionBusy = True OrElse estimate.ProgressStatement > 0 Then Exit Sub

        OldCalculationFlag = wbView.ActiveWorkbookSet.Calculation
        ' Before any action on overhead, we switch to manual calculation mode
        wbView.ActiveWorkbookSet.Calculation = Calculation.Manual

        Try
            Me.ActionBusy = True

            SetCurrentlyEditingIfUserSheet(e.Shape.Sheet)

            Select Case e.Shape.Name
                Case "Select_Calculation_Mode"
                    If e.ShapeActionType = ShapeActionType.TextChanged Then
                        ' Edit changes a selection in a dropdown list. The "change calc mode" process will then be done with a timer
                        ChangeCalcModeTimer.Interval = 100
                        ChangeCalcModeTimer.Enabled = True
                        SharedOldCalculationFlag = OldCalculationFlag
                    End If
                Case "Handle_Target_Value"
                    If e.ShapeActionType = ShapeActionType.TextChanged Then
                        ' Here, one wants to enter a manual selling price. Information has to be forwarded to the calculation engine
                        ' so calculations are done correctly
                        If wbView.ActiveWorkbook.Worksheets(TabNameSummary).Range("Q3").Value = 2 Then
                            frmEstimate.EstimateCalc.SetMustHandleTargetValue(True)
                        Else
                            frmEstimate.EstimateCalc.SetMustHandleTargetValue(False)
                        End If
                    End If
                ' These names must match the shape names exactly as spelled.
                Case "Material_Fundings", "Worforce_Fundings"
                    ' If user, by clicking next to the "0%" or next to the slider, changes a funding percentage, we can react immediately
                    If CurrentlyEditing = True Then
                        clUndo.InitUndoStack()
                        wbView.ActiveWorksheet.Unprotect("")

                        ' Timeframe sheets cannot be set to IK1 = 2. The user is told, and IK1 is
                        ' reset to 1.
                        If wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEM" OrElse wbView.ActiveWorksheet.Cells("IV2").Text = "TIMEFRAMEW" Then
                            If wbView.ActiveWorksheet.Range("IK1").Value = 2 Then
                                MsgBox(My.Resources.Resources.TimeframeSheetsNeverPartOfSellingPrices, 0 + MsgBoxStyle.Information, My.Resources.Resources.General_Information, 0)
                                wbView.ActiveWorksheet.Range("IK1").Value = 1
                            End If
                        Else
                            ' False reverts IK1 to 2 and assigns no factors.
                            If WarnOnLeavingFundingsOfSP(wbView.ActiveWorksheet) = False Then
                                wbView.ActiveWorksheet.Range("IK1").Value = 2
                            Else
                                AssignFactors(wbView.ActiveWorksheet, True, 0, 0)
                                SetColumnsVisibility(Me.estimate)
                            End If
                        End If

                        wbView.ActiveWorksheet.Protect("")
                        ' Formulas are rebuilt after every funding change, including a revert.
                        Me.estimate.BuildFormulasAcrossSheets()
                    End If
                Case "List_Box_Fundings"
                    ' If user, in list of fundings by sheet, chooses something, we can react immediately
                    If CurrentlyEditing = True Then
                        clUndo.InitUndoStack()
                        wbView.ActiveWorksheet.Unprotect("")
                        If WarnOnLeavingFundingsOfSP(wbView.ActiveWorksheet) = False Then
                            wbView.ActiveWorksheet.Range("IK1").Value = 2
                        Else
                            ' Time to set new factors and the information in field "Freefield"
                            AssignFactors(wbView.ActiveWorksheet, True, 0, 0)
                            SetColumnsVisibility(Me.estimate)
                        End If
                        wbView.ActiveWorksheet.Protect("")
                        Me.estimate.BuildFormulasAcrossSheets()
                    End If
                Case "AddMonthBox", "OptionCheckBox"
                    ' Time to update cash flow limits
                    frmEstimate.EstimateCalc.RefreshCash()
                Case "QDV_ShowRows"
                    ' Overhead "Show rows", either by clicking on it or on the Radiobutton
                    HideShowDependingOnValues(wbView.ActiveWorksheet, False, True)
                Case "UpdateCurrencyRates"
                    ' Rates are updated only when C13 on the currency sheet is unlocked and the
                    ' user confirms.
                    If Not wbView.ActiveWorkbook.Worksheets(TabNameCurrency).Cells("C13").Locked AndAlso MsgBox(My.Resources.Resources.AllRatesWillBeUpdated, vbQuestion + MsgBoxStyle.YesNo, My.Resources.Resources.General_Question, MsgBoxResult.Yes) = MsgBoxResult.Yes Then
                        Me.estimate.AdaptCurrenciesInOverhead()
                        Me.clUndo.InitUndoStack()
                    End If
            End Select
        Catch exc As Exception
            MyError(exc, True)
        Finally
            If ChangeCalcModeTimer.Enabled = False Then
                ' NumericUpDown actions skip the full Calculate, but the calculation mode is still
                ' restored.
                If Not TypeOf (e.Control) Is NumericUpDown Then
                    ' Unless we launch a selection into a list that includes a numeric update, we recalculate everything.
                    wbView.ActiveWorkbookSet.Calculate()
                End If
                wbView.ActiveWorkbookSet.Calculation = OldCalculationFlag
                ActionBusy = False
            End If
        End Try
        ' Now we always refresh columns state, no matter what control the user touches
        If ChangeCalcModeTimer.Enabled = False AndAlso e.Shape.FormControlType <> FormControlType.ListBox AndAlso e.Shape.FormControlType <> FormControlType.ComboBox Then
            ' This is skipped while the mode-change timer is pending and for list and combo box
            ' controls.
            Me.ShowHideInUserColumns(False, False)
        End If
    End Sub

    Private Sub CopyPasteValuesOfFactors()
        Dim MyCurrentSheet As IWorksheet
        Dim MyCounter As Integer
        MyCurrentSheet = Nothing
        For Each MyCurrentSheet In wbView.ActiveWorkbook.Sheets
            If (MyCurrentSheet.Range("IV2").MergeArea.Text = "MATERIAL") Or (MyCurrentSheet.Range("IV2").MergeArea.Text = "WORKFORCE") Then
                ' Only MATERIAL or WORKFORCE sheets whose IK1 is 2 are processed.
                If MyCurrentSheet.Range("IK1").Value = 2 Then
                    Dim TrialNormalColumn As Integer = 0
                    Dim TrialForcedColumn As Integer = 0
                    Dim TrialFactorStorageColumn As Integer = 0
                    Dim TrialRows As Integer = estimate.GetNbOfRows(MyCurrentSheet)
                    GetFactorColumns(MyCurrentSheet, TrialNormalColumn, TrialForcedColumn, TrialFactorStorageColumn)
                    MyCurrentSheet.Unprotect("")
                    ' Each storage cell takes column ID one row lower. For example, with 5 rows,
                    ' rows 11 to 15 receive ID12 to ID16, and row 16 is then set to 0.
                    For MyCounter = 11 To 10 + TrialRows
                        MyCurrentSheet.Range(MyCounter, TrialFactorStorageColumn).Value = MyCurrentSheet.Range("ID" & Format(MyCounter + 1, "0")).Value
                    Next MyCounter
                    MyCurrentSheet.Range(11 + TrialRows, TrialFactorStorageColumn).Value = 0
                    MyCurrentSheet.Protect("")
                End If
            End If
        Next
    End Sub

End Class
End Namespace
