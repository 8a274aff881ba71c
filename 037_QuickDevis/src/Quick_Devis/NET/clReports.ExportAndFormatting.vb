' Exports the report parts to one PDF, sets up page layout and print preview, turns formulas into
' values, and carries out the ribbon's formatting commands on the selection. PDF export runs in
' three stages. First each part's sheet is fitted to one page and saved as a temporary workbook.
' Then each page area of each part is saved through GemBox as its own numbered PDF. Finally those
' PDFs are merged into the target file. The formatting commands share one pattern: unprotect, act
' on the selection or on the range GetValidRange allows, then either save the profile and refill
' or do a lighter repaint or repagination, and protect again in Finally; overridable hooks such as
' IsTotalRow and RefillRequired decide the branch.
Option Explicit On 

Imports System.Diagnostics
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Printing
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports System.IO
Imports GemBox.Spreadsheet
Imports SmartSoft.PdfLibrary
Imports Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports MelneRia
Imports QDAPI
Imports LorsaTro.Common.Resources
Imports LorsaTro.Common
Imports AlroNia
Imports LorsaTro.Common.FileController
Imports Ixdaza.CommonApi
Imports Ixdaza.UserApi
Imports QDHelper = LorsaTroAPI.Helper

Namespace Quick_Devis.NET

    Partial Public MustInherit Class clReports
        Inherits clReportsBase
        Implements ISpecialCommands


        ''' <summary>
        ''' Pages are numbered across all parts in part order, and only pages whose overall number
        ''' lies in FromPage..ToPage are exported. An empty NameFile sends the result to a temp PDF
        ''' that is then opened; otherwise the PDF is written to NameFile and the save is reported.
        ''' </summary>
        Friend Sub ExportToPDFProcess(FromPage As Integer, ToPage As Integer, NameFile As String)
            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.BuildingPDFFile, 100)

            Dim wbook As SpreadsheetGear.IWorkbook = GetExportWorkbook(True, False, False)
            ' Nothing means there is nothing to export, so the method stops before the temp
            ' directory is touched.
            If wbook Is Nothing Then Exit Sub

            ' Both loops below walk this sorted list, so parts are visited in the same key order
            ' and the overall page count runs through them in sequence.
            Dim parts As SortedList(Of Integer, clMultiReports.PartInfo) = MultiReport.GetSortedParts

            Dim tempDirectory As String = Path.GetTempPath() & "PDFMergerForQDV"
            Dim tempFile As String = estimate.MyAPI.GetQdvTempFileName(".xlsx", "QDVtemp_", False)
            ' The directory is emptied first so that no Page*.pdf left by an earlier run,
            ' including one that stopped early, can enter the merge. If clearing fails, the export
            ' is abandoned.
            If Directory.Exists(tempDirectory) Then
                Dim errorMessage As String = ""
                CommonUtility.DeleteNonEmptyDirectory(tempDirectory, True, "*.*", errorMessage)
                If errorMessage <> "" Then
                    MsgBox(My.Resources.CannotClearTempDir & " " & tempDirectory & vbNewLine & vbNewLine & errorMessage, MsgBoxStyle.Critical)
                    Exit Sub
                End If
            Else
                Directory.CreateDirectory(tempDirectory)
            End If

            Dim pdfFile As String = estimate.MyAPI.GetQdvTempFileName(".pdf", "QDVtemp_", False)
            If NameFile <> "" Then pdfFile = NameFile

            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.TransferingData & ".", 500)

            ' First pass on the SpreadsheetGear copy: each part's sheet is prepared so that any
            ' print area set later prints as exactly one page.
            Dim enumerator As IEnumerator(Of clMultiReports.PartInfo) = parts.Values.GetEnumerator
            Try
                While enumerator.MoveNext
                    Dim partInfo As clMultiReports.PartInfo = enumerator.Current

                    ' Position is 1-based, hence the minus one when indexing Worksheets.
                    Dim reportSheet As SpreadsheetGear.IWorksheet = wbook.Worksheets(partInfo.Position - 1)

                    reportSheet.Unprotect("")

                    ' Manual page breaks are cleared on rows 0 through the used row count. Without
                    ' this, a break inside a page area would split it across pages despite the
                    ' fit-to-page settings below.
                    For k As Integer = 0 To reportSheet.UsedRange.RowCount - 1
                        reportSheet.Range(k, 0).EntireRow.PageBreak = SpreadsheetGear.PageBreak.None
                    Next

                    reportSheet.PageSetup.FitToPagesWide = 1
                    reportSheet.PageSetup.FitToPagesTall = 1
                    reportSheet.PageSetup.FitToPages = True
                End While
            Finally
                If enumerator IsNot Nothing Then enumerator.Dispose()
            End Try

            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.TransferingData & "..", 800)

            ' Saved as xlsx so GemBox can reload it once per part below; the SpreadsheetGear
            ' workbook is not used after this point.
            wbook.SaveAs(tempFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook)

            ' GemBox needs its license set before its other members are used, so this call must
            ' stay ahead of ExcelFile.Load.
            SpreadsheetInfo.SetLicense("YOUR-GEMBOX-SPREADSHEET-KEY")

            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.TransferingData & "...", 1100)

            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.StartPagingProcess, 2000)

            ' The number of available pages caps ToPage and is also passed to SetHeaderAndFooter
            ' as the total. Example: ToPage 50 with 12 available pages becomes 12.
            Dim maxOver As Integer = GetAvailablePrintables("")
            If ToPage > maxOver Then ToPage = maxOver

            Dim NumberPages As Object = ToPage - FromPage + 1

            ' Pages share a 6000-unit progress span that starts at 2000. Example: 12 pages give
            ' CInt(6000 / 12) = 500, so page k reports 2000 + k * 500 and the last one reaches
            ' 8000, before the 8500 merge step. A count of zero or less uses 6000, and a very
            ' large count that rounds to 0 is raised to 1.
            Dim PartPercent As Integer = 1
            If NumberPages > 0 Then
                PartPercent = CInt(6000 / NumberPages)
            Else
                PartPercent = 6000
            End If
            If PartPercent < 1 Then PartPercent = 1

            ' AutoIncrementTotal and AutoIncrement both count exported pages, the first for
            ' progress and the second for file names. AutoIncrementSheetOverall counts every page
            ' area of every part, exported or not.
            Dim AutoIncrementTotal As Integer = 1

            Dim AutoIncrement As Integer = 1

            Dim AutoIncrementSheetOverall As Integer = 1

            ' For DOCX and PDF, there is no need to duplicate the estimate for each size, therefore the full path will always correspond to the scenario in progress. Fixed filename as well !
            Dim fullPathOnDisk As String = estimate.FullPathOnDisk
            ' Takes the text after the last backslash, or the whole path when there is none; for
            ' example D:\work\quote.qdv gives quote.qdv.
            Dim reportSheetToDuplicateFilename As String = fullPathOnDisk.Substring(fullPathOnDisk.LastIndexOf("\") + 1)
            Dim reportSheetToDuplicateScenario As String = estimate.GetCurrentScenarioName

            Dim enumerator2 As IEnumerator(Of clMultiReports.PartInfo) = parts.Values.GetEnumerator
            Try
                While enumerator2.MoveNext
                    Dim partInfo As clMultiReports.PartInfo = enumerator2.Current

                    ' The temp workbook is reloaded for each part, so deleting sheets for one part
                    ' leaves the next part's copy whole.
                    Dim xlsFile As ExcelFile = ExcelFile.Load(tempFile, LoadOptions.XlsxDefault)

                    ' Deleting from the last index down keeps the lower indexes valid while sheets
                    ' are removed. Afterwards only the part's sheet remains, at index 0.
                    For i As Integer = xlsFile.Worksheets.Count - 1 To 0 Step -1
                        If i <> partInfo.Position - 1 Then xlsFile.Worksheets(i).Delete()
                    Next

                    Dim reportSheet As ExcelWorksheet = xlsFile.Worksheets(0)

                    ' Page areas are read from index 1 until the first empty entry, with at most
                    ' 10000 per part.
                    For i As Integer = 1 To 10000
                        If partInfo.Report.clPageBreak.PageAreas(i) = "" Then Exit For

                        ' Example: FromPage 3 and ToPage 5, with part A holding 4 page areas and
                        ' part B holding 3. Overall pages 3 and 4 of A and page 5 of B are
                        ' exported as Page1, Page2 and Page3, and the rest are skipped while still
                        ' being counted.
                        If AutoIncrementSheetOverall >= FromPage And AutoIncrementSheetOverall <= ToPage Then

                            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.BuildingPage & " " & AutoIncrementSheetOverall.ToString, 2000 + AutoIncrementTotal * PartPercent)

                            SetHeaderAndFooter(reportSheet, AutoIncrementSheetOverall, maxOver, reportSheetToDuplicateFilename, reportSheetToDuplicateScenario)

                            ' An area such as $A$1:$H$40 loses its dollar signs and splits into a
                            ' start and an end cell. A single address is used as both the start
                            ' and the end.
                            Dim firstSecondColumn As String() = partInfo.Report.clPageBreak.PageAreas(i).Replace("$", "").Split(":"c)
                            If firstSecondColumn.Count = 2 Then
                                reportSheet.NamedRanges.SetPrintArea(reportSheet.Cells.GetSubrange(firstSecondColumn(0), firstSecondColumn(1)))
                            Else
                                reportSheet.NamedRanges.SetPrintArea(reportSheet.Cells.GetSubrange(firstSecondColumn(0), firstSecondColumn(0)))
                            End If

                            ' If any page fails to save, a message is shown and the method
                            ' returns. Pages already written stay in the temp directory until the
                            ' next export clears it.
                            Try
                                ' BIG PROBLEM : since the code wants that the NAME of a PDF file is the one of the estimate,
                                ' multi reports have issues if you generate more than one page, since they all use the same estimate
                                ' This is why one need to generate multiple PDFs (named "Page*" which as to be merged into one PDF,
                                ' using the name of the estimate. The name of the pages disappear the same way as with Excel reports
                                ' Being unsatisfied by the quality of the PDF exported by SpreadsheetGear, I switched to Gembox (otherwise the paper format is not well respected (see Macros XLS and ACCP)))
                                xlsFile.Save(tempDirectory & "\Page" & AutoIncrement.ToString & ".pdf", SaveOptions.PdfDefault)

                            Catch ex As Exception
                                MsgBox("Cannot export to PDF!" & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical)
                                Exit Sub
                            End Try

                            ' Only exported pages advance AutoIncrement, so the files run
                            ' Page1..PageN with no gaps, which the merge loop relies on.
                            AutoIncrement += 1
                            AutoIncrementTotal += 1

                        End If

                        ' Incremented for every page area, so the overall numbering of later parts
                        ' stays correct even when earlier pages fall outside the range.
                        AutoIncrementSheetOverall += 1

                    Next
                End While
            Finally
                If enumerator2 IsNot Nothing Then enumerator2.Dispose()
            End Try

            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.MergingAllPages, 8500)


            Dim pdfPages As New List(Of Byte())
            ' Files are read in numeric order, which fixes the page order of the merged PDF.
            For i As Integer = 1 To AutoIncrement - 1
                pdfPages.Add(File.ReadAllBytes(tempDirectory & "\Page" & i.ToString & ".pdf"))
            Next

            ' No file was produced when the requested range held no page, so the user is warned
            ' and nothing is written.
            If pdfPages.Count = 0 Then
                MsgBox(My.Resources.ThereIsNothingToPrint, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Exit Sub
            End If

            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.MergingAllPages, 8700)

            ' The list of page files is merged in list order into one document and written over
            ' pdfFile.
            Dim fileBytes As Byte() = PdfMerger.MergeFiles(pdfPages)

            File.WriteAllBytes(pdfFile, fileBytes)

            QDAPI.clGuiWrapper.MainWaitingBar.UpdateProgress(My.Resources.PDFDocumentBuilt, 9500)

            ' A named file is only reported. Otherwise the temp PDF is opened with the shell's
            ' default handler.
            If NameFile <> "" Then
                MsgBox(String.Format(My.Resources.FilePDFSaved, NameFile), MsgBoxStyle.Information, My.Resources.General_Information)
            Else
                Process.Start(pdfFile)
            End If

            ' The page files are removed after the merge; a leftover directory is also cleared at
            ' the start of the next export.
            If Directory.Exists(tempDirectory) Then
                CommonUtility.DeleteNonEmptyDirectory(tempDirectory, True, "*.*", Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Preview is refused when the configured printer is unknown, and the preview form opens
        ''' only when at least one printable page exists.
        ''' </summary>
        Friend Overrides Sub PrintPreview()

            If ReportSettings.UnknownPrinter = True Then
                MsgBox(String.Format(My.Resources.PreviewImpossible, ReportSettings.PrinterName), MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                Exit Sub
            End If

            ' Page setup is applied with NoZoom False before the printable count is taken.
            MultiReport.SetPageSetup(False)

            If GetAvailablePrintables("") > 0 Then
                Dim preview As New frmPrintPreview(Me)
                preview.ShowDialog()
                preview.Dispose()
            Else
                MsgBox(My.Resources.ThereIsNothingToPrint, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
            End If

        End Sub

        ''' <summary>
        ''' Applies the zoom and every layout value from ReportSettings to the expanded worksheet's
        ''' page setup.
        ''' </summary>
        Friend Sub SetPageSetup(NoZoom As Boolean)

            Dim wsPageSetup As SpreadsheetGear.IPageSetup

            wsPageSetup = ExpandedWorksheet.PageSetup

            If NoZoom Then
                wsPageSetup.Zoom = 100
            Else
                ' Zoom below 10 is reported as an error and then clamped. Example: a ZoomFactor of
                ' 7 shows the message and sets 10, while 85 is used as is.
                If clPageBreak.ZoomFactor >= 10 Then
                    wsPageSetup.Zoom = clPageBreak.ZoomFactor
                Else
                    MsgBox(String.Format(My.Resources.ZoomFactorLess10, clPageBreak.ZoomFactor, vbNewLine), MsgBoxStyle.Critical, My.Resources.General_Error)
                    wsPageSetup.Zoom = 10
                End If
            End If

            wsPageSetup.PaperSize = ReportSettings.PaperSize
            wsPageSetup.Orientation = If(ReportSettings.Landscape, SpreadsheetGear.PageOrientation.Landscape, SpreadsheetGear.PageOrientation.Portrait)
            wsPageSetup.CenterHeader = ReportSettings.CenterHeader
            wsPageSetup.CenterFooter = ReportSettings.CenterFooter
            wsPageSetup.LeftHeader = ReportSettings.LeftHeader 'header
            wsPageSetup.LeftFooter = ReportSettings.LeftFooter 'footer
            wsPageSetup.RightHeader = ReportSettings.RightHeader
            wsPageSetup.RightFooter = ReportSettings.RightFooter
            wsPageSetup.TopMargin = ReportSettings.TopMargin
            wsPageSetup.BottomMargin = ReportSettings.BottomMargin
            wsPageSetup.LeftMargin = ReportSettings.LeftMargin
            wsPageSetup.RightMargin = ReportSettings.RightMargin
            wsPageSetup.HeaderMargin = ReportSettings.HeaderMargin
            wsPageSetup.FooterMargin = ReportSettings.FooterMargin
            wsPageSetup.CenterHorizontally = ReportSettings.CenterHorizontally
            wsPageSetup.CenterVertically = ReportSettings.CenterVertically
            wsPageSetup.BlackAndWhite = ReportSettings.BlackAndWhite
            ' Print titles are cleared so that no repeated rows or columns are added to the pages.
            wsPageSetup.PrintTitleColumns = ""
            wsPageSetup.PrintTitleRows = ""

            wsPageSetup = Nothing

        End Sub

        ''' <summary>
        ''' Freezes the expanded report so its cells hold results instead of formulas, except in the
        ''' first ten rows.
        ''' </summary>
        Protected Sub ReplaceFormulasWithValues()

            Try
                ' The whole workbook set is recalculated first so that the values copied below are
                ' current.
                ExpandedWorksheet.WorkbookSet.Calculate()

                Unprotect()
                ' Replace formulas with values in Expanded report
                Dim rngreportUsedRange As SpreadsheetGear.IRange = ExpandedWorksheet.UsedRange.Subtract(ExpandedWorksheet.Cells(0, 0, 9, 0).EntireRow)
                rngreportUsedRange.Copy(rngreportUsedRange, SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)

            Finally
                ' Protection is restored in Finally, so the sheet is protected again even if the
                ' calculation or the copy throws.
                Protect()
            End Try

        End Sub

        Friend Sub ExportToExcel(wbook As SpreadsheetGear.IWorkbook)

        End Sub

        Public Overrides Sub DeleteSelectedFields()

            DeleteColumns()

        End Sub

        ''' <summary>
        ''' Returning False sends the formatting commands down the lighter repaint or repaginate
        ''' path; an override that returns True makes them save the profile and refill the report
        ''' instead.
        ''' </summary>
        Protected Overridable Function RefillRequired() As Boolean

            Return False

        End Function

        ''' <summary>
        ''' Called after a total row is reformatted so the change is kept in the profile; by default
        ''' nothing is stored.
        ''' </summary>
        Friend Overridable Sub StoreTotalFormattingInProfile(rng As IRange)

        End Sub

        ''' <summary>
        ''' By default no selection counts as a total row, so the formatting commands always use the
        ''' GetValidRange branch.
        ''' </summary>
        Friend Overridable Function IsTotalRow(rng As IRange) As Boolean

            Return False

        End Function

        ''' <summary>
        ''' Consulted only for total rows in ColorChanged; True lets the color be applied.
        ''' </summary>
        Friend Overridable Function IsColorChangingAllowed(rng As IRange) As Boolean

            Return True

        End Function

        Friend Overridable Function IsGrandTotalRow(rng As IRange) As Boolean

            Return False

        End Function

        ''' <summary>
        ''' For total rows the change is applied to the raw selection, stored, and spread to every
        ''' total row. Other selections are first narrowed by GetValidRange to normal rows and
        ''' subtotals.
        ''' </summary>
        Friend Overrides Sub Font(tag As String, checked As Boolean)
            Try
                Unprotect()

                Dim rng As IRange = wbView.RangeSelection

                If Me.IsTotalRow(rng) Then
                    If commandLauncher.ExcelFont(rng, tag, checked) Then
                        StoreTotalFormattingInProfile(rng)
                        FormatAllTotalRows()
                    End If
                Else
                    rng = GetValidRange(ValidRangeType.NormalRowsAndSubTotals, Nothing)
                    ' A Nothing range or a False result from the command means nothing changed, so
                    ' no refresh happens.
                    If Not rng Is Nothing AndAlso commandLauncher.ExcelFont(rng, tag, checked) Then
                        ' A refill rebuilds the report from the saved profile, so the profile is
                        ' saved first to keep the new font.
                        If RefillRequired() Then
                            SaveProfile("")
                            ReFill("", True, False)
                        Else
                            FormatAllTotalRows()
                            RepaintHeaders()
                        End If
                    End If
                End If
            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try

        End Sub

        ''' <summary>
        ''' Same flow as Font, but non-total selections are narrowed with AllExceptFreeArea, and the
        ''' lighter path repaints headers and adapts the ribbon.
        ''' </summary>
        Friend Overrides Sub HorAlign(HorAlign As HAlign)

            Try
                Unprotect()

                Dim rng As IRange = wbView.RangeSelection

                If Me.IsTotalRow(rng) Then
                    If commandLauncher.ExcelHorAlign(rng, HorAlign) Then
                        StoreTotalFormattingInProfile(rng)
                        FormatAllTotalRows()
                    End If
                Else
                    rng = GetValidRange(ValidRangeType.AllExceptFreeArea, Nothing)
                    If Not rng Is Nothing AndAlso commandLauncher.ExcelHorAlign(rng, HorAlign) Then
                        If RefillRequired() Then
                            SaveProfile("")
                            ReFill("", True, False)
                        Else
                            RepaintHeaders()
                            AdaptRibbon()
                        End If
                    End If
                End If

            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try

        End Sub

        ''' <summary>
        ''' Acts on the raw selection without narrowing, and no repagination follows.
        ''' </summary>
        Friend Overrides Sub AutofitColumnwidth()
            Try
                Unprotect()

                Dim rng As IRange = wbView.RangeSelection

                commandLauncher.ExcelAutoFitColumnWidth(rng)

            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try

        End Sub

        ''' <summary>
        ''' Unlike the other commands, this runs without Unprotect and Protect. A full repagination
        ''' follows only when the width actually changed.
        ''' </summary>
        Friend Overrides Sub DefaultWidth(Width As Double)

            Try
                If commandLauncher.ExcelDefaultWidth(wbView.RangeSelection, Width) Then
                    Repaginate(True, 0)
                End If

            Catch ex As Exception
                MyError(ex, True)
            End Try

        End Sub

        Friend Overrides Sub DefaultWidth()
            ' The dialog starts from the sheet's current standard width and receives 0 and 409 as
            ' its bounds. The overload runs only when the user confirms with OK.
            Dim standardWidth As Double = wbView.RangeSelection.Worksheet.StandardWidth

            Dim f As New frmEnterNumber(My.Resources.Formatting_DefaultWidth, standardWidth, 0, 409)
            If f.ShowDialog = System.Windows.Forms.DialogResult.OK Then DefaultWidth(f.NewValue)
            f.Dispose()

        End Sub

        ''' <summary>
        ''' Hides the whole rows of the selection, then repaginates from the first selected row.
        ''' </summary>
        Friend Sub HideRows()

            Try

                If commandLauncher.ExcelHideRows(wbView.RangeSelection.EntireRow, True) Then
                    Repaginate(False, wbView.RangeSelection.Row)
                End If

            Catch ex As Exception
                MyError(ex, True)
            End Try

        End Sub

        Friend Sub UnHideRows()

            Try

                If commandLauncher.ExcelHideRows(wbView.RangeSelection.EntireRow, False) Then
                    Repaginate(False, wbView.RangeSelection.Row)
                End If

            Catch ex As Exception
                MyError(ex, True)
            End Try

        End Sub

        ''' <summary>
        ''' Column c of the expanded sheet corresponds to column c - 26 on each page-break sheet.
        ''' Example: selected columns 30 to 32 also hide columns 4 to 6 on the header, next, option,
        ''' bottom and WBS bottom sheets. These follow only if hiding on the expanded sheet
        ''' succeeded.
        ''' </summary>
        Friend Overrides Sub HideColumns()

            Try
                Unprotect()

                If commandLauncher.ExcelHideColumns(wbView.RangeSelection.EntireColumn, True) Then
                    commandLauncher.ExcelHideColumns(clPageBreak.HeaderSheet.Cells(0, wbView.RangeSelection.Column - 26, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1 - 26).EntireColumn, True)
                    commandLauncher.ExcelHideColumns(clPageBreak.NextSheet.Cells(0, wbView.RangeSelection.Column - 26, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1 - 26).EntireColumn, True)
                    commandLauncher.ExcelHideColumns(clPageBreak.OptionSheet.Cells(0, wbView.RangeSelection.Column - 26, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1 - 26).EntireColumn, True)
                    commandLauncher.ExcelHideColumns(clPageBreak.BottomSheet.Cells(0, wbView.RangeSelection.Column - 26, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1 - 26).EntireColumn, True)
                    commandLauncher.ExcelHideColumns(clPageBreak.WBSBottomSheet.Cells(0, wbView.RangeSelection.Column - 26, 0, wbView.RangeSelection.Column + wbView.RangeSelection.ColumnCount - 1 - 26).EntireColumn, True)

                    ' Call-off contract reports are rebuilt from the saved profile; the other
                    ' report types are fully repaginated.
                    If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
                        SaveProfile("")
                        ReFill("", True, False)
                    Else
                        Repaginate(True, 0)
                    End If
                End If

            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try

        End Sub

        ''' <summary>
        ''' Lists every column from 26 to MaxCol with its current hidden state, and applies whatever
        ''' the dialog returns to the expanded sheet and to the five page-break sheets at offset
        ''' -26.
        ''' </summary>
        Friend Overrides Sub UnHideColumns()

            Try
                Unprotect()

                Dim HiddenColumns As New Dictionary(Of Integer, frmUnhideColumns.HiddenColumnInfo)

                For c As Integer = 26 To MaxCol
                    Dim thisColumnInfo As New frmUnhideColumns.HiddenColumnInfo

                    thisColumnInfo.Column = c

                    Dim minHeaderRow As Integer = -1
                    Dim maxHeaderRow As Integer = -1
                    ' When the header sheet has header rows, the label is the top-left text of the
                    ' merged cell in the first header row, plus the last header row's text after "
                    ' / " when that is not empty; otherwise row 7 of the expanded sheet supplies
                    ' the label.
                    GetHeaderRows(clPageBreak.HeaderSheet, minHeaderRow, maxHeaderRow, 0)
                    If minHeaderRow <> -1 AndAlso maxHeaderRow <> -1 Then
                        thisColumnInfo.Description = clPageBreak.HeaderSheet.Cells(minHeaderRow, c - 26).MergeArea.Cells(0, 0).Text
                        If clPageBreak.HeaderSheet.Cells(maxHeaderRow, c - 26).Text <> "" Then
                            thisColumnInfo.Description += " / " & clPageBreak.HeaderSheet.Cells(maxHeaderRow, c - 26).Text
                        End If
                    Else
                        thisColumnInfo.Description = ExpandedWorksheet.Cells(7, c).Text
                    End If

                    ' Each label is prefixed with the column letters, for example column 26 as its
                    ' letter form followed by ": ".
                    thisColumnInfo.Description = QDAPI.Common.GetColumnAsLetters(c) & ": " & thisColumnInfo.Description

                    thisColumnInfo.Hidden = ExpandedWorksheet.Cells(0, c).EntireColumn.Hidden

                    HiddenColumns.Add(c, thisColumnInfo)
                Next


                ' Every column in 26..MaxCol is added, so the dialog is shown whenever MaxCol is
                ' at least 26.
                If HiddenColumns.Count > 0 Then

                    Dim unhideColumn As New frmUnhideColumns(HiddenColumns)
                    If unhideColumn.ShowDialog(frmEstimate) = System.Windows.Forms.DialogResult.OK Then
                        For Each col As Integer In unhideColumn.ColumnInfo.Keys
                            ' Each returned column gets its hidden state set on all six sheets,
                            ' whether it changed or not.
                            ExpandedWorksheet.Cells(0, col).EntireColumn.Hidden = unhideColumn.ColumnInfo(col).Hidden

                            clPageBreak.HeaderSheet.Cells(0, col - 26).EntireColumn.Hidden = unhideColumn.ColumnInfo(col).Hidden
                            clPageBreak.NextSheet.Cells(0, col - 26).EntireColumn.Hidden = unhideColumn.ColumnInfo(col).Hidden
                            clPageBreak.OptionSheet.Cells(0, col - 26).EntireColumn.Hidden = unhideColumn.ColumnInfo(col).Hidden
                            clPageBreak.BottomSheet.Cells(0, col - 26).EntireColumn.Hidden = unhideColumn.ColumnInfo(col).Hidden
                            clPageBreak.WBSBottomSheet.Cells(0, col - 26).EntireColumn.Hidden = unhideColumn.ColumnInfo(col).Hidden
                        Next

                        ' Same follow-up as HideColumns: call-off contracts refill, other types
                        ' repaginate fully.
                        If ReportSettings.ReportType = clReportSettings.ReportTypes.CallOffContract Then
                            SaveProfile("")
                            ReFill("", True, False)
                        Else
                            Repaginate(True, 0)
                        End If
                    End If
                    unhideColumn.Dispose()
                End If

            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try

        End Sub

        ''' <summary>
        ''' Sets the locked flag on the raw selection, then calls AdaptRibbon while the sheet is
        ''' still unprotected.
        ''' </summary>
        Friend Sub LockCells(Locked As Boolean)

            Try
                Unprotect()

                Dim rng As IRange

                rng = wbView.RangeSelection

                commandLauncher.ExcelLockCells(rng, Locked)

                AdaptRibbon()

            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try

        End Sub

        ''' <summary>
        ''' Empty by default; subclasses override it to give the special format command any effect.
        ''' </summary>
        Friend Overridable Sub FormatCellsSpecial()

        End Sub

        ''' <summary>
        ''' Routes the interface member to the overridable method, so an override of
        ''' FormatCellsSpecial is what interface callers reach.
        ''' </summary>
        Private Sub FormatCellsSpecial_Impl() Implements ISpecialCommands.FormatCellsSpecial
            FormatCellsSpecial()
        End Sub

        ''' <summary>
        ''' Same flow as Font, but when no refill is needed it reformats the total rows and
        ''' repaginates instead of repainting headers.
        ''' </summary>
        Friend Overrides Sub FontNameChanged(Fontname As String)

            Try
                Unprotect()

                Dim rng As IRange
                rng = wbView.RangeSelection

                If Me.IsTotalRow(rng) Then
                    If commandLauncher.ExcelFontName(rng, Fontname) Then
                        StoreTotalFormattingInProfile(rng)
                        FormatAllTotalRows()
                    End If
                Else
                    rng = GetValidRange(ValidRangeType.NormalRowsAndSubTotals, Nothing)
                    If Not rng Is Nothing AndAlso commandLauncher.ExcelFontName(rng, Fontname) Then
                        If RefillRequired() Then
                            SaveProfile("")
                            ReFill("", True, False)
                        Else
                            FormatAllTotalRows()
                            Repaginate(False, 0)
                        End If
                    End If
                End If

            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try

        End Sub

        ''' <summary>
        ''' Same flow as FontNameChanged, applied to the font size.
        ''' </summary>
        Friend Overrides Sub FontSizeChanged(Fontsize As Integer)

            Try
                Unprotect()

                Dim rng As IRange = wbView.RangeSelection

                If Me.IsTotalRow(rng) Then
                    If commandLauncher.ExcelFontSize(rng, Fontsize) Then
                        StoreTotalFormattingInProfile(rng)
                        FormatAllTotalRows()
                    End If
                Else
                    rng = GetValidRange(ValidRangeType.NormalRowsAndSubTotals, Nothing)
                    If Not rng Is Nothing AndAlso commandLauncher.ExcelFontSize(rng, Fontsize) Then
                        If RefillRequired() Then
                            SaveProfile("")
                            ReFill("", True, False)
                        Else
                            FormatAllTotalRows()
                            Repaginate(False, 0)
                        End If
                    End If
                End If

            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try

        End Sub

        ''' <summary>
        ''' Total rows may be recolored only when IsColorChangingAllowed agrees; otherwise the user
        ''' is told the color comes from the header row and nothing changes.
        ''' </summary>
        Friend Overrides Sub ColorChanged(color As System.Drawing.Color)

            Try
                Unprotect()

                Dim rng As IRange = wbView.RangeSelection

                If Me.IsTotalRow(rng) Then
                    If Me.IsColorChangingAllowed(rng) Then
                        If commandLauncher.ExcelForecolor(rng, color) Then
                            StoreTotalFormattingInProfile(rng)
                            FormatAllTotalRows()
                        End If
                    Else
                        MsgBox(My.Resources.ColorIsTakenFromHeaderRow, MsgBoxStyle.Exclamation, My.Resources.General_Warning)
                    End If
                Else
                    rng = GetValidRange(ValidRangeType.NormalRowsAndSubTotals, Nothing)
                    If Not rng Is Nothing AndAlso commandLauncher.ExcelForecolor(rng, color) Then
                        ' Besides RefillRequired, a refill is also forced when
                        ' ReportSubTotalsTitleColor is set.
                        If RefillRequired() OrElse ReportSettings.ReportSubTotalsTitleColor Then
                            SaveProfile("")
                            ReFill("", True, False)
                        Else
                            FormatAllTotalRows()
                            RepaintHeaders()
                        End If
                    End If
                End If

            Catch ex As Exception
                MyError(ex, True)
            Finally
                Protect()
            End Try

        End Sub

    End Class

End Namespace
