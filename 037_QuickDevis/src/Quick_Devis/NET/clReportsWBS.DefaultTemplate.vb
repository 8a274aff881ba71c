' Builds the page templates for the Minutes, WBS and call-off-contract reports and supports
' filling them. CreateDefaultTemplate takes a source worksheet, which is either a temporary
' Minutes frame or sheet 1 of the estimate's WBS workbook. It finds the last report column and
' copies the header block into the hidden sheet and into the header, next, option and bottom
' sheets held by clPageBreak, where source column 26 lands at column 0. It then removes bottom-up
' and coefficient-spread user columns, plus hidden columns in WBS/CoC reports, from all those
' sheets together through DeleteColumnAndUnmergeIfNeeded. DuplicateFormula spreads a column's
' row-4 formula down the report by row type, OpenRecordset reads the BoQ rows of the current
' progress statement, and FindColumnInExpanded and AllowedByPermission locate and filter columns.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports QDAPI
Imports MelneRia
Imports LorsaTro.Common
Imports Elegant.Ui
Imports Ixdaza


Namespace Quick_Devis.NET
    Partial Public Class clReportsWBS
        Inherits clReports
        Implements IEditColumns

#Region "Members"

        'Variables gérées dans l'onglet de saisie des minutes

#End Region


#Region "Templates"

        ''' <summary>
        ''' Copies the formula held in row 4 of a column into report rows, choosing rows by the
        ''' row-type code stored in column 15. With row = -1 the range runs from HeaderRow1 to the
        ''' last used row; otherwise only that single row is processed.
        ''' </summary>
        Private Sub DuplicateFormula(Expandedworksheet As IWorksheet, column As Integer, Optional row As Integer = -1)
            Dim FirstRow As Integer = If(row = -1, HeaderRow1, row)

            Dim LastRow As Integer = If(row = -1, Expandedworksheet.UsedRange.RowCount - 1, row)

            'first not totalled row in WBS
            Dim FirstProductRow As Integer = clPageBreak.Rows.StartOptionalArea

            ' A StartOptionalArea of 0 means there is no option area; a huge row number then makes
            ' every row count as lying before the options in the MinuteFirstRow test below.
            If FirstProductRow = 0 Then
                'Comme plus d'option
                FirstProductRow = 10000000
            End If


            ' Protection and calculation mode are captured here so the Finally block can restore
            ' them even if a copy throws.
            Dim ProtectStatus As Boolean = Expandedworksheet.ProtectContents

            Dim LastCalcState As Calculation = Expandedworksheet.WorkbookSet.Calculation

            Try

                Expandedworksheet.Unprotect("")

                ' Manual calculation avoids a recalculation after every pasted formula; a single
                ' Calculate runs in Finally.
                Expandedworksheet.WorkbookSet.Calculation = Calculation.Manual

                ' Only columns flagged "x" in row 2 and holding a real formula (starting with "=")
                ' in row 4 are duplicated; any other column is left untouched.
                If Expandedworksheet.Cells(2, column).Text = "x" AndAlso Expandedworksheet.Cells(4, column).Formula.StartsWith("=") Then

                    For i As Integer = FirstRow To LastRow

                        ' Rows without a numeric code in column 15 default to Header, which no
                        ' Case handles, so they get no formula.
                        Dim TypeOfRow As clReports.Rowtype = clReports.Rowtype.Header

                        If Expandedworksheet.Cells(i, 15).ValueType = SpreadsheetGear.ValueType.Number Then
                            TypeOfRow = CType(CInt(Expandedworksheet.Cells(i, 15).Value), clReports.Rowtype)
                        End If

                        ' Total, grand-total and spacing rows never get the formula; the tag-based
                        ' cases depend on the tags recorded for this column in
                        ' FillVars.UserColsWithFormula.
                        Select Case TypeOfRow
                            Case clReports.Rowtype.TotalRow
                                Continue For
                            Case clReports.Rowtype.GrandTotalRow
                                Continue For
                            Case clReports.Rowtype.SpacingRow
                                Continue For
                            ' Extra rows receive the formula only when the column's tag list
                            ' contains "ExtraRows".
                            Case clReports.Rowtype.BranchOtherRow, clReports.Rowtype.MinuteOtherRow
                                If FillVars.UserColsWithFormula.ContainsKey(column) AndAlso FillVars.UserColsWithFormula(column).Contains("ExtraRows") Then
                                    Expandedworksheet.Cells(4, column).Copy(Expandedworksheet.Cells(i, column), PasteType.Formulas, PasteOperation.None, False, False)
                                End If
                                Continue For
                            ' Detail and detail-total rows always receive the formula.
                            Case clReports.Rowtype.DetailRow, clReports.Rowtype.DetailTotalRow
                                Expandedworksheet.Cells(4, column).Copy(Expandedworksheet.Cells(i, column), PasteType.Formulas, PasteOperation.None, False, False)
                            ' Branch first rows, collapsed or not, need the "Branches" tag.
                            Case clReports.Rowtype.BranchFirstRow, clReports.Rowtype.BranchFirstRowCollapsed
                                If FillVars.UserColsWithFormula.ContainsKey(column) AndAlso FillVars.UserColsWithFormula(column).Contains("Branches") Then
                                    Expandedworksheet.Cells(4, column).Copy(Expandedworksheet.Cells(i, column), PasteType.Formulas, PasteOperation.None, False, False)
                                End If
                                Continue For
                            ' A WBS/CoC report without detailed rows always gets the formula here.
                            ' Otherwise the row is skipped when it lies before the option area (or
                            ' option details are reported) and the column lacks "Branches". For
                            ' example, with no options every row is before FirstProductRow, so
                            ' only Branches-tagged columns are filled. Option rows in a report
                            ' without option details are always filled.
                            Case clReports.Rowtype.MinuteFirstRow
                                If ReportSettings.ReportTypeIsWBSOrCoC And Not ReportSettings.MustReportDetailedrows Then
                                    Expandedworksheet.Cells(4, column).Copy(Expandedworksheet.Cells(i, column), PasteType.Formulas, PasteOperation.None, False, False)
                                Else
                                    If (i < FirstProductRow OrElse ReportSettings.ReportDetailsOfOptions) AndAlso (Not FillVars.UserColsWithFormula.ContainsKey(column) OrElse Not FillVars.UserColsWithFormula(column).Contains("Branches")) Then Continue For
                                    Expandedworksheet.Cells(4, column).Copy(Expandedworksheet.Cells(i, column), PasteType.Formulas, PasteOperation.None, False, False)
                                End If
                        End Select
                    Next
                End If
            Finally
                ' Recalculates once, then restores the earlier calculation mode; a mode that was
                ' already Manual stays as is. Protection is reapplied only if the sheet was
                ' protected on entry.
                Expandedworksheet.WorkbookSet.Calculate()
                If LastCalcState <> Calculation.Manual Then
                    Expandedworksheet.WorkbookSet.Calculation = LastCalcState
                End If
                If ProtectStatus Then
                    Expandedworksheet.Protect("")
                End If
            End Try

        End Sub


        ''' <summary>
        ''' La procedure remplit toutes les cellules du template avec les données sources de la feuille courante
        ''' </summary>
        Protected Overrides Sub CreateDefaultTemplate()

            ' The base template is built first; everything below copies onto the clPageBreak
            ' sheets.
            MyBase.CreateDefaultTemplate()

            'Rétablit la frmTreeview si elle a été fermée dans un précédent report
            frmTreeview = Nothing

            ' Cleared together with frmTreeview so nothing from a previous report run is kept.
            AllowedPosOnScreens = Nothing

            Dim MinutesWorkbook As IWorkbook = Nothing
            Dim ExpandedWorksheet As IWorksheet = Nothing
            ' MaxCol2 is the last report column of the source sheet; every copy below spans
            ' columns up to it.
            Dim MaxCol2 As Integer = 0

            Select Case ReportSettings.ReportType
                Case clReportSettings.ReportTypes.Minutes

                    ' The Minutes source sheet lives in a new workbook added to the view's
                    ' workbook set and is closed at the end of this method.
                    MinutesWorkbook = wbView.ActiveWorkbookSet.Workbooks.Add()
                    ExpandedWorksheet = MinutesWorkbook.Worksheets(0)
                    ' Row and column headings are shown only when editing is enabled.
                    ExpandedWorksheet.WindowInfo.DisplayHeadings = frmEstimate.EditEnabled

                    MaxCol2 = CreateMinutesFrame(ExpandedWorksheet)

                    Zoom(frmEstimate.MinutesZoom)

                Case clReportSettings.ReportTypes.WBS, clReportSettings.ReportTypes.CallOffContract

                    ' WBS and call-off contract reports read the worksheet at index 1 of the
                    ' estimate's WBS workbook.
                    ExpandedWorksheet = estimate.GetWBSWorkbook().Worksheets(1)

                    MaxCol2 = GetMaxCol(ExpandedWorksheet)
                    Zoom(frmEstimate.BoQZoomB)

                Case Else
                    ' Any other report type keeps only the base template.
                    Return
            End Select

            ' Rows 0-9 of the source hold the column descriptors read later from rows 0, 7 and 8.
            ' They go to the hidden sheet with all content, then a second paste brings the column
            ' widths.
            ExpandedWorksheet.Cells(0, 0, 9, MaxCol2).Copy(clPageBreak.HiddenSheet.Cells(0, 0, 9, MaxCol2), PasteType.All, PasteOperation.None, False, False)
            ExpandedWorksheet.Cells(0, 0, 9, MaxCol2).Copy(clPageBreak.HiddenSheet.Cells(0, 0, 9, MaxCol2), PasteType.ColumnWidths, PasteOperation.None, False, False)

            'column tites
            ExpandedWorksheet.Cells(12, 0, 13, MaxCol2).Copy(clPageBreak.HiddenSheet.Cells(HeaderRow1, 0, HeaderRow2, MaxCol2), PasteType.Formats, PasteOperation.None, False, False)


            'Il ne faut pas supprimer les colonnes des au front down voyons
            For i1 As Integer = 0 To MaxCol2
                'On masque toutes les colonnes Utilisateur du report pour laisser apparaître uniquement les colonnes masquées par l'utilisateur
                If clPageBreak.HiddenSheet.Cells(0, i1).Text = "User" Then
                    ' A User column is relabelled "Expanded" in row 0 when its row-7 context is
                    ' one of the four top-down totals, or when it has no system prefix ("_",
                    ' "DESCRIPTION_", "UNIT_") and row 8 lacks "C". A relabelled column no longer
                    ' matches "User" in the deletion loop below.
                    Dim Context As String = clPageBreak.HiddenSheet.Cells(7, i1).Text
                    If Context = "_TopDownHours" OrElse Context = "_TopDownCostOfLabor" OrElse Context = "_TopDownCostOfNonLabor" OrElse Context = "_TopDownTotalCost" OrElse
                       (Not Context.StartsWith("_") AndAlso Not Context.StartsWith("Description".ToUpper + "_") AndAlso Not Context.StartsWith("Unit".ToUpper + "_") AndAlso
                        Not clPageBreak.HiddenSheet.Cells(8, i1).Text.Contains("C")) Then   'Si modif version 4.2 alors on se fou de la colonne
                        clPageBreak.HiddenSheet.Cells(0, i1).Value = "Expanded"
                    End If
                End If
            Next

            ' three titles at top of each page: columns titles and the line encompassing all titles
            ' 2 lines in hidden sheet (0 and 1)
            ' 2 lines in next sheet (0 and 1)
            ' 2 lines in option sheet (1 and 2)

            'The above is not very true because the actual nb of col can be less than the real one. It might be much less !
            'This calls to an upgrade of using SpecialColumnProperty at the bottom of the Report sheet
            'Need to step in the direction I had previously defined when creating FVC and SDRG
            'It is a problem because things are built and modified during the copy of the data

            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.HeaderSheet.Cells(0, 0, 1, MaxCol2 - 26), PasteType.All, PasteOperation.None, False, False)
            ' Each header block is pasted three times: everything, then values over any formulas,
            ' then column widths. Source column 26 maps to column 0 of the page sheets, hence the
            ' MaxCol2 - 26 bounds; e.g. MaxCol2 = 40 fills columns 0 to 14.
            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.HeaderSheet.Cells(0, 0, 1, MaxCol2 - 26), PasteType.Values, PasteOperation.None, False, False)
            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.HeaderSheet.Cells(0, 0, 1, MaxCol2 - 26), PasteType.ColumnWidths, PasteOperation.None, False, False)
            ' The row passed to WriteEndOfHeader follows each sheet's title rows: 2 here and on
            ' the next sheet, 3 on the option sheet, and 0 on the bottom sheets, which get no
            ' titles.
            WriteEndOfHeader(clPageBreak.HeaderSheet, 2, MaxCol2, True)
            'I could use this approach to hide special column at the design step (BoQ modification and MP computation)
            'Implies that I turn back to modify this sheet

            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.NextSheet.Cells(0, 0, 1, MaxCol2 - 26), PasteType.All, PasteOperation.None, False, False)
            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.NextSheet.Cells(0, 0, 1, MaxCol2 - 26), PasteType.Values, PasteOperation.None, False, False)
            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.NextSheet.Cells(0, 0, 1, MaxCol2 - 26), PasteType.ColumnWidths, PasteOperation.None, False, False)
            WriteEndOfHeader(clPageBreak.NextSheet, 2, MaxCol2, True)

            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.OptionSheet.Cells(1, 0, 2, MaxCol2 - 26), PasteType.All, PasteOperation.None, False, False)
            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.OptionSheet.Cells(1, 0, 2, MaxCol2 - 26), PasteType.Values, PasteOperation.None, False, False)
            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.OptionSheet.Cells(1, 0, 2, MaxCol2 - 26), PasteType.ColumnWidths, PasteOperation.None, False, False)

            ' The option sheet keeps row 0 for an "OPTIONS" banner that takes the colours of the
            ' column title below it and is centred across the report width.
            clPageBreak.OptionSheet.Cells(0, 0).Value = "OPTIONS"
            clPageBreak.OptionSheet.Cells(0, 0, 0, MaxCol2 - 26).HorizontalAlignment = HAlign.CenterAcrossSelection
            clPageBreak.OptionSheet.Cells(0, 0, 0, MaxCol2 - 26).Interior.Color = clPageBreak.OptionSheet.Cells(1, 0).Interior.Color
            clPageBreak.OptionSheet.Cells(0, 0, 0, MaxCol2 - 26).Font.Color = clPageBreak.OptionSheet.Cells(1, 0).Font.Color
            clPageBreak.OptionSheet.Cells(0, 0, 0, MaxCol2 - 26).Borders.LineStyle = LineStyle.Double
            clPageBreak.OptionSheet.Cells(0, 0, 0, MaxCol2 - 26).Font.Size = 14
            clPageBreak.OptionSheet.Cells(0, 0, 0, MaxCol2 - 26).Font.Bold = True
            WriteEndOfHeader(clPageBreak.OptionSheet, 3, MaxCol2, True)

            ' Bottom sheets take only the column widths, so their columns line up with the header
            ' sheets.
            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.BottomSheet.Cells(1, 0, 2, MaxCol2 - 26), PasteType.ColumnWidths, PasteOperation.None, False, False)
            WriteEndOfHeader(clPageBreak.BottomSheet, 0, MaxCol2, False)


            ExpandedWorksheet.Cells(HeaderRow1, 26, HeaderRow2, MaxCol2).Copy(clPageBreak.WBSBottomSheet.Cells(1, 0, 2, MaxCol2 - 26), PasteType.ColumnWidths, PasteOperation.None, False, False)
            WriteEndOfHeader(clPageBreak.WBSBottomSheet, 0, MaxCol2, False)

            NativeColumnTitles(False, False, False, MaxCol2, ExpandedWorksheet)


            ' Workbook index 2 of the active set has all its defined names removed and rebuilt,
            ' first with the two language names and then with the estimate's global variables.
            Dim Workbook3 As IWorkbook = wbView.ActiveWorkbookSet.Workbooks(2)

            'delete all names and create local wbook variables
            For Each n As IName In Workbook3.Names
                n.Delete()
            Next

            'Added names as of version 6.5.4 beta
            Workbook3.Names.Add("SYS_Lang_UI", "=EN")
            Workbook3.Names.Add("SYS_LANG_REPORT", "=EN")

            estimate.FillWorkBookWithGlobalVariables(Workbook3)

            ' The loop walks from the last column down to 26, so deleting a column never shifts a
            ' column still to be visited. ExpandedWorksheet itself is not changed, so index i
            ' keeps pointing at the same source column.
            For i As Integer = MaxCol2 To 26 Step -1
                'Au report WBS, on doit à minima virer les colonnes spéciales utilisateurs sauf les utilisated by bottom up
                If clPageBreak.HiddenSheet.Cells(0, i).Text = "User" Then
                    Dim Context As String = clPageBreak.HiddenSheet.Cells(7, i).Text
                    Dim Col As String = ""
                    ' GetSpecialColumnType classifies the user column from its row-7 context.
                    ' Bottom-up and coefficient-spread columns are removed from every page sheet,
                    ' and Continue For prevents a second deletion by the hidden-column test.
                    Dim c As frmSpecialColumn.SpecialColumnType = frmSpecialColumn.GetSpecialColumnType(Context, Col)
                    If c = frmSpecialColumn.SpecialColumnType.UsedByBottomUp OrElse c = frmSpecialColumn.SpecialColumnType.UsedByCoeffSpread Then
                        'on trouve une feuille de wbs Visiblement
                        DeleteColumnAndUnmergeIfNeeded(i)
                        Continue For
                    End If
                End If

                If ReportSettings.ReportTypeIsWBSOrCoC Then
                    ' In WBS/CoC reports, a column hidden in the source sheet is removed as well.
                    If ExpandedWorksheet.Cells(0, i).EntireColumn.Hidden = True Then
                        DeleteColumnAndUnmergeIfNeeded(i)
                    End If
                End If
            Next

            If ReportSettings.ReportType = clReportSettings.ReportTypes.Minutes Then
                ' Closes the temporary Minutes workbook once its content has been copied.
                MinutesWorkbook.Close()
            End If
        End Sub


        ''' <summary>
        ''' Deletes report column col from the hidden sheet and the matching column col - 26 from
        ''' each page sheet, which keeps all of them aligned. Merged titles spanning the column are
        ''' unmerged first and switched to centre-across-selection, so each title still spans the
        ''' remaining columns after the deletion.
        ''' </summary>
        Private Sub DeleteColumnAndUnmergeIfNeeded(col As Object)
            If clPageBreak.HeaderSheet.Cells(0, col - 26).MergeArea.ColumnCount > 1 Then
                CommonUtility.SafeUnMergeRange(clPageBreak.HeaderSheet.Cells(0, col - 26).MergeArea)
                clPageBreak.HeaderSheet.Cells(0, col - 26).MergeArea.HorizontalAlignment = HAlign.CenterAcrossSelection
            End If
            If clPageBreak.NextSheet.Cells(0, col - 26).MergeArea.ColumnCount > 1 Then
                CommonUtility.SafeUnMergeRange(clPageBreak.NextSheet.Cells(0, col - 26).MergeArea)
                clPageBreak.NextSheet.Cells(0, col - 26).MergeArea.HorizontalAlignment = HAlign.CenterAcrossSelection
            End If
            ' On the option sheet the titles start at row 1, below the OPTIONS banner.
            If clPageBreak.OptionSheet.Cells(1, col - 26).MergeArea.ColumnCount > 1 Then
                CommonUtility.SafeUnMergeRange(clPageBreak.OptionSheet.Cells(1, col - 26).MergeArea)
                clPageBreak.OptionSheet.Cells(1, col - 26).MergeArea.HorizontalAlignment = HAlign.CenterAcrossSelection
            End If
            ' Deleting an entire column shifts the later columns left on each sheet.
            clPageBreak.HiddenSheet.Cells(0, col).EntireColumn.Delete()
            clPageBreak.HeaderSheet.Cells(0, col - 26).EntireColumn.Delete()
            clPageBreak.NextSheet.Cells(0, col - 26).EntireColumn.Delete()
            clPageBreak.OptionSheet.Cells(0, col - 26).EntireColumn.Delete() 'oui c'est bien 0
            clPageBreak.BottomSheet.Cells(0, col - 26).EntireColumn.Delete()
            clPageBreak.WBSBottomSheet.Cells(0, col - 26).EntireColumn.Delete()
        End Sub

