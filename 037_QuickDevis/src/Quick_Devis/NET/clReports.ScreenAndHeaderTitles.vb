' Provides the report screen's helpers for header title rows, freeze panes, zoom and Excel export.
' Header rows are found through marker texts (<HEADERROW_1>, <HEADERROW_2>, <MNEMONICROW>) stored
' in a helper column at MaxCol - 26 + 2. MarkRowAsHeaderRow writes those markers, and
' GetHeaderRows and GetMnemonicRow read them back for the title writing and merging routines.
' Header, next and option sheets of clPageBreak are addressed 26 columns to the left of the
' expanded sheet, which is why their column indexes subtract 26. GetExportWorkbook copies each
' report part into its own sheet of a new workbook, turns formulas into values and reshapes it for
' export.
Imports System.Globalization
Imports SpreadsheetGear
Imports MelneRia.MyWorkbookView
Imports LorsaTro.Common
Imports MelneRia
imports MelneRia.clUndoBase2

Namespace Quick_Devis.NET
    Partial Public MustInherit Class clReports
        Inherits clReportsBase
        Implements ISpecialCommands


#Region "Error handling and undoing"
        ''' <summary>
        ''' Position entry that also carries the undo and redo payloads as strings.
        ''' </summary>
        Protected Class EditInfo
            Inherits PositionInfo
            Public Undodata As String
            Public Redodata As String
        End Class



#Region "Part of QDC"
#End Region

#End Region

#Region "Screen"

        ''' <summary>
        ''' Only acts on a single-area selection outside the expanded sheet. For a selection with
        ''' Row 5 and RowCount 3 it clears the marker cell in row 8, the row just below the
        ''' selection, in column MaxCol - 25.
        ''' </summary>
        Friend Sub RemovePagebreakIfPagebreakLineRemoved(selection As SpreadsheetGear.IRange)
            If Not selection.Worksheet Is ExpandedWorksheet AndAlso selection.Areas.Count = 1 Then
                For Each range As SpreadsheetGear.IRange In selection.Areas
                    Dim row = range.Row + range.RowCount
                    range.Worksheet.Cells(row, MaxCol - 26 + 1).Value = ""
                Next
            End If

        End Sub


#End Region

#Region "FormulaHelper"
        ''' <summary>
        ''' Builds the name list for the paste-name dialog from the estimate's global variables. The
        ''' comparison is done on upper case, so the three system report variables are left out
        ''' whatever their casing. The value kept for each name is the variable's Value.
        ''' </summary>
        Private Function GetNames() As Dictionary(Of String, Object)
            Dim ret As New Dictionary(Of String, Object)
            Dim vars = estimate.GetGlobalVariables(-1)
            For Each v In vars.Keys
                If v.ToUpper <> "SYS_LANG_REPORT" AndAlso v.ToUpper <> "SYS_REPORT_PATH" AndAlso v.ToUpper <> "SYS_REPORT_NAME" Then ret.Add(v, vars(v).Value)
            Next
            Return ret
        End Function

        ''' <summary>
        ''' On OK the chosen text goes through EndEditBOQ at the active cell, so it is handled like
        ''' a typed edit, and wrap text is then turned on. The dialog is disposed whether or not it
        ''' was confirmed.
        ''' </summary>
        Friend Overrides Sub PasteName()
            Dim dialog As New MelneRia.frmPasteName(wbView.ActiveCell, GetNames(), Nothing, False)

            If dialog.ShowDialog() = DialogResult.OK Then
                EndEditBOQ(wbView.ActiveCell.Row, wbView.ActiveCell.Column, dialog.SelectedValue, False, False, "")
                wbView.ActiveCell.WrapText = True
            End If
            dialog.Dispose()
        End Sub


#End Region


#Region "Grandtotals"
        ''' <summary>
        ''' Does nothing here. The row is passed ByRef so that an override can advance it past the
        ''' rows it writes.
        ''' </summary>
        Protected Overridable Sub FillGrandTotals(ByRef CurrentRow As Integer)
        End Sub
#End Region

#Region "FreeArea"

        ''' <summary>
        ''' Does nothing here. As with FillGrandTotals, an override can move currentrow forward past
        ''' the area it inserts.
        ''' </summary>
        Protected Overridable Sub InsertFreeArea(ByRef currentrow As Integer)
        End Sub

#End Region

 

