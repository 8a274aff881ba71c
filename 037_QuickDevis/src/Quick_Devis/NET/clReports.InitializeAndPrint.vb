' Sets up and drives the spreadsheet side of a report: the workbook set, its custom worksheet
' functions, the page-size table, page breaks, header layout, column widths, page numbering across
' a multi-part report, and printing or PDF export. Initialize and CreateDefaultTemplate build the
' workbooks and the clPageBreak helper that the other methods depend on. Column layout, page
' breaks and header markers rely on a fixed 26-column offset: columns 0 to MaxCol-26 of the header
' sheet correspond to columns 26 to MaxCol of ExpandedWorksheet. Page numbers come from summing
' the printables of earlier report parts, and printing and export use those same counts.
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraBars
Imports SpreadsheetGear
Imports SpreadsheetGear.BuiltInFunctions
Imports System.Drawing

Imports System.Runtime.InteropServices.Marshal
Imports GuiAddOn

Imports System.Math
Imports ICSharpCode.SharpZipLib.Zip
Imports CS_Add_On
Imports System.Drawing.Printing
Imports System.Xml.Serialization
Imports Ixdaza.DynamicCompilation
Imports QdvMacro

Imports System.Globalization
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet

Namespace Quick_Devis.NET

    Partial Public MustInherit Class clReports
        Inherits clReportsBase
        Implements ISpecialCommands


#Region "class-level definitions"

#End Region

