' Writes the total rows of the BOQ hierarchy into the expanded report sheet. It walks the levels
' from the deepest open level (LastLevel - 1) up to a given first level and fills each qualifying
' level's total from the condensed sheet, from the expanded workbooks listed in ExpandedRefs, and
' from the level's buffer entry. Every written total advances the shared
' FillVarsBase.CurrentRowInexpanded by two, one for the total and one for the separation row. Code
' that runs later finds the total again at CurrentRowInexpanded - 2. When call-off coefficients
' differ from 1, italic coefficient rows with Round formulas, and possibly a copy of the total,
' follow it. CaseTrim is a small helper that upper-cases and trims a string.
Imports LorsaTro.WorkbookView
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports System.Collections.ObjectModel
Imports LorsaTroAPI

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements MelneRia.IEditColumns

#Region "CondenseExpand Classes"

#End Region

#Region "Calculations"
    ''' <summary>
    ''' The loop runs downward from the deepest level to firstlevel, so inner totals are written
    ''' before outer ones. For example, with LastLevel 4 and firstlevel 1 the levels run I = 3, 2,
    ''' 1.
    ''' </summary>
    Private Sub FillTotalRow(firstlevel As Int32)
        With FillVars
            ' Passed unchanged as the second argument of every FormatRow call in this method.
            Const Duration As Int32 = 12

            ' EstAllowRows is assigned on every path of the element check before it is read, so no
            ' value carries over from the previous level.
            Dim I, J As Int32, EstAllowRows As Boolean

            ' Level 0 is the grand total, and index LastLevel - 1 is the deepest level that is
            ' still open.
            Dim leveltoProcess As Int32 = .LastLevel - 1

            ' When the BOQ structure is ignored in a call-off contract, only the call with
            ' firstlevel 0 does any work, and the loop then covers level 0 alone.
            If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportIgnoreBOQStructure Then
                If firstlevel <> 0 Then Exit Sub
                leveltoProcess = 0
            End If

            Dim CoCActive As Boolean = False
            ' The rounding levels are read once. Only RoundingDecimalsInBoQ is used, as the
            ' decimals argument of the Round formulas in the coefficient rows.
            Dim Round As QDAPI.Estimate.RoundingsStruc = estimate.GetRoundingLevels

            If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
                If estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.IdiqModeAllwaysActive OrElse estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.IdiqModeMixed Then
                    ' Coefficient totals need both selling columns, because the mixed-mode block
                    ' further down writes condensed values into ColumnSellingUnit and
                    ' ColumnSellingTotal.
                    If ColumnSellingUnit >= 0 AndAlso ColumnSellingTotal >= 0 Then CoCActive = True
                End If
            End If

            For I = leveltoProcess To firstlevel Step -1

                Dim AllowCocTotals As Boolean = False

                If CoCActive Then
                    ' True when any of the five coefficients differs from exactly 1.0. For
                    ' example, coefficients 1, 1, 1.05, 1, 1 enable coefficient rows, while all
                    ' 1.0 disable them.
                    AllowCocTotals = ((.BOQBuffer(I).BoQCoCValue00 <> 1.0 OrElse .BOQBuffer(I).BoQCoCValue01 <> 1.0 OrElse .BOQBuffer(I).BoQCoCValue02 <> 1.0 OrElse .BOQBuffer(I).BoQCoCValue03 <> 1.0 OrElse .BOQBuffer(I).BoQCoCValue04 <> 1.0))
                End If

#Region "Check of elements"
                ' The grand total gets a row only outside the options pass, only when some
                ' coefficient differs from 1, and only when IDIQ mode is always active.
                If I = 0 Then
                    If Not .ForOptions AndAlso AllowCocTotals AndAlso estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.IdiqModeAllwaysActive Then EstAllowRows = True Else EstAllowRows = False
                Else
                    ' Below the grand total, coefficient rows are kept only for the deepest
                    ' processed level and only in mixed IDIQ mode.
                    If I <> leveltoProcess OrElse estimate.IdiqMode <> QDAPI.Estimate.IdiqModeKind.IdiqModeMixed Then AllowCocTotals = False
                    ' Levels whose buffer entry was never written get no total row.
                    If .BOQBuffer(I).IsWritten = False Then
                        EstAllowRows = False
                    Else
                        ' Option levels (IsOption > 0) are totalled only in the options pass, and
                        ' regular levels (IsOption = 0) only in the normal pass.
                        If .BOQBuffer(I).IsOption = 0 And .ForOptions = False Then
                            EstAllowRows = True
                        ElseIf .BOQBuffer(I).IsOption > 0 And .ForOptions = True Then
                            EstAllowRows = True
                        Else
                            EstAllowRows = False
                        End If
                    End If
                End If
#End Region

                ' All three conditions must hold: the level qualifies, global total rows are on,
                ' and totals are shown.
                If EstAllowRows AndAlso ReportSettings.ReportGlobalTotalRows AndAlso ReportSettings.ReportShowTotals Then
                    ' With ShowFirstRow and without ShowAllRows, only the deepest level gets its
                    ' total written.
                    If ReportSettings.ReportShowAllRows OrElse (ReportSettings.ReportShowFirstRow AndAlso I = .LastLevel - 1) Then

                        Dim ColStart As Int32, ColInExpanded As Int32, RowInExpanded As Int32, Row As Int32

                        ' RowInExpanded keeps this total's row after CurrentRowInexpanded moves
                        ' on. The row copy and the hiding step below depend on it.
                        RowInExpanded = FillVarsBase.CurrentRowInexpanded
                        Row = .BOQBuffer(I).Row

                        ' CondensedRefs maps each report column to its column in the condensed
                        ' sheet.
                        For Each ColStart In CondensedRefs.Keys

                            ' Columns listed in NotAllowedCols are shaded gray with a crisscross
                            ' pattern and receive no value.
                            If NotAllowedCols.ContainsKey(ColStart) Then
                                ExpandedWorksheet.Cells(RowInExpanded, ColStart).Interior.PatternColor = Colors.Gray
                                ExpandedWorksheet.Cells(RowInExpanded, ColStart).Interior.Pattern = SpreadsheetGear.Pattern.CrissCross
                            Else
                                If .BOQBuffer(I).Row > 1 Then
                                    ColInExpanded = CondensedRefs.Item(ColStart)
                                    If CondensedHeaderCols.Contains(ColInExpanded) Then
                                        If (ColInExpanded = 0) Then
                                            ' Condensed column 0 is copied trimmed.
                                            ExpandedWorksheet.Cells(RowInExpanded, ColStart).Value = Trim(CondensedWorksheet.Cells(Row, ColInExpanded).Value)
                                        ElseIf ColInExpanded = 2 AndAlso Not IsNumeric(CondensedWorksheet.Cells(Row, ColInExpanded).Value) Then
                                            ExpandedWorksheet.Cells(RowInExpanded, ColStart).Value = "'" & CondensedWorksheet.Cells(Row, ColInExpanded).Value
                                        ElseIf ColInExpanded = 220 Then
                                            ExpandedWorksheet.Cells(RowInExpanded, ColStart).Value = "'" & CondensedWorksheet.Cells(Row, ColInExpanded).Value
                                        Else
                                            ExpandedWorksheet.Cells(RowInExpanded, ColStart).Value = CondensedWorksheet.Cells(Row, ColInExpanded).Value
                                        End If
                                    End If
                                Else
                                    If ColStart = 2 Then
                                        ExpandedWorksheet.Cells(RowInExpanded, ColStart).Value = I
                                    End If
                                End If
                            End If
                        Next
                        ' Each ExpandedRefs entry refers to its own workbook. Sheet 0 supplies the
                        ' row lookup and sheet 1 supplies the value at ColInExpanded.
                        For Each ColData In ExpandedRefs

                            If NotAllowedCols.ContainsKey(ColData.ColInReport) Then
                                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, ColData.ColInReport).Interior.PatternColor = Colors.Gray
                                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, ColData.ColInReport).Interior.Pattern = SpreadsheetGear.Pattern.CrissCross
                            Else
                                ColInExpanded = ColData.ColInExpanded
                                ' The mnemonic comes from header row 7 of the report column and is
                                ' converted by GetFieldMnemonic. WBS_Item columns are left
                                ' untouched by this loop.
                                Dim ProgMnemo As String = ExpandedWorksheet.Cells(7, ColData.ColInReport).Text
                                ProgMnemo = estimate.GetFieldMnemonic(ProgMnemo)

                                If Not ProgMnemo = "WBS_Item" Then
                                    Dim Rowx As Int32

                                    Dim Values As IValues

                                    Values = ColData.ExpandedWorkbook.Worksheets.Item(0)

                                    ' When PosOnScreenRefs exists, the lookup row is the position
                                    ' stored for this statement plus 1. If the statement has no
                                    ' entry, the cell stays empty. Without PosOnScreenRefs, the
                                    ' buffer row is used directly.
                                    If Not .PosOnScreenRefs Is Nothing Then
                                        If .PosOnScreenRefs(.BOQBuffer(I).ProgressPosOnScreen).ContainsKey(ColData.ProgressStatement) Then
                                            Dim RowPosAtScreen As Int32 = .PosOnScreenRefs(.BOQBuffer(I).ProgressPosOnScreen).Item(ColData.ProgressStatement) + 1
                                            ' If column 221 holds 1, the row number is taken from
                                            ' column 226, otherwise from column 228. The number is
                                            ' reduced by one before sheet 1 is indexed, so a
                                            ' stored 40 reads sheet 1 row 39.
                                            If Values(RowPosAtScreen, 221).Number = 1 Then
                                                Rowx = Values(RowPosAtScreen, 226).Number - 1
                                            Else
                                                Rowx = Values(RowPosAtScreen, 228).Number - 1
                                            End If
                                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, ColData.ColInReport).Value = ColData.ExpandedWorkbook.Worksheets.Item(1).Cells(Rowx, ColInExpanded).Value
                                        End If
                                    Else
                                        If Values(.BOQBuffer(I).Row, 221).Number = 1 Then
                                            Rowx = Values(.BOQBuffer(I).Row, 226).Number - 1
                                        Else
                                            Rowx = Values(.BOQBuffer(I).Row, 228).Number - 1
                                        End If
                                        ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, ColData.ColInReport).Value = ColData.ExpandedWorkbook.Worksheets.Item(1).Cells(Rowx, ColInExpanded).Value
                                    End If
                                End If
                            End If
                        Next

                        ' Unit and description text for the total. The final argument of the
                        ' description call flags the grand total.
                        WriteUnitLanguageInTotal(FillVarsBase.CurrentRowInexpanded, .BOQBuffer(I).DataMemos)
                        WriteDescriptionLanguageInTotals(FillVarsBase.CurrentRowInexpanded, .BOQBuffer(I), AllowCocTotals, I = 0)

                        ' WBS fields are filled from the buffer row minus one, with flag "T", and
                        ' only for buffer rows above 1.
                        If .BOQBuffer(I).Row > 1 Then
                            FillWBSFields(.BOQBuffer(I).Row - 1, FillVarsBase.CurrentRowInexpanded, "T")
                        End If

                        ' Only totals below the grand total get the extra fields. These go into
                        ' columns 26 to MaxCol whose row-9 flag contains "T" in any case.
                        ' Mnemonics that match no case leave the cell blank.
                        If I > 0 Then
                            For col = 26 To MaxCol
                                If ExpandedWorksheet.Cells.Item(9, col).Text.ToUpper.Contains("T") Then
                                    ' Complete here the additional Fields
                                    Dim ProgMnemo As String = ExpandedWorksheet.Cells(7, col).Text
                                    Select Case ProgMnemo
                                        Case "_Owner"
                                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, col).Value = .BOQBuffer(I).Owner
                                        Case "_MergeId"
                                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, col).Value = .BOQBuffer(I).MergeId
                                        Case "TaskInGantt"
                                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, col).Value = .BOQBuffer(I).TaskInGantt
                                        Case "Gantt_Duration"
                                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, col).Value = .BOQBuffer(I).GanttDuration
                                        Case "Gantt_StartDate"
                                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, col).Value = .BOQBuffer(I).GanttStartDate
                                        Case "Gantt_EndDate"
                                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, col).Value = .BOQBuffer(I).GanttEndDate
                                    End Select
                                End If
                            Next
                        End If
                        ' DetailedValues column 15 marks the total row with 5 and the separation
                        ' row below with 7. Column 17 copies the row's column-2 value.
                        DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded, 15, 5)
                        DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded, 17, DetailedValues.Item(FillVarsBase.CurrentRowInexpanded, 2).Number)
                        ' The buffer row goes into column 16 only when it is positive or -100000
                        ' or lower. Values from 0 down to -99999 leave the cell unset.
                        If .BOQBuffer(I).Row > 0 OrElse .BOQBuffer(I).Row <= -100000 Then DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded, 16, .BOQBuffer(I).Row)
                        DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded + 1, 15, 7)

                        ' The flag passed as the fourth argument is true only for the deepest
                        ' processed level.
                        CreateSumEntryOnTotal(FillVarsBase.CurrentRowInexpanded, False, .BOQBuffer(I).ByTotal, I = leveltoProcess, 0)

                        FormatRow(FillVarsBase.CurrentRowInexpanded, Duration, .BOQBuffer(I), True, False, False)

                        ' Separation row height is Spacing * 13 / 8, so a spacing of 8 gives a
                        ' height of 13.
                        ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded + 1, 0).EntireRow.RowHeight = ReportSettings.Spacing * 13 / 8 ' Total Separation row

                        HandleHiddenTotals(.BOQBuffer(I).Row)

                        ' From here on, CurrentRowInexpanded - 2 is this total row. The
                        ' coefficient formulas and the mixed-mode writes rely on that offset.
                        FillVarsBase.CurrentRowInexpanded += 2

                        If AllowCocTotals Then

                            ' A non-grand total that is followed by coefficient rows is shown
                            ' italic rather than bold and is re-marked 11 in column 15.
                            If I > 0 Then
                                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 2, 0).EntireRow.Font.Bold = False
                                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 2, 0).EntireRow.Font.Italic = True
                                DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded - 2, 15, 11)
                            End If

                            Dim Coc As Double
                            Dim FirstColArea As Boolean = True

                            ' The five coefficients are tried in order. Only those not equal to 1
                            ' produce a row, which is italic, marked 12, and shows the coefficient
                            ' in the quantity column when that column exists.
                            For J = 0 To 4
                                Select Case J
                                    Case 0
                                        Coc = .BOQBuffer(I).BoQCoCValue00
                                    Case 1
                                        Coc = .BOQBuffer(I).BoQCoCValue01
                                    Case 2
                                        Coc = .BOQBuffer(I).BoQCoCValue02
                                    Case 3
                                        Coc = .BOQBuffer(I).BoQCoCValue03
                                    Case Else
                                        Coc = .BOQBuffer(I).BoQCoCValue04
                                End Select

                                If Coc <> 1 Then
                                    FormatRow(FillVarsBase.CurrentRowInexpanded, Duration, .BOQBuffer(I), True, False, False)

                                    ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, 0).EntireRow.Font.Bold = False
                                    ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, 0).EntireRow.Font.Italic = True
                                    DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded, 15, 12)

                                    If ColumnQty >= 0 Then
                                        ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, ColumnQty).Value = Coc ' write CoCValue

                                    End If

                                    Dim Title As String
                                    ' The row title joins the top-left text of the merged header
                                    ' in condensed row 0 with the text in row 1, both in column 9
                                    ' + J, and then trims the result.
                                    Title = CondensedWorksheet.Cells(0, 9 + J).MergeArea.Cells(0, 0).Text
                                    Title = Title & " " & CondensedWorksheet.Cells(1, 9 + J).Text
                                    Title = Title.Trim
                                    WriteInDescriptions(FillVarsBase.CurrentRowInexpanded, Title, SpreadsheetGear.HAlign.Right, "", "")

                                    For Each ColInReport In SellingUnitTotalPairs.Keys
                                        ColInExpanded = SellingUnitTotalPairs.Item(ColInReport)

                                        ' The first coefficient row scales the total row, two rows
                                        ' up, in the report column. Later rows scale the previous
                                        ' row's expanded column, so coefficients compound. The
                                        ' report column receives the difference. For example, a
                                        ' total of 1000 with coefficients 1.05 and then 1.1 gives
                                        ' 1050 and 50, then 1155 and 105. The +1 turns a
                                        ' zero-based row index into a sheet row number.
                                        If FirstColArea Then
                                            If IsNumeric(ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 2, ColInReport).Value) Then
                                                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, ColInExpanded).Formula = "=Round(" & QDAPI.Common.GetColumnAsLetters(ColInReport) & (FillVarsBase.CurrentRowInexpanded - 2 + 1).ToString & "*" & Coc & QDAPI.Common.ListSeparator & Round.RoundingDecimalsInBoQ & ")"
                                                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, ColInReport).Formula = "=" & QDAPI.Common.GetColumnAsLetters(ColInExpanded) & (FillVarsBase.CurrentRowInexpanded + 1).ToString & "-" & QDAPI.Common.GetColumnAsLetters(ColInReport) & (FillVarsBase.CurrentRowInexpanded - 2 + 1).ToString
                                            End If
                                        Else
                                            If IsNumeric(ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 1, ColInExpanded).Value) Then
                                                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, ColInExpanded).Formula = "=Round(" & QDAPI.Common.GetColumnAsLetters(ColInExpanded) & (FillVarsBase.CurrentRowInexpanded - 1 + 1).ToString & "*" & Coc & QDAPI.Common.ListSeparator & Round.RoundingDecimalsInBoQ & ")"
                                                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, ColInReport).Formula = "=" & QDAPI.Common.GetColumnAsLetters(ColInExpanded) & (FillVarsBase.CurrentRowInexpanded + 1).ToString & "-" & QDAPI.Common.GetColumnAsLetters(ColInExpanded) & (FillVarsBase.CurrentRowInexpanded - 1 + 1).ToString
                                            End If
                                        End If
                                    Next
                                    ' FirstColArea is cleared even when no formula was written.
                                    ' Later rows then read the previous row's expanded column
                                    ' whatever happened here.
                                    FirstColArea = False
                                    FillVarsBase.CurrentRowInexpanded += 1
                                End If
                            Next
                            ' A spacer row of the same height closes the block of coefficient
                            ' rows.
                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, 0).EntireRow.RowHeight = ReportSettings.Spacing * 13 / 8 ' Last subsequent row
                            FillVarsBase.CurrentRowInexpanded += 1

                            ' Below the grand total, the original total row is copied under the
                            ' coefficient rows. The copy gets its description rewritten without
                            ' coefficients and is marked 5. Column 17 of the original row is reset
                            ' to 0.
                            If (I > 0) Then
                                ' copy the header row instead of filling
                                ExpandedWorksheet.Cells(RowInExpanded, 0).EntireRow.Copy(ExpandedWorksheet.Cells.Item(FillVarsBase.CurrentRowInexpanded, 0).EntireRow)
                                WriteDescriptionLanguageInTotals(FillVarsBase.CurrentRowInexpanded, .BOQBuffer(I), False, False)
                                DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded, 15, 5)
                                FormatRow(FillVarsBase.CurrentRowInexpanded, Duration, .BOQBuffer(I), True, False, False)
                                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded + 1, 0).EntireRow.RowHeight = ReportSettings.Spacing * 13 / 8
                                ' After this step, CurrentRowInexpanded - 2 points at the copied
                                ' row, so the mixed-mode writes below land on the copy rather than
                                ' the original.
                                FillVarsBase.CurrentRowInexpanded += 2
                                DetailedValues.SetNumber(RowInExpanded, 17, 0)
                            End If
                        End If

                        ' In a call-off contract without detailed rows, the deepest level's total
                        ' row and its separation row are hidden. The grand total is never hidden
                        ' here.
                        If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso Not ReportSettings.MustReportDetailedrows Then
                            If I = leveltoProcess Then
                                If I > 0 Then
                                    ExpandedWorksheet.Cells(RowInExpanded, 0, RowInExpanded + 1, 0).EntireRow.Hidden = True
                                End If
                            End If
                        End If

                        ' In mixed IDIQ mode, the selling unit and selling total are taken from
                        ' condensed columns 15 and 16 of the level's buffer row. Expanded refs
                        ' with a distinct alternative column are then re-read from that column,
                        ' using the same row lookup as above.
                        If CoCActive AndAlso I > 0 AndAlso estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.IdiqModeMixed Then
                            If ColumnSellingUnit >= 0 Then ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 2, ColumnSellingUnit).Value = CondensedWorksheet.Cells(.BOQBuffer(I).Row, 15).Value
                            If ColumnSellingTotal >= 0 Then ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 2, ColumnSellingTotal).Value = CondensedWorksheet.Cells(.BOQBuffer(I).Row, 16).Value
                            For Each ColData In ExpandedRefs
                                If Not NotAllowedCols.ContainsKey(ColData.ColInReport) Then
                                    If Not ColData.AlternativColInExpanded = ColData.ColInExpanded Then
                                        ColInExpanded = ColData.AlternativColInExpanded
                                        Dim CondensedRow As Int32

                                        Dim Values As IValues = ColData.ExpandedWorkbook.Worksheets.Item(0)
                                        If Not .PosOnScreenRefs Is Nothing Then
                                            If .PosOnScreenRefs(.BOQBuffer(I).ProgressPosOnScreen).ContainsKey(ColData.ProgressStatement) Then
                                                Dim RowPosAtScreen As Int32 = .PosOnScreenRefs(.BOQBuffer(I).ProgressPosOnScreen).Item(ColData.ProgressStatement) + 1
                                                If Values(RowPosAtScreen, 221).Number = 1 Then
                                                    CondensedRow = Values(RowPosAtScreen, 226).Number - 1
                                                Else
                                                    CondensedRow = Values(RowPosAtScreen, 228).Number - 1
                                                End If
                                                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 2, ColData.ColInReport).Value = ColData.ExpandedWorkbook.Worksheets.Item(1).Cells(CondensedRow, ColInExpanded).Value
                                            End If
                                        Else
                                            If Values(.BOQBuffer(I).Row, 221).Number = 1 Then
                                                CondensedRow = Values(.BOQBuffer(I).Row, 226).Number - 1
                                            Else
                                                CondensedRow = Values(.BOQBuffer(I).Row, 228).Number - 1
                                            End If
                                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 2, ColData.ColInReport).Value = ColData.ExpandedWorkbook.Worksheets.Item(1).Cells(CondensedRow, ColInExpanded).Value
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If
            Next

            ' In minutes reports, a double black bottom border is drawn on columns 26 to MaxCol of
            ' the first row after the last written total.
            If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
                ' formatting for minutes
                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, 26, FillVarsBase.CurrentRowInexpanded, MaxCol).Borders(SpreadsheetGear.BordersIndex.EdgeBottom).LineStyle = SpreadsheetGear.LineStyle.Double
                ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, 26, FillVarsBase.CurrentRowInexpanded, MaxCol).Borders(SpreadsheetGear.BordersIndex.EdgeBottom).Color = Colors.Black
            End If

        End With
    End Sub
    ''' <summary>
    ''' Upper-cases the given string and strips its leading and trailing spaces, so " ab " becomes
    ''' "AB".
    ''' </summary>
    Private Function CaseTrim(ByVal StringGiven As String) As String

        CaseTrim = Trim(UCase(StringGiven))

    End Function
#End Region

End Class
End Namespace
