' Builds a workbook of live, editable spreadsheet sheets from the already rendered report parts
' and writes the total-row descriptions and units for the detailed report. GetWorkbookWithFormulas
' copies each part's expanded sheet into a scratch workbook. For WBS or CoC parts, it turns static
' values back into formulas, subtotals and unlocked input cells. It then trims helper rows and
' columns and copies the sheet into a single output workbook. The two writer methods fill the text
' columns of a total row: each main column in the report language, and each extra language column
' in its own culture, using the task images decoded from the stored data memos.
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Advanced.Cells
Imports Ixdaza.CommonApi
Imports System.Globalization

Namespace Quick_Devis.NET
Partial Public Class clReportsWBS
    Inherits clReports
    Implements IEditColumns

    ''' <summary>
    ''' Returns one protected sheet per part, in SortedParts key order, or Nothing after showing the
    ''' error message if any step throws. UseXLS is not read or changed here.
    ''' </summary>
    Protected Overrides Function GetWorkbookWithFormulas(ByRef UseXLS As Boolean) As IWorkbook
        Try
            Dim SortedParts As SortedList(Of Integer, clMultiReports.PartInfo) = MultiReport.GetSortedParts()
            ' Every scratch workbook is opened into this same workbook set so its sheet can later
            ' be copied into wb. Calculation mode belongs to the set, so switching it for one part
            ' also affects wb until it is restored below.
            Dim wbs As IWorkbookSet = Factory.GetWorkbookSet(New CultureInfo(My.Application.Culture.Name))
            Dim wb As IWorkbook = wbs.Workbooks.Add()
            wb.WindowInfo.DisplayHorizontalScrollBar = True
            wb.WindowInfo.DisplayVerticalScrollBar = True
            For Each part As clMultiReports.PartInfo In SortedParts.Values
                ' Saving to memory and reopening gives a working copy, so the part's own report
                ' sheet is never edited by the steps below.
                Dim byt As Byte() = part.Report.ExpandedWorksheet.Workbook.SaveToMemory(FileFormat.OpenXMLWorkbook)
                Dim NewDevisTableauWb As IWorkbook = wbs.Workbooks.OpenFromMemory(byt)
                Dim NewDevisTableauWs As IWorksheet = NewDevisTableauWb.Worksheets.Item(0)
                NewDevisTableauWb.Unprotect("")
                NewDevisTableauWs.Unprotect("")
                ' Calculation stays manual while many cells and formulas are rewritten. It is only
                ' restored to automatic at the end of a WBS/CoC part, or after the loop for other
                ' parts.
                NewDevisTableauWb.WorkbookSet.Calculation = Calculation.Manual
                ' Every used cell starts locked; the loop further down unlocks only the input
                ' cells of qualifying rows.
                NewDevisTableauWs.Range(0, 0, NewDevisTableauWs.UsedRange.RowCount - 1, NewDevisTableauWs.UsedRange.ColumnCount - 1).Locked = True
                Me.clPageBreak.RemoveHeaders(NewDevisTableauWs)

                If part.Report.ReportSettings.ReportTypeIsWBSOrCoC Then
                    Dim positions As NativeFieldPositions = GetNativeFieldPositions(NewDevisTableauWs)
                    Dim rowpos As clPageBreak.RowPositions = Me.clPageBreak.GetRowPositions(NewDevisTableauWs)
                    Dim TotalPresents As Boolean = False
                    ' A value of 2 in column 1 marks a total row; TotalPresents records whether
                    ' one occurs up to the start of the total area.
                    For i = 0 To rowpos.START_TOTAL_AREA
                        If IsNumeric(NewDevisTableauWs.Cells(i, 1).Value) AndAlso NewDevisTableauWs.Cells(i, 1).Value = 2 Then
                            TotalPresents = True
                            Exit For
                        End If
                    Next
                    Dim BoQTotalPresents As Boolean = False
                    ' Option-area totals are only searched when main totals exist and an option
                    ' area was found.
                    If TotalPresents AndAlso rowpos.START_OPTION_AREA > 0 Then
                        For i = rowpos.START_OPTION_AREA To NewDevisTableauWs.UsedRange.RowCount - 1
                            If IsNumeric(NewDevisTableauWs.Cells(i, 1).Value) AndAlso NewDevisTableauWs.Cells(i, 1).Value = 2 Then
                                BoQTotalPresents = True
                                Exit For
                            End If
                        Next
                    End If
                    ' A missing option area becomes a very large row index so that every "i >=
                    ' START_OPTION_AREA" test is false. Code further down excludes this value
                    ' explicitly.
                    If rowpos.START_OPTION_AREA <= 0 Then rowpos.START_OPTION_AREA = 999999999

                    If TotalPresents Then
                        ' Walking bottom-up lets the inner search clear an upper marker before the
                        ' outer loop reaches that row. Rows in the option area are skipped when
                        ' that area has no totals.
                        For i = NewDevisTableauWs.UsedRange.RowCount - 1 To 0 Step -1
                            If Not (i >= rowpos.START_OPTION_AREA And Not BoQTotalPresents) Then
                                If positions.WBS_Description > 0 Then
                                    Dim FoundTotal = NewDevisTableauWs.Cells(i, positions.WBS_Description).Text
                                    ' Removes the localized " (TOTAL)" suffix that the rendered
                                    ' report appended to total descriptions.
                                    FoundTotal = FoundTotal.Replace(" (" & My.Resources.Resources.General_TOTAL & ")", "")
                                    NewDevisTableauWs.Cells(i, positions.WBS_Description).Value = FoundTotal
                                End If
                                If IsNumeric(NewDevisTableauWs.Cells(i, 3).Value) AndAlso positions.WBS_Quantity > 0 Then
                                    Dim gBaseQty As Double = 0
                                    ' The quantity of the lower marker row becomes the divisor for
                                    ' the rows between it and the matching marker above.
                                    If IsNumeric(NewDevisTableauWs.Cells(i, positions.WBS_Quantity).Value) Then gBaseQty = NewDevisTableauWs.Cells(i, positions.WBS_Quantity).Value
                                    'remove CoC for cumul % 
                                    If NewDevisTableauWs.Cells(i, 3).Value = 1 Then
                                        ' Finds the nearest row above with column 3 equal to 1 and
                                        ' divides each nonzero quantity between the two by
                                        ' gBaseQty. For example, markers at rows 4 and 10 with
                                        ' quantity 5 on row 10 turn a quantity of 10 on row 7 into
                                        ' 2.
                                        For j = i - 1 To 0 Step -1
                                            If IsNumeric(NewDevisTableauWs.Cells(j, 3).Value) Then
                                                If NewDevisTableauWs.Cells(j, 3).Value = 1 Then
                                                    For k = j + 1 To i - 1
                                                        If IsNumeric(NewDevisTableauWs.Cells(k, positions.WBS_Quantity).Value) AndAlso NewDevisTableauWs.Cells(k, positions.WBS_Quantity).Value <> 0 Then NewDevisTableauWs.Cells(k, positions.WBS_Quantity).Value = NewDevisTableauWs.Cells(k, positions.WBS_Quantity).Value / gBaseQty
                                                    Next
                                                    ' Clearing the upper marker means that row is not
                                                    ' used again as a lower marker, so markers are
                                                    ' consumed in pairs from the bottom.
                                                    NewDevisTableauWs.Cells(j, 3).Value = 0
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If

                    'remove formula in unprotected globalresult cells
                    For i = rowpos.END_FIRST_HEADER + 1 To NewDevisTableauWs.UsedRange.RowCount - 1
                        ' A row qualifies when its column-1 marker is 2 and totals were detected,
                        ' or when the marker is 1 in an area (main or option) where no totals were
                        ' detected. Option rows are those at or after START_OPTION_AREA.
                        If IsNumeric(NewDevisTableauWs.Cells(i, 1).Value) AndAlso (((i < rowpos.START_OPTION_AREA And (Not TotalPresents And NewDevisTableauWs.Cells(i, 1).Value = 1)) Or (TotalPresents And NewDevisTableauWs.Cells(i, 1).Value = 2)) Or ((i >= rowpos.START_OPTION_AREA And (Not BoQTotalPresents And NewDevisTableauWs.Cells(i, 1).Value = 1)) Or (BoQTotalPresents And NewDevisTableauWs.Cells(i, 1).Value = 2))) Then
                            ' Formulas use A1 references built from the column letters and the
                            ' 1-based row i + 1, so sheet row 9 refers to row 10. Each formula is
                            ' written only when all the columns it needs were found.
                            If positions.WBS_CostPerUnit > 0 And positions.WBS_CostTotal > 0 And positions.WBS_Quantity > 0 Then NewDevisTableauWs.Cells(i, positions.WBS_CostTotal).Formula = "=" & Utility.GetSpreadsheetLetters(positions.WBS_CostPerUnit) & (i + 1).ToString & "*" & Utility.GetSpreadsheetLetters(positions.WBS_Quantity) & (i + 1).ToString
                            If positions.WBS_SellingPriceBeforeCoeffPerUnit > 0 And positions.WBS_SellingPriceBeforeCoeffTotal > 0 And positions.WBS_Quantity > 0 Then NewDevisTableauWs.Cells(i, positions.WBS_SellingPriceBeforeCoeffTotal).Formula = "=" & Utility.GetSpreadsheetLetters(positions.WBS_SellingPriceBeforeCoeffPerUnit) & (i + 1).ToString & "*" & Utility.GetSpreadsheetLetters(positions.WBS_Quantity) & (i + 1).ToString
                            ' Margin percentage, guarded against a zero selling price. For
                            ' example, selling 120 and cost 90 give ((120-90)/120)*100 = 25.
                            ' QDAPI.Common.ListSeparator keeps the argument separator valid for
                            ' the workbook culture.
                            If positions.WBS_SellingPriceBeforeCoeffPerUnit > 0 And positions.WBS_CostPerUnit > 0 And positions.WBS_Incidence > 0 Then NewDevisTableauWs.Cells(i, positions.WBS_Incidence).Formula = "=IF(" & Utility.GetSpreadsheetLetters(positions.WBS_SellingPriceBeforeCoeffPerUnit) & (i + 1).ToString & "<>0" & QDAPI.Common.ListSeparator & "((" & Utility.GetSpreadsheetLetters(positions.WBS_SellingPriceBeforeCoeffPerUnit) & (i + 1).ToString & "-" & Utility.GetSpreadsheetLetters(positions.WBS_CostPerUnit) & (i + 1).ToString & ")/" & Utility.GetSpreadsheetLetters(positions.WBS_SellingPriceBeforeCoeffPerUnit) & (i + 1).ToString & ")*100" & QDAPI.Common.ListSeparator & "0)"
                            ' Columns from 26 onward whose row-0 header reads "Field" are unlocked
                            ' on qualifying rows. Quantity, unit cost and unit selling price are
                            ' unlocked next, so these are the cells a user can edit once the sheet
                            ' is protected.
                            For c = 26 To NewDevisTableauWs.UsedRange.ColumnCount - 1
                                Dim FieldText = NewDevisTableauWs.Cells(0, c).Text
                                If FieldText = "Field" Then NewDevisTableauWs.Range(i, c).Locked = False
                            Next
                            If positions.WBS_Quantity > 0 Then NewDevisTableauWs.Range(i, positions.WBS_Quantity).Locked = False
                            If positions.WBS_CostPerUnit > 0 Then NewDevisTableauWs.Range(i, positions.WBS_CostPerUnit).Locked = False
                            If positions.WBS_SellingPriceBeforeCoeffPerUnit > 0 Then NewDevisTableauWs.Range(i, positions.WBS_SellingPriceBeforeCoeffPerUnit).Locked = False
                        End If
                    Next

                    'duplicate Formula in user columns
                    For c = 26 To NewDevisTableauWs.UsedRange.ColumnCount - 1
                        Dim FieldText = NewDevisTableauWs.Cells(0, c).Text
                        ' Only "User" columns flagged with "x" in row 2 receive duplicated
                        ' formulas.
                        If FieldText = "User" AndAlso NewDevisTableauWs.Cells(2, c).Text = "x" Then DuplicateFormula(NewDevisTableauWs, c, -1)
                    Next

                    ' Subtotals are built separately for the main area (first data row up to the
                    ' row before the total area) and, when one really exists, for the option area.
                    ' The sentinel value is excluded explicitly.
                    If rowpos.START_TOTAL_AREA > 0 Then ImplementSubTotals(NewDevisTableauWs, rowpos.END_FIRST_HEADER + 1, rowpos.START_TOTAL_AREA - 1, positions, TotalPresents, False)
                    If rowpos.START_OPTION_AREA > 0 And rowpos.START_OPTION_AREA <> 999999999 Then ImplementSubTotals(NewDevisTableauWs, rowpos.START_OPTION_AREA, NewDevisTableauWs.UsedRange.RowCount - 1, positions, BoQTotalPresents, False)

                    If rowpos.START_TOTAL_AREA > 0 Then
                        ' Zeroing these total-row cells and the first data row's marker is
                        ' followed by hiding zeros. The cells then look empty but still hold
                        ' numeric values.
                        NewDevisTableauWs.Cells(rowpos.START_TOTAL_AREA, 2).Value = 0
                        NewDevisTableauWs.Cells(rowpos.START_TOTAL_AREA, 17).Value = 0
                    End If
                    NewDevisTableauWs.Cells(rowpos.END_FIRST_HEADER + 1, 1).Value = 0
                    NewDevisTableauWs.WindowInfo.DisplayZeros = False
                    ' Last argument True builds the formula for the grand-total row itself.
                    If rowpos.START_TOTAL_AREA > 0 Then ImplementSubTotals(NewDevisTableauWs, rowpos.START_TOTAL_AREA, rowpos.START_TOTAL_AREA, positions, TotalPresents, True) 'Formula for Row QTY
                    ' Removes the two rows after the total row. The rowpos values are not updated
                    ' afterwards, so the test below still uses the positions from before the
                    ' deletion.
                    If rowpos.START_TOTAL_AREA > 0 Then NewDevisTableauWs.Range(rowpos.START_TOTAL_AREA + 1, 0, rowpos.START_TOTAL_AREA + 2, 0).EntireRow.Delete(DeleteShiftDirection.Up)
                    ' If the option header followed those two deleted rows directly, it would now
                    ' touch the total row. A blank row with no bottom border and no fill is
                    ' inserted as a spacer.
                    If rowpos.START_OPTION_HEADER = rowpos.START_TOTAL_AREA + 3 Then
                        NewDevisTableauWs.Range(rowpos.START_TOTAL_AREA + 1, 0, rowpos.START_TOTAL_AREA + 1, 0).EntireRow.Insert(InsertShiftDirection.Down)
                        NewDevisTableauWs.Range(rowpos.START_TOTAL_AREA + 1, 0, rowpos.START_TOTAL_AREA + 1, 0).EntireRow.Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.None
                        NewDevisTableauWs.Range(rowpos.START_TOTAL_AREA + 1, 0, rowpos.START_TOTAL_AREA + 1, 0).EntireRow.Interior.ColorIndex = -1
                    End If

                    ' Drops everything above the first header row so the sheet starts at the
                    ' header.
                    If rowpos.START_FIRST_HEADER > 0 Then NewDevisTableauWs.Range(0, 0, rowpos.START_FIRST_HEADER - 1, 0).EntireRow.Delete(DeleteShiftDirection.Up)
                    Me.clPageBreak.ReplaceWithRealPageBreaks(NewDevisTableauWs)
                    ' Column blocks are deleted from right to left so that each later index still
                    ' refers to the original column. Afterwards the remaining columns are the
                    ' original 1, 17, then 26 onward.
                    NewDevisTableauWs.Range(0, MaxCol + 1, 0, MaxCol + 2).EntireColumn.Delete(DeleteShiftDirection.Left)
                    NewDevisTableauWs.Range(0, 18, 0, 25).EntireColumn.Delete(DeleteShiftDirection.Left)
                    NewDevisTableauWs.Range(0, 2, 0, 16).EntireColumn.Delete(DeleteShiftDirection.Left)
                    NewDevisTableauWs.Range(0, 0, 0, 0).EntireColumn.Delete(DeleteShiftDirection.Left)
                    ' New columns 0 and 1, formerly columns 1 and 17, are kept but hidden.
                    NewDevisTableauWs.Range(0, 0, 0, 1).EntireColumn.Hidden = True
                    NewDevisTableauWs.WindowInfo.ScrollRow = 0
                    NewDevisTableauWs.WindowInfo.SplitRows = 0
                    NewDevisTableauWs.WindowInfo.FreezePanes = False
                    NewDevisTableauWs.WindowInfo.DisplayHeadings = True
                    NewDevisTableauWs.WindowInfo.ScrollColumn = 0
                    NewDevisTableauWs.Range("A1").Select()
                    ' Switching back to automatic and forcing a full rebuild computes every
                    ' formula written above before the sheet is copied.
                    NewDevisTableauWb.WorkbookSet.Calculation = Calculation.Automatic
                    NewDevisTableauWb.WorkbookSet.CalculateFullRebuild()
                End If

                NewDevisTableauWb.WindowInfo.DisplayVerticalScrollBar = True
                NewDevisTableauWb.WindowInfo.DisplayHorizontalScrollBar = True
                ' CopyAfter returns the new sheet in wb, so the variable now points to the output
                ' sheet, not the scratch one.
                NewDevisTableauWs = NewDevisTableauWs.CopyAfter(wb.Worksheets(wb.Worksheets.Count - 1))
                ' Row and column headings show only when an estimate form is open with editing
                ' enabled.
                NewDevisTableauWs.WindowInfo.DisplayHeadings = frmEstimate IsNot Nothing AndAlso frmEstimate.EditEnabled
                ' With several parts, each sheet takes its part name, with its index appended if
                ' that name is already used. A single part is always named "Report".
                If SortedParts.Count > 1 Then
                    If wb.Worksheets(part.Name) Is Nothing Then
                        NewDevisTableauWs.Name = part.Name
                    Else
                        NewDevisTableauWs.Name = part.Name & " (" & NewDevisTableauWs.Index & ")"
                    End If
                Else
                    NewDevisTableauWs.Name = "Report"
                End If

                NewDevisTableauWs.WindowInfo.DisplayOutline = True
                ' Protection uses an empty password, matching the empty-password Unprotect calls
                ' above.
                NewDevisTableauWs.Protect("")
                ' Closing the scratch workbook after copying keeps the workbook set holding only
                ' wb and the part currently being processed.
                NewDevisTableauWb.Close()
            Next
            ' Deletes the blank sheet created by Workbooks.Add. All part sheets were appended
            ' after it.
            wb.Worksheets(0).Delete()
            wb.Worksheets(0).Select()
            wbs.Calculation = Calculation.Automatic
            Return wb

        Catch ex As Exception
            ' Any failure in any part abandons the whole workbook.
            MdlCommonQDV.MsgBox(ex.Message, MsgBoxStyle.Critical, "", 0)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' For each data-memo column with a buffer and a non-empty unit on the first task, writes the
    ''' unit into the detailed row. Each language column gets the unit in its own language, and the
    ''' main unit column gets it in the report language.
    ''' </summary>
    Private Sub WriteUnitLanguageInTotal(RowInDetailed As Integer, DataMemos As Dictionary(Of Integer, Byte()))
        For Each column As Integer In DataMemos.Keys
            Dim Buffer As Byte() = DataMemos(column)
            'Write Description...
            If Buffer IsNot Nothing Then
                Dim taskImage As BlobManagement.BoQTaskImage = QDAPI.BlobManager.GetBoqTaskImage(Buffer)
                If taskImage.BoQTaskBuffer(0).Unit <> "" Then
                    If ColumnUnitLanguagesProgress.ContainsKey(column) Then
                        For Each lang As Integer In ColumnUnitLanguagesProgress(column).Keys
                            ' The leading apostrophe stores the localized unit as text rather than
                            ' letting it be parsed as a number.
                            CellsImageDetailed(RowInDetailed, lang).Value = "'" & QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(0).Unit, ColumnUnitLanguagesProgress(column)(lang))
                        Next
                    End If
                    If ColumnUnits.ContainsKey(column) Then
                        ' The default language ("") is used when no report language is set or when
                        ' separate language columns exist for this column. Otherwise the report
                        ' language is used.
                        If ReportSettings.ReportLanguage = "" OrElse (ColumnUnitLanguagesProgress.ContainsKey(column) AndAlso ColumnUnitLanguagesProgress(column).Count > 0) Then
                            CellsImageDetailed(RowInDetailed, ColumnUnits(column)).Value = "'" & QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(0).Unit, "")
                        Else
                            CellsImageDetailed(RowInDetailed, ColumnUnits(column)).Value = "'" & QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(0).Unit, ReportSettings.ReportLanguage)
                            ' When the unit has no entry in the report language, the value is
                            ' empty and the default-language unit is written instead.
                            If CellsImageDetailed(RowInDetailed, ColumnUnits(column)).Value = "" Then CellsImageDetailed(RowInDetailed, ColumnUnits(column)).Value = "'" & QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(0).Unit, "")
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the description cells of the total row at FillVarsBase.CurrentRowInexpanded, first for
    ''' each main description column, then for each language column.
    ''' </summary>
    Private Sub WriteDescriptionLanguageInTotals(RowInDetailed As Integer, StoredVariables As PushOnBoQ, CoefficientsNeeded As Boolean, GlobalTotalForCoC As Boolean)
        Dim DescriptionInMultiLanguageOriginal As New Dictionary(Of Integer, String)
        Dim DescriptionInMultiLanguage As New Dictionary(Of Integer, String)
        Dim strCoefficientsNeeded As String = ""
        If CoefficientsNeeded Then

            ' The "before coefficient" suffix is appended to every description written below when
            ' CoefficientsNeeded is set.
            strCoefficientsNeeded = " " & My.Resources.Resources.ResourceManager.GetString("Report_BeforeCoeff", ReportSettings.ReportCulture)

        End If

        For Each column As Integer In StoredVariables.DataMemos.Keys
            Dim Buffer As Byte() = StoredVariables.DataMemos(column)
            'Write Description...
            If ReportSettings.ReportDescriptionsOnSubTotals And Buffer IsNot Nothing Then
                Dim taskImage As BlobManagement.BoQTaskImage = QDAPI.BlobManager.GetBoqTaskImage(Buffer)
                ' Stores the raw multi-language description so the language columns below can
                ' extract their own language from it.
                DescriptionInMultiLanguage.Add(column, taskImage.BoQTaskBuffer(0).Description)
                ' Resolves the main-column description using the same language rule as the unit
                ' column, falling back to the default language when the report-language text is
                ' empty.
                If ReportSettings.ReportLanguage = "" OrElse (ColumnDescLanguagesProgress.ContainsKey(column) AndAlso ColumnDescLanguagesProgress(column).Count > 0) Then
                    DescriptionInMultiLanguageOriginal.Add(column, QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(0).Description, ""))
                Else
                    DescriptionInMultiLanguageOriginal.Add(column, QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(0).Description, ReportSettings.ReportLanguage))
                    If DescriptionInMultiLanguageOriginal(column) = "" Then DescriptionInMultiLanguageOriginal(column) = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(taskImage.BoQTaskBuffer(0).Description, "")
                End If
            End If
        Next

        For Each column As Integer In ColumnDescs.Keys
            If GlobalTotalForCoC Then
                ' A CoC global total always gets the fixed global-total label, whatever memos
                ' exist.
                DetailedValues.SetText(FillVarsBase.CurrentRowInexpanded, ColumnDescs(column), My.Resources.Resources.ResourceManager.GetString("Report_GlobalTotal", ReportSettings.ReportCulture) & strCoefficientsNeeded)
            Else
                If StoredVariables.DataMemos.ContainsKey(column) AndAlso StoredVariables.DataMemos(column) IsNot Nothing Then
                    If ReportSettings.ReportDescriptionsOnSubTotals Then
                        If DescriptionInMultiLanguageOriginal.ContainsKey(column) Then
                            ' Chapter totals format the resolved description into the
                            ' "Report_TotalChapter" resource. When descriptions on subtotals are
                            ' off, the row's item value or an empty string is used instead.
                            DetailedValues.SetText(FillVarsBase.CurrentRowInexpanded, ColumnDescs(column), String.Format(My.Resources.Resources.ResourceManager.GetString("Report_TotalChapter", ReportSettings.ReportCulture), DescriptionInMultiLanguageOriginal(column)) & strCoefficientsNeeded)
                        End If
                    Else
                        If ColumnItems.ContainsKey(column) Then
                            DetailedValues.SetText(FillVarsBase.CurrentRowInexpanded, ColumnDescs(column), String.Format(My.Resources.Resources.ResourceManager.GetString("Report_TotalChapter", ReportSettings.ReportCulture), StoredVariables.Items(ColumnItems(column))) & strCoefficientsNeeded)
                        Else
                            DetailedValues.SetText(FillVarsBase.CurrentRowInexpanded, ColumnDescs(column), String.Format(My.Resources.Resources.ResourceManager.GetString("Report_TotalChapter", ReportSettings.ReportCulture), "") & strCoefficientsNeeded)
                        End If
                    End If
                End If
            End If
            ' Wrap text is set on every description column, even when no text was written.
            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, ColumnDescs(column)).WrapText = True
        Next

        For Each column As Integer In ColumnDescLanguagesProgress.Keys
            If StoredVariables.DataMemos.ContainsKey(column) AndAlso StoredVariables.DataMemos(column) IsNot Nothing Then
                For Each lang As Integer In ColumnDescLanguagesProgress(column).Keys
                    Dim columnType As MelneRia.frmSpecialColumn.SpecialColumnType
                    Dim languages As String = ""
                    ' The row-7 header of the language column gives its special-column type and
                    ' the languages string used for its culture.
                    columnType = MelneRia.frmSpecialColumn.GetSpecialColumnType(ExpandedWorksheet.Cells(7, lang).Text, languages)

                    If columnType = MelneRia.frmSpecialColumn.SpecialColumnType.Language Then
                        Dim columnCulture As CultureInfo
                        Try
                            ' An unrecognised language string falls back to en-US, so the resource
                            ' lookups below always have a culture.
                            columnCulture = New CultureInfo(languages)
                        Catch ex As Exception
                            columnCulture = New CultureInfo("en-US")
                        End Try
                        If CoefficientsNeeded Then

                            ' The suffix is rebuilt in the column's culture. This overwrites the
                            ' report-culture suffix, which is no longer needed after the main
                            ' columns were written.
                            strCoefficientsNeeded = " " & My.Resources.Resources.ResourceManager.GetString("Report_BeforeCoeff", columnCulture)

                        End If
                        If GlobalTotalForCoC Then
                            DetailedValues.SetText(FillVarsBase.CurrentRowInexpanded, lang, My.Resources.Resources.ResourceManager.GetString("Report_GlobalTotal", columnCulture) & strCoefficientsNeeded)
                        Else
                            If ReportSettings.ReportDescriptionsOnSubTotals Then

                                ' The raw description is looked up under the key
                                ' estimate.ProgressStatement, not under the current column.
                                If DescriptionInMultiLanguage.ContainsKey(estimate.ProgressStatement) Then
                                    Dim Description As String = QDAPI.LocaliseUserSettingsAPI.GetExactStringFromMultiLanguage(DescriptionInMultiLanguage(estimate.ProgressStatement), ColumnDescLanguagesProgress(column)(lang))
                                    DetailedValues.SetText(FillVarsBase.CurrentRowInexpanded, lang, String.Format(My.Resources.Resources.ResourceManager.GetString("Report_TotalChapter", columnCulture), Description) & strCoefficientsNeeded)
                                End If
                            Else
                                If ColumnItems.ContainsKey(column) Then
                                    DetailedValues.SetText(FillVarsBase.CurrentRowInexpanded, lang, String.Format(My.Resources.Resources.ResourceManager.GetString("Report_TotalChapter", columnCulture), StoredVariables.Items(ColumnItems(column))) & strCoefficientsNeeded)
                                Else
                                    DetailedValues.SetText(FillVarsBase.CurrentRowInexpanded, lang, String.Format(My.Resources.Resources.ResourceManager.GetString("Report_TotalChapter", columnCulture), "") & strCoefficientsNeeded)
                                End If
                            End If
                        End If
                    End If
                    ' As above, wrap text is applied to every language column visited, including
                    ' those that are not of type Language.
                    ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, lang).WrapText = True
                Next
            End If
        Next
    End Sub

End Class
End Namespace