#Region "Initialization"
        ''' <summary>
        ''' Resets the paging state and starts the timer, fills the shared paper-size table if it is
        ''' still empty, then creates a culture-specific workbook set with the custom functions
        ''' registered before the first workbook is added. Any failure outside the inner Try goes to
        ''' MyError.
        ''' </summary>
        Friend Overrides Sub Initialize()
            Try
                ProtectCounter = 0
                Initialized = False
                EngineVars.State = EFillState.Idle
                stopWatch = Stopwatch.StartNew()

                ' The serializer reads an array of PaperSize from the embedded XML resource.
                Dim xs As XmlSerializer = New XmlSerializer(GetType(System.Drawing.Printing.PaperSize()))
                ' The table is filled only while it is Nothing, so later calls reuse it. It is
                ' keyed by RawKind, so a repeated RawKind in the resource makes Add throw, and the
                ' outer Catch handles that.
                If PaperSizes Is Nothing Then
                    PaperSizes = New Dictionary(Of PaperKind, System.Drawing.Printing.PaperSize)
                    For Each PaperSize As System.Drawing.Printing.PaperSize In CType(LorsaTro.Common.SerializationUtility.DeserializeObject(System.Reflection.Assembly.GetExecutingAssembly.GetManifestResourceStream("LorsaTro.NET.PaperSizes.xml"), xs), System.Drawing.Printing.PaperSize())
                        PaperSizes.Add(PaperSize.RawKind, PaperSize)
                    Next
                End If

                ShowPager(My.Resources.Resources.CurrentlyPagingPleaseWait, True)
                ' Using the application culture lets formulas parse and format numbers and dates
                ' the way the user expects.
                Dim myCultureInfo = New System.Globalization.CultureInfo(My.Application.Culture.Name)
                wbView.ActiveWorkbookSet = Factory.GetWorkbookSet(myCultureInfo)
                ' Background calculation is turned off so that recalculation happens only when the
                ' code asks for it, which ApplyAutomaticPageBreaks relies on.
                wbView.BackgroundCalculation = False

                Try
                    ' Each custom function is added to the workbook set before any workbook
                    ' exists, and the full rebuild then makes every formula resolve against them.
                    ' If a registration fails, the error is ignored and setup continues.
                    wbView.ActiveWorkbookSet.Add(New QDAPI.MultiLang(estimate.MyAPI))
                    wbView.ActiveWorkbookSet.Add(New QDAPI.Num2Words(estimate.MyAPI))
                    wbView.ActiveWorkbookSet.Add(New TotalFromColumn(Me))
                    wbView.ActiveWorkbookSet.Add(New QDAPI.GetVariableFromProgress(estimate))
                    wbView.ActiveWorkbookSet.Add(New QDAPI.GetVariableFromVersion(estimate))
                    wbView.ActiveWorkbookSet.Add(New QDAPI.GetVersionID(estimate))
                    wbView.ActiveWorkbookSet.CalculateFullRebuild()

                Catch ex As Exception

                End Try
                ' This first empty workbook is created here; CreateDefaultTemplate later keeps the
                ' first two workbooks and closes any beyond them.
                wbView.ActiveWorkbookSet.Workbooks.Add()

            Catch ex As Exception
                MyError(ex, True)
            End Try


        End Sub

        ''' <summary>
        ''' Rebuilds page breaks and the display reference for a sheet, ExpandedWorksheet by
        ''' default, without the user seeing the view move. The selection and the scroll row of the
        ''' last pane are saved first and restored at the end. Protection is lifted only while
        ''' breaks are rewritten. Nothing happens before Initialize has finished.
        ''' </summary>
        Protected Sub AdaptHeaders(Optional wsheet As IWorksheet = Nothing, Optional AlsoFirstHeader As Boolean = False, Optional AlsoBottomPages As Boolean = False)
            If Not Initialized Then Return
            If wsheet Is Nothing Then wsheet = ExpandedWorksheet
            Dim RangeSelection As IRange = wbView.RangeSelection
            Dim pane As Integer = wbView.ActiveWorksheetWindowInfo.Panes.Count - 1
            Dim activerow As Integer = wbView.ActiveWorksheetWindowInfo.Panes(pane).ScrollRow

            Unprotect()

            ' Existing breaks are removed before new ones are computed, so breaks from an earlier
            ' layout cannot remain.
            clPageBreak.RemoveAllPageBreaks(wsheet, MaxCol, AlsoFirstHeader, AlsoBottomPages, False, -1, -1, False)
            ApplyAutomaticPageBreaks(wsheet, AlsoFirstHeader, AlsoBottomPages)
            AdaptDisplayReference()
            Protect()

            wbView.RangeSelection = RangeSelection
            wbView.ActiveWorksheetWindowInfo.Panes(pane).ScrollRow = activerow
        End Sub

        ''' <summary>
        ''' Looks up the report's paper size in the table loaded by Initialize and swaps height and
        ''' width for landscape. It then either starts the pager (for ExpandedWorksheet) or computes
        ''' breaks directly on another sheet. Calculation is manual while this runs; the Finally
        ''' block recalculates once and restores automatic mode, even on the early return for an
        ''' unknown paper size.
        ''' </summary>
        Protected Sub ApplyAutomaticPageBreaks(wsheet As IWorksheet, AlsoFirstHeader As Boolean, AlsoBottomPages As Boolean)
            Dim Landscape As Boolean = ReportSettings.Landscape
            Dim KeySheet As SpreadsheetGear.PaperSize = CType(ReportSettings.PaperSize, SpreadsheetGear.PaperSize)
            Try
                wsheet.WorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
                Dim Papersize As System.Drawing.Printing.PaperSize
                If PaperSizes.ContainsKey(KeySheet) Then
                    Papersize = PaperSizes.Item(KeySheet)
                Else
                    ' The warning appears only when a form is attached, so runs without a form
                    ' return silently with no breaks applied.
                    If frmEstimate IsNot Nothing Then
                        MsgBox(My.Resources.Resources.SelectedPaperSizeIsInvalid, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                    Return
                End If
                wsheet.PageSetup.PaperSize = KeySheet

                Dim Height As Double
                Dim Width As Double
                With Papersize
                    ' Example: a portrait size of 827 by 1169 becomes Height 827 and Width 1169 in
                    ' landscape.
                    If Not Landscape Then
                        Height = .Height
                        Width = .Width
                    Else
                        Height = .Width
                        Width = .Height
                    End If
                End With

                If wsheet Is ExpandedWorksheet Then
                    clPageBreak.PagerInit(Height, Width, ReportSettings, MaxCol)
                Else
                    clPageBreak.ApplyAutomaticPageBreaks(wsheet, Landscape, Height, Width, MaxCol, AlsoFirstHeader, AlsoBottomPages)
                End If

            Finally
                wsheet.WorkbookSet.Calculate()
                wsheet.WorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
            End Try


        End Sub

        ''' <summary>
        ''' Marks the end of the header area. The marker text goes two columns past MaxCol-26, the
        ''' row is cleared and filled black from column 0 to MaxCol-26, and the row is shrunk to
        ''' height 6. Example: maxcol 40 puts the marker in column 16 and blackens columns 0 to 14.
        ''' Errors are ignored.
        ''' </summary>
        Protected Sub WriteEndOfHeader(Sheet As IWorksheet, row As Integer, maxcol As Integer, MarkHeaderRows As Boolean)
            Try
                Sheet.Cells(row, maxcol - 26 + 2).Value = "<END_OF_HEADER>"
                Sheet.Cells(row, 0, row, maxcol - 26).Clear()
                Sheet.Cells(row, 0, row, maxcol - 26).Interior.Color = SpreadsheetGear.Colors.Black
                Sheet.Cells(row, 0).EntireRow.RowHeight = 6
                ' The two rows above are tagged as header rows only when both exist, that is when
                ' row is at least 2.
                If MarkHeaderRows AndAlso row >= 2 Then
                    Sheet.Cells(row - 2, maxcol - 26 + 2).Value = "<HEADERROW_1>"
                    Sheet.Cells(row - 1, maxcol - 26 + 2).Value = "<HEADERROW_2>"
                End If
            Catch ex As Exception
            End Try


        End Sub

        ''' <summary>
        ''' Closes every workbook past the first two, from last to first so the remaining indexes
        ''' stay valid. It then adds a "ReportProfile" workbook with seven extra sheets and hidden
        ''' tabs, and creates the clPageBreak helper whose three internal sheets are hidden. The
        ''' first two rows of the page-break sheet get fixed fill colours.
        ''' </summary>
        Protected Overridable Sub CreateDefaultTemplate()
            If wbView.ActiveWorkbookSet.Workbooks.Count > 2 Then
                For i As Integer = wbView.ActiveWorkbookSet.Workbooks.Count - 1 To 2 Step -1
                    wbView.ActiveWorkbookSet.Workbooks(i).Close()
                Next
            End If
            Dim DefaultTemplate As IWorkbook = wbView.ActiveWorkbookSet.Workbooks.Add()
            DefaultTemplate.FullName = "ReportProfile"
            DefaultTemplate.Worksheets.Add()
            DefaultTemplate.Worksheets.Add()
            DefaultTemplate.Worksheets.Add()
            DefaultTemplate.Worksheets.Add()
            DefaultTemplate.Worksheets.Add()
            DefaultTemplate.Worksheets.Add()
            DefaultTemplate.Worksheets.Add()

            DefaultTemplate.WindowInfo.DisplayWorkbookTabs = False

            clPageBreak = New clPageBreak(wbView.ActiveWorkbookSet)
            clPageBreak.PageBreakSheet.Visible = SpreadsheetGear.SheetVisibility.Hidden
            clPageBreak.SettingsSheet.Visible = SpreadsheetGear.SheetVisibility.Hidden
            clPageBreak.HiddenSheet.Visible = SpreadsheetGear.SheetVisibility.Hidden
            clPageBreak.PageBreakSheet.Cells(0, 0).EntireRow.Interior.Color = SpreadsheetGear.Color.FromArgb(&HFF31859C)
            clPageBreak.PageBreakSheet.Cells(1, 0).EntireRow.Interior.Color = SpreadsheetGear.Color.FromArgb(&HFF9FD3E1)
        End Sub

#End Region

        ''' <summary>
        ''' Empty here; only an override in a derived class gives this command any effect.
        ''' </summary>
        Friend Overridable Sub SetCalculationOptions(Optional OldFreeAreaSize As Integer = -1) Implements ISpecialCommands.SetCalculationOptions

        End Sub

        ''' <summary>
        ''' Empty here; derived classes override it to react to structure changes.
        ''' </summary>
        Friend Overridable Sub WBS_StructureChanged()

        End Sub

#Region "Pagination"
        ''' <summary>
        ''' Returns the 1-based page number across the whole multi-report, or -1 when the report is
        ''' not ready or no page number is found. It scans column 14 upward from the selected row,
        ''' or from the scroll row when whole columns are selected, for the nearest positive value.
        ''' That value is this part's page number, and the printables of the earlier parts are added
        ''' to it.
        ''' </summary>
        Private Function GetCurrentPage() As Integer
            If MultiReport.IsReportReady = False Then Return -1
            Dim Row As Integer = wbView.RangeSelection.Row
            If wbView.RangeSelection.IsEntireColumns Then
                Dim pane As Integer = wbView.ActiveWorksheetWindowInfo.Panes.Count - 1
                Row = ExpandedWorksheet.WindowInfo.Panes(pane).ScrollRow
            End If
            Dim CpCurrentSheet As Integer = 0
            For r As Integer = Row To 0 Step -1
                If ExpandedWorksheet.Cells(r, 14) IsNot Nothing AndAlso ExpandedWorksheet.Cells(r, 14).Value > 0 Then
                    CpCurrentSheet = ExpandedWorksheet.Cells(r, 14).Value
                    Exit For
                End If
            Next r

            ' Example: the nearest positive value in column 14 is 3 and the earlier parts hold 5
            ' printables, so the result is 8.
            If CpCurrentSheet > 0 Then
                Return GetAvailablePrintables(Me.Guid) + CpCurrentSheet
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' The label is left unchanged when no current page can be found; the total counts
        ''' printables of all parts.
        ''' </summary>
        Protected Sub AdaptPagingLabel()
            Dim CurrentPage As Integer = GetCurrentPage()
            If CurrentPage <> -1 Then
                AdaptPagingLabelText("Page " & CurrentPage & " / " & GetAvailablePrintables(""))
            End If

        End Sub

