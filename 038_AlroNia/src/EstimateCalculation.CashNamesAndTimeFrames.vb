Imports LorsaTro.Common.CommonUtility
Imports AlroNia.My.Resources
Imports SpreadsheetGear

Partial Public Class EstimateCalculation

#Region "For Cash WS calculation"

#End Region


    ''' <summary>
    ''' Define the global names in Cash into the Workbook name table
    ''' We first make the list of names existing in the estimation workbook., and check then each time if it is existing or not
    ''' and add or redefine the global name accordingly.
    ''' </summary>
    ''' <param name="CashData"></param>
    ''' <param name="RowPositions"></param>
    ''' <remarks></remarks>
    Private Sub DefineGlobalNames(ByVal CashData As IWorksheet, ByVal RowPositions As CashMnemonics)
        '
        Dim NamesInExcel As New List(Of String)
        '
        '
        Dim Nmme As IName
        ' Names are stored in lower case so that DefineName's existence test ignores case.
        For Each Nmme In CashData.Workbook.Names
            NamesInExcel.Add(Nmme.Name.ToLower)
        Next
        '
        DefineName("_Global_Range_Liabilities", RowPositions.Header_Liabilities + 1, RowPositions.Total_Liabilities - 1, CashData, NamesInExcel)
        DefineName("_Global_Range_Additional_Liabilities", RowPositions.Header_AdditionalLiability + 1, RowPositions.Total_AdditionalLiability - 1, CashData, NamesInExcel)
        DefineName("_Global_Range_Additional_Outcome", RowPositions.Header_AdditionalOutcome + 1, RowPositions.Total_AdditionalOutcome - 1, CashData, NamesInExcel)
        DefineName("_Global_Range_Income", RowPositions.Header_Income + 1, RowPositions.Total_Income - 1, CashData, NamesInExcel)
        DefineName("_Global_Range_Invoicing", RowPositions.Header_Invoicing + 1, RowPositions.Total_Invoicing - 1, CashData, NamesInExcel)
        DefineName("_Global_Range_Outcome", RowPositions.Header_Outcome + 1, RowPositions.Total_Outcome - 1, CashData, NamesInExcel)
        '
        DefineName("_Global_Range_Income_Minus_Liabilities", RowPositions.Income_Minus_Liabilities, RowPositions.Income_Minus_Liabilities, CashData, NamesInExcel)
        DefineName("_Global_Range_Invoicing_Minus_Liabilities", RowPositions.Invoicing_Minus_Liabilities, RowPositions.Invoicing_Minus_Liabilities, CashData, NamesInExcel)
        DefineName("_Global_Range_Interest", RowPositions.Interest, RowPositions.Interest, CashData, NamesInExcel)
        DefineName("_Global_Range_Financial_Charges", RowPositions.Financial_Charges, RowPositions.Financial_Charges, CashData, NamesInExcel)
        DefineName("_Global_Range_Overall_CashFlow", RowPositions.Overall_CashFlow, RowPositions.Overall_CashFlow, CashData, NamesInExcel)
        '
        DefineName("_Global_Range_Total_AdditionalLiability", RowPositions.Total_AdditionalLiability, RowPositions.Total_AdditionalLiability, CashData, NamesInExcel)
        DefineName("_Global_Range_Total_Liabilities", RowPositions.Total_Liabilities, RowPositions.Total_Liabilities, CashData, NamesInExcel)
        DefineName("_Global_Range_Total_AdditionalOutcome", RowPositions.Total_AdditionalOutcome, RowPositions.Total_AdditionalOutcome, CashData, NamesInExcel)
        DefineName("_Global_Range_Total_Income", RowPositions.Total_Income, RowPositions.Total_Income, CashData, NamesInExcel)
        DefineName("_Global_Range_Total_Invoicing", RowPositions.Total_Invoicing, RowPositions.Total_Invoicing, CashData, NamesInExcel)
        DefineName("_Global_Range_Total_Outcome", RowPositions.Total_Outcome, RowPositions.Total_Outcome, CashData, NamesInExcel)
        ' Runs to the end of the used range. When the list section is empty, LastRow falls below
        ' FirstRow and DefineName creates or changes nothing.
        DefineName("_Global_Range_Listed_Resources", RowPositions.Income_Minus_Liabilities + 3, CashData.UsedRange.RowCount - 1, CashData, NamesInExcel)
        '
    End Sub

    ''' <summary>
    ''' Define Or change names for Cash Calculations.
    ''' This sub define names of the form : SheetName_GivenName with GivenName given as the GivenName.
    ''' The range concerned goes from FirstRow to LastRow, over all the columns of the sheet.
    ''' 
    ''' </summary>
    ''' <param name="GivenName"></param>
    ''' <param name="FirstRow"></param>
    ''' <param name="LastRow"></param>
    ''' <param name="CashData"></param>
    ''' <param name="NamesInOverhead"></param>
    ''' <remarks></remarks>
    Private Sub DefineName(ByVal GivenName As String, ByVal FirstRow As Integer, ByVal LastRow As Integer, ByVal CashData As IWorksheet, ByVal NamesInOverhead As List(Of String))
        '
        '
        If LastRow - FirstRow + 1 > 0 Then
            '
            '
            Dim GivenNameA As String
            Dim RangeExcel As String
            Dim OneSheetAddress As String = ""
            '
            GivenNameA = CashData.Name.ToUpper.Replace(" ", "_").Replace("(", "").Replace(")", "").Replace("-", "_").Replace("+", "_").Replace("'", "_") & GivenName
            '
            If Not System.Text.RegularExpressions.Regex.IsMatch(CashData.Name, "^\w+$") Then
                '
                OneSheetAddress &= "='" & CashData.Name.Replace("'", "''") & "'!" & CashData.Range(FirstRow, 0, LastRow, 16383).Address
                '
            Else
                '
                OneSheetAddress &= "=" & CashData.Name & "!" & CashData.Range(FirstRow, 0, LastRow, 16383).Address
                '
            End If
            '
            RangeExcel = OneSheetAddress
            '
            ' Add or change global names.
            '
            If NamesInOverhead.Contains(GivenNameA.ToLower) Then
                '
                ' name is assigned already. just change the reference
                '
                CashData.Workbook.Names.Item(GivenNameA).RefersTo = RangeExcel
                '
            Else

                CashData.Workbook.Names.Add(GivenNameA, RangeExcel)
                '
            End If
            '
        End If
    End Sub