#Region "Headers"

        Friend Sub FillColumnHeaders()

        End Sub

        ''' <summary>
        ''' Private interface implementation that forwards to the Friend method, so both routes run
        ''' the same code.
        ''' </summary>
        Private Sub FillColumnHeaders3() Implements ISpecialCommands.FillColumnHeaders
            FillColumnHeaders()
        End Sub

        Friend Sub UnMergeHeader()

        End Sub

        ''' <summary>
        ''' Same forwarding pattern as FillColumnHeaders3.
        ''' </summary>
        Private Sub UnMergeHeader3() Implements ISpecialCommands.UnMergeHeader
            UnMergeHeader()
        End Sub
#End Region

#Region "Zoom"
        ''' <summary>
        ''' Leaves without doing anything if there is no estimate form or the workbook set holds
        ''' fewer than two workbooks. Otherwise it applies one zoom factor to the expanded sheet and
        ''' to every clPageBreak sheet, so that they stay aligned on screen. The slider is then
        ''' moved to match.
        ''' </summary>
        Friend Overrides Sub Zoom(RealFactor As Integer)
            If frmEstimate Is Nothing Then Exit Sub
            If wbView.ActiveWorkbookSet.Workbooks.Count < 2 Then Exit Sub
            ExpandedWorksheet.WindowInfo.Zoom = RealFactor
            If Not clPageBreak Is Nothing Then
                clPageBreak.HeaderSheet.WindowInfo.Zoom = RealFactor
                clPageBreak.NextSheet.WindowInfo.Zoom = RealFactor
                clPageBreak.OptionSheet.WindowInfo.Zoom = RealFactor
                clPageBreak.BottomSheet.WindowInfo.Zoom = RealFactor
                clPageBreak.WBSBottomSheet.WindowInfo.Zoom = RealFactor
            End If
            frmEstimate.SetSliderValue(RealFactor)

        End Sub

#End Region

#Region "Excel"

        ''' <summary>
        ''' WithFormulas hands off to GetWorkbookWithFormulas. Otherwise export waits for paging to
        ''' finish: it returns Nothing while the report isn't ready, and also when the options
        ''' dialog is cancelled. Each part is saved to XLS97 bytes and reopened in a new workbook
        ''' set, so the edits below work on a copy. That copy is then moved into finalwb.
        ''' </summary>
        Friend Overrides Function GetExportWorkbook(Full As Boolean, WithFormulas As Boolean, ByRef UseXLS As Boolean) As SpreadsheetGear.IWorkbook
            MultiReport.SetPageSetup(True)
            If WithFormulas Then
                Return GetWorkbookWithFormulas(False)
            Else
                ' While paging is still running, the pager is shown and Nothing is returned. The
                ' message box only appears when an estimate form exists.
                If Not MultiReport.IsReportReady Then
                    ShowPager()
                    If Not frmEstimate Is Nothing Then
                        MsgBox("Currently paging.  Please retry after the paging is finished", vbExclamation)
                    End If
                    Return Nothing
                End If
                Dim PageBrekas = True
                ' The options dialog is shown only for a non-full export with a form. PageBreaks
                ' is read before Dispose, and a cancel returns Nothing.
                If Not Full AndAlso Not frmEstimate Is Nothing Then
                    Dim f As New frmExportReportOptions
                    Dim res = f.ShowDialog()
                    PageBrekas = f.PageBreaks
                    f.Dispose()
                    If res = DialogResult.Cancel Then Return Nothing
                End If

                Dim sheets = MultiReport.GetSortedParts()
                ' The workbook set uses the application's culture, so number formats and
                ' separators follow the UI settings.
                Dim wbs = SpreadsheetGear.Factory.GetWorkbookSet(New CultureInfo(My.Application.Culture.Name))
                Dim finalwb = wbs.Workbooks.Add()
                finalwb.WindowInfo.DisplayHorizontalScrollBar = True
                finalwb.WindowInfo.DisplayVerticalScrollBar = True
                For Each p In sheets.Values
                    Dim expandedpagebreak = p.Report.clPageBreak
                    Dim reportsettings = p.Report.ReportSettings
                    Dim FirstRowInExpanded = p.Report.FirstRowInExpanded
                    Dim MaxCol = p.Report.MaxCol
                    Dim data = p.Report.ExpandedWorksheet.Workbook.SaveToMemory(FileFormat.XLS97)
                    Dim reportwb = wbs.Workbooks.OpenFromMemory(data)
                    Dim reportws = reportwb.Worksheets(0)
                    reportws.Unprotect()


                    reportws.WindowInfo.DisplayHeadings = False
                    reportws.WindowInfo.DisplayOutline = True

                    ' Pasting the used range onto itself as values and number formats replaces
                    ' every formula with its current result.
                    reportws.UsedRange.Copy(reportws.UsedRange, PasteType.ValuesAndNumberFormats)

                    ' Two layouts are used. Without page breaks, or with page breaks but no
                    ' headers, there is no print area and the sheet is fitted one page wide and
                    ' any number of pages tall. Otherwise the print area comes from the page break
                    ' areas, and each area is fitted to a single page.
                    If PageBrekas Then
                        If reportsettings.ReportNoHeadersInExport Then
                            reportws.PageSetup.PrintArea = ""
                            reportws.PageSetup.Zoom = 100
                            reportws.PageSetup.FitToPages = True
                            reportws.PageSetup.FitToPagesTall = 0
                            reportws.PageSetup.FitToPagesWide = 1
                        Else
                            reportws.PageSetup.PrintArea = expandedpagebreak.GetMultiplePrintArea(0, 10000)
                            reportws.PageSetup.Zoom = 100
                            reportws.PageSetup.FitToPages = True
                            reportws.PageSetup.FitToPagesTall = 1
                            reportws.PageSetup.FitToPagesWide = 1
                        End If
                    Else
                        reportws.PageSetup.PrintArea = ""
                        reportws.PageSetup.Zoom = 100
                        reportws.PageSetup.FitToPages = True
                        reportws.PageSetup.FitToPagesTall = 0
                        reportws.PageSetup.FitToPagesWide = 1
                    End If

                    If Not Full Then
                        ' Removes two rows after the optional area. The first is StartOptionalArea
                        ' plus the option sheet's row count plus 1, and the top border of the rows
                        ' that move up into that place is cleared. For example, StartOptionalArea
                        ' 40 and 3 option rows remove rows 44 and 45.
                        If expandedpagebreak.Rows.StartOptionalArea > 0 Then
                            Dim rowtodelete = expandedpagebreak.Rows.StartOptionalArea + expandedpagebreak.GetNbRows(expandedpagebreak.OptionSheet) + 1
                            If rowtodelete > -1 Then
                                reportws.Cells(rowtodelete, 0, rowtodelete + 1, 0).EntireRow.Delete()
                                reportws.Cells(rowtodelete, 26, rowtodelete + 1, MaxCol).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.None
                            End If
                        End If
                        ' When the total including VAT is off but the total excluding VAT is on,
                        ' the two rows after StartTotalHeader are removed and the header row
                        ' stays. When both are off, the header row and the two rows after it are
                        ' removed, three rows in all.
                        If Not reportsettings.ReportTotalIncludingVAT Then
                            If reportsettings.ReportTotalExcludingVAT Then
                                If expandedpagebreak.Rows.StartTotalHeader > 0 Then reportws.Cells(expandedpagebreak.Rows.StartTotalHeader + 1, 0, expandedpagebreak.Rows.StartTotalHeader + 2, 0).EntireRow.Delete()
                            Else
                                If expandedpagebreak.Rows.StartTotalHeader > 0 Then reportws.Cells(expandedpagebreak.Rows.StartTotalHeader, 0, expandedpagebreak.Rows.StartTotalHeader + 2, 0).EntireRow.Delete()
                            End If
                        End If

                        If FirstRowInExpanded > -1 Then reportws.Cells(FirstRowInExpanded, 0, FirstRowInExpanded + 1, 0).EntireRow.Delete()
                        'Remove rows not staying in reports
                        If Not PageBrekas Then
                            ' Without page breaks, both the repeated headers and the page break
                            ' rows are taken out. With page breaks but no headers, only the page
                            ' break rows are turned into real page breaks.
                            expandedpagebreak.RemoveHeaders(reportws)
                            expandedpagebreak.ReplaceWithRealPageBreaks(reportws)
                        ElseIf reportsettings.ReportNoHeadersInExport Then
                            expandedpagebreak.ReplaceWithRealPageBreaks(reportws)
                        End If

                        'Remove unwanted columns
                        If MaxCol < reportws.UsedRange.Column + reportws.UsedRange.ColumnCount - 1 Then reportws.Cells(0, MaxCol + 1, 0, reportws.UsedRange.Column + reportws.UsedRange.ColumnCount - 1).EntireColumn.Delete()
                        ' The order here matters. Columns past MaxCol go first, then the 26
                        ' leading helper columns (0 to 25), then the first 10 rows. After this the
                        ' report data starts at A1.
                        reportws.Cells(0, 0, 0, 25).EntireColumn.Delete()
                        reportws.Cells(0, 0, 9, 0).EntireRow.Delete()

                        ' Columns are walked from right to left, so deleting a hidden column never
                        ' shifts a column that hasn't been visited yet.
                        For colcounter = reportws.UsedRange.Column + reportws.UsedRange.ColumnCount - 1 To 0 Step -1
                            Dim undomergearealist As New List(Of SpreadsheetGear.IRange)
                            If reportws.Cells(0, colcounter).EntireColumn.Hidden Then
                                For rowcounter = 0 To reportws.UsedRange.Row + reportws.UsedRange.RowCount - 1
                                    ' A horizontal merge that crosses the hidden column is
                                    ' unmerged, and its first column is copied across the whole
                                    ' area so each cell keeps the content. After the column is
                                    ' deleted, each area is merged again with one column less. An
                                    ' area of 3 columns becomes a 2-column merge, and a 1-column
                                    ' remainder of a single cell is not merged.
                                    If reportws.Cells(rowcounter, colcounter).MergeArea.ColumnCount > 1 Then
                                        Dim mergedarea = reportws.Cells(rowcounter, colcounter).MergeArea
                                        undomergearealist.Add(mergedarea)
                                        CommonUtility.SafeUnMergeRange(mergedarea)
                                        mergedarea.Cells(0, 0, mergedarea.RowCount - 1, 0).Copy(mergedarea, PasteType.All, PasteOperation.None, False, False)
                                    End If
                                Next
                                reportws.Cells(0, colcounter).EntireColumn.Delete()
                                ' Process undomergearealist here and again merge!
                                For Each area In undomergearealist
                                    With area
                                        Dim AreaToMerge = .Cells(0, 0, .RowCount - 1, .ColumnCount - 2)
                                        If AreaToMerge.CellCount > 1 Then CommonUtility.SafeMergeRange(AreaToMerge)
                                    End With
                                Next
                            End If
                        Next

                        reportws.Cells("A1").Select()
                        reportws.WindowInfo.FreezePanes = False
                        reportws.WindowInfo.ScrollRow = 0
                        reportws.WindowInfo.ScrollColumn = 0

                        ' Columns from two past the used range to the last column are hidden. The
                        ' column just after the used range is made almost zero wide, so only the
                        ' report area shows.
                        reportws.Cells(0, reportws.UsedRange.Column + reportws.UsedRange.ColumnCount + 1, 0, wbs.MaxColumns - 1).EntireColumn.Hidden = True

                        reportws.Cells(0, reportws.UsedRange.Column + reportws.UsedRange.ColumnCount).EntireColumn.ColumnWidth = 0.1

                        ' Every row below the used range is hidden.
                        reportws.Cells(reportws.UsedRange.Row + reportws.UsedRange.RowCount, 0, wbs.MaxRows - 1, 0).EntireRow.Hidden = True

                        reportws.Cells("A1").Select()
                    Else
                        ' A full export keeps every row and column. Page break rows are only
                        ' replaced when headers are excluded.
                        If reportsettings.ReportNoHeadersInExport Then expandedpagebreak.ReplaceWithRealPageBreaks(reportws)
                    End If

                    For Each c As IRange In reportws.UsedRange.Cells
                        ' A cell whose font color matches its fill color is cleared across its
                        ' whole merge area, so text that can't be seen on screen is not exported.
                        If c.Interior.Color = c.Font.Color Then c.MergeArea.ClearContents()
                    Next

                    ' CopyAfter returns the new sheet in finalwb, and reportws is reassigned so
                    ' naming and headings apply to that sheet. Headings show only when an estimate
                    ' form exists and editing is enabled.
                    reportws = DirectCast(reportws.CopyAfter(finalwb.Worksheets(finalwb.Worksheets.Count - 1)), IWorksheet)
                    reportws.WindowInfo.DisplayHeadings = Not frmEstimate Is Nothing AndAlso frmEstimate.EditEnabled
                    If sheets.Count > 1 Then
                        ' With several parts, each sheet takes its part's name. A duplicate name
                        ' gets the sheet index in brackets, for example "Main (3)". A single part
                        ' is always named "Report".
                        If finalwb.Worksheets(p.Name) Is Nothing Then
                            reportws.Name = p.Name
                        Else
                            reportws.Name = p.Name & " (" & reportws.Index & ")"
                        End If
                    Else
                        reportws.Name = "Report"
                    End If

                    reportwb.Close()
                Next
                ' Sheets are only ever added after the last one, so the first sheet is the empty
                ' default from Workbooks.Add and is removed here. Calculation is set to manual
                ' because the sheets hold values only.
                finalwb.Worksheets(0).Delete()
                finalwb.Worksheets(0).Select()
                wbs.Calculation = Calculation.Manual
                Return finalwb
            End If


        End Function

        ''' <summary>
        ''' Toggles freeze panes at the active cell. When AdaptReportSettings is True, the freeze
        ''' position is stored in ReportSettings, or reset to 0,0 when unfreezing. Passing False
        ''' applies the freeze without changing the saved settings.
        ''' </summary>
        Friend Overrides Sub FreezePanes(Optional AdaptReportSettings As Boolean = True)
            wbView.ActiveWorksheetWindowInfo.FreezePanes = Not wbView.ActiveWorksheetWindowInfo.FreezePanes
            If AdaptReportSettings Then
                If wbView.ActiveWorksheetWindowInfo.FreezePanes Then
                    ReportSettings.ReportFreezeColumn = wbView.ActiveCell.Column
                    ReportSettings.ReportFreezeRow = wbView.ActiveCell.Row
                Else
                    ReportSettings.ReportFreezeColumn = 0
                    ReportSettings.ReportFreezeRow = 0
                End If
            End If
            AdaptRibbon()
        End Sub

        ''' <summary>
        ''' Existing panes are unfrozen first, because FreezePanes toggles. Scrolling to the origin
        ''' and selecting row 0 of the active column makes the split freeze columns only. The user's
        ''' selection is restored afterwards.
        ''' </summary>
        Friend Overrides Sub FreezeLeftColumns()
            If wbView.ActiveWorksheetWindowInfo.FreezePanes Then FreezePanes()
            Dim savedselection = wbView.RangeSelection
            wbView.ActiveWorksheetWindowInfo.ScrollColumn = 0
            wbView.ActiveWorksheetWindowInfo.ScrollRow = 0
            wbView.RangeSelection = wbView.ActiveWorksheet.Cells(0, wbView.ActiveCell.Column)
            FreezePanes()
            wbView.RangeSelection = savedselection
        End Sub

        ''' <summary>
        ''' Mirror of FreezeLeftColumns: selecting column 0 of the active row freezes rows only.
        ''' </summary>
        Friend Overrides Sub FreezeTopRows()
            If wbView.ActiveWorksheetWindowInfo.FreezePanes Then FreezePanes()
            Dim savedselection = wbView.RangeSelection
            wbView.ActiveWorksheetWindowInfo.ScrollColumn = 0
            wbView.ActiveWorksheetWindowInfo.ScrollRow = 0
            wbView.RangeSelection = wbView.ActiveWorksheet.Cells(wbView.ActiveCell.Row, 0)
            FreezePanes()
            wbView.RangeSelection = savedselection
        End Sub

        ''' <summary>
        ''' Reapplies the freeze position saved in ReportSettings. With OnlyColumns the saved row is
        ''' ignored and row 0 is used. FreezePanes(False) is called so the settings it reads are not
        ''' overwritten. If both saved values are 0, no freeze is applied.
        ''' </summary>
        Private Sub AdaptFreezePanes(OnlyColumns As Boolean)
            If wbView.ActiveWorksheetWindowInfo.FreezePanes Then wbView.ActiveWorksheetWindowInfo.FreezePanes = False
            If ReportSettings.ReportFreezeColumn <> 0 OrElse (Not OnlyColumns AndAlso ReportSettings.ReportFreezeRow <> 0) Then
                wbView.DisplayReference = ""
                Dim savedselection = wbView.RangeSelection
                wbView.ActiveWorksheetWindowInfo.ScrollColumn = 0
                wbView.ActiveWorksheetWindowInfo.ScrollRow = 0
                wbView.RangeSelection = wbView.ActiveWorksheet.Cells(If(OnlyColumns, 0, ReportSettings.ReportFreezeRow), ReportSettings.ReportFreezeColumn)
                FreezePanes(False)
                wbView.RangeSelection = savedselection
            End If

        End Sub

#Region "Clean"

        ''' <summary>
        ''' A fresh ViewBehavior is applied to the view when it exists. The timer and both context
        ''' menus are disposed only if they were created.
        ''' </summary>
        Friend Overrides Sub dispose()
            Dim bv As New ViewBehavior
            If Not wbView Is Nothing Then
                wbView.SetBehavior(bv)
            End If


            If Not EngineTimer Is Nothing Then EngineTimer.Dispose()

            If Not MyContextMenuHeader Is Nothing Then MyContextMenuHeader.Dispose()

            If Not MyContextMenuMain Is Nothing Then MyContextMenuMain.Dispose()

        End Sub

#End Region

#End Region

#Region "HeLperFunctions"

        ''' <summary>
        ''' Searches the marker column (MaxCol - 26 + 2, or Maxcol1 if given) for the header
        ''' markers, and a missing marker gives -1. If only &lt;HEADERROW_2&gt; is found, for
        ''' example at row 7, it is returned as HeaderRow1 = 7 and Headerrow2 stays -1. Callers
        ''' therefore write their first formula there.
        ''' </summary>
        Friend Sub GetHeaderRows(sheet As IWorksheet, ByRef HeaderRow1 As Integer, ByRef Headerrow2 As Integer, Optional Maxcol1 As Integer = 0)
            If Maxcol1 = 0 Then Maxcol1 = MaxCol
            HeaderRow1 = -1
            Headerrow2 = -1
            Dim range = sheet.Cells(0, Maxcol1 - 26 + 2).EntireColumn.Find("<HEADERROW_1>", Nothing, FindLookIn.Values, LookAt.Whole, SearchOrder.ByRows, SearchDirection.Next, True)
            If Not range Is Nothing Then HeaderRow1 = range.Row
            range = sheet.Cells(0, Maxcol1 - 26 + 2).EntireColumn.Find("<HEADERROW_2>", Nothing, FindLookIn.Values, LookAt.Whole, SearchOrder.ByRows, SearchDirection.Next, True)
            If Not range Is Nothing Then
                If HeaderRow1 = -1 Then
                    HeaderRow1 = range.Row
                Else
                    Headerrow2 = range.Row
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns the row holding &lt;MNEMONICROW&gt; in the marker column, or -1 if there is
        ''' none.
        ''' </summary>
        Friend Function GetMnemonicRow(sheet As IWorksheet, Optional Maxcol1 As Integer = 0) As Integer
            GetMnemonicRow = -1
            If Maxcol1 = 0 Then Maxcol1 = MaxCol
            Dim Range = sheet.Cells(0, Maxcol1 - 26 + 2).EntireColumn.Find("<MNEMONICROW>", Nothing, FindLookIn.Values, LookAt.Whole, SearchOrder.ByRows, SearchDirection.Next, True)
            If Not Range Is Nothing Then GetMnemonicRow = Range.Row
        End Function

        ''' <summary>
        ''' Splits on square brackets and replaces each known keyword: "Overhead_For",
        ''' "ExpressedInCurrency" or any word starting with "BoQXLS_". The replacement is either the
        ''' multi-language lookup or a quoted resource string in the report culture. A missing
        ''' resource becomes the empty literal "" (two quote marks). All brackets are removed at the
        ''' end. For example, "[BoQXLS_Total]&amp;A1" becomes the quoted text followed by &amp;A1.
        ''' </summary>
        Protected Function TranslateFormula(formula As String, Multilang As Boolean) As String
            Dim splitchars() As Char = {"["c, "]"c}
            Dim words() = formula.Split(splitchars)
            Dim ret = formula
            For Each word In words
                If word = "Overhead_For" OrElse word = "ExpressedInCurrency" OrElse word.StartsWith("BoQXLS_") Then
                    Dim newstring = ""
                    If Multilang Then
                        newstring = MelneRia.Utility.GetMultiLanguageString(word, "SYS_LANG_REPORT", False)
                    Else
                        Dim res = My.Resources.Resources.ResourceManager.GetString(word, ReportSettings.ReportCulture)
                        If Not res Is Nothing Then
                            newstring = """" & res & """"
                        Else
                            newstring = """"""
                        End If
                    End If
                    ret = ret.Replace(word, newstring)
                End If
            Next
            ret = ret.Replace("[", "").Replace("]", "")
            Return ret
        End Function

        ''' <summary>
        ''' The same pair of title formulas goes to the header, next and option sheets, each with
        ''' its own marker rows. The bottom sheets are not touched. The target column is Column - 26
        ''' on those sheets, and wrap text is turned on for every cell written.
        ''' </summary>
        Protected Sub WriteHeaderTitles(Column As Integer, formula1 As String, formula2 As String, Optional Maxcol1 As Integer = 0)
            If Maxcol1 = 0 Then Maxcol1 = MaxCol
            Dim HeaderRow1 = -1
            Dim Headerrow2 = -1
            GetHeaderRows(clPageBreak.HeaderSheet, HeaderRow1, Headerrow2, Maxcol1)
            If HeaderRow1 <> -1 Then
                clPageBreak.HeaderSheet.Cells(HeaderRow1, Column - 26).Formula = formula1
                clPageBreak.HeaderSheet.Cells(HeaderRow1, Column - 26).WrapText = True
            End If
            If Headerrow2 <> -1 Then
                clPageBreak.HeaderSheet.Cells(Headerrow2, Column - 26).Formula = formula2
                clPageBreak.HeaderSheet.Cells(Headerrow2, Column - 26).WrapText = True
            End If
            GetHeaderRows(clPageBreak.NextSheet, HeaderRow1, Headerrow2, Maxcol1)
            If HeaderRow1 <> -1 Then
                clPageBreak.NextSheet.Cells(HeaderRow1, Column - 26).Formula = formula1
                clPageBreak.NextSheet.Cells(HeaderRow1, Column - 26).WrapText = True
            End If
            If Headerrow2 <> -1 Then
                clPageBreak.NextSheet.Cells(Headerrow2, Column - 26).Formula = formula2
                clPageBreak.NextSheet.Cells(Headerrow2, Column - 26).WrapText = True
            End If
            GetHeaderRows(clPageBreak.OptionSheet, HeaderRow1, Headerrow2, Maxcol1)
            If HeaderRow1 <> -1 Then
                clPageBreak.OptionSheet.Cells(HeaderRow1, Column - 26).Formula = formula1
                clPageBreak.OptionSheet.Cells(HeaderRow1, Column - 26).WrapText = True
            End If
            If Headerrow2 <> -1 Then
                clPageBreak.OptionSheet.Cells(Headerrow2, Column - 26).Formula = formula2
                clPageBreak.OptionSheet.Cells(Headerrow2, Column - 26).WrapText = True
            End If
        End Sub

        ''' <summary>
        ''' Only the header sheet receives the mnemonic. Nothing is written if it has no mnemonic
        ''' marker row.
        ''' </summary>
        Protected Sub WriteMnemonic(Column As Integer, Mnemonic As String, Optional Maxcol1 As Integer = 0)
            If Maxcol1 = 0 Then Maxcol1 = MaxCol
            Dim row = GetMnemonicRow(clPageBreak.HeaderSheet, Maxcol1)

            If row <> -1 Then clPageBreak.HeaderSheet.Cells(row, Column - 26).Formula = Mnemonic
        End Sub


        ''' <summary>
        ''' Applies the merge to the header, next and option sheets.
        ''' </summary>
        Protected Sub MergeHeaderTitles(Optional Maxcol1 As Integer = 0)
            MergeOrUnmergeTitels(clPageBreak.HeaderSheet, True, Maxcol1)
            MergeOrUnmergeTitels(clPageBreak.NextSheet, True, Maxcol1)
            MergeOrUnmergeTitels(clPageBreak.OptionSheet, True, Maxcol1)
        End Sub

        ''' <summary>
        ''' Reverses MergeHeaderTitles on the same three sheets.
        ''' </summary>
        Protected Sub UnMergeHeaderTitles(Optional Maxcol1 As Integer = 0)
            MergeOrUnmergeTitels(clPageBreak.HeaderSheet, False, Maxcol1)
            MergeOrUnmergeTitels(clPageBreak.NextSheet, False, Maxcol1)
            MergeOrUnmergeTitels(clPageBreak.OptionSheet, False, Maxcol1)
        End Sub

        ''' <summary>
        ''' The merge pass joins neighbouring cells of header row 1 that show the same text. When
        ''' header row 2 lies directly below, it also merges each column or group downward if its
        ''' row-2 cells are empty. The unmerge pass splits those merges again and copies the text
        ''' back into every cell. Any exception is caught and dropped, so callers carry on.
        ''' </summary>
        Private Sub MergeOrUnmergeTitels(Sheet As IWorksheet, Merge As Boolean, Optional Maxcol1 As Integer = 0)
            Try
                If Maxcol1 = 0 Then Maxcol1 = MaxCol
                Dim HeaderRow1 = -1
                Dim Headerrow2 = -1
                GetHeaderRows(Sheet, HeaderRow1, Headerrow2, Maxcol1)
                If Merge Then
                    If HeaderRow1 <> -1 Then
                        Dim prev = ""
                        Dim startpos = 0
                        ' Tracks a run of equal text starting at startpos and widens the merge
                        ' each time the run grows. For example, "A","A","B" merges columns 0 to 1,
                        ' and column 2 starts a new run.
                        For i = 0 To Maxcol1 - 26
                            If Sheet.Cells(HeaderRow1, i).Text <> prev Then
                                'End Merge 
                                prev = Sheet.Cells(HeaderRow1, i).Text
                                startpos = i
                            End If
                            If i > startpos Then
                                CommonUtility.SafeMergeRange(Sheet.Cells(HeaderRow1, startpos, HeaderRow1, i))
                                Sheet.Cells(HeaderRow1, startpos, HeaderRow1, i).Borders.LineStyle = LineStyle.None
                            End If

                        Next
                        ' The vertical merge is only done when the two header rows are adjacent.
                        If Headerrow2 = HeaderRow1 + 1 Then
                            For i = 0 To Maxcol1 - 26
                                If Sheet.Cells(HeaderRow1, i).MergeArea.ColumnCount = 1 Then
                                    If Sheet.Cells(Headerrow2, i).Text = "" Then
                                        'Merge
                                        CommonUtility.SafeMergeRange(Sheet.Cells(HeaderRow1, i, Headerrow2, i))
                                        Sheet.Cells(HeaderRow1, i, Headerrow2, i).Borders.LineStyle = LineStyle.None
                                    End If
                                Else
                                    ' A horizontal group is handled once, from its first column.
                                    ' It is merged down only if every row-2 cell under it is
                                    ' empty, and i then jumps to the group's last column.
                                    If i = Sheet.Cells(HeaderRow1, i).MergeArea.Column Then
                                        Dim HasValue = False
                                        For j = i To i + Sheet.Cells(HeaderRow1, i).MergeArea.ColumnCount - 1
                                            If Sheet.Cells(Headerrow2, j).Text <> "" Then
                                                HasValue = True
                                                Exit For
                                            End If
                                        Next
                                        If Not HasValue Then
                                            CommonUtility.SafeMergeRange(Sheet.Cells(HeaderRow1, i, Headerrow2, i + Sheet.Cells(HeaderRow1, i).MergeArea.ColumnCount - 1))
                                            Sheet.Cells(HeaderRow1, i, Headerrow2, i + Sheet.Cells(HeaderRow1, i).MergeArea.ColumnCount - 1).Borders.LineStyle = LineStyle.None
                                        End If
                                        i = i + Sheet.Cells(HeaderRow1, i).MergeArea.ColumnCount - 1
                                    End If
                                End If
                            Next
                        End If
                    End If
                Else
                    Dim startcolumn = 0
                    Dim endcolumn = Maxcol1 - 26
                    If HeaderRow1 <> -1 Then
                        For i = startcolumn To endcolumn
                            Dim StartColumnMerge = Sheet.Cells(HeaderRow1, i).MergeArea.Column
                            Dim EndColumnMerge = StartColumnMerge + Sheet.Cells(HeaderRow1, i).MergeArea.ColumnCount - 1
                            Dim StartRowMerge = Sheet.Cells(HeaderRow1, i).MergeArea.Row
                            Dim EndRowMerge = StartRowMerge + Sheet.Cells(HeaderRow1, i).MergeArea.RowCount - 1
                            ' Unmerging alone would leave text only in the leftmost cell.
                            ' FillRight copies it across, so a later merge pass can regroup equal
                            ' neighbours again.
                            If EndColumnMerge > StartColumnMerge Then
                                'Unmerge
                                CommonUtility.SafeUnMergeRange(Sheet.Cells(HeaderRow1, i).MergeArea)
                                Sheet.Cells(HeaderRow1, StartColumnMerge, HeaderRow1, EndColumnMerge).FillRight()
                            End If
                            If EndRowMerge > StartRowMerge Then
                                'Unmerge
                                CommonUtility.SafeUnMergeRange(Sheet.Cells(StartRowMerge, i).MergeArea)
                            End If
                            Sheet.Cells(HeaderRow1, i).Borders.LineStyle = LineStyle.None
                            If Headerrow2 <> -1 Then
                                Sheet.Cells(Headerrow2, i).Borders.LineStyle = LineStyle.None
                            End If
                        Next
                    End If
                End If
            Catch Ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Takes 1, 2 or 3 for header row 1, header row 2 or the mnemonic row, and ignores any
        ''' other number. It acts only when exactly one row is selected. Any existing copy of the
        ''' same marker in the used rows is cleared first, so each marker exists at most once.
        ''' Setting the mnemonic row also calls AdaptMnemonicsInHeaders.
        ''' </summary>
        Friend Sub MarkRowAsHeaderRow(HeaderNumber As Integer)
            Dim HeaderText As String
            Dim row As Integer

            Select Case HeaderNumber
                Case 1
                    HeaderText = "<HEADERROW_1>"
                Case 2
                    HeaderText = "<HEADERROW_2>"
                Case 3    'Mnemonic
                    HeaderText = "<MNEMONICROW>"
                Case Else
                    Exit Sub
            End Select
            row = -1
            If wbView.RangeSelection.RowCount = 1 Then
                row = wbView.RangeSelection.Row
                For counter = 0 To wbView.ActiveWorksheet.UsedRange.Row + wbView.ActiveWorksheet.UsedRange.RowCount - 1
                    If wbView.ActiveWorksheet.Cells(counter, MaxCol - 26 + 2).Text = HeaderText Then wbView.ActiveWorksheet.Cells(counter, MaxCol - 26 + 2).ClearContents()
                Next
                wbView.ActiveWorksheet.Cells(row, MaxCol - 26 + 2).Value = HeaderText
                If HeaderNumber = 3 Then AdaptMnemonicsInHeaders()
            End If

        End Sub


#End Region

#Region "Timers"

#End Region

#Region "Class state"
        Protected Enum ClassState
            Idle
            Busy
            Init
        End Enum

#End Region

#Region "Windows"


#End Region

    End Class

End Namespace