#End Region

#Region "Column Width"
        ''' <summary>
        ''' Applies the width to each column of every selected area. Columns whose width is 0 are
        ''' skipped, so hidden columns stay hidden. The report is repaginated afterwards because
        ''' widths change what fits on a page.
        ''' </summary>
        Friend Overrides Sub ColumnWidth(Width As Double)
            Unprotect()
            For Each area As IRange In wbView.RangeSelection.Areas
                For col As Integer = area.Column To area.Column + area.ColumnCount - 1
                    If area.Worksheet.Cells(0, col).ColumnWidth > 0 Then
                        area.Worksheet.Cells(0, col).ColumnWidth = Width
                    End If
                Next
            Next
            Protect()
            Repaginate(True, 0)
        End Sub

        ''' <summary>
        ''' Opens the width dialog pre-filled with the common width of the visible selected columns,
        ''' or 0 when they differ. Example: widths 12, 12 and 0 give 12; widths 12 and 15 give 0. OK
        ''' applies a numeric entry, and Drag switches to interactive column-width mode.
        ''' </summary>
        Friend Overrides Sub ColumnWidth()
            Dim wSheet As IWorksheet = ExpandedWorksheet
            Dim FirstWidth As UInt16 = wbView.RangeSelection.ColumnWidth
            For Each area As IRange In wbView.RangeSelection.Areas
                For col As Integer = area.Column To area.Column + area.ColumnCount - 1
                    Dim w As UInt16 = wSheet.Cells(0, col).ColumnWidth
                    If w > 0 Then
                        If FirstWidth <> w Then FirstWidth = 0
                    End If
                Next
            Next

            Dim dlg As MelneRia.frmColumnWidth = New MelneRia.frmColumnWidth
            dlg.ColumnWidth = FirstWidth
            dlg.ShowDialog()
            Select Case dlg.result
                Case "OK"
                    If IsNumeric(dlg.ColumnWidth) Then
                        ColumnWidth(CDbl(dlg.ColumnWidth))
                    End If
                Case "Cancel"
                    Exit Sub
                Case "Drag"
                    ' Drag mode records which selected columns are hidden so RangeChanged can hide
                    ' them again. The sheet is left unprotected with headings shown so the user
                    ' can drag column borders.
                    If Not ColumnWidthMode Then

                        HiddenColumns = New List(Of Integer)
                        For Each area As IRange In wbView.RangeSelection.Areas
                            For col As Integer = area.Column To area.Column + area.ColumnCount - 1
                                If wSheet.Cells(0, col).EntireColumn.Hidden Then
                                    HiddenColumns.Add(col)
                                End If
                            Next
                        Next

                        ColumnWidthMode = True
                        Unprotect()
                        wSheet.WindowInfo.DisplayHeadings = True
                    End If


            End Select
            dlg.Dispose()

        End Sub

        ''' <summary>
        ''' Copies the header sheet's column formatting into the report columns. Columns 26 to
        ''' MaxCol of ExpandedWorksheet are unhidden and reset to width 10 first, then receive the
        ''' columns 0 to MaxCol-26 of the active sheet. Example: header column 0 maps to report
        ''' column 26. It does nothing when there is no header or column widths are not allowed, and
        ''' copy errors are ignored.
        ''' </summary>
        Private Sub AdaptColumnWidthsInMainReport()
            If _Header = EHeader.None OrElse Not AllowColumnWidth Then Return
            Unprotect()
            ExpandedWorksheet.Cells(0, 26, 0, MaxCol).EntireColumn.Hidden = False
            ExpandedWorksheet.Cells(0, 26, 0, MaxCol).EntireColumn.ColumnWidth = 10

            Try
                wbView.ActiveWorksheet.Cells(0, 0, 0, MaxCol - 26).EntireColumn.Copy(ExpandedWorksheet.Cells(0, 26, 0, MaxCol).EntireColumn, CType(2, SpreadsheetGear.PasteType), CType(0, SpreadsheetGear.PasteOperation), False, False)
            Catch ex As Exception

            End Try
            Protect()
        End Sub

        ''' <summary>
        ''' Every change marks the report as modified unless a header is being selected. StoreIsBusy
        ''' stops re-entry, because hiding columns and repaginating raise further change events.
        ''' </summary>
        Friend Overrides Sub RangeChanged(range As IRange)
            If Not SelectingHeader Then MarkChangesDone(True)
            If StoreIsBusy Then Return

            'Column hiding can be modified in some kind of undo/redo.
            'And this produces an event at display level to change columnwidth/hiding.
            'But we have to process column width in main pages at bottom level,
            'so that the stuff would apply also to next/new pages.
            Try
                StoreIsBusy = True
                ' Columns hidden when drag mode began are hidden again, since dragging may have
                ' reopened them.
                If ColumnWidthMode And HiddenColumns IsNot Nothing Then
                    For Each col As Integer In HiddenColumns
                        ExpandedWorksheet.Cells(0, col).EntireColumn.Hidden = True
                    Next
                End If
                If ColumnWidthMode Then
                    Repaginate(True, 0)
                End If
            Finally
                StoreIsBusy = False
            End Try

        End Sub

#End Region


        ''' <summary>
        ''' With no header, the view is pointed at workbook 1 and shows only the report area from
        ''' column AA (index 26) to MaxCol over the used rows. With a header, the full sheet is
        ''' shown, the end-of-header marker is written after the last header row, and every row and
        ''' column beyond the header area is hidden.
        ''' </summary>
        Friend Overrides Sub AdaptDisplayReference()
            Select Case Header
                Case EHeader.None
                    If MaxCol > 26 Then
                        wbView.ActiveWorkbook = wbView.ActiveWorkbookSet.Workbooks(1)
                        Dim ColLetter As String = ""
                        ' Example: a sheet named Sheet1 with 120 used rows gives "Sheet1!AA1:"
                        ' followed by the letters for MaxCol and 120.
                        ColLetter &= wbView.ActiveWorkbook.Worksheets(0).Name & "!AA1:" & QDAPI.Common.GetColumnAsLetters(MaxCol) & ExpandedWorksheet.UsedRange.RowCount
                        wbView.DisplayReference = ColLetter
                        wbView.ActiveTabIndex = 0
                    End If
                Case Else
                    wbView.DisplayReference = ""

                    Dim EndOfHeaderRow As Integer = clPageBreak.GetNbRows(wbView.ActiveWorksheet)
                    Dim EndOfHeaderColumn As Integer = MaxCol - 26

                    'Standard completion
                    WriteEndOfHeader(wbView.ActiveWorksheet, EndOfHeaderRow, MaxCol, False)

                    'Hiding other cells, ROWS/COLS
                    Dim MaxRows As Integer = wbView.ActiveWorkbookSet.MaxRows
                    Dim MaxCols As Integer = wbView.ActiveWorkbookSet.MaxColumns
                    ' The bounds checks avoid building an empty or reversed range when the header
                    ' already reaches the sheet's last row or column.
                    If EndOfHeaderRow < MaxRows - 1 Then wbView.ActiveWorksheet.Cells(EndOfHeaderRow + 1, 0, MaxRows - 1, 0).EntireRow.Hidden = True
                    If EndOfHeaderColumn < MaxCols - 1 Then wbView.ActiveWorksheet.Cells(0, EndOfHeaderColumn + 1, 0, MaxCols - 1).EntireColumn.Hidden = True

            End Select


        End Sub

        ''' <summary>
        ''' When a header exists and the end-of-header marker is missing from the row given by
        ''' GetNbRows, a new marker row is written one row below it. With no header, nothing
        ''' changes.
        ''' </summary>
        Friend Sub CheckAndAdaptEndOfHeaderRow()
            Select Case Header
                Case EHeader.None
                Case Else
                    wbView.DisplayReference = ""

                    Dim EndOfHeaderRow As Integer = clPageBreak.GetNbRows(wbView.ActiveWorksheet)
                    Dim EndOfHeaderColumn As Integer = MaxCol - 26

                    'Standard completion
                    If wbView.ActiveWorksheet.Cells(EndOfHeaderRow, MaxCol - 26 + 2).Text <> "<END_OF_HEADER>" Then
                        WriteEndOfHeader(wbView.ActiveWorksheet, EndOfHeaderRow + 1, MaxCol, False)
                    End If

            End Select
        End Sub

        ''' <summary>
        ''' Empty here; derived classes supply the spacing behaviour.
        ''' </summary>
        Friend Overridable Sub AdaptSpacing() Implements ISpecialCommands.AdaptSpacing

        End Sub

        ''' <summary>
        ''' True when any of the six header or footer strings uses the &amp;N total-pages code.
        ''' Strings that are Nothing are skipped, not treated as errors.
        ''' </summary>
        Friend Function EndPageNeeded() As Boolean
            If (ReportSettings.LeftHeader IsNot Nothing AndAlso ReportSettings.LeftHeader.Contains("&N")) OrElse
                (ReportSettings.CenterHeader IsNot Nothing AndAlso ReportSettings.CenterHeader.Contains("&N")) OrElse
                (ReportSettings.RightHeader IsNot Nothing AndAlso ReportSettings.RightHeader.Contains("&N")) OrElse
                (ReportSettings.LeftFooter IsNot Nothing AndAlso ReportSettings.LeftFooter.Contains("&N")) OrElse
                (ReportSettings.CenterFooter IsNot Nothing AndAlso ReportSettings.CenterFooter.Contains("&N")) OrElse (ReportSettings.RightFooter IsNot Nothing AndAlso ReportSettings.RightFooter.Contains("&N")) Then
                Return True
            End If
            Return False
        End Function

#Region "Pages according to position in MultiReport"

        ''' <summary>
        ''' Sums the printables of the report parts in sorted order until the part with the given
        ''' Guid, which is not counted. Each part contributes its count minus one, because the first
        ''' printable is not a page. Counting also stops after the first part that is not Ready,
        ''' though that part is still included. Example: parts with 4 and 6 printables give 3 + 5 =
        ''' 8.
        ''' </summary>
        Friend Function GetAvailablePrintables(Optional BeforeThisPartGuid As String = "") As Integer
            Dim PartList As SortedList(Of Integer, clMultiReports.PartInfo) = MultiReport.GetSortedParts()
            Dim nbPrintables As Integer = 0
            For Each part As clMultiReports.PartInfo In PartList.Values
                If part.Guid = BeforeThisPartGuid Then Exit For
                nbPrintables += part.Report.clPageBreak.Printables.Count - 1
                If part.Report.EngineVars.State <> EFillState.Ready Then Exit For
            Next
            Return nbPrintables
        End Function


        ''' <summary>
        ''' Returns the printable pages in order. For a single report this is its own printables
        ''' without the first entry. For several parts, each part's workbook is saved to memory and
        ''' reopened in a separate workbook set, and ranges are taken from that copy, one per page
        ''' area until an empty area appears.
        ''' </summary>
        Friend Function GetActivePrintables() As List(Of IPrintable)
            Dim Result As New List(Of IPrintable)
            If MultiReport.Reports.Count > 1 Then

                Dim PartList As SortedList(Of Integer, clMultiReports.PartInfo) = MultiReport.GetSortedParts()
                Dim wbSet As IWorkbookSet = Factory.GetWorkbookSet(New CultureInfo(My.Application.Culture.Name))
                For Each part As clMultiReports.PartInfo In PartList.Values

                    Dim wb1 As IWorkbook = part.Report.ExpandedWorksheet.Workbook
                    Dim Array As Byte() = wb1.SaveToMemory(CType(2, SpreadsheetGear.FileFormat))

                    wb1 = wbSet.Workbooks.OpenFromMemory(Array)

                    For pg As Integer = 1 To 10000
                        Dim area As String = part.Report.clPageBreak.PageAreas(pg)
                        If area = "" Then Exit For
                        Result.Add(wb1.Worksheets(0).Cells(area))
                    Next
                    ' Parts after the first part that is not Ready are left out, which matches the
                    ' count from GetAvailablePrintables.
                    If part.Report.EngineVars.State <> EFillState.Ready Then Exit For
                Next
            Else

                Result = New List(Of IPrintable)(clPageBreak.Printables)
                Result.RemoveAt(0)

            End If
            Return Result
        End Function
