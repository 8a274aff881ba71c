' Builds formulas and cell locks for the bill-of-quantities display across two SpreadsheetGear
' sheets: a condensed sheet and an expanded sheet, linked through condensed columns 226 to 228,
' which give each condensed row's expanded row range. Summary SUMIF formulas go into condensed
' rows. Edit locks on the expanded sheet are set per row or per column from each field's allowed
' contexts, which GetFieldDirectEditability derives from the field kind, its mnemonic and the
' estimate's user path and transparency settings. Four top-down columns, found by their mnemonic
' in row 7 of the expanded sheet, get SUMIF totals, can be zeroed at range boundaries, and have
' their totals pushed to global variables. Each top-down method wraps its edits between the form's
' UnprotectBOQ and ProtectBOQ.
Imports LorsaTro.Common
Imports Ixdaza.CommonApi
Imports QDAPI.Common
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells

Namespace Quick_Devis.NET
    Partial Public Class clBoq
        Implements ISpecialCommands

#Region "Prepare data for BOQ Display"
        ''' <summary>
        ''' Place un SUMIF en activant un lien entre le champ Total de la cellule "CondensedRow" (14 de la collection Worsheet)
        ''' et les cellules correspondantes du tableau "ExpandedRow" (16 de la collection Worksheet)
        ''' </summary>
        ''' <param name="RowToWrite">N° de la ligne condensée</param>
        ''' <param name="FirstRowToSum">N° de la première ligne condensée à totaliser</param>
        ''' <param name="LastRowToSum">N° de la dernière ligne condensée à totaliser</param>
        ''' <param name="CondensedValues">Optionnel. Collection Worksheet. Si Nothing, c'est Worksheet qui est utilisé.</param>
        Private Sub PlaceASumIfFormulaInBOQ(ByVal RowToWrite As Integer,
                                            ByVal FirstRowToSum As Integer,
                                            ByVal LastRowToSum As Integer,
                                            Optional ByVal CondensedValues As IValues = Nothing)

            ' Read once, so RoundingDecimalsInBoQ becomes the digits argument of every ROUND
            ' formula below.
            Dim Roundings As QDAPI.Estimate.RoundingsStruc = estimate.GetRoundingLevels

            Dim Values As IValues

            ' A caller-supplied IValues takes precedence; otherwise the formulas go straight into
            ' the condensed worksheet.
            If IsNothing(CondensedValues) Then
                Values = CondensedWorksheet
            Else
                Values = CondensedValues
            End If

            ' Cell indexes are 0-based while A1 references are 1-based, hence RowToWrite + 1. For
            ' RowToWrite = 9 this puts into column E the formula IF(HQ10 > 0, W10, U10), with
            ' ListSeparator between the arguments, so E shows W when HQ is positive and U
            ' otherwise.
            Values.SetFormula(RowToWrite, 4, "=IF(HQ" & Format((RowToWrite + 1), "0") & " > 0" & ListSeparator & "W" & Format((RowToWrite + 1), "0") & ListSeparator & "U" & Format((RowToWrite + 1), "0") & ")")
            ' Each SUMIF fills a column from the column just to its right (here V into U), over
            ' rows FirstRowToSum to LastRowToSum, but only for rows whose HO equals this row's HO
            ' plus one. Example: rows 10 to 19 summed into row 9 give SUMIF(HO11:HO20, HO$10+1,
            ' V11:V20).
            Values.SetFormula(RowToWrite, 20, "=SUMIF(HO" & Format((FirstRowToSum + 1), "0") & ":HO" & Format((LastRowToSum + 1), "0") & ListSeparator & "HO$" & Format((RowToWrite + 1), "0") & "+1" & ListSeparator & "V" & Format((FirstRowToSum + 1), "0") & ":V" & Format((LastRowToSum + 1), "0") & ")")
            Values.SetFormula(RowToWrite, 22, "=SUMIF(HO" & Format((FirstRowToSum + 1), "0") & ":HO" & Format((LastRowToSum + 1), "0") & ListSeparator & "HO$" & Format((RowToWrite + 1), "0") & "+1" & ListSeparator & "X" & Format((FirstRowToSum + 1), "0") & ":X" & Format((LastRowToSum + 1), "0") & ")")
            ' Same switch as column E, choosing AA or Y for column H depending on HQ.
            Values.SetFormula(RowToWrite, 7, "=IF(HQ" & Format((RowToWrite + 1), "0") & " > 0" & ListSeparator & "AA" & Format((RowToWrite + 1), "0") & ListSeparator & "Y" & Format((RowToWrite + 1), "0") & ")")
            ' These four totals (Y from Z, AA from AB, P from Q, S from T) are rounded to the BoQ
            ' decimals; the U and W totals above are not.
            Values.SetFormula(RowToWrite, 24, "=ROUND(SUMIF(HO" & Format((FirstRowToSum + 1), "0") & ":HO" & Format((LastRowToSum + 1), "0") & ListSeparator & "HO$" & Format((RowToWrite + 1), "0") & "+1" & ListSeparator & "Z" & Format((FirstRowToSum + 1), "0") & ":Z" & Format((LastRowToSum + 1), "0") & ")" & ListSeparator & Roundings.RoundingDecimalsInBoQ & ")")
            Values.SetFormula(RowToWrite, 26, "=ROUND(SUMIF(HO" & Format((FirstRowToSum + 1), "0") & ":HO" & Format((LastRowToSum + 1), "0") & ListSeparator & "HO$" & Format((RowToWrite + 1), "0") & "+1" & ListSeparator & "AB" & Format((FirstRowToSum + 1), "0") & ":AB" & Format((LastRowToSum + 1), "0") & ")" & ListSeparator & Roundings.RoundingDecimalsInBoQ & ")")
            Values.SetFormula(RowToWrite, 15, "=ROUND(SUMIF(HO" & Format((FirstRowToSum + 1), "0") & ":HO" & Format((LastRowToSum + 1), "0") & ListSeparator & "HO$" & Format((RowToWrite + 1), "0") & "+1" & ListSeparator & "Q" & Format((FirstRowToSum + 1), "0") & ":Q" & Format((LastRowToSum + 1), "0") & ")" & ListSeparator & Roundings.RoundingDecimalsInBoQ & ")")
            Values.SetFormula(RowToWrite, 18, "=ROUND(SUMIF(HO" & Format((FirstRowToSum + 1), "0") & ":HO" & Format((LastRowToSum + 1), "0") & ListSeparator & "HO$" & Format((RowToWrite + 1), "0") & "+1" & ListSeparator & "T" & Format((FirstRowToSum + 1), "0") & ":T" & Format((LastRowToSum + 1), "0") & ")" & ListSeparator & Roundings.RoundingDecimalsInBoQ & ")")

        End Sub

        ''' <summary>
        ''' Unlocks, on one expanded row, each field column whose allowed contexts include that
        ''' row's kind. It never relocks, so cells that are already unlocked stay that way.
        ''' </summary>
        Private Sub UnlockEditableFieldsForRow(ByVal Row As Integer)

            Dim AllowFieldOnGroups As Boolean = False
            Dim AllowFieldOnItems As Boolean = False
            Dim AllowFieldOnTotal As Boolean = False

            ' Rows whose column 0 text is not exactly 24 characters long are left untouched.
            If ExpandedWorksheet.Cells(Row, 0).Text.Length <> 24 Then
                Exit Sub
            End If

            ' Unlocking happens only when no user path is set, when transparency is off, or when
            ' the owner column exists and this row's owner text starts with the user path.
            If estimate.UserPath = "" OrElse estimate.Transparency = False OrElse (ColumnOwner <> -1 AndAlso ExpandedWorksheet.Cells(Row, ColumnOwner).Text.StartsWith(estimate.UserPath)) Then

                ' Exactly one row kind is chosen: a value of 1 in column 1 marks a group header,
                ' and ItsATotalRow then separates item rows from total rows.
                If ExpandedWorksheet.Cells(Row, 1).Value = 1 Then
                    AllowFieldOnGroups = True
                ElseIf ItsATotalRow(Row) = False Then
                    AllowFieldOnItems = True
                Else
                    AllowFieldOnTotal = True
                End If

                For ColName As Integer = 26 To 255
                    Dim field As QDAPI.WbsField = GetFieldBelongingToColumnInExpanded(ColName)

                    If field IsNot Nothing Then

                        Dim AllowedContext As Ixdaza.CommonApi.WbsFieldAllowedContext = GetFieldDirectEditability(field)
                        Dim GroupsFieldContext As Boolean = (AllowedContext And Ixdaza.CommonApi.WbsFieldAllowedContext.GROUP_HEADER_ROW) <> 0
                        Dim ItemFieldContext As Boolean = (AllowedContext And Ixdaza.CommonApi.WbsFieldAllowedContext.WBS_ITEM_ROW) <> 0
                        Dim TotalFieldContext As Boolean = (AllowedContext And Ixdaza.CommonApi.WbsFieldAllowedContext.GROUP_FOOTER_ROW) <> 0

                        ' A field whose context is header plus footer, such as a rounded column,
                        ' is therefore unlocked on group and total rows but stays locked on item
                        ' rows.
                        If (GroupsFieldContext And AllowFieldOnGroups) OrElse
                       (ItemFieldContext And AllowFieldOnItems) OrElse
                       (TotalFieldContext And AllowFieldOnTotal) Then
                            ExpandedWorksheet.Cells(Row, ColName).Locked = False
                        End If
                    End If

                    ' The scan ends after the first column whose row-0 text is empty. That column
                    ' is still checked above, and 255 is the upper bound.
                    If ExpandedWorksheet.Cells(0, ColName).Text = "" Then
                        Exit For
                    End If
                Next

            End If

        End Sub

        ''' <summary>
        ''' Column counterpart of UnlockEditableFieldsForRow, but it sets Locked both ways on every
        ''' expanded row that passes the length and owner checks; rows failing those checks keep
        ''' their current lock state. If the column has no field, all three flags stay False and
        ''' every qualifying row is locked.
        ''' </summary>
        Private Sub UnlockEditableFieldsForColumn(ByVal Col As Integer)

            Dim AllowFieldOnGroups As Boolean = False
            Dim AllowFieldOnItems As Boolean = False
            Dim AllowFieldOnTotal As Boolean = False
            Dim field As QDAPI.WbsField = GetFieldBelongingToColumnInExpanded(Col)
            If field IsNot Nothing Then

                Dim AllowedContext As Ixdaza.CommonApi.WbsFieldAllowedContext = GetFieldDirectEditability(field)
                AllowFieldOnGroups = (AllowedContext And Ixdaza.CommonApi.WbsFieldAllowedContext.GROUP_HEADER_ROW) <> 0
                AllowFieldOnItems = (AllowedContext And Ixdaza.CommonApi.WbsFieldAllowedContext.WBS_ITEM_ROW) <> 0
                AllowFieldOnTotal = (AllowedContext And Ixdaza.CommonApi.WbsFieldAllowedContext.GROUP_FOOTER_ROW) <> 0
            End If

            ' The loop covers the expanded range reported by GetRowsInfo, not the whole sheet.
            Dim RowsInBOQ As clBoq.RowInfo = GetRowsInfo()

            For Row = RowsInBOQ.FirstRowInExpanded To RowsInBOQ.LastRowInExpanded

                Dim AllowFieldOnCurrentGroup As Boolean = False
                Dim AllowFieldOnCurrentItem As Boolean = False
                Dim AllowFieldOnCurrentTotal As Boolean = False

                If ExpandedWorksheet.Cells(Row, 0).Text.Length <> 24 Then
                    Continue For
                End If

                If estimate.UserPath = "" OrElse estimate.Transparency = False OrElse (ColumnOwner <> -1 AndAlso ExpandedWorksheet.Cells(Row, ColumnOwner).Text.StartsWith(estimate.UserPath)) Then

                    If ExpandedWorksheet.Cells(Row, 1).Value = 1 Then
                        AllowFieldOnCurrentGroup = True
                    ElseIf ItsATotalRow(Row) = False Then
                        AllowFieldOnCurrentItem = True
                    Else
                        AllowFieldOnCurrentTotal = True
                    End If

                    ' Pairs the field's allowed contexts with the kind of this row; only a
                    ' matching pair unlocks the cell.
                    If (AllowFieldOnGroups And AllowFieldOnCurrentGroup) OrElse
                       (AllowFieldOnItems And AllowFieldOnCurrentItem) OrElse
                       (AllowFieldOnTotal And AllowFieldOnCurrentTotal) Then
                        ExpandedWorksheet.Cells(Row, Col).Locked = False
                    Else
                        ExpandedWorksheet.Cells(Row, Col).Locked = True
                    End If

                End If

            Next

        End Sub

        ''' <summary>
        ''' Returns the row-kind flags (group header, item, group footer) on which a field may be
        ''' typed into directly; 0 means nowhere.
        ''' </summary>
        Private Function GetFieldDirectEditability(ByVal [field] As QDAPI.WbsField) As Ixdaza.CommonApi.WbsFieldAllowedContext
            Dim AllowedContext As Ixdaza.CommonApi.WbsFieldAllowedContext = 0

            Select Case [field].Kind

                Case Ixdaza.CommonApi.WbsFieldKind.BuiltIn
                    Select Case [field].Mnemonic
                        ' Top-down, merge and source bookkeeping fields are never directly
                        ' editable.
                        Case "_TopDownHours", "_TopDownCostOfLabor", "_TopDownCostOfNonLabor", "_TopDownTotalCost", "_MergeId", "_MergingDate", "_MergingVersion", "_SourceFile", "_Document", "_Workbook", "_HasWBSVariables", "_VariablesWorkbook"
                            AllowedContext = 0
                        Case "_Owner"
                            ' An _Owner field with no configured context defaults to header and
                            ' item rows.
                            If [field].EditContext = 0 Then
                                AllowedContext = Ixdaza.CommonApi.WbsFieldAllowedContext.GROUP_HEADER_ROW Or Ixdaza.CommonApi.WbsFieldAllowedContext.WBS_ITEM_ROW
                            Else
                                AllowedContext = [field].EditContext
                            End If
                        Case Else
                            Dim roundingSubject As String = ""
                            ' Other built-ins are classified by mnemonic; roundingSubject is
                            ' filled by the call but not used here.
                            Dim SpecialColumnType As MelneRia.frmSpecialColumn.SpecialColumnType = MelneRia.frmSpecialColumn.GetSpecialColumnType([field].Mnemonic, roundingSubject)

                            Select Case SpecialColumnType

                                Case MelneRia.frmSpecialColumn.SpecialColumnType.ManualGroupNumber
                                    AllowedContext = Ixdaza.CommonApi.WbsFieldAllowedContext.GROUP_HEADER_ROW Or Ixdaza.CommonApi.WbsFieldAllowedContext.WBS_ITEM_ROW
                                Case MelneRia.frmSpecialColumn.SpecialColumnType.RoundedColumn
                                    AllowedContext = Ixdaza.CommonApi.WbsFieldAllowedContext.GROUP_HEADER_ROW Or Ixdaza.CommonApi.WbsFieldAllowedContext.GROUP_FOOTER_ROW
                                Case Else
                                    AllowedContext = [field].EditContext
                            End Select
                    End Select

                Case Ixdaza.CommonApi.WbsFieldKind.Variable
                    AllowedContext = [field].EditContext
                Case Else
                    AllowedContext = [field].EditContext
            End Select

            ' The override bit is removed so callers see only row-kind flags.
            AllowedContext = AllowedContext And Not Ixdaza.CommonApi.WbsFieldAllowedContext.ADMIN_KEY_OVERRIDE

            ' With a user path and transparency on, only fields whose own EditContext carries the
            ' override bit keep their contexts. The test reads field.EditContext because the bit
            ' was just cleared from AllowedContext.
            If estimate.UserPath <> "" AndAlso estimate.Transparency AndAlso ([field].EditContext And Ixdaza.CommonApi.WbsFieldAllowedContext.ADMIN_KEY_OVERRIDE) = 0 Then
                AllowedContext = 0
            End If

            Return AllowedContext
        End Function

        ''' <summary>
        ''' Unlocks Col over each condensed row's expanded range: condensed column 226 holds the
        ''' 1-based first expanded row and column 227 the row count. Values 13 and 5 unlock 0-based
        ''' rows 12 to 16.
        ''' </summary>
        Private Sub UnlockLanguageFieldsForColumn(ByVal Col As Integer)

            Dim RowsInBOQ As clBoq.RowInfo = GetRowsInfo()

            For CondensedRow As Integer = RowsInBOQ.FirstRowInCondensed To RowsInBOQ.LastRowInCondensed
                ' Condensed rows with no value in column 226 are skipped.
                If IsNothing(CondensedWorksheet.Cells(CondensedRow, 226).Value) = False Then
                    Dim FirstExpandedRow As Integer = CondensedWorksheet.Cells(CondensedRow, 226).Value - 1
                    Dim NumberOfRowsInGroup As Integer = CondensedWorksheet.Cells(CondensedRow, 227).Value

                    ExpandedWorksheet.Cells(FirstExpandedRow, Col, FirstExpandedRow + NumberOfRowsInGroup - 1, Col).Locked = False
                End If
            Next
        End Sub

        ''' <summary>
        ''' Copies each top-down column's value on the total header row into its matching
        ''' SYS_TopDown global variable.
        ''' </summary>
        Friend Sub PushTopDownVariables()

            frmEstimate.UnprotectBOQ()

            Dim TotalValueInTopDown As Double = 0

            Dim RowsInBOQ As clBoq.RowInfo = GetRowsInfo()

            For ColName As Integer = 26 To 255

                ' Row 7 of the expanded sheet holds column mnemonics; columns not named after one
                ' of the four top-down fields are ignored.
                Select Case frmEstimate.clBoq.ExpandedWorksheet.Cells(7, ColName).Text.Trim
                    Case "_TopDownHours"
                        Try
                            ' If the cell value cannot be read as a Double, the fixed negative
                            ' value in the Catch is stored instead, so the variable is still
                            ' written.
                            TotalValueInTopDown = ExpandedWorksheet.Cells(RowsInBOQ.TotalHeaderRow, ColName).Value
                        Catch ex As Exception
                            TotalValueInTopDown = -9.99999999999999E+14
                        End Try

                        estimate.WriteGlobalVariable("SYS_TopDown_Hours", QDAPI.Estimate.EGlobalVarType.WithPrefix, TotalValueInTopDown, QDAPI.Estimate.EGlobalVarAccess.WriteGlobal, False, True, False, False)
                    Case "_TopDownCostOfLabor"
                        Try
                            TotalValueInTopDown = ExpandedWorksheet.Cells(RowsInBOQ.TotalHeaderRow, ColName).Value
                        Catch ex As Exception
                            TotalValueInTopDown = -9.99999999999999E+14
                        End Try

                        estimate.WriteGlobalVariable("SYS_TopDown_CostOfLabor", QDAPI.Estimate.EGlobalVarType.WithPrefix, TotalValueInTopDown, QDAPI.Estimate.EGlobalVarAccess.WriteGlobal, False, True, False, False)
                    Case "_TopDownCostOfNonLabor"
                        Try
                            TotalValueInTopDown = ExpandedWorksheet.Cells(RowsInBOQ.TotalHeaderRow, ColName).Value
                        Catch ex As Exception
                            TotalValueInTopDown = -9.99999999999999E+14
                        End Try

                        estimate.WriteGlobalVariable("SYS_TopDown_CostOfNonLabor", QDAPI.Estimate.EGlobalVarType.WithPrefix, TotalValueInTopDown, QDAPI.Estimate.EGlobalVarAccess.WriteGlobal, False, True, False, False)
                    Case "_TopDownTotalCost"
                        Try
                            TotalValueInTopDown = ExpandedWorksheet.Cells(RowsInBOQ.TotalHeaderRow, ColName).Value
                        Catch ex As Exception
                            TotalValueInTopDown = -9.99999999999999E+14
                        End Try


                        estimate.WriteGlobalVariable("SYS_TopDown_TotalCost", QDAPI.Estimate.EGlobalVarType.WithPrefix, TotalValueInTopDown, QDAPI.Estimate.EGlobalVarAccess.WriteGlobal, False, True, False, False)

                End Select

            Next

            ' Protection is restored once all columns are processed.
            frmEstimate.ProtectBOQ()

        End Sub

        ''' <summary>
        ''' Writes a SUMIF total into the total header row of each top-down column.
        ''' </summary>
        Friend Sub InsertTopDownFormulas()

            frmEstimate.UnprotectBOQ()

            Dim RowsInBOQ As clBoq.RowInfo = GetRowsInfo()

            For ColName As Integer = 26 To 255

                Select Case frmEstimate.clBoq.ExpandedWorksheet.Cells(7, ColName).Text.Trim
                    Case "_TopDownHours", "_TopDownCostOfLabor", "_TopDownCostOfNonLabor", "_TopDownTotalCost"
                        ' Sums the column from A1 row 13 to row TotalHeaderRow - 1, counting only
                        ' rows whose column C equals 1. With TotalHeaderRow = 50 the ranges end at
                        ' row 49, as in $C$13:$C49.
                        Dim formula As String = "=SUMIF($C$13:$C" & (RowsInBOQ.TotalHeaderRow - 1.ToString) & ListSeparator & "1" & ListSeparator & QDAPI.Common.GetColumnAsLetters(ColName) & "$13:" & QDAPI.Common.GetColumnAsLetters(ColName) & (RowsInBOQ.TotalHeaderRow - 1.ToString) & ")"
                        ExpandedWorksheet.Cells(RowsInBOQ.TotalHeaderRow, ColName).Formula = formula

                End Select

            Next

            frmEstimate.ProtectBOQ()

        End Sub

        ''' <summary>
        ''' Sets the top-down columns to 0 at the first and last expanded rows of each condensed
        ''' row's range.
        ''' </summary>
        Friend Sub ClearTopDownColumns()

            Dim RowsInBOQ As clBoq.RowInfo = GetRowsInfo()
            frmEstimate.UnprotectBOQ()

            For ColName As Integer = 26 To 255

                Select Case frmEstimate.clBoq.ExpandedWorksheet.Cells(7, ColName).Text.Trim
                    Case "_TopDownHours", "_TopDownCostOfLabor", "_TopDownCostOfNonLabor", "_TopDownTotalCost"

                        For CondensedRow As Integer = RowsInBOQ.FirstRowInCondensed To RowsInBOQ.LastRowInCondensed

                            ' Columns 226 and 228 hold 1-based row numbers, so subtracting 1 gives
                            ' 0-based indexes. A stored 1 yields 0 and skips the condensed row,
                            ' and a result that is not positive skips that write.
                            Dim FirstExpandedRow As Integer = CondensedWorksheet.Cells(CondensedRow, 226).Value - 1
                            If FirstExpandedRow <> 0 Then
                                Dim LastExpandedRow As Integer = CondensedWorksheet.Cells(CondensedRow, 228).Value - 1

                                If FirstExpandedRow > 0 Then
                                    ExpandedWorksheet.Cells(FirstExpandedRow, ColName).Value = 0
                                End If

                                If LastExpandedRow > 0 Then
                                    ExpandedWorksheet.Cells(LastExpandedRow, ColName).Value = 0
                                End If

                            End If

                        Next

                End Select

            Next

            ' Protection is restored after every top-down column has been cleared.
            frmEstimate.ProtectBOQ()

        End Sub

#End Region

    End Class

End Namespace
