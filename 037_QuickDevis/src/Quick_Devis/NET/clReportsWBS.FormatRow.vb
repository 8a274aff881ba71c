' Formats single rows of the expanded WBS report sheet and writes the subtotal and user formulas
' of its total rows. FormatRow styles a row from the font buffer picked by FontImageIdx, then
' hides or replaces quantities on total rows. CreateSumEntryOnTotal builds SUMIF formulas in
' DetailedValues, using GetHeaderRow to find the first row of the block a total closes. All of
' these methods share ExpandedWorksheet, DetailedValues, the column maps (ColumnDescs,
' ColumnDescLanguagesProgress, ColumnQtys, SellingUnitTotalPairs) and FillVars. Row 7 of the
' expanded sheet holds the column tags, and rows 2 and 4 hold the marker and template for user
' formula columns.
Imports SpreadsheetGear
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Text.RegularExpressions
Imports System.Drawing.Imaging
Imports System.IO.File
Imports Ixdaza.CommonApi.BlobManagement
Imports QDAPI.Common

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements MelneRia.IEditColumns

#Region "Fill with sum variables"


#End Region


    ''' <summary>
    ''' Styles one expanded row, columns 26 to MaxCol, according to FontImageIdx: 1 to 8 for
    ''' description rows, and 10, 12, 13 or 14 for total-type rows. Header rows with
    ''' SpecialFormattingForHeaderRow keep their description, language and user-formatting columns
    ''' out of the font changes. InitialFormatting only matters for indices 1 to 8, and
    ''' DoNotChangeHorAlign only for 10, 12, 13 and 14.
    ''' </summary>
    Friend Sub FormatRow(
        ByVal RowInDetailed As Integer,
        ByVal FontImageIdx As Integer,
        Optional ByVal StoredVariables As PushOnBoQ = Nothing,
        Optional ByVal InitialFormatting As Boolean = True,
        Optional ByVal SpecialFormattingForHeaderRow As Boolean = False,
        Optional ByVal DoNotChangeHorAlign As Boolean = False)
        Dim RangeTot As SpreadsheetGear.IRange

        RangeTot = ExpandedWorksheet.Cells(RowInDetailed, 26, RowInDetailed, MaxCol)

        If SpecialFormattingForHeaderRow Then
            'We exclude columns in condensed which must not follow formatting (fonts and colors)
            For Each idx As Integer In ColumnDescs.Values
                RangeTot = RangeTot.Subtract(ExpandedWorksheet.Cells(0, idx).EntireColumn)
                ' Subtract with an entire column removes that column whatever the row. Once every
                ' column is gone it returns Nothing, and the sub returns at once, so the row then
                ' gets no font, no Minutes fill and no quantity handling.
                If RangeTot Is Nothing Then
                    Exit Sub
                End If
            Next

            'Also description in languages
            For Each SellingUnitTotalCol In ColumnDescLanguagesProgress.Keys
                For Each iCol As Integer In ColumnDescLanguagesProgress(SellingUnitTotalCol).Keys
                    RangeTot = RangeTot.Subtract(ExpandedWorksheet.Cells(0, iCol).EntireColumn)
                    If RangeTot Is Nothing Then
                        Exit Sub
                    End If
                Next
            Next

            'Quantity column, which may contain =1 formula or manually written numbers
            For Each iCol In FillVars.UserColsWithFormatting
                RangeTot = RangeTot.Subtract(ExpandedWorksheet.Cells(0, iCol).EntireColumn)
                If RangeTot Is Nothing Then
                    Exit Sub
                End If
            Next
        End If

        If ReportSettings.FontsDefined Then
            Select Case FontImageIdx
                ' This branch never uses RangeTot, so the header exclusions above have no effect
                ' here. When InitialFormatting is set, row 12's formats are copied onto the row
                ' first as a base. Each description column is then overridden cell by cell.
                Case 1 To 8
                    'Descriptions
                    If InitialFormatting Then ExpandedWorksheet.Range(12, 26, 12, MaxCol).Copy(ExpandedWorksheet.Range(RowInDetailed, 26, RowInDetailed, MaxCol), PasteType.Formats)
                    For Each SellingUnitTotalCol In ColumnDescs.Values
                        ExpandedWorksheet.Cells(RowInDetailed, SellingUnitTotalCol).Font.Bold = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontBold
                        ExpandedWorksheet.Cells(RowInDetailed, SellingUnitTotalCol).Font.Italic = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontItalic
                        ExpandedWorksheet.Cells(RowInDetailed, SellingUnitTotalCol).Font.Strikethrough = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontStrikeThrough
                        ' The boolean underline flag maps to single or no underline; no other
                        ' underline style can come from the buffer.
                        ExpandedWorksheet.Cells(RowInDetailed, SellingUnitTotalCol).Font.Underline = IIf(ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontUnderlined, UnderlineStyle.Single, UnderlineStyle.None)
                        ExpandedWorksheet.Cells(RowInDetailed, SellingUnitTotalCol).Font.Name = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontName
                        ExpandedWorksheet.Cells(RowInDetailed, SellingUnitTotalCol).Font.Size = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontSize
                        ExpandedWorksheet.Cells(RowInDetailed, SellingUnitTotalCol).HorizontalAlignment = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).Halign
                        ExpandedWorksheet.Cells(RowInDetailed, SellingUnitTotalCol).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).ForeColor)
                    Next

                    'same thing for languages
                    For Each SellingUnitTotalCol In ColumnDescLanguagesProgress.Keys
                        For Each iCol As Integer In ColumnDescLanguagesProgress(SellingUnitTotalCol).Keys
                            ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Bold = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontBold
                            ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Italic = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontItalic
                            ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Strikethrough = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontStrikeThrough
                            ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Underline = IIf(ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontUnderlined, UnderlineStyle.Single, UnderlineStyle.None)
                            ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Name = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontName
                            ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Size = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontSize
                            ExpandedWorksheet.Cells(RowInDetailed, iCol).HorizontalAlignment = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).Halign
                            ExpandedWorksheet.Cells(RowInDetailed, iCol).Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).ForeColor)
                        Next
                    Next

                ' These indices style the whole of RangeTot, so on header rows the subtracted
                ' columns keep their existing fonts and colours.
                Case 10, 12, 13, 14
                    RangeTot.Font.Bold = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontBold
                    RangeTot.Font.Italic = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontItalic
                    RangeTot.Font.Strikethrough = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontStrikeThrough
                    RangeTot.Font.Underline = IIf(ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontUnderlined, UnderlineStyle.Single, UnderlineStyle.None)
                    RangeTot.Font.Name = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontName
                    RangeTot.Font.Size = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).FontSize
                    If Not DoNotChangeHorAlign Then
                        If Not SpecialFormattingForHeaderRow Then
                            ' Each column's alignment is first reset to the one in
                            ' FirstRowInExpanded. After that, description and language columns are
                            ' overridden with the buffer's Halign.
                            For i = 26 To MaxCol
                                ExpandedWorksheet.Cells(RowInDetailed, i).HorizontalAlignment = ExpandedWorksheet.Cells(FirstRowInExpanded, i).HorizontalAlignment
                            Next

                            'Descriptions
                            For Each SellingUnitTotalCol In ColumnDescs.Values
                                ExpandedWorksheet.Cells(RowInDetailed, SellingUnitTotalCol).HorizontalAlignment = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).Halign
                            Next

                            'Same thing for description languages
                            For Each SellingUnitTotalCol In ColumnDescLanguagesProgress.Keys
                                For Each iCol As Integer In ColumnDescLanguagesProgress(SellingUnitTotalCol).Keys
                                    ExpandedWorksheet.Cells(RowInDetailed, iCol).HorizontalAlignment = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).Halign
                                Next
                            Next
                        End If

                        ' This loop sits outside the header check, so user-formatting columns get
                        ' the buffer alignment even on header rows. There they were subtracted
                        ' from RangeTot, so alignment is the only change they receive.
                        For Each iCol In FillVars.UserColsWithFormatting
                            ExpandedWorksheet.Cells(RowInDetailed, iCol).HorizontalAlignment = ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).Halign
                        Next
                    End If

                    ' For index 12 with ReportSubTotalsTitleColor on, the font colour is not set
                    ' here; it comes further down from the stored task image.
                    If FontImageIdx <> 12 OrElse Not ReportSettings.ReportSubTotalsTitleColor Then
                        RangeTot.Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).ForeColor)
                    End If


                    ' Only index 14 also gets the background fill from the buffer.
                    If FontImageIdx = 14 Then
                        RangeTot.Interior.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(ReportSettings.FontImage.BoQTaskBuffer(FontImageIdx).BackColor)
                    End If
            End Select
        End If
        ' This runs whether or not fonts are defined. On Minutes reports, for index 12 or 14, the
        ' previous row and this row (columns 26 to MaxCol) take the fill of column 26 in the row
        ' just above FirstRowInExpanded.
        If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
            Select Case FontImageIdx
                Case 12, 14
                    ExpandedWorksheet.Cells(RowInDetailed - 1, 26, RowInDetailed, MaxCol).Interior.Color = ExpandedWorksheet.Cells(FirstRowInExpanded - 1, 26).Interior.Color
            End Select

        End If

        If ReportSettings.ReportSubTotalsTitleColor Then
            If FontImageIdx = 12 Then
                ' StoredVariables is read here directly, so callers must pass it whenever an index
                ' 12 row is formatted with this setting on. Key 0 of DataMemos holds the blob ID
                ' that BlobManager turns into a task image. Only the first buffer entry's
                ' ForeColor is used; an empty buffer leaves the font colour as it was.
                If StoredVariables.DataMemos IsNot Nothing AndAlso StoredVariables.DataMemos.ContainsKey(0) Then
                    Dim ID As Byte() = StoredVariables.DataMemos(0)

                    Dim TaskImage As Ixdaza.CommonApi.BlobManagement.BoQTaskImage = QDAPI.BlobManager.GetBoqTaskImage(ID)

                    If Not TaskImage.BoQTaskBuffer Is Nothing Then
                        If TaskImage.BoQTaskBuffer.Count > 0 Then RangeTot.Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(TaskImage.BoQTaskBuffer(0).ForeColor)
                    End If
                End If
            End If
        End If


        ' AndAlso binds tighter than OrElse. The test is therefore (no per-unit prices AndAlso a
        ' WBS or CoC report) OrElse (a call-off contract that ignores the BoQ structure).
        If Not ReportSettings.ReportPricesPerUnit AndAlso ReportSettings.ReportTypeIsWBSOrCoC OrElse (ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportIgnoreBOQStructure) Then

            Select Case FontImageIdx
                Case 12, 13, 14

                    For Each SellingUnitTotalCol In ColumnQtys.Keys
                        Dim ColQty As Integer = ColumnQtys(SellingUnitTotalCol)

                        ' A quantity that is exactly 1 is hidden by giving its font the cell's
                        ' fill colour. The per-unit cost and per-unit selling price columns of the
                        ' same currency are hidden the same way. Those columns are found by
                        ' matching their row-7 tags against the tag name plus the extension that
                        ' estimate.GetExtension returns for the quantity column's own row-7 tag.
                        If ColQty >= 0 AndAlso ExpandedWorksheet.Cells(RowInDetailed, ColQty).ValueType = SpreadsheetGear.ValueType.Number AndAlso ExpandedWorksheet.Cells(RowInDetailed, ColQty).Value = 1 Then

                            ExpandedWorksheet.Cells(RowInDetailed, ColQty).Font.Color = ExpandedWorksheet.Cells(RowInDetailed, ColQty).Interior.Color


                            Dim CurrencyExtension As String = estimate.GetExtension(ExpandedWorksheet.Cells(7, ColQty).Text)

                            For jCol = 26 To MaxCol
                                Dim CurrentCellText As String = ExpandedWorksheet.Cells(7, jCol).Text

                                If CurrentCellText = "WBS_CostPerUnit" & CurrencyExtension OrElse CurrentCellText = "WBS_SellingPriceBeforeCoeffPerUnit" & CurrencyExtension Then
                                    ExpandedWorksheet.Cells(RowInDetailed, jCol).Font.Color = ExpandedWorksheet.Cells(RowInDetailed, jCol).Interior.Color
                                End If

                            Next
                        End If

                        ' Any magnitude up to 1E-50, including 0 and negative tiny values, is
                        ' replaced by 1E-50, so the cell stays numeric but non-zero. The exact-1
                        ' test above is not affected by this.
                        If ColQty >= 0 AndAlso ExpandedWorksheet.Cells(RowInDetailed, ColQty).ValueType = SpreadsheetGear.ValueType.Number AndAlso Math.Abs(ExpandedWorksheet.Cells(RowInDetailed, ColQty).Value) <= 1.0E-50 Then
                            ExpandedWorksheet.Cells(RowInDetailed, ColQty).Value = 1.0E-50

                            ' If the current format shows the value in scientific notation (for
                            ' example General showing "1E-50"), the format becomes "0" so the cell
                            ' reads 0. A format whose text has no "E" is kept.
                            If ExpandedWorksheet.Cells(RowInDetailed, ColQty).Text.Contains("E") Then
                                ExpandedWorksheet.Cells(RowInDetailed, ColQty).NumberFormat = "0"
                            End If
                        End If

                        ' Every quantity replaced just above now equals 1E-50, so this test always
                        ' passes for it. For example, a quantity of 0 becomes 1E-50, its per-unit
                        ' columns are hidden, and its total cost and selling price cells are set
                        ' to 1E-50.
                        If ColQty >= 0 AndAlso ExpandedWorksheet.Cells(RowInDetailed, ColQty).ValueType = SpreadsheetGear.ValueType.Number AndAlso Math.Abs(ExpandedWorksheet.Cells(RowInDetailed, ColQty).Value) <= 1.0E-50 Then
                            Dim CurrencyExtension As String = estimate.GetExtension(ExpandedWorksheet.Cells(7, ColQty).Text)

                            For jCol = 26 To MaxCol
                                Dim CurrentCellText As String = ExpandedWorksheet.Cells(7, jCol).Text

                                If CurrentCellText = "WBS_CostPerUnit" & CurrencyExtension OrElse CurrentCellText = "WBS_SellingPriceBeforeCoeffPerUnit" & CurrencyExtension Then
                                    ExpandedWorksheet.Cells(RowInDetailed, jCol).Font.Color = ExpandedWorksheet.Cells(RowInDetailed, jCol).Interior.Color
                                ElseIf CurrentCellText = "WBS_CostTotal" & CurrencyExtension OrElse CurrentCellText = "WBS_SellingPriceBeforeCoeffTotal" & CurrencyExtension Then
                                    ' The matching total cells are overwritten with 1E-50 whatever
                                    ' they held before, formulas included.
                                    ExpandedWorksheet.Cells(RowInDetailed, jCol).Value = 1.0E-50
                                End If
                            Next

                        End If

                    Next


            End Select
        End If
    End Sub


    ''' <summary>
    ''' Scans upward from RowInDetailed down to row 12 inclusive and stops at the first row whose
    ''' column 0 value is 24 characters long. It returns that row's column 5 value minus one. It
    ''' returns -1 when no row matches or when RowInDetailed is below 12.
    ''' </summary>
    Private Function GetRowInCondensed(ByVal RowInDetailed As Integer) As Integer
        Dim TaskCode As String = ExpandedWorksheet.Cells(RowInDetailed, 0).Value
        For i = RowInDetailed To 12 Step -1
            If Len(CStr(ExpandedWorksheet.Cells(i, 0).Value)) = 24 Then
                Return ExpandedWorksheet.Cells(i, 5).Value - 1
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Finds the header row that a total row closes by scanning upward, down to HeaderRow1, for the
    ''' nearest row whose column 16 level equals the total row's level. When LastRow is set and the
    ''' level is above 0, CondensedWorksheet row Level, column 227, gives a count of lines to add.
    ''' For example, a header found at row 40 with a count of 3 returns row 42. The result is -1
    ''' when nothing matches.
    ''' </summary>
    Private Function GetHeaderRow(ByVal TotalRow As Integer, ByVal LastRow As Boolean) As Integer
        ' The total row must carry a level in column 16; rows above it that have no entry there
        ' are skipped.
        Dim Level As Integer = CInt(DetailedValues(TotalRow, 16).Number)
        For i = TotalRow - 1 To HeaderRow1 Step -1
            If Not DetailedValues(i, 16) Is Nothing AndAlso CInt(DetailedValues(i, 16).Number) = Level Then
                If LastRow AndAlso Level > 0 Then
                    Dim CountLevels As Integer = CondensedWorksheet.Cells(Level, 227).Value
                    Return i + CountLevels - 1
                Else
                    Return i
                End If
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Writes the sum formulas of a total row into DetailedValues, then copies the template
    ''' formulas of user formula columns onto that row. A GrandHeaderRow above 0 also receives these
    ''' results. GrandTotal sums from FirstRowInExpanded. ByTotal picks plain SUMIFs over
    ''' quantity-weighted ones. IsLastLevel changes the call-off cases.
    ''' </summary>
    Private Sub CreateSumEntryOnTotal(
        ByVal TotalRow As Integer,
        ByVal GrandTotal As Boolean,
        ByVal ByTotal As Boolean,
        ByVal IsLastLevel As Boolean,
        Optional ByVal GrandHeaderRow As Integer = 0)

        ' AndAlso binds tighter than OrElse. Sums are written when user sum columns exist, or on
        ' IdiqEx call-off contracts that have selling-unit pairs.
        If Not FillVars.UserColsWithSum Is Nothing AndAlso FillVars.UserColsWithSum.Count > 0 _
                OrElse (ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.IdiqEx AndAlso SellingUnitTotalPairs.Count > 0) Then

            Dim HeaderRow As Integer = If(GrandTotal, FirstRowInExpanded, GetHeaderRow(TotalRow, True)) 'FirstRowInExpanded defined for the reports language

            ' A header lookup result of -1 skips all sum formulas, but the user-formula copy at
            ' the end still runs.
            If HeaderRow > -1 Then

                If Not FillVars.UserColsWithSum Is Nothing Then
                    For Each i As Integer In FillVars.UserColsWithSum
                        If IsLastLevel AndAlso ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso Not ReportSettings.MustReportDetailedrows AndAlso estimate.IdiqMode <> QDAPI.Estimate.IdiqModeKind.IdiqEx Then
                            'case of a consumption with no detailed rows, SUM formula not computed immediately on total line
                            'because of the sold qty may be separated from the initial quantity match
                            DetailedValues.SetNumber(TotalRow, i, 0)

                        ElseIf ByTotal Then
                            ' Sums column i over the rows between the header and the total whose
                            ' column R value equals the total row's column C value plus one. The
                            ' example assumes HeaderRow 9, TotalRow 20, target column X and ";" as
                            ' list separator. It gives =SUMIF(R$10:R$20;C$21+1;X$10:X$20), so the
                            ' range stops at the row directly above the total.
                            DetailedValues.SetFormula(
                            TotalRow, i, "=SUMIF(R$" & Format(HeaderRow + 1, "0") & ":R$" & Format(TotalRow, "0") & ListSeparator & "C$" & Format(TotalRow + 1, "0") & "+1" & ListSeparator & GetColumnAsLetters(i) & "$" & Format(HeaderRow + 1, "0") & ":" & GetColumnAsLetters(i) & "$" & Format(TotalRow, "0") & ")"
                            )

                        ElseIf ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso ReportSettings.ReportIgnoreBOQStructure Then
                            'only consider lines with no title code
                            '"2" below = case for LevelCode is at column 6

                            If ColumnQty >= 0 Then
                                ' Multiplies the total row's quantity, or 0 if that cell is not a
                                ' number, by the sum of the rows whose column R is "2". Nothing is
                                ' written when ColumnQty is negative.
                                DetailedValues.SetFormula(
                                TotalRow, i, "=IF(IsNumber(" & GetColumnAsLetters(ColumnQty) & Format(TotalRow + 1, "0") & ")" & ListSeparator & GetColumnAsLetters(ColumnQty) & Format(TotalRow + 1, "0") & ListSeparator &
                                "0) *SUMIF(R$" & Format(HeaderRow + 1, "0") & ":R$" & Format(TotalRow, "0") & ListSeparator & """2""" & ListSeparator & GetColumnAsLetters(i) & "$" & Format(HeaderRow + 1, "0") & ":" & GetColumnAsLetters(i) & "$" & Format(TotalRow, "0") & ")")
                            End If
                        Else
                            If ColumnQty >= 0 Then
                                ' This is the same criterion as the ByTotal SUMIF, but scaled by
                                ' the total row's own quantity. For example, a quantity of 3 and
                                ' children summing to 50 give 150.
                                DetailedValues.SetFormula(
                                TotalRow, i, "=IF(IsNumber(" & GetColumnAsLetters(ColumnQty) & Format(TotalRow + 1, "0") & ")" & ListSeparator & GetColumnAsLetters(ColumnQty) & Format(TotalRow + 1, "0") & ListSeparator &
                                "0) *SUMIF(R$" & Format(HeaderRow + 1, "0") & ":R$" & Format(TotalRow, "0") & ListSeparator & "C$" & Format(TotalRow + 1, "0") & "+1" & ListSeparator & GetColumnAsLetters(i) & "$" & Format(HeaderRow + 1, "0") & ":" & GetColumnAsLetters(i) & "$" & Format(TotalRow, "0") & ")"
                                )

                                If GrandHeaderRow > 0 Then
                                    ' A cell formatted as text ("@") would keep the formula as
                                    ' literal text, so it is switched to General before the
                                    ' reference to the total cell is written.
                                    If ExpandedWorksheet.Cells(GrandHeaderRow, i).NumberFormat = "@" Then ExpandedWorksheet.Cells(GrandHeaderRow, i).NumberFormat = "General"
                                    ExpandedWorksheet.Cells(GrandHeaderRow, i).Formula = "=" & ExpandedWorksheet.Cells(TotalRow, i).Address
                                End If
                            End If
                        End If
                    Next
                End If

                If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract AndAlso estimate.IdiqMode = QDAPI.Estimate.IdiqModeKind.IdiqEx Then
                    'to restrain the number of lines in each totals: when the consumption mode is set to Sold Quantities by selling Units only, we only add 2 lines (qty and total with origin selling unit) per
                    'title. This variable is used to identify which selling unit is the origin of each qty and get the pending consumption from it.
                    Dim RoundingsStruc = estimate.GetRoundingLevels
                    For Each SellingUnitTotalCol In SellingUnitTotalPairs.Keys
                        Dim SellingUnitQtyCol As Integer = SellingUnitTotalPairs(SellingUnitTotalCol)

                        ' On the last level the SUMIF criterion is column C plus 2 instead of plus
                        ' 1.
                        Dim AdditionToTotalRow As String = If(IsLastLevel, "+2", "+1")
                        If ColumnQty >= 0 Then

                            If ByTotal Then
                                ' The summed selling-unit quantities are divided by the total
                                ' row's quantity and rounded to RoundingDecimalsInBoQ, which gives
                                ' a per-unit value.
                                DetailedValues.SetFormula(
                                   TotalRow, SellingUnitTotalCol, "=Round(SUMIF(R$" & Format(HeaderRow + 1, "0") & ":R$" & Format(TotalRow, "0") & ListSeparator & "C$" & Format(TotalRow + 1, "0") & AdditionToTotalRow & ListSeparator & GetColumnAsLetters(SellingUnitQtyCol) & "$" & Format(HeaderRow + 1, "0") & ":" & GetColumnAsLetters(SellingUnitQtyCol) & "$" & Format(TotalRow, "0") & ")/" &
                                   GetColumnAsLetters(ColumnQty) & Format(TotalRow + 1, "0") & ListSeparator & RoundingsStruc.RoundingDecimalsInBoQ & ")")
                            Else
                                DetailedValues.SetFormula(
                                   TotalRow, SellingUnitTotalCol, "=SUMIF(R$" & Format(HeaderRow + 1, "0") & ":R$" & Format(TotalRow, "0") & ListSeparator & "C$" & Format(TotalRow + 1, "0") & AdditionToTotalRow & ListSeparator & GetColumnAsLetters(SellingUnitQtyCol) & "$" & Format(HeaderRow + 1, "0") & ":" & GetColumnAsLetters(SellingUnitQtyCol) & "$" & Format(TotalRow, "0") & ")")
                            End If

                            ' The quantity column on the total row becomes quantity times the
                            ' per-unit total column, rounded the same way. There is no circular
                            ' reference, because the SUMIF ranges above end one row before the
                            ' total.
                            DetailedValues.SetFormula(
                               TotalRow, SellingUnitQtyCol, "=Round(IF(IsNumber(" & GetColumnAsLetters(ColumnQty) & Format(TotalRow + 1, "0") & ")" & ListSeparator &
                               GetColumnAsLetters(ColumnQty) & Format(TotalRow + 1, "0") & ListSeparator & "0) *" & GetColumnAsLetters(SellingUnitTotalCol) & "$" & Format(TotalRow + 1, "0") & ListSeparator & RoundingsStruc.RoundingDecimalsInBoQ & ")")
                        End If
                    Next

                End If

            End If
        End If


        'with a formula !!! like => w=x*2

        'Kopieren Formeln unter NettTotal

        If Not FillVars.UserColsWithFormula Is Nothing AndAlso FillVars.UserColsWithFormula.Count > 0 Then
            ' This block does not depend on the sum condition or on the header lookup.
            For Each iCol As Integer In FillVars.UserColsWithFormula.Keys

                ' Row 2 must read "x" and row 4 must hold a real formula starting with "=".
                ' Columns holding plain values in row 4 are not copied.
                If ExpandedWorksheet.Cells(2, iCol).Text = "x" AndAlso ExpandedWorksheet.Cells(4, iCol).Formula.StartsWith("=") Then
                    ' Only the formula is pasted, and its relative references shift to the target
                    ' row as they would in an ordinary copy.
                    ExpandedWorksheet.Cells(4, iCol).Copy(ExpandedWorksheet.Cells(TotalRow, iCol), PasteType.Formulas)

                    If GrandHeaderRow > 0 Then
                        ' The grand header cell is switched from text format first so the pasted
                        ' formula is evaluated rather than shown as text.
                        If ExpandedWorksheet.Cells(GrandHeaderRow, iCol).NumberFormat = "@" Then ExpandedWorksheet.Cells(GrandHeaderRow, iCol).NumberFormat = "General"
                        ExpandedWorksheet.Cells(4, iCol).Copy(ExpandedWorksheet.Cells(GrandHeaderRow, iCol), PasteType.Formulas)
                    End If
                End If


            Next
        End If

    End Sub


End Class
End Namespace