#End Region

#Region "Print / Export"
        ''' <summary>
        ''' Shows the print dialog, defaulting to the current page when none is given, and builds
        ''' the page list. The current page is index CurrentPage-1, all pages are taken whole, and a
        ''' range keeps only pages that exist. Printer settings are reused when the printer is
        ''' unchanged. A wait bar is shown during printing and always stopped.
        ''' </summary>
        Friend Overrides Sub Print(Optional CurrentPage As Integer = -1)
            Dim PageGiven As Boolean = True
            If CurrentPage = -1 Then
                PageGiven = False
                CurrentPage = GetCurrentPage()
            End If
            Dim dlg As New frmPrintSettings(frmEstimate, CurrentPage, PageGiven, True)
            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' The page setup is applied before the printables are collected, so the page list
                ' reflects the current settings.
                MultiReport.SetPageSetup(False)
                Dim FromPage As Integer = 0
                Dim ToPage As Integer = 0
                Dim Copies As Integer = dlg.Copies
                Dim PrintList As New List(Of IPrintable)
                Dim AllPrintables As List(Of IPrintable) = GetActivePrintables()
                Dim TotalPages As Integer = AllPrintables.Count
                Dim PrintDoc As MyPrintDocument
                If dlg.CurrentPage Then
                    PrintList.Add(AllPrintables(CurrentPage - 1))
                    FromPage = CurrentPage
                    ToPage = CurrentPage
                ElseIf dlg.AllPages Then
                    PrintList = AllPrintables
                ElseIf dlg.Pages Then
                    FromPage = dlg.FromPage
                    ToPage = dlg.ToPage
                    For pg As Integer = dlg.FromPage To dlg.ToPage
                        ' Page numbers below 1 or beyond the total are dropped silently. Example:
                        ' pages 3 to 12 of a 10-page report print pages 3 to 10.
                        If pg > 0 AndAlso AllPrintables.Count >= pg Then
                            PrintList.Add(AllPrintables(pg - 1))
                        End If
                    Next
                Else
                    dlg.Dispose()
                    Exit Sub
                End If
                If PrintList.Count = 0 Then
                    MsgBox(My.Resources.Resources.ThereIsNothingToPrint, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    dlg.Dispose()
                    Exit Sub
                End If
                PrintDoc = New MyPrintDocument(Me, PrintList, PrintList.Count, FromPage, ToPage, TotalPages)
                ' Reusing the stored settings keeps choices made earlier for the same printer.
                ' Otherwise the new printer's settings are stored for next time.
                If frmEstimate.CurrentPrinterSettings IsNot Nothing AndAlso frmEstimate.CurrentPrinterSettings.PrinterName = dlg.PrinterName Then
                    PrintDoc.PrinterSettings = frmEstimate.CurrentPrinterSettings
                Else
                    PrintDoc.PrinterSettings.PrinterName = dlg.PrinterName
                    frmEstimate.CurrentPrinterSettings = PrintDoc.PrinterSettings
                End If
                PrintDoc.PrinterSettings.Copies = CShort(Copies)
                dlg.Dispose()
                ' StandardPrintController prints without the default progress dialog, since the
                ' wait bar is shown instead.
                PrintDoc.PrintController = New StandardPrintController()
                Try
                    QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.PreparingPrintDocumentPleseWait, 100, True, False)
                    PrintDoc.Print()
                Finally
                    QDAPI.clGuiWrapper.MainWaitingBar.StopAllProcesses()
                End Try
            Else
                dlg.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Applies the PDF page setup, then asks for a page range and passes it to
        ''' ExportToPDFProcess. "All pages" is sent as 1 to 9999. The wait bar is stopped and the
        ''' dialog disposed even when the export fails.
        ''' </summary>
        Friend Overrides Sub ExportToPDF()
            MultiReport.SetPageSetup(True)
            Dim CurrentPage As Integer = GetCurrentPage()
            Dim dlg As New frmPDFSettings(Me, CurrentPage)
            If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim FromPage As Integer = 0
                Dim ToPage As Integer = 0
                If dlg.CurrentPage Then
                    FromPage = CurrentPage
                    ToPage = CurrentPage
                ElseIf dlg.AllPages Then
                    FromPage = 1
                    ToPage = 9999
                ElseIf dlg.Pages Then
                    FromPage = dlg.FromPage
                    ToPage = dlg.ToPage
                Else
                    dlg.Dispose()
                    Exit Sub
                End If
                Try
                    QDAPI.clGuiWrapper.MainWaitingBar.StartProcess(My.Resources.Resources.BuildingPDFFile, 10000, False, False)
                    ExportToPDFProcess(FromPage, ToPage, dlg.SaveAsFile)
                Finally
                    QDAPI.clGuiWrapper.MainWaitingBar.StopAllProcesses()
                    dlg.Dispose()
                End Try
            Else
                dlg.Dispose()
            End If
        End Sub
#End Region

    End Class

End Namespace