#Region "Time Frame treatment"


    ''' <summary>
    ''' Fill data from Data sheet into the Cash calculation sheet if estimate is not tabula rasa.
    ''' Does it only it time frame already exists (no need otherwise)
    ''' </summary>
    ''' <param name="RowPositions"></param>
    ''' <param name="LastColDataSheet"></param>
    ''' <param name="DataSheet"></param>
    ''' <param name="CashData"></param>
    ''' <param name="LastColumn"></param>
    ''' <param name="NBRows"></param>
    ''' <remarks></remarks>
    Private Function DealWithPlannerDataAndTimeFrameLists(ByVal RowPositions As CashMnemonics,
                                                ByVal LastColDataSheet As Integer, ByVal DataSheet As IWorksheet,
                                                ByRef CashData As IWorksheet, ByVal LastColumn As Integer,
                                                ByVal NBRows As Integer, ByVal WithOptions As Boolean, ByRef StartingRowForTFLists As Integer, ByVal NbRowsInTimeFrames As Integer, ByVal NoGantt As Boolean) As String
        '
        'Does the sheet exist and already have correct values?
        '
        Dim ListCreated As Boolean = False
        Dim TFListToCreate As Boolean = False
        Dim NeedToBeReexamined As Boolean = False   ' case where List are underfined or should be deleted.
        Dim CurrentRow As Integer
        'first row after general section in Income-minus-liabilities
        CurrentRow = RowPositions.Income_Minus_Liabilities + 3
        ''
        'On the data sheet, row 9 and 10 are used to list the  FormulaList. 
        'each time the row 10 is at list, a row in the ressource list should be present -
        'Typically: "CFIN"
        'on col 176 - and row 19 - the concatenation of these formula list should appear.
        'Say, each choice "Long term" in row 10 and "campaign" in row 9  is expressed as
        'LT.Campaign (alphabetical order).
        'Then it generates a ressource line in the cash flow, its range being the same as the gantt ranges list here.
        'this is the case either off option is selected in gantt planning.
        'There might be several lists: those already present in CashData (whatever they are) should be considered here.
        '
        If Not NoGantt Then
            ' A data-sheet column is a list only when row 10 holds exactly "List" after trimming.
            For j As Integer = 3 To LastColDataSheet
                '
                Dim s As String = DataSheet.Cells(10, j).Text.Trim
                If s = "List" Then
                    'ok. the concatenation of what is in line 7 to 4 reversed is the mnemonic name.
                    '
                    Dim Mnemonic As String = "LIST:"
                    ' The mnemonic joins rows 7 down to 4, each upper-cased and trimmed. It reads
                    ' the top-left cell of each merge area, so a label merged over several columns
                    ' is picked up for every column under it.
                    For i As Integer = 7 To 4 Step -1
                        If IsNothing(DataSheet.Cells(i, j).MergeArea.Cells(0, 0).Text) Then
                            Mnemonic &= "-"
                        Else
                            Mnemonic &= DataSheet.Cells(i, j).MergeArea.Cells(0, 0).Text.Trim.ToUpper
                        End If
                    Next
                    '
                    Dim Found As Boolean = False
                    ' Only the row at CurrentRow is compared, so existing list rows must be in
                    ' exactly the same order as the list columns of the data sheet. One missing,
                    ' extra or reordered row sets NeedToBeReexamined, and the whole list section
                    ' is then deleted and rebuilt.
                    If CashData.Cells(CurrentRow, 8).Text.ToUpper = Mnemonic Then
                        'on passe à la suite.
                        CurrentRow = CurrentRow + 1
                        Found = True
                    End If
                    ' ListCreated stays False only when no list was met at all. In that case the
                    ' section below Income_Minus_Liabilities is deleted and not rebuilt.
                    ListCreated = True
                    If Not Found Then
                        NeedToBeReexamined = True
                        Exit For
                    End If
                End If
            Next j
        End If

        ' When the gantt lists already mismatch, everything is rebuilt anyway, so the time-frame
        ' check is skipped.
        If Not NeedToBeReexamined Then
            '
            '   We now deal with Time Frame type lists
            '   
            For Each workS As IWorksheet In CashData.Workbook.Worksheets
                '
                If workS.Range("IV3").Text <> "TEMPLATE" Then
                    ' A time-frame sheet is recognised by "TIMEFRAMEW" in the IV2 merge area, and
                    ' template sheets are excluded by IV3.
                    If workS.Range("IV2").MergeArea.Text = "TIMEFRAMEW" Then
                        '
                        'This sheet is a time frame sheet, for the estimate !
                        'so we deal with it
                        'we search for the row with the total (being row number TotalEstimateRow)
                        Dim TotalEstimateRow As Integer = 0
                        ' Column 255 (IV) is searched for the total row. If it is not found,
                        ' TotalEstimateRow stays 0 and the row loop below does not run, so that
                        ' sheet adds no list.
                        For i As Integer = 0 To workS.UsedRange.RowCount - 1
                            If workS.Cells(i, 255).Text = "TOTAL CORE ESTIMATE" Then
                                TotalEstimateRow = i
                                Exit For
                            End If
                        Next i
                        ''
                        'on dit iciq que l'on cheche juste vers le haut de la colonne J - contrairement à l'autre. 
                        'We assume that there will be no trap in the columns J to R with any time frame.
                        ''
                        For i As Integer = 12 To TotalEstimateRow - 1
                            'if the first cell i,10.text.trim (column J) is x then capital project
                            'column A is the name. Then add a ressource that will be this name

                            Dim s As String = workS.Cells(i, 10).Text.Trim.ToLower
                            ' Data rows start at row 12 and stop just above the total row. Only
                            ' rows marked "x" become lists.
                            If s = "x" Then
                                'on a le listatf comme mnenomic. Donc, tout d'abord, est ce qu'il y en a.
                                TFListToCreate = True
                                Dim MnemonicTF As String = "LISTTF:" & Resources.TimesFromTimeFrame & "-" & workS.Name.Trim & "-" & workS.Cells(i, 0).Text.Trim
                                'on le crée - s'il n'est pas là. (on regarde s'il y en a deux de suite - faire attention à ça - avec le deux).
                                Dim Found As Boolean = False
                                ' Time-frame lists are checked after the gantt lists, continuing
                                ' from the same CurrentRow. They must therefore follow the gantt
                                ' list rows directly and in sheet and row order.
                                If CashData.Cells(CurrentRow, 8).Text.ToUpper = MnemonicTF Then
                                    'on passe à la suite.
                                    CurrentRow = CurrentRow + 1
                                    Found = True
                                End If
                                ListCreated = True
                                If Not Found Then
                                    NeedToBeReexamined = True
                                    Exit For
                                End If
                            End If
                            '

                        Next i

                        ' Leaves the sheet loop on a mismatch.
                        If NeedToBeReexamined Then
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
        '
        ' If a list in not existing in CashData lists, then we delete all the rows of the lists section.
        If ListCreated = False Or NeedToBeReexamined Then
            ' The guard avoids deleting when nothing lies below Income_Minus_Liabilities. The
            ' deletion starts one row below it, which removes the spacer, title and list rows
            ' together.
            If CashData.UsedRange.RowCount - 1 > RowPositions.Income_Minus_Liabilities Then
                CashData.Range(RowPositions.Income_Minus_Liabilities + 1, 0, CashData.UsedRange.RowCount - 1, 0).EntireRow.Delete()
            End If
        End If

        '
        '==================================================================
        'We now create the missing lists - if any.
        '
        'First the row 12 of Cash Data sheet must be copied into the first free line
        'Let us use the row formating of row 12 of the sheet.      
        Dim Row12Copied As Integer = 0  'init.
        '
        If NeedToBeReexamined Then
            ' Income_Minus_Liabilities + 2 is the title row. It takes its formatting from row
            ' index 11, while resource rows take theirs from row index 12 through
            ' FormatRowForResources.
            Dim FirstLine As Integer = RowPositions.Income_Minus_Liabilities + 2
            '- a First line used for title. 
            CashData.Range(11, 0, 11, LastColumn).Copy(CashData.Range(FirstLine, 0, FirstLine, LastColumn), PasteType.All, PasteOperation.None, False, False)
            ' Columns H, J:K and G take the formats of C, D:E and F respectively, so the date,
            ' duration and total cells match the template.
            CashData.Range(FirstLine, 2, FirstLine, 2).Copy(CashData.Range(FirstLine, 7, FirstLine, 7), PasteType.All, PasteOperation.None, False, False)
            CashData.Range(FirstLine, 3, FirstLine, 4).Copy(CashData.Range(FirstLine, 9, FirstLine, 10), PasteType.All, PasteOperation.None, False, False)
            CashData.Range(FirstLine, 5, FirstLine, 5).Copy(CashData.Range(FirstLine, 6, FirstLine, 6), PasteType.All, PasteOperation.None, False, False)
            '
            CashData.Cells(FirstLine, 8).Value() = ""
            CashData.Range(FirstLine, 1, FirstLine, 5).Merge()
            ' Header captions are taken from cells on QDV_Names rather than fixed text.
            CashData.Cells(FirstLine, 1).Formula = "=QDV_Names!$L$30"
            CashData.Cells(FirstLine, 6).Formula = "=QDV_Names!$L$31"
            CashData.Cells(FirstLine, 7).Formula = "=QDV_Names!$L$11"
            CashData.Cells(FirstLine, 9).Formula = "=QDV_Names!$L$12"
            CashData.Cells(FirstLine, 10).Formula = "=QDV_Names!$L$13"
            '
            FirstLine += 1
            '
            If Not NoGantt Then
                For j As Integer = 3 To LastColDataSheet
                    'Copie de la ligne 12
                    '
                    Dim s As String = DataSheet.Cells(10, j).Text.Trim
                    If s = "List" Then
                        'ok. the concatenation of what is in line 7 to 4 reversed is the mnemonic name.
                        '
                        Dim Mnemonic As String = "LIST:"
                        For i As Integer = 7 To 4 Step -1
                            If IsNothing(DataSheet.Cells(i, j).MergeArea.Cells(0, 0).Text) Then
                                Mnemonic &= "-"
                            Else
                                Mnemonic &= DataSheet.Cells(i, j).MergeArea.Cells(0, 0).Text.Trim.ToUpper
                            End If
                        Next
                        '
                        FormatRowForResources(CashData, Row12Copied, Mnemonic, FirstLine, LastColumn, j)
                        ' Column B takes the data-sheet row 4 label, C takes row 5, and E takes
                        ' row 6.
                        CashData.Cells(FirstLine, 1).Value = DataSheet.Cells(4, j).MergeArea.Cells(0, 0).Text()
                        CashData.Cells(FirstLine, 2).Value() = (DataSheet.Cells(5, j).MergeArea.Cells(0, 0).Text())
                        CashData.Cells(FirstLine, 4).Value() = (DataSheet.Cells(6, j).MergeArea.Cells(0, 0).Text())
                        '
                        FirstLine = FirstLine + 1
                    End If
                Next j
            End If
            '
            If TFListToCreate Then
                '   We now deal with Time Frame type lists - add them to the already existing ones.
                For Each workS As IWorksheet In CashData.Workbook.Worksheets
                    '
                    If workS.Range("IV3").Text <> "TEMPLATE" Then
                        If workS.Range("IV2").MergeArea.Text = "TIMEFRAMEW" Then
                            '
                            'This sheet is a time frame sheet, for the estimate !
                            'so we deal with it
                            'we search for the row with the total (being row number TotalEstimateRow)
                            Dim TotalEstimateRow As Integer = 0
                            For i As Integer = 0 To workS.UsedRange.RowCount - 1
                                If workS.Cells(i, 255).Text = "TOTAL CORE ESTIMATE" Then
                                    TotalEstimateRow = i
                                    Exit For
                                End If
                            Next i
                            '
                            For i As Integer = 12 To TotalEstimateRow - 1
                                'if the first cell i,10.text.trim (column J) is x then capital project
                                'column A is the name. Then add a ressource that will be this name

                                Dim s As String = workS.Cells(i, 10).Text.Trim.ToLower
                                If s = "x" Then
                                    'there is a row for the list of ressources we are going to build indeed.
                                    'column A contains the name of it.

                                    If workS.Cells(i, 0).Text.Trim <> "" Then
                                        'its the name of the row.
                                        'on a le listatf comme mnenomic. Donc, tout d'abord, est ce qu'il y en a.
                                        Dim MnemonicTF As String = "LISTTF:" & Resources.TimesFromTimeFrame & "-" & workS.Name.Trim & "-" & workS.Cells(i, 0).Text.Trim
                                        '
                                        FormatRowForResources(CashData, Row12Copied, MnemonicTF, FirstLine, LastColumn, i)
                                        '
                                        If StartingRowForTFLists = 0 Then
                                            ' Only the first time-frame list row is recorded. The
                                            ' rows two and one above it are unhidden once all
                                            ' lists are written.
                                            StartingRowForTFLists = FirstLine
                                        End If
                                        '

                                        'The title depends on whether the column F of the time frame sheet is hidden.
                                        If workS.Cells(0, 5).EntireColumn.Hidden Then
                                            ' When column F of the time-frame sheet is hidden, the
                                            ' title shows times only. Otherwise it also carries
                                            ' the estimate's master currency.
                                            CashData.Cells(FirstLine, 1).Value = String.Format(Resources.TimesForSheet, workS.Cells("H3").Text, workS.Name.Trim)
                                        Else
                                            CashData.Cells(FirstLine, 1).Value = String.Format(Resources.TmesQuantitiesOrCosts, workS.Cells("H3").Text, estimate.GetMasterCurrency, workS.Name.Trim)
                                        End If
                                        'The name of the sheet goes in column C, the name of the row in column E.
                                        CashData.Cells(FirstLine, 2).Value() = workS.Name.Trim
                                        CashData.Cells(FirstLine, 4).Value() = workS.Cells(i, 0).Text.Trim

                                        ' Cells are 0-based but A1 formulas are 1-based, hence the
                                        ' + 1. For example, FirstLine = 40 gives "=K41-H41", which
                                        ' is end date minus start date.
                                        CashData.Cells(FirstLine, 9).Formula = "=K" & FirstLine + 1 & "-H" & FirstLine + 1
                                        ' Sums the spread values from column S to the last used
                                        ' column on the same row. For example, FirstLine = 40
                                        ' gives "=SUM(S41:<letters of LastColumn>41)".
                                        CashData.Cells(FirstLine, 6).Formula = "=SUM(S" & FirstLine + 1 & ":" & GetSpreadsheetLetters(LastColumn) & FirstLine + 1 & ")"
                                        FirstLine += 1
                                    End If
                                End If
                            Next i
                        End If
                    End If
                Next
                '
                If StartingRowForTFLists > 0 Then
                    CashData.Range(StartingRowForTFLists - 2, 1, StartingRowForTFLists - 1, 1).EntireRow.Hidden = False
                End If
            End If

            '
            'Format the area.
            '   the whole area
            '
            '======================================================================================================================
            '   Formating borders
            '
            If FirstLine - 1 >= RowPositions.Income_Minus_Liabilities + 2 Then
                '
                CashData.Range(RowPositions.Income_Minus_Liabilities + 2, 1, FirstLine - 1, LastColumn).Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.DashDotDot
                CashData.Range(RowPositions.Income_Minus_Liabilities + 2, 1, FirstLine - 1, LastColumn).Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.DashDotDot
                CashData.Range(RowPositions.Income_Minus_Liabilities + 2, 1, FirstLine - 1, LastColumn).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.DashDotDot
                CashData.Range(RowPositions.Income_Minus_Liabilities + 2, 1, FirstLine - 1, LastColumn).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.DashDotDot
                ' The block outline is Thin, while each row built in FormatRowForResources has
                ' Hairline edges.
                CashData.Range(RowPositions.Income_Minus_Liabilities + 2, 1, FirstLine - 1, LastColumn).Borders(BordersIndex.EdgeRight).Weight = BorderWeight.Thin
                CashData.Range(RowPositions.Income_Minus_Liabilities + 2, 1, FirstLine - 1, LastColumn).Borders(BordersIndex.EdgeLeft).Weight = BorderWeight.Thin
                CashData.Range(RowPositions.Income_Minus_Liabilities + 2, 1, FirstLine - 1, LastColumn).Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Thin
                CashData.Range(RowPositions.Income_Minus_Liabilities + 2, 1, FirstLine - 1, LastColumn).Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Thin
            End If
            '
            '   We then need to merge the cells to show the items more properly.
            Dim PreviousItem As String = ""
            Dim PreviousRow As Integer = 0
            Dim PreviousSubItem As String = ""
            Dim PreviousSubRow As Integer = 0

            ' Starts below the title row. Consecutive rows with the same column B text are merged
            ' into one vertical cell, and the merge grows as each further match is met.
            For i As Integer = RowPositions.Income_Minus_Liabilities + 3 To FirstLine - 1 '+1 +0, on laisse l'espace en haut.

                If CashData.Cells(i, 1).Text = PreviousItem And PreviousRow > 0 Then
                    'there is a list between RowPositions.Income_Minus_Liabilities + 3 ->  FirstLine - 1
                    'there is a previous Resource with the same name.
                    If PreviousRow > 0 And PreviousRow < i Then
                        'merge the rows from PreviousRow to i
                        CashData.Range(PreviousRow, 1, i, 1).Merge()
                    End If
                Else
                    PreviousItem = CashData.Cells(i, 1).Text
                    PreviousRow = i
                End If
                ' The column C:D merge follows the same rule for the sub-item, grouping rows that
                ' share a sheet or label.
                If CashData.Cells(i, 2).Text = PreviousSubItem And PreviousSubRow > 0 Then
                    If PreviousSubRow > 0 And PreviousSubRow < i Then
                        'merge the rows from PreviousSubRow to i - 2 columns.
                        CashData.Range(PreviousSubRow, 2, i, 3).Merge()
                    End If
                Else
                    PreviousSubItem = CashData.Cells(i, 2).Text
                    ' A new sub-item still gets C:D merged on its own row, so every row has the
                    ' same layout even without repeats.
                    CashData.Range(i, 2, i, 3).Merge()
                    PreviousSubRow = i
                End If
                ' Columns E:F are merged per row only, never across rows.
                CashData.Range(i, 4, i, 5).Merge()
            Next
            ''
            With CashData.Range(RowPositions.Income_Minus_Liabilities + 3, 1, FirstLine - 1, 5)
                .WrapText = True
                '
                .HorizontalAlignment = HAlign.Left
                .VerticalAlignment = VAlign.Top
                .Borders(BordersIndex.InsideHorizontal).Weight = BorderWeight.Hairline
            End With
            '
            'for each line that is of the list type, for the definition (tat is made.
            '    In Data, we have the starting date in the first line of any column of the definition. Then it starts in column I (G+1) in the
            '    number of days in the second line. Then col 6 and 7 are respectively 'type' and 'Expense already'
            'after that comes week by week (saturday or monday depending on the design) the quantities
            'in Data. those quantities are 13 lines after first H. => mention in the header of each column is Quantity.
            ' same thing for opt2 (+ 24 lines) or opt3 (+48 lines).
            '
            For i As Integer = RowPositions.Income_Minus_Liabilities + 3 To FirstLine - 1
                '
                CashData.Cells(i, 8).WrapText = False
                CashData.Range(i, 0, i, LastColumn).EntireRow.AutoFit()
            Next
            '
            '======================================================================================================================            
        End If
        '
        '
        '
        ' NOW THE FORMULATION/ Spreading of the resource lines which are in gantt structure.
        '
        ' NEED START DATE AND END DATE LINE MENTIONNING CASH
        Dim CounterRow As Integer
        ' CounterRow starts on the title row and is increased before each list is written, so the
        ' first gantt list lands at Income_Minus_Liabilities + 3. This matches the rows either
        ' validated or rebuilt above, because gantt lists always come before time-frame lists.
        CounterRow = RowPositions.Income_Minus_Liabilities + 2
        '
        If Not NoGantt Then
            For j As Integer = 3 To LastColDataSheet
                'is there a list entry?
                'row 9 is a list. row 10 is the detail of the list
                '
                Dim s As String = DataSheet.Cells(10, j).Text.Trim
                If s = "List" Then
                    CounterRow = CounterRow + 1

                    'On remplit toute cette ligne 'CounterRow' pour commencer car il y aura des sommes aussi
                    'therefore we delete contents of columns S and after in the row where the list is defined in CashData (counterRow)
                    If LastColumn >= 18 Then
                        ' Clears columns S onward on this list row before spreading, so values
                        ' from an earlier run do not remain. It is skipped when the sheet has no
                        ' column S.
                        CashData.Range(CounterRow, 18, CounterRow, LastColumn).ClearContents()
                    End If

                    'and start to add the times - using DataSheet and appropriate formating.
                    'this supposes that in the data sheet we have the start row - and everything written remains there.
                    ' Same also in cash data.

                    Dim FirstDate As Date = CDate("2099.1.1")
                    Dim LastDate As Date = CDate("1900.1.1")
                    '
                    For i As Integer = 13 To 13 + (NBRows - 1)
                        If IsNumeric(DataSheet.Cells(i, 2).Value) Then
                            Dim Duree As Double = DataSheet.Cells(i, 2).Value    'How many days is the period for the quantity i on list j
                            If IsNumeric(DataSheet.Cells(i, 1).Value) Then
                                Dim PeriodDate As Date = Date.FromOADate(DataSheet.Cells(i, 1).Value)
                                ' The end is the start plus the length. For example, a 7-day
                                ' period ends 7 days after its start.
                                Dim PeriodDateEnd As Date = PeriodDate.AddDays(Duree)
                                '
                                Dim Quantity As Double = DataSheet.Cells(i, j).Value    'Quantity for time frame number t (29-10 - row 13 to 29 (16 lines) /line 1 =  ,2 = dates 3 = timeframe  , 4 days)
                                ' A cell's own comment is used first, then the comment on the
                                ' row-10 "List" cell, and otherwise an empty string.
                                Dim comment As String = If(DataSheet.Cells(i, j).Comment IsNot Nothing, DataSheet.Cells(i, j).Comment.ToString, "")
                                If comment = "" Then
                                    comment = If(DataSheet.Cells(10, j).Comment IsNot Nothing, DataSheet.Cells(10, j).Comment.ToString, "")
                                End If
                                '
                                Quantity += DataSheet.Cells(i + NBRows + 3, j).Value
                                If WithOptions Then
                                    Quantity += DataSheet.Cells(i + (NBRows + 3) * 2, j).Value
                                End If
                                'spread it only if the value is <> 0
                                'add the Periode and Quantity into CashData (into row CounterRow and columns C and D and everything for the day of the period.)
                                'on suppose ici que le lundi de la semaine est le même dans CashData et DataSheet...
                                If Quantity <> 0 Then
                                    SpreadDataOnCash(CashData, PeriodDate, CounterRow, Duree, LastColumn, Quantity, 0, comment, False)
                                    'here we can input the dates - first name and earliest name
                                    'FirstDate LastDate
                                    If PeriodDate < FirstDate Then
                                        FirstDate = PeriodDate
                                    End If
                                    If PeriodDateEnd > LastDate Then
                                        LastDate = PeriodDateEnd
                                    End If
                                End If
                            End If
                        End If
                    Next i

                    ' The sentinels 2099-01-01 and 1900-01-01 remain when no period had a non-zero
                    ' quantity. The start and end cells are then emptied instead of showing a
                    ' sentinel.
                    If FirstDate <> CDate("2099.1.1") Then
                        ' Dates are written as OLE serial numbers, so the cell format controls how
                        ' they are shown.
                        CashData.Cells(CounterRow, 7).Value = FirstDate.ToOADate
                    Else
                        CashData.Cells(CounterRow, 7).Value = ""
                    End If
                    If LastDate <> CDate("1900.1.1") Then
                        CashData.Cells(CounterRow, 10).Value = LastDate.ToOADate
                    Else
                        CashData.Cells(CounterRow, 10).Value = ""
                    End If
                    'on change aussi la formule de la colonne
                    CashData.Cells(CounterRow, 9).Formula = "=K" & CounterRow + 1 & "-H" & CounterRow + 1
                    'Total formula
                    CashData.Cells(CounterRow, 6).Formula = "=SUM(S" & CounterRow + 1 & ":" & GetSpreadsheetLetters(LastColumn) & CounterRow + 1 & ")"

                End If
                '
            Next j
        End If
        ' Always returns an empty string.
        Return ""
    End Function

    ''' <summary>
    ''' Purpose: firstly copy line 12 of cash Data (resource line of cash) and paste it to row RowPosition
    ''' when Row12Copied is not 0, the row Row12Copied is copied instead.
    ''' secondly write the parameter MnemonicList as it into column I.
    '''  MnemonicList - the string that constitutes the formula.
    '''   RowPosition - the row number in CashData in which we copy to row 12 and write  the formula
    ''' </summary>
    ''' <param name="CashData"></param>
    ''' <param name="Row12Copied"></param>
    ''' <param name="MnemonicList"></param>
    ''' <param name="RowPosition"></param>
    ''' <param name="LastColumn"></param>
    Private Sub FormatRowForResources(ByRef CashData As IWorksheet, ByRef Row12Copied As Integer, ByVal MnemonicList As String, ByVal RowPosition As Integer, ByVal LastColumn As Integer, ByVal j As Integer)

        ' Only the first resource row copies the template at row index 12 and gets its Hairline
        ' dash-dot-dot edges. Every later row copies that finished row.
        If Row12Copied = 0 Then
            'row 12 must be copied
            CashData.Range(12, 0, 12, LastColumn).Copy(CashData.Range(RowPosition, 0, RowPosition, LastColumn), PasteType.All, PasteOperation.None, False, False)
            CashData.Range(RowPosition, 2, RowPosition, 2).Copy(CashData.Range(RowPosition, 7, RowPosition, 7), PasteType.All, PasteOperation.None, False, False)
            ' Columns H, J:K and G take the formats of C, D:E and F, as on the title row.
            CashData.Range(RowPosition, 3, RowPosition, 4).Copy(CashData.Range(RowPosition, 9, RowPosition, 10), PasteType.All, PasteOperation.None, False, False)
            CashData.Range(RowPosition, 5, RowPosition, 5).Copy(CashData.Range(RowPosition, 6, RowPosition, 6), PasteType.All, PasteOperation.None, False, False)

            CashData.Range(RowPosition, 1, RowPosition, LastColumn).Borders(BordersIndex.EdgeRight).LineStyle = LineStyle.DashDotDot
            CashData.Range(RowPosition, 1, RowPosition, LastColumn).Borders(BordersIndex.EdgeLeft).LineStyle = LineStyle.DashDotDot
            CashData.Range(RowPosition, 1, RowPosition, LastColumn).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.DashDotDot
            CashData.Range(RowPosition, 1, RowPosition, LastColumn).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.DashDotDot
            CashData.Range(RowPosition, 1, RowPosition, LastColumn).Borders(BordersIndex.EdgeRight).Weight = BorderWeight.Hairline
            CashData.Range(RowPosition, 1, RowPosition, LastColumn).Borders(BordersIndex.EdgeLeft).Weight = BorderWeight.Hairline
            CashData.Range(RowPosition, 1, RowPosition, LastColumn).Borders(BordersIndex.EdgeTop).Weight = BorderWeight.Hairline
            CashData.Range(RowPosition, 1, RowPosition, LastColumn).Borders(BordersIndex.EdgeBottom).Weight = BorderWeight.Hairline
            '=================================================================================
            Row12Copied = RowPosition
        Else
            ' Copies the first resource row, including its borders, so the border setup is not
            ' repeated.
            CashData.Range(Row12Copied, 0, Row12Copied, LastColumn).Copy(CashData.Range(RowPosition, 0, RowPosition, LastColumn), PasteType.All, PasteOperation.None, False, False)
        End If
        ' The mnemonic is kept on one line so it does not change the row height.
        CashData.Cells(RowPosition, 8).WrapText = False
        CashData.Cells(RowPosition, 8).Value() = MnemonicList
    End Sub

#End Region

End Class
