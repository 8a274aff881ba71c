' Fills the label cells of the cash-flow worksheet with formulas that point at cells on a sheet
' named QDV_Names, so each caption shows whatever text that sheet holds and follows it when it
' changes. Most target rows come from the CashMnemonics positions passed in, while a few captions
' sit at fixed addresses near the top and in column K. The method only writes formulas and
' computes no values, so QDV_Names must exist in the same workbook for the references to resolve.
' Some cells are written twice, so the order of the statements decides which label stays.
Imports Ixdaza.Gantt
Imports LorsaTro.Data
Imports LorsaTroWVApearence
Imports Ixdaza.CommonApi
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports Ixdaza.CommonApi.QdvCommonApi

Partial Public Class EstimateCalculation

#Region "Private Methods - Currency"

    ''' <summary>
    ''' Header rows get a title in column 1, the date captions in columns 2 to 4, and captions in
    ''' columns 5 to 7; total and derived rows get only a column-1 title. Row numbers are read from
    ''' RowPositions, so it must already hold the final layout rows before this runs, and if two
    ''' positions coincide the later write to that cell wins.
    ''' </summary>
    Private Sub PlaceLocalizedNAmes(ByRef CashData As IWorksheet, ByRef RowPositions As CashMnemonics)

#Region "RowTitles"
        ' The additional-liability, additional-outcome, invoicing and income headers all take L3
        ' to L5 in columns 5 to 7; the liability and outcome headers get L14 to L16 there instead,
        ' further down.
        CashData.Cells(RowPositions.Header_AdditionalLiability, 5).Formula = "=QDV_Names!$L$3"
        CashData.Cells(RowPositions.Header_AdditionalLiability, 6).Formula = "=QDV_Names!$L$4"
        CashData.Cells(RowPositions.Header_AdditionalLiability, 7).Formula = "=QDV_Names!$L$5"
        CashData.Cells(RowPositions.Header_AdditionalLiability, 1).Formula = "=QDV_Names!$L$7"

        CashData.Cells(RowPositions.Header_AdditionalOutcome, 5).Formula = "=QDV_Names!$L$3"
        CashData.Cells(RowPositions.Header_AdditionalOutcome, 6).Formula = "=QDV_Names!$L$4"
        CashData.Cells(RowPositions.Header_AdditionalOutcome, 7).Formula = "=QDV_Names!$L$5"
        CashData.Cells(RowPositions.Header_AdditionalOutcome, 1).Formula = "=QDV_Names!$L$1"

        CashData.Cells(RowPositions.Header_Liabilities, 1).Formula = "=QDV_Names!$F$1"
        CashData.Cells(RowPositions.Total_Liabilities, 1).Formula = "=QDV_Names!$F$2"

        CashData.Cells(RowPositions.Header_Invoicing, 1).Formula = "=QDV_Names!$L$2"
        CashData.Cells(RowPositions.Header_Invoicing, 5).Formula = "=QDV_Names!$L$3"
        CashData.Cells(RowPositions.Header_Invoicing, 6).Formula = "=QDV_Names!$L$4"
        CashData.Cells(RowPositions.Header_Invoicing, 7).Formula = "=QDV_Names!$L$5"


        CashData.Cells(RowPositions.Header_Income, 1).Formula = "=QDV_Names!$L$6"
        CashData.Cells(RowPositions.Header_Income, 5).Formula = "=QDV_Names!$L$3"
        CashData.Cells(RowPositions.Header_Income, 6).Formula = "=QDV_Names!$L$4"
        CashData.Cells(RowPositions.Header_Income, 7).Formula = "=QDV_Names!$L$5"


        CashData.Cells(RowPositions.Header_Outcome, 1).Formula = "=QDV_Names!$F$3"
        CashData.Cells(RowPositions.Total_Outcome, 1).Formula = "=QDV_Names!$F$4"
        ' These column-1 titles for the additional-outcome, invoicing and income totals are
        ' replaced later by L23, L24 and L25, because the last assignment to a cell wins; for
        ' example Total_Invoicing ends up showing QDV_Names!L24, not F6.
        CashData.Cells(RowPositions.Total_AdditionalOutcome, 1).Formula = "=QDV_Names!$F$5"
        CashData.Cells(RowPositions.Total_Invoicing, 1).Formula = "=QDV_Names!$F$6"
        CashData.Cells(RowPositions.Total_Income, 1).Formula = "=QDV_Names!$F$7"


        CashData.Cells(RowPositions.Cumulative_Outcome, 1).Formula = "=QDV_Names!$F$8"
        CashData.Cells(RowPositions.Cumulative_Income, 1).Formula = "=QDV_Names!$F$9"
        CashData.Cells(RowPositions.Overall_CashFlow, 1).Formula = "=QDV_Names!$F$10"
        CashData.Cells(RowPositions.Interest, 1).Formula = "=QDV_Names!$F$11"
        CashData.Cells(RowPositions.Financial_Charges, 1).Formula = "=QDV_Names!$F$12"
        CashData.Cells(RowPositions.Invoicing_Minus_Liabilities, 1).Formula = "=QDV_Names!$F$13"
        CashData.Cells(RowPositions.Income_Minus_Liabilities, 1).Formula = "=QDV_Names!$F$14"

        ' Interest and financial charges share one caption, F15, in column 6.
        CashData.Cells(RowPositions.Interest, 6).Formula = "=QDV_Names!$F$15"
        CashData.Cells(RowPositions.Financial_Charges, 6).Formula = "=QDV_Names!$F$15"

        ' These cells use fixed A1 addresses, so they do not move with RowPositions; C4 to E4 draw
        ' on L11 to L13, the same captions used for the date columns of each header.
        CashData.Cells("B3").Formula = "=QDV_Names!$L$8"
        CashData.Cells("B4").Formula = "=QDV_Names!$L$10"
        CashData.Cells("C4").Formula = "=QDV_Names!$L$11"
        CashData.Cells("D4").Formula = "=QDV_Names!$L$12"
        CashData.Cells("E4").Formula = "=QDV_Names!$L$13"

        CashData.Cells("K5").Formula = "=QDV_Names!$L$17"
        CashData.Cells("K6").Formula = "=QDV_Names!$L$18"

        CashData.Cells("K7").Formula = "=QDV_Names!$L$11"
        CashData.Cells("K8").Formula = "=QDV_Names!$L$13"
        CashData.Cells("K9").Formula = "=QDV_Names!$L$21"
        ' Overwrites the F-column titles set above for three of these totals; the
        ' additional-liability total gets its title only here.
        CashData.Cells(RowPositions.Total_AdditionalLiability, 1).Formula = "=QDV_Names!$L$22"
        CashData.Cells(RowPositions.Total_AdditionalOutcome, 1).Formula = "=QDV_Names!$L$23"
        CashData.Cells(RowPositions.Total_Invoicing, 1).Formula = "=QDV_Names!$L$24"
        CashData.Cells(RowPositions.Total_Income, 1).Formula = "=QDV_Names!$L$25"