#End Region

        ''' <summary>
        ''' Reads the BoQ rows of the current progress statement into a DataTable. The first SELECT
        ''' joins each BoQ row to its linked minute and takes the error flags from it. The second
        ''' adds the BoQ rows that are not minutes, with both flags fixed at 0. UNION ALL needs
        ''' matching column lists, so Select1 and Select2 differ only in those flags.
        ''' </summary>
        Private Function OpenRecordset(Optional WhereClause As String = "") As DataTable

            Dim withGanttFields As String = ""
            Dim LeftJoinForGantt As String = ""

            Dim BoQOnly As String

            ' With a Gantt in the WBS, both SELECTs gain the Gantt columns through a LEFT JOIN, so
            ' BoQ rows without a Gantt entry are still returned.
            If estimate.GanttInWBS Then
                withGanttFields = ", TextInGantt, Duration, StartDate, EndDate"
                LeftJoinForGantt = " LEFT JOIN Gantt g ON b.BoQKeyInGantt = g.KeyInGantt AND b.ProgressStatementItBelongs = g.ProgressStatementItBelongs "
            End If

            ' A caller's clause must contain "WHERE ", because the progress-statement filters are
            ' spliced in right after it. E.g. ProgressStatement 3 and "WHERE BOQIsAnOption = 1"
            ' give "WHERE b.ProgressStatementItBelongs = 3 AND BOQIsAnOption = 1" for the BoQ-only
            ' part. The joined part also gets m.ProgressStatementItBelongs = 3 and m.LineNumber =
            ' 0.
            If WhereClause <> "" Then
                BoQOnly = WhereClause.Replace("WHERE ", "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND ")
                WhereClause = WhereClause.Replace("WHERE ", "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.LineNumber = 0 AND ")
            Else
                ' Without a caller clause, the joined part filters on the progress statement only,
                ' with no LineNumber condition.
                BoQOnly = "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement
                WhereClause = "WHERE b.ProgressStatementItBelongs = " & estimate.ProgressStatement & " AND m.ProgressStatementItBelongs = " & estimate.ProgressStatement
            End If

            Dim Select1 As String = ""
            Dim Select2 As String = ""

            ' Markets with coefficients also read the after-coefficient prices and the five CoC
            ' values.
            If MarketWithCoefficients Then
                Select1 = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQLabel, BOQIsAMinute, BOQUnit," &
                          " BOQQuantity, BOQIsAnOption, BOQByTotal, BOQDataMemo, BOQPricePerUnit, BOQTotalPrice," &
                          " BOQSellingDataFromMinute, BOQSellingPricePerUnit, BOQSellingTotalPrice," &
                          " BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice," &
                          " BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, BOQGuid," &
                          " BOQSPPerUnitAfterCoeffs, BOQSPTotalAfterCoeffs, " &
                          "BOQCoCValue00, BOQCoCValue01, BOQCoCValue02, BOQCoCValue03, BOQCoCValue04," &
                          " DataIsWrong as BOQDataIsWrong, SellingDataIsWrong as BOQSellingDataIsWrong" & withGanttFields

                Select2 = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQLabel, BOQIsAMinute, BOQUnit," &
                          " BOQQuantity, BOQIsAnOption, BOQByTotal, BOQDataMemo, BOQPricePerUnit, BOQTotalPrice," &
                          " BOQSellingDataFromMinute, BOQSellingPricePerUnit, BOQSellingTotalPrice," &
                          " BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice," &
                          " BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, BOQGuid," &
                          " BOQSPPerUnitAfterCoeffs, BOQSPTotalAfterCoeffs, " &
                          "BOQCoCValue00, BOQCoCValue01, BOQCoCValue02, BOQCoCValue03, BOQCoCValue04," &
                          " 0 as BOQDataIsWrong, 0 as BOQSellingDataIsWrong" & withGanttFields
            Else
                Select1 = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQLabel, BOQIsAMinute, BOQUnit," &
                          " BOQQuantity, BOQIsAnOption, BOQByTotal, BOQDataMemo, BOQPricePerUnit, BOQTotalPrice," &
                          " BOQSellingDataFromMinute, BOQSellingPricePerUnit, BOQSellingTotalPrice," &
                          " BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice," &
                          " BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, BOQGuid," &
                          " DataIsWrong as BOQDataIsWrong, SellingDataIsWrong as BOQSellingDataIsWrong" & withGanttFields

                Select2 = "BOQHexIndex, BoQLinkedToParent, BOQIsShared, BOQPosOnScreen, BOQLabel, BOQIsAMinute, BOQUnit," &
                          " BOQQuantity, BOQIsAnOption, BOQByTotal, BOQDataMemo, BOQPricePerUnit, BOQTotalPrice," &
                          " BOQSellingDataFromMinute, BOQSellingPricePerUnit, BOQSellingTotalPrice," &
                          " BOQForcedSellingPricePerUnit, BOQForcedSellingTotalPrice," &
                          " BOQForcedMode, BOQCoeff, BOQForcedCoeff, BOQTheTaskOwner, BOQGuid," &
                          " 0 as BOQDataIsWrong, 0 as BOQSellingDataIsWrong" & withGanttFields
            End If


            Dim strSQLWBS As String = "SELECT " & Select1 & " FROM BoQ b INNER JOIN Minutes m ON b.BoQLinkedToParent = m.TaskIndex " & LeftJoinForGantt & WhereClause

            ' BoQOnly already begins with WHERE, so the minute exclusion is appended with AND.
            strSQLWBS &= " UNION ALL" &
            " SELECT " & Select2 & " FROM BoQ b " & LeftJoinForGantt & BoQOnly & " AND BoQIsAMinute = 0"
            ' Rows from both parts are sorted together by screen position, then by hex index.
            strSQLWBS &= " ORDER BY BOQPosOnScreen, BOQHexIndex"

            Dim res As New DataTable

            ' The adapter fills the table from the estimate's SQLite connection.
            Dim adp As New SQLite.SQLiteDataAdapter(strSQLWBS, estimate.EstimateConnection)
            adp.Fill(res)
            Return res
        End Function


        ''' <summary>
        ''' Returns the last column whose context is condensed, expanded, expanded field, field or
        ''' user, or 0 if there is none. Before column 26 any other context is passed over; from 26
        ''' on, the first other context ends the scan. E.g. report columns at 26-40 and a different
        ''' context at 41 give 40.
        ''' </summary>
        Private Function GetMaxCol(ExpandedWorksheet) As Integer
            Dim maxcol = 0
            Dim col As Integer
            Dim colContext As QDAPI.Common.Context

            For col = 0 To 1000

                colContext = GetContextOfCol(ExpandedWorksheet, col, False)
                If colContext = QDAPI.Common.Context.ColumnsCondensed OrElse colContext = QDAPI.Common.Context.ColumnsExpanded OrElse colContext = QDAPI.Common.Context.ColumnsExpandedField Then
                    maxcol = col
                ElseIf colContext = QDAPI.Common.Context.ColumnsField OrElse colContext = QDAPI.Common.Context.ColumnsUser Then
                    maxcol = col
                ElseIf col >= 26 Then
                    Exit For
                End If

            Next

            Return maxcol
        End Function

        ''' <summary>
        ''' Finds the source column, starting at 26, whose row-7 ID equals ColumnID and whose row-6
        ''' "W" flag presence equals ShowTotal. Interval columns must also match the row-8 breakdown
        ''' field and the row-9 value, while any other context returns on the first ID match. An
        ''' empty row-0 cell ends the columns and gives -1, as does running past column 1000.
        ''' </summary>
        Private Function FindColumnInExpanded(ExpandedWBSWorksheet As IWorksheet,
                                              ColumnID As String,
                                              BreakDownField As String,
                                              BreakdownValue As String, ShowTotal As Boolean) As Integer
            Dim col As Integer

            For col = 26 To 1000

                If ExpandedWBSWorksheet.Cells(0, col).Text = "" Then
                    Return -1
                End If

                If ExpandedWBSWorksheet.Cells(7, col).Text = ColumnID Then
                    If ExpandedWBSWorksheet.Cells(6, col).Text.Contains("W") = ShowTotal Then
                        Dim colContext As QDAPI.Common.Context = GetContextOfCol(ExpandedWBSWorksheet, col, False)
                        If colContext = QDAPI.Common.Context.UserByInterval OrElse colContext = QDAPI.Common.Context.VariableColumnByInterval Then
                            If ExpandedWBSWorksheet.Cells(8, col).Text <> BreakDownField OrElse ExpandedWBSWorksheet.Cells(9, col).Text <> BreakdownValue Then
                                Continue For
                            End If
                            Return col
                        Else
                            Return col
                        End If
                    End If
                End If

            Next

            Return -1
        End Function

        ''' <summary>
        ''' An empty ID is always allowed, and an ID unknown to VarColsMinutes never is. A known
        ''' column needs the user profile to show it under "M", plus either a Visible value of 1 or
        ''' an admin profile.
        ''' </summary>
        Private Function AllowedByPermission(ColumnID As String) As Boolean
            If ColumnID = "" Then Return True
            If VarColsMinutes.ContainsKey(ColumnID) Then
                Dim col As ColumnDefiner = VarColsMinutes(ColumnID)
                Return estimate.UserProfile.GetColumnProfile("M", ColumnID, "", "").Visible AndAlso (col.Visible = 1 OrElse estimate.UserProfile.Admin)
            End If
            Return False
        End Function

    End Class


End Namespace
