' Converts a cash-flow worksheet from its older row layout to the newer one in place. It inserts
' rows, writes text markers in column index 8 (column I), and then formats and fills the new
' sections. ConformToNewVersion7040086 works in rounds: it inserts rows at offsets computed from
' NbRows, writes markers, and calls GetRowMnemonics for fresh row positions before the next round,
' so later steps read positions from CashMnemonics instead of recomputing offsets. Where two
' inserts are computed from the same positions, the lower row is inserted first so the second
' index stays valid. The final positions go back to the caller through the ByRef RowPositions, and
' PushFormulasOnTotals writes column SUM formulas into a section's total row.
Imports System.IO

Imports SpreadsheetGear

Imports Ixdaza
Imports QdvRtApi
Imports QDAPI

Imports QdvRt.CommonApi
Imports QdvRt.CommonApi.TTGeneral
Imports MelneRia

Imports System.Math

Partial Public Class EstimateCalculation

    ' Purpose : Take the Cash sheet of a given file, with its original 2015 structure,
    '           and add what's needed to make it work with the new 7040086 structure.
    '           Note that this is structured somewhat differently than most QD upgrades.
    '           Here we ADD things to the file to make it work with the current
    '           version; most upgrades REMOVE stuff that doesn't work with the new
    '           version.  The advantage of adding the added stuff RATHER than deleting
    '           the original content is that we can then read the old content to
    '           populate the new stuff.  We therefore only have one version of everything.
    ' Add few rows in Outcome Section.
    Private Sub ConformToNewVersion7040086(ByRef CashData As IWorksheet, ByVal NbRows As Integer, _
                                           ByRef RowPositions As CashMnemonics)

        ' RowNb stays 0 throughout; it is only passed to GetRowMnemonics on each refresh.
        Dim RowNb As Integer = 0
        Dim CellRange As IRange
        Dim r As IRange

        r = CashData.Range
        ' SpreadsheetGear's Cells and numeric Range arguments are zero-based, while A1 strings are
        ' one-based. With NbRows = 5 this string is "28:37", which opens zero-based rows 27 to 36.
        ' The first nine later receive a copy of the additional outcome block, and the tenth stays
        ' as a spacer.
        r(18 + NbRows * 2 & ":" & 18 + NbRows * 2 + 9).EntireRow.Insert(InsertShiftDirection.Down)

        ' Markers go just below the inserted block, at base 27 + 2*NbRows. With NbRows = 5 the
        ' base is 37, giving Header_AdditionalOutcome 37, Total_AdditionalOutcome 45,
        ' Header_Invoicing 46, Total_Invoicing 55, Header_Income 56 and Total_Income 65. Later
        ' steps find these rows through the RowPositions fields of the same names.
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2, 8).Value = "Header_AdditionalOutcome"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8, 8).Value = "Total_AdditionalOutcome"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 1, 8).Value = "Header_Invoicing"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8, 8).Value = "Total_Invoicing"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8 + 1, 8).Value = "Header_Income"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8 + 2 + 8, 8).Value = "Total_Income"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8 + 2 + 8 + 2, 8).Value = "Cumulative_Outcome"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8 + 2 + 8 + 2 + 2, 8).Value = "Cumulative_Income"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8 + 2 + 8 + 2 + 2 + 2, 8).Value = "Overall_CashFlow"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8 + 2 + 8 + 2 + 2 + 2 + 2, 8).Value = "Interest"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8 + 2 + 8 + 2 + 2 + 2 + 2 + 1, 8).Value = "Financial_Charges"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8 + 2 + 8 + 2 + 2 + 2 + 2 + 1 + 2, 8).Value = "Invoicing_Minus_Liabilities"
        CashData.Cells(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8 + 2 + 8 + 2 + 2 + 2 + 2 + 1 + 2 + 1, 8).Value = "Income_Minus_Liabilities"

        ' Inserts a spacer above Header_Income (base + 19), pushing it and every marker below down
        ' one row. This lower insert comes first so that the next line's index, computed from the
        ' same base, still lands on Header_Invoicing.
        CashData.Range(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 2 + 8 + 1, 0).EntireRow.Insert(InsertShiftDirection.Down)
        ' Inserts a spacer above Header_Invoicing. With NbRows = 5, Total_AdditionalOutcome stays
        ' at 45, row 46 is blank, Header_Invoicing moves to 47, Total_Invoicing to 56 and
        ' Header_Income to 58.
        CashData.Range(21 + NbRows + 1 + 2 + NbRows + 1 + 2 + 8 + 1, 0).EntireRow.Insert(InsertShiftDirection.Down)

        ' Positions are re-read because the two inserts moved every marker from Header_Invoicing
        ' downward.
        RowPositions = GetRowMnemonics(CashData, RowNb)

        CellRange = CashData.Range(RowPositions.Header_AdditionalOutcome, 1, RowPositions.Header_AdditionalOutcome, 19)
        CellRange.Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continous
        CellRange.Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Thin

        ' Clears the header row on both sides of column index 8, so the marker survives while any
        ' old content in that row goes.
        CashData.Range(RowPositions.Header_AdditionalOutcome, 1, RowPositions.Header_AdditionalOutcome, 7).ClearContents()
        CashData.Range(RowPositions.Header_AdditionalOutcome, 9, RowPositions.Header_AdditionalOutcome, 254).ClearContents()

        ' The new header takes its fill colour from the liabilities header so the sections match.
        CellRange.Interior.Color = CashData.Cells(RowPositions.Header_Liabilities, 1).Interior.Color
        CashData.Cells(RowPositions.Header_AdditionalOutcome, 1).Font.Bold = True

        CellRange.Locked = True

        ' The column 18 (S) total sums A1 rows Header+2 to Total, which are zero-based rows
        ' Header+1 to Total-1, the data rows only; with header 37 and total 45 that is S$39:S$45.
        ' Integer + String parts such as Header_AdditionalOutcome + 2.ToString() and
        ' Total_Outcome.ToString() + 1 are numeric additions under VB's + rules. So the trailing
        ' term is the A1 row of Total_Outcome.
        r = CashData.Cells(RowPositions.Total_AdditionalOutcome, 18)
        r.Formula = "=SUM(S$" & RowPositions.Header_AdditionalOutcome + 2.ToString() _
                    & ":S$" & RowPositions.Total_AdditionalOutcome.ToString() & ")" _
                    + "+S$" & RowPositions.Total_Outcome.ToString() + 1

        ' The column 19 (T) total builds the same sum and Total_Outcome term in column T. It also
        ' adds the column S total of this same row, since Total_AdditionalOutcome + 1 is that
        ' row's A1 number.
        r = CashData.Cells(RowPositions.Total_AdditionalOutcome, 19)
        r.Formula = "=SUM(T$" & RowPositions.Header_AdditionalOutcome + 2.ToString() _
                    & ":T$" & RowPositions.Total_AdditionalOutcome.ToString() & ")" _
                    + "+T$" & RowPositions.Total_Outcome.ToString() + 1 & "+S$" & RowPositions.Total_AdditionalOutcome + 1.ToString()
        CashData.Range(RowPositions.Total_AdditionalOutcome, 1, RowPositions.Total_AdditionalOutcome, 19).Interior.Color _
            = CashData.Cells(RowPositions.Header_Liabilities, 1).Interior.Color

        ' Borders run across columns 1 to 4 from the header through the total row.
        CellRange = CashData.Range(RowPositions.Header_AdditionalOutcome, 1, RowPositions.Total_AdditionalOutcome, 4)
        CellRange.Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.Continous
        CellRange.Borders(BordersIndex.EdgeRight).Weight = BorderWeight.Medium
        CellRange.Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.Continous
        CellRange.Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin

        ' Columns 2 to 4 of the data rows get the -2 fill and are locked.
        CellRange = CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 2, RowPositions.Total_AdditionalOutcome - 1, 4)
        CellRange.Interior.ColorIndex = -2
        CellRange.Locked = True

        CellRange = CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1, RowPositions.Total_AdditionalOutcome - 1, 19)
        CellRange.Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle.Continous
        CellRange.Borders(BordersIndex.InsideHorizontal).Weight = BorderWeight.Thin

        ' Columns 1 and 5 to 19 of the data rows are unlocked so they stay editable when the sheet
        ' is protected.
        CellRange = CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1, RowPositions.Total_AdditionalOutcome - 1, 1)
        CellRange.Interior.ColorIndex = 34
        CellRange.Locked = False

        CellRange = CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 5, RowPositions.Total_AdditionalOutcome - 1, 19)
        CellRange.Interior.ColorIndex = 34
        CellRange.Locked = False

        CellRange = CashData.Range(RowPositions.Header_AdditionalOutcome, 5, RowPositions.Total_AdditionalOutcome, 7)
        CellRange.Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.Continous
        CellRange.Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin

        ' Columns 6 and 7 of the data rows get two-decimal numbers, right-aligned.
        CellRange = CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 6, RowPositions.Total_AdditionalOutcome - 1, 7)
        CellRange.NumberFormat = "#,##0.00"
        CellRange.HorizontalAlignment = HAlign.Right
        ' Each cell in columns 2 to 5 of the new data rows takes its number format and alignment
        ' from the first data row of the liabilities section. This way the new rows follow
        ' whatever format that row holds.
        For j As Integer = 2 To 5
            For i As Integer = RowPositions.Header_AdditionalOutcome + 1 To RowPositions.Total_AdditionalOutcome - 1
                CellRange = CashData.Range(i, j, i, j)
                CellRange.NumberFormat = CashData.Cells(RowPositions.Header_Liabilities + 1, j).NumberFormat
                CellRange.HorizontalAlignment = CashData.Cells(RowPositions.Header_Liabilities + 1, j).HorizontalAlignment
            Next i
        Next j


        ' Duplicates the finished additional outcome block into the rows opened at the start. With
        ' NbRows = 5 the source is "38:46" (zero-based 37 to 45, header to total) and the target
        ' is "28:36" (zero-based 27 to 35); the Integer + String parts again add numerically. Both
        ' addresses come from NbRows, so they hold only while no row has been inserted above them
        ' since the first insert.
        CashData.Range(18 + NbRows * 2 + 9 + 1.ToString() & ":" & 18 + NbRows * 2 + 9 + 1 + 8.ToString()).Copy(CashData.Range(18 + (NbRows * 2).ToString() & ":" & 18 + NbRows * 2 + 8.ToString), PasteType.All, PasteOperation.None, False, False)

        ' The copy carried the additional outcome markers along, and these writes replace them at
        ' the copied header (27 for NbRows = 5) and total (35). That leaves 36 as the spacer
        ' before Header_AdditionalOutcome.
        CashData.Cells(18 + NbRows * 2 - 1, 8).Value = "Header_AdditionalLiability"
        CashData.Cells(18 + NbRows * 2 - 1 + 8, 8).Value = "Total_AdditionalLiability"

        ' Empties column 1 of the seven copied data rows, and columns 8 and 9 of the first one.
        CashData.Range(18 + NbRows * 2, 1, 18 + NbRows * 2 + 6, 1).ClearContents()
        CashData.Range(18 + NbRows * 2, 8, 18 + NbRows * 2, 8 + 1).ClearContents()

        ' A refresh is needed to pick up the two additional liability markers.
        RowPositions = GetRowMnemonics(CashData, RowNb)

        'Copy Outcome+AditionalOutcome Part to Invoicing and Income Part

        Dim RangeSource As IRange = CashData.Range(RowPositions.Header_AdditionalOutcome - 1, 1, RowPositions.Header_AdditionalOutcome + 1, 255)

        ' Header formats, with one row above and one below, are stamped onto the invoicing and
        ' income headers. Those sections hold one more row between header and total than
        ' additional outcome does. So the row under each header takes the header-adjacent format,
        ' and the body copy starts at Header+2.
        CellRange = CashData.Range(RowPositions.Header_Invoicing - 1, 1, RowPositions.Header_Invoicing + 1, 255)
        RangeSource.Copy(CellRange, PasteType.Formats, PasteOperation.None, False, False)

        CellRange = CashData.Range(RowPositions.Header_Income - 1, 1, RowPositions.Header_Income + 1, 255)
        RangeSource.Copy(CellRange, PasteType.Formats, PasteOperation.None, False, False)


        ' The additional outcome rows from Header+1 to Total (38 to 45 with NbRows = 5) land on
        ' invoicing rows Header+2 to Total (49 to 56). The total row therefore keeps the total
        ' formatting.
        RangeSource = CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1, RowPositions.Total_AdditionalOutcome, 255)
        CellRange = CashData.Range(RowPositions.Header_Invoicing + 2, 1, RowPositions.Total_Invoicing, 255)
        RangeSource.Copy(CellRange, PasteType.Formats, PasteOperation.None, False, False)
        CellRange = CashData.Range(RowPositions.Header_Income + 2, 1, RowPositions.Total_Income, 255)
        RangeSource.Copy(CellRange, PasteType.Formats, PasteOperation.None, False, False)

        ' Only the formulas of columns 2 to 4 of one data row are copied. Pasting a single row
        ' into the taller target repeats it on every row between each header and total.
        RangeSource = CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 2, RowPositions.Header_AdditionalOutcome + 1, 4)
        CellRange = CashData.Range(RowPositions.Header_Invoicing + 1, 2, RowPositions.Total_Invoicing - 1, 4)
        RangeSource.Copy(CellRange, PasteType.Formulas, PasteOperation.None, False, False)
        CellRange = CashData.Range(RowPositions.Header_Income + 1, 2, RowPositions.Total_Income - 1, 4)
        RangeSource.Copy(CellRange, PasteType.Formulas, PasteOperation.None, False, False)


        ' Tidies the top block: B3:R4 becomes one merged cell, and the inner vertical lines of
        ' B5:R10 are removed.
        CashData.Range("B3:R4").Merge()
        CashData.Range("B5:R10").Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None

        ' The existing header labels in columns 2 to 17 lose their bold.
        CashData.Range(RowPositions.Header_Liabilities, 2, RowPositions.Header_Liabilities, 17).Font.Bold = False

        CashData.Range(RowPositions.Header_Outcome, 2, RowPositions.Header_Outcome, 17).Font.Bold = False

        ' In the liabilities and outcome sections, columns 8 to 17 lose inner vertical lines and
        ' the data rows get fill index 14.
        CashData.Range(RowPositions.Header_Liabilities, 8, RowPositions.Total_Liabilities, 17).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
        CashData.Range(RowPositions.Header_Liabilities + 1, 8, RowPositions.Total_Liabilities - 1, 17).Interior.ColorIndex = 14
        CashData.Range(RowPositions.Header_Liabilities, 8, RowPositions.Total_Liabilities, 17).Borders(BordersIndex.EdgeLeft).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_Outcome, 8, RowPositions.Total_Outcome, 17).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
        CashData.Range(RowPositions.Header_Outcome + 1, 8, RowPositions.Total_Outcome - 1, 17).Interior.ColorIndex = 14

        CashData.Range(RowPositions.Header_Outcome, 9, RowPositions.Total_Outcome, 17).Borders(BordersIndex.EdgeLeft).Weight = BorderWeight.Thin

        CashData.Range(RowPositions.Header_Liabilities, 7, RowPositions.Total_Liabilities, 7).Borders(BordersIndex.EdgeRight).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_Outcome, 7, RowPositions.Total_Outcome, 7).Borders(BordersIndex.EdgeRight).Weight = BorderWeight.Thin

        ' Runs after the format copies and the unlocking above, so columns 10 to 17 of these two
        ' sections end up locked.
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 10, RowPositions.Total_AdditionalOutcome - 1, 17).Interior.ColorIndex = 14
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 10, RowPositions.Total_AdditionalOutcome - 1, 17).Locked = True

        CashData.Range(RowPositions.Header_Income + 1, 10, RowPositions.Total_Income - 1, 17).Interior.ColorIndex = 14
        CashData.Range(RowPositions.Header_Income + 1, 10, RowPositions.Total_Income - 1, 17).Locked = True

        ' Restores thin inner vertical lines over columns 7 to 17 in each of the four added
        ' sections.
        CashData.Range(RowPositions.Header_AdditionalLiability, 7, RowPositions.Total_AdditionalLiability, 17).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_AdditionalOutcome, 7, RowPositions.Total_AdditionalOutcome, 17).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_Invoicing, 7, RowPositions.Total_Invoicing, 17).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_Income, 7, RowPositions.Total_Income, 17).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin

        CashData.Range("K5:K10").HorizontalAlignment = HAlign.Center
        CashData.Range("K5:K10").Font.Bold = False
        CashData.Range("K5:K10").WrapText = False
        CashData.Range("B5:B10").ClearContents()

        CashData.Range("I:I").WrapText = False

        ' Copies column 2 of the interest and financial charges rows across columns 9 to 17; the
        ' one-column source is repeated in each target column.
        CashData.Range(RowPositions.Interest, 2, RowPositions.Financial_Charges, 2).Copy(CashData.Range(RowPositions.Interest, 9, RowPositions.Financial_Charges, 17))

        ' On the summary rows below the sections, inner vertical lines in columns 1 to 17 are
        ' removed.
        CashData.Range(RowPositions.Cumulative_Outcome, 1, RowPositions.Cumulative_Outcome, 17).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
        CashData.Range(RowPositions.Cumulative_Income, 1, RowPositions.Cumulative_Income, 17).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
        CashData.Range(RowPositions.Overall_CashFlow, 1, RowPositions.Overall_CashFlow, 17).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None

        CashData.Range(RowPositions.Interest, 1, RowPositions.Financial_Charges, 6).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
        CashData.Range(RowPositions.Interest, 9, RowPositions.Financial_Charges, 17).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
        CashData.Range(RowPositions.Financial_Charges, 1, RowPositions.Financial_Charges, 5).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None

        CashData.Range(RowPositions.Invoicing_Minus_Liabilities, 1, RowPositions.Invoicing_Minus_Liabilities, 17).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None
        CashData.Range(RowPositions.Income_Minus_Liabilities, 1, RowPositions.Income_Minus_Liabilities, 17).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.None

        ' On the same summary rows, thin vertical lines are kept only across columns 17 to 20.
        CashData.Range(RowPositions.Cumulative_Outcome, 17, RowPositions.Cumulative_Outcome, 20).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Cumulative_Income, 17, RowPositions.Cumulative_Income, 20).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Overall_CashFlow, 17, RowPositions.Overall_CashFlow, 20).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Interest, 17, RowPositions.Interest, 20).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Financial_Charges, 17, RowPositions.Financial_Charges, 20).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin

        CashData.Range(RowPositions.Invoicing_Minus_Liabilities, 17, RowPositions.Invoicing_Minus_Liabilities, 20).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Income_Minus_Liabilities, 17, RowPositions.Income_Minus_Liabilities, 20).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin

        ' Adds a row under the income header, using zero-based row 12 as a template, then resets
        ' its fill, locks it and empties it. Income goes before additional outcome because it lies
        ' lower, so the Header_AdditionalOutcome index read earlier is still correct. Row 12 lies
        ' above every insert, so the template never moves.
        CashData.Range(RowPositions.Header_Income + 1, 0).EntireRow.Insert(InsertShiftDirection.Down)
        CashData.Range(12, 0, 12, 19).Copy(CashData.Range(RowPositions.Header_Income + 1, 0, RowPositions.Header_Income + 1, 19), PasteType.All, PasteOperation.None, False, False)
        CashData.Range(RowPositions.Header_Income + 1, 1, RowPositions.Header_Income + 1, 19).Interior.ColorIndex = -2
        CashData.Range(RowPositions.Header_Income + 1, 1, RowPositions.Header_Income + 1, 19).Locked = True
        CashData.Range(RowPositions.Header_Income + 1, 1, RowPositions.Header_Income + 1, 19).ClearContents()

        ' Gives the new row its own top and bottom lines, a divider between columns 9 and 10, and
        ' two-decimal numbers in columns 6 and 7.
        CashData.Range(RowPositions.Header_Income + 1, 1, RowPositions.Header_Income + 1, 19).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continous
        CashData.Range(RowPositions.Header_Income + 1, 1, RowPositions.Header_Income + 1, 19).Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_Income + 1, 1, RowPositions.Header_Income + 1, 19).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continous
        CashData.Range(RowPositions.Header_Income + 1, 1, RowPositions.Header_Income + 1, 19).Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_Income + 1, 1).HorizontalAlignment = HAlign.Right
        CashData.Range(RowPositions.Header_Income + 1, 9, RowPositions.Header_Income + 1, 10).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.Continous
        CashData.Range(RowPositions.Header_Income + 1, 9, RowPositions.Header_Income + 1, 10).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_Income + 1, 6, RowPositions.Header_Income + 1, 7).NumberFormat = "#,##0.00"
        CashData.Range(RowPositions.Header_Income + 1, 6, RowPositions.Header_Income + 1, 7).HorizontalAlignment = HAlign.Right

        ' The same template row treatment is applied under the additional outcome header.
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 0).EntireRow.Insert(InsertShiftDirection.Down)
        CashData.Range(12, 0, 12, 19).Copy(CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 0, RowPositions.Header_AdditionalOutcome + 1, 19), PasteType.All, PasteOperation.None, False, False)
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1, RowPositions.Header_AdditionalOutcome + 1, 19).Interior.ColorIndex = -2
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1, RowPositions.Header_AdditionalOutcome + 1, 19).Locked = True
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1, RowPositions.Header_AdditionalOutcome + 1, 19).ClearContents()

        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1, RowPositions.Header_AdditionalOutcome + 1, 19).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.Continous
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1, RowPositions.Header_AdditionalOutcome + 1, 19).Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1, RowPositions.Header_AdditionalOutcome + 1, 19).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.Continous
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1, RowPositions.Header_AdditionalOutcome + 1, 19).Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 1).HorizontalAlignment = HAlign.Right
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 9, RowPositions.Header_AdditionalOutcome + 1, 10).Borders(BordersIndex.InsideVertical).LineStyle = LineStyle.Continous
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 9, RowPositions.Header_AdditionalOutcome + 1, 10).Borders(BordersIndex.InsideVertical).Weight = BorderWeight.Thin
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 6, RowPositions.Header_AdditionalOutcome + 1, 7).NumberFormat = "#,##0.00"
        CashData.Range(RowPositions.Header_AdditionalOutcome + 1, 6, RowPositions.Header_AdditionalOutcome + 1, 7).HorizontalAlignment = HAlign.Right

        ' Both inserts shifted every total below them, so positions are refreshed before column 5
        ' (F) of each total row gets a whole-number format with general alignment.
        RowPositions = GetRowMnemonics(CashData, RowNb)
        CashData.Range(RowPositions.Total_Liabilities, 5).NumberFormat = "#,##0"
        CashData.Range(RowPositions.Total_Liabilities, 5).HorizontalAlignment = HAlign.General
        CashData.Range(RowPositions.Total_Outcome, 5).NumberFormat = "#,##0"
        CashData.Range(RowPositions.Total_Outcome, 5).HorizontalAlignment = HAlign.General

        CashData.Range(RowPositions.Total_AdditionalLiability, 5).NumberFormat = "#,##0"
        CashData.Range(RowPositions.Total_AdditionalLiability, 5).HorizontalAlignment = HAlign.General
        CashData.Range(RowPositions.Total_AdditionalOutcome, 5).NumberFormat = "#,##0"
        CashData.Range(RowPositions.Total_AdditionalOutcome, 5).HorizontalAlignment = HAlign.General

        CashData.Range(RowPositions.Total_Invoicing, 5).NumberFormat = "#,##0"
        CashData.Range(RowPositions.Total_Invoicing, 5).HorizontalAlignment = HAlign.General
        CashData.Range(RowPositions.Total_Income, 5).NumberFormat = "#,##0"
        CashData.Range(RowPositions.Total_Income, 5).HorizontalAlignment = HAlign.General

    End Sub


    ''' <summary>
    ''' Writes into the Bottom row a SUM for each column from 18 to LastColumn, and for column 5
    ''' (plus 6 and 7 when asked). Each formula sums its own column over A1 rows Header+2 to Bottom,
    ''' which are zero-based rows Header+1 to Bottom-1, so the total cell is never inside its own
    ''' range. If LastColumn is below 18, the loop writes nothing.
    ''' </summary>
    Private Sub PushFormulasOnTotals(ByRef TheSheet As IWorksheet, _
                                     ByVal Header As Integer, _
                                     ByVal Bottom As Integer, _
                                     ByVal LastColumn As Integer, _
                                     ByVal AlsoPlaceFormulasInCols6And7 As Boolean)
        Dim i As Integer

        ' Example: Header = 37 and Bottom = 45 give =SUM($X$39:$X$45), where X is whatever
        ' GetColumnAsLetters returns for the column index.
        For i = 18 To LastColumn
            TheSheet.Cells(Bottom, i).Formula = "=SUM($" + Global.QDAPI.Common.GetColumnAsLetters(i) + "$" + (Header + 2).ToString() + _
                                                ":$" + Global.QDAPI.Common.GetColumnAsLetters(i) + "$" + Bottom.ToString() + ")"
        Next

        ' Cells(Bottom, 5) is column F in A1 terms, so the letter in the formula matches the
        ' zero-based index; likewise G is index 6 and H is index 7.
        TheSheet.Cells(Bottom, 5).Formula = "=SUM($F$" + (Header + 2).ToString() + ":$F$" + Bottom.ToString() + ")"
        If AlsoPlaceFormulasInCols6And7 = True Then
            TheSheet.Cells(Bottom, 6).Formula = "=SUM($G$" + (Header + 2).ToString() + ":$G$" + Bottom.ToString() + ")"
            TheSheet.Cells(Bottom, 7).Formula = "=SUM($H$" + (Header + 2).ToString() + ":$H$" + Bottom.ToString() + ")"
        End If

    End Sub

End Class