#End Region

#Region "Date Column Header"

        ' The same three cells, L11 to L13, label columns 2 to 4 of all six headers, so changing
        ' one QDV_Names cell relabels every block.
        CashData.Cells(RowPositions.Header_Liabilities, 2).Formula = "=QDV_Names!$L$11"
        CashData.Cells(RowPositions.Header_Liabilities, 3).Formula = "=QDV_Names!$L$12"
        CashData.Cells(RowPositions.Header_Liabilities, 4).Formula = "=QDV_Names!$L$13"

        CashData.Cells(RowPositions.Header_Outcome, 2).Formula = "=QDV_Names!$L$11"
        CashData.Cells(RowPositions.Header_Outcome, 3).Formula = "=QDV_Names!$L$12"
        CashData.Cells(RowPositions.Header_Outcome, 4).Formula = "=QDV_Names!$L$13"

        CashData.Cells(RowPositions.Header_AdditionalLiability, 2).Formula = "=QDV_Names!$L$11"
        CashData.Cells(RowPositions.Header_AdditionalLiability, 3).Formula = "=QDV_Names!$L$12"
        CashData.Cells(RowPositions.Header_AdditionalLiability, 4).Formula = "=QDV_Names!$L$13"


        CashData.Cells(RowPositions.Header_AdditionalOutcome, 2).Formula = "=QDV_Names!$L$11"
        CashData.Cells(RowPositions.Header_AdditionalOutcome, 3).Formula = "=QDV_Names!$L$12"
        CashData.Cells(RowPositions.Header_AdditionalOutcome, 4).Formula = "=QDV_Names!$L$13"


        CashData.Cells(RowPositions.Header_Invoicing, 2).Formula = "=QDV_Names!$L$11"
        CashData.Cells(RowPositions.Header_Invoicing, 3).Formula = "=QDV_Names!$L$12"
        CashData.Cells(RowPositions.Header_Invoicing, 4).Formula = "=QDV_Names!$L$13"


        CashData.Cells(RowPositions.Header_Income, 2).Formula = "=QDV_Names!$L$11"
        CashData.Cells(RowPositions.Header_Income, 3).Formula = "=QDV_Names!$L$12"
        CashData.Cells(RowPositions.Header_Income, 4).Formula = "=QDV_Names!$L$13"
#End Region

#Region "Plan Column Header"
        CashData.Cells(RowPositions.Header_Liabilities, 5).Formula = "=QDV_Names!$L$14"
        CashData.Cells(RowPositions.Header_Liabilities, 6).Formula = "=QDV_Names!$L$15"
        CashData.Cells(RowPositions.Header_Liabilities, 7).Formula = "=QDV_Names!$L$16"

        CashData.Cells(RowPositions.Header_Outcome, 5).Formula = "=QDV_Names!$L$14"
        CashData.Cells(RowPositions.Header_Outcome, 6).Formula = "=QDV_Names!$L$15"
        CashData.Cells(RowPositions.Header_Outcome, 7).Formula = "=QDV_Names!$L$16"
#End Region

#Region "Name -Value Column Header"
        'Name -Value Column Header
        CashData.Cells(RowPositions.Header_AdditionalLiability, 9).Formula = "=QDV_Names!$L$26"
        ' Column 10 gets L27 only on the additional-liability and invoicing headers; the
        ' additional-outcome and income headers carry just the column-9 caption.
        CashData.Cells(RowPositions.Header_AdditionalLiability, 10).Formula = "=QDV_Names!$L$27"

        CashData.Cells(RowPositions.Header_AdditionalOutcome, 9).Formula = "=QDV_Names!$L$26"


        CashData.Cells(RowPositions.Header_Invoicing, 9).Formula = "=QDV_Names!$L$26"
        CashData.Cells(RowPositions.Header_Invoicing, 10).Formula = "=QDV_Names!$L$27"

        CashData.Cells(RowPositions.Header_Income, 9).Formula = "=QDV_Names!$L$26"
#End Region

#Region "First Column Header"
        ' These labels go on the row just below their header, and their references carry no $
        ' anchors, unlike the rest; written directly they still point at L28 and L29, but copying
        ' or filling these cells elsewhere would shift them.
        CashData.Cells(RowPositions.Header_AdditionalOutcome + 1, 1).Formula = "=QDV_Names!L28"
        CashData.Cells(RowPositions.Header_Income + 1, 1).Formula = "=QDV_Names!L29"

#End Region

    End Sub

#End Region


End Class
