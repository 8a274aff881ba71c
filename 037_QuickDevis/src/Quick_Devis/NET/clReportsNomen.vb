' Builds and pages the nomenclatures report of an estimate inside a spreadsheet view, as a
' specialisation of the shared report class. The template step lays out one column per visible
' field definition from report column 26 on, with mnemonics in row 7 and titles in rows 10 and 11.
' It then copies that frame onto the hidden, header, continuation and bottom sheets of the page
' breaker, where the header, continuation and bottom sheets hold it shifted 26 columns to the
' left. At fill time the nomenclature API writes all data rows into the first sheet of the first
' workbook, and later calls copy its visible rows into the expanded worksheet in blocks, resuming
' from a stored row index. Selection, ribbon, formatting and column insertion handlers read the
' row-7 mnemonics to tell which field a column shows, and each view-option change saves the
' profile and refills the report.
Namespace Quick_Devis.NET
''' <summary>
''' Report class for nomenclatures; it also serves the column-editing interface, whose insert and
''' query members read the definition map and the row-7 mnemonics of the expanded worksheet.
''' </summary>
Public Class clReportsNomen
    Inherits clReports
    Implements MelneRia.IEditColumns

    ''' <summary>
    ''' Column definitions of the nomenclatures view, keyed by field id; loaded in Initialize and
    ''' used to build the frame, to resolve mnemonics back to definitions and to validate saved
    ''' group-by and sort-by ids.
    ''' </summary>
    Private VarColsNomen As Dictionary(Of String, QDAPI.ColumnDefiner)

    ''' <summary>
    ''' Rows of the expanded worksheet that hold the parent (group) title and the shown field title
    ''' of each report column; rows 0 to 9 above them carry widths, mnemonics (row 7) and position
    ''' indexes (row 8).
    ''' </summary>
    Private Const HeaderRow1 As Integer = 10, HeaderRow2 As Integer = 11

    ''' <summary>
    ''' Report columns the current non-admin user may not see; rebuilt by FillColumnTables, and
    ''' their cells are cleared and hatched gray as each data row is copied.
    ''' </summary>
    Private NotAllowedCols As List(Of Integer)

    ''' <summary>
    ''' Workbook and sheet that receive the full nomenclature listing from the API; FillInBooksNext
    ''' copies their visible rows into the expanded worksheet block by block.
    ''' </summary>
    Dim NomenWbook As SpreadsheetGear.IWorkbook, NomenWsheet As SpreadsheetGear.IWorksheet

    ''' <summary>
    ''' Progress of the block-wise fill, kept between successive FillInBooksNext calls.
    ''' </summary>
    Private FillVars As FillVariables
    Private Structure FillVariables
        ''' <summary>
        ''' Next source row in the nomenclature sheet; it is also the loop variable of the copy
        ''' loop, so after an early exit it points at the first row not yet copied.
        ''' </summary>
        Dim RowInTbl As Integer
        ''' <summary>
        ''' True until the first block has been shown, so that the first block always updates the
        ''' display reference and drops any old pager control.
        ''' </summary>
        Dim FirstBlock As Boolean
    End Structure

    ''' <summary>
    ''' Each constructor only forwards to the base class, which loads the report profile from a
    ''' file, a byte blob or a multi-report context.
    ''' </summary>
    Friend Sub New(ByVal frmEstimate As frmEstimate, ByVal Reporttype As clReportSettings.ReportTypes, Optional ByVal ProfileFile As String = "")
        MyBase.New(frmEstimate, Reporttype, ProfileFile)
    End Sub
    Friend Sub New(ByVal frmEstimate As frmEstimate, ByVal Reporttype As clReportSettings.ReportTypes, ByVal ProfileBlob() As Byte)
        MyBase.New(frmEstimate, Reporttype, ProfileBlob)
    End Sub
    Friend Sub New(ByVal MultiReport As clMultiReports, ByVal estimate As QDAPI.Estimate, ByVal ProfileFile As String, Optional ByVal ProfileInfo As Dictionary(Of String, Object) = Nothing)
        MyBase.New(MultiReport, estimate, ProfileFile, ProfileInfo)
    End Sub
    Friend Sub New(ByVal MultiReport As clMultiReports, ByVal estimate As QDAPI.Estimate, ByVal ProfileBlob() As Byte, Optional ByVal ProfileInfo As Dictionary(Of String, Object) = Nothing)
        MyBase.New(MultiReport, estimate, ProfileBlob, ProfileInfo)
    End Sub

    ''' <summary>
    ''' The first workbook of the view becomes the target of the nomenclature listing, and any other
    ''' workbooks are closed before the fill starts.
    ''' </summary>
    Friend Overrides Sub Initialize()
        MyBase.Initialize()

        NomenWbook = wbView.ActiveWorkbookSet.Workbooks(0)
        NomenWsheet = NomenWbook.Worksheets(0)

        ' The definition map must be loaded here, before CreateNomenFrame,
        ' HandleNomenClaturesViewItems or the column-editing members use it.
        VarColsNomen = estimate.GetColumnDefinitionMap(QDAPI.Estimate.View.Nomenclatures, True, "")

        If wbView.ActiveWorkbookSet.Workbooks.Count >= 2 Then
            ' Closing runs from the last index down to 1 so that each close leaves the indexes
            ' still to be visited unchanged; workbook 0 is kept.
            For i As Integer = wbView.ActiveWorkbookSet.Workbooks.Count - 1 To 1 Step -1
                wbView.ActiveWorkbookSet.Workbooks(i).Close()
            Next
        End If

        ' The fill itself then proceeds from the engine timer, starting in the LoadWBS state.
        EngineVars.State = EFillState.LoadWBS
        EngineTimer.Enabled = True
    End Sub
    ''' <summary>
    ''' Applies the definition's width, wrapping, alignment, number format and font colour to a
    ''' whole column; used both for the initial frame and for columns inserted later.
    ''' </summary>
    Private Sub FormatColumn(ByVal wsheet As SpreadsheetGear.IWorksheet, ByVal column As Integer, ByVal coldef As QDAPI.ColumnDefiner)
        'For our initial purposes, we always want the original column width
        wsheet.Cells(0, column).ColumnWidth = coldef.Width

        'set the format of the columns
        With wsheet.Cells(0, column).EntireColumn
            ' Full-name fields and fields with a multidimensional list box are forced to one
            ' unwrapped, left-aligned line, whatever their own wrap and alignment settings say.
            If coldef.HardColumnName = "FullNameMT" OrElse coldef.HardColumnName = "FullNameWF" OrElse coldef.ListBox = QDAPI.ColumnDefiner.ListBoxes.HasMultiDimensionalListBoxSpecified Then
                .WrapText = False
                .HorizontalAlignment = SpreadsheetGear.HAlign.Left
            Else
                .WrapText = Not coldef.DoNotWordWrap
                .HorizontalAlignment = coldef.HAlign
            End If
            .VerticalAlignment = coldef.VAlign

            'Set the number format:
            '20170203 Added support for columns of type text
            If coldef.NumberFormat = "@" Then
                ' "@" is the spreadsheet text format; such columns are shown with the general
                ' format instead of going through the globalized number format conversion.
                .NumberFormat = "general"
            Else
                .NumberFormat = QDAPI.clGlobalization.FormatNumberToGlobal(coldef.FieldFormat, coldef.NumberFormat)
            End If

            ' Interior colour is reset to transparent so that only the font colour comes from the
            ' definition.
            .Interior.Color = SpreadsheetGear.Colors.Transparent
            .Font.Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(coldef.ForeColor)
        End With
    End Sub

    ''' <summary>
    ''' Writes the header frame of the report and returns the last used report column. Each
    ''' qualifying definition occupies NrOfPositions adjacent columns from PositionOfField + 25 on;
    ''' for example a field at position 3 with two positions fills columns 28 and 29, and position 1
    ''' maps to column 26 (AA). Row 7 gets the mnemonic, row 8 the position index for
    ''' nomenclature-table fields, and rows 10 and 11 the titles in the report language.
    ''' </summary>
    Private Function CreateNomenFrame(ByVal wsheet As SpreadsheetGear.IWorksheet) As Integer
        ' Row heights of the first 1001 columns' top row are fitted to the nomenclature font
        ' before any text is written.
        MelneRia.WbkViewUtility.AdaptMinutesRows(wsheet.Cells(0, 0, 0, 1000), False, frmEstimate.NomenclaturesFontName, frmEstimate.NomenclaturesFontSize)

        Dim MaxPos As Integer

        Dim values As SpreadsheetGear.Advanced.Cells.IValues
        values = wsheet
        For Each coldef As QDAPI.ColumnDefiner In VarColsNomen.Values
            ' A definition takes part only if it has a positive position, is visible for the
            ' non-progress case and is allowed by the estimate's features; positions above 1000
            ' are skipped too.
            If coldef.PositionOfField > 0 AndAlso coldef.IsVisibleRelatedToProgress(False) AndAlso clNomen.FieldAllowedAccordingToFeatures(estimate, coldef) Then
                If coldef.PositionOfField <= 1000 Then
                    For p As Integer = 0 To coldef.NrOfPositions - 1
                        Dim pos As Integer
                        pos = coldef.PositionOfField + 25 + p
                        If pos > MaxPos Then
                            MaxPos = pos
                        End If

                        'write mnemonics
                        values.SetText(7, pos, coldef.ColumnId)

                        ' Only fields from the nomenclatures table get their sub-position in row
                        ' 8; other fields leave that cell empty.
                        If coldef.FromWhichTable = QDAPI.FromWhichTableEnum.Nomenclatures Then
                            values.SetNumber(8, pos, p)
                        End If

                        values.SetText(HeaderRow1, pos, coldef.ParentNameL(ReportSettings.ReportLanguage))
                        values.SetText(HeaderRow2, pos, coldef.ShownFieldNameLCur(ReportSettings.ReportLanguage, True, False))

                        FormatColumn(wsheet, pos, coldef)
                    Next
                End If
            End If
        Next

        'remove those columns between 25 and MaxPos that are empty
        For col As Integer = MaxPos To 26 Step -1
            If wsheet.Cells(7, col).Text = "" Then
                wsheet.Cells(0, col).EntireColumn.Delete()
                MaxPos -= 1
            End If
        Next

        'And merge the single header cells in a way corresponding to the other reports
        'merge cells to form additional fields
        MelneRia.WbkViewUtility.MergeHeaderFields(wbView, wsheet, HeaderRow1, 26, MaxPos, Nothing, Nothing, True)

        'resize the columns of our minutes
        MelneRia.WbkViewUtility.AdaptMinutesHeader(wsheet, HeaderRow1, HeaderRow2, MaxPos)

        ' The value is the rightmost remaining frame column, later used as the right edge of every
        ' copy to the page-break sheets.
        Return MaxPos
    End Function

    ''' <summary>
    ''' For the nomenclatures report type only, builds a temporary workbook holding the frame and
    ''' distributes its parts to the page-break sheets and the report workbook; other report types
    ''' keep the base template unchanged.
    ''' </summary>
    Protected Overrides Sub CreateDefaultTemplate()
        MyBase.CreateDefaultTemplate()

        Select Case ReportSettings.ReportType
            Case clReportSettings.ReportTypes.Nomenclatures
                Dim wbook As SpreadsheetGear.IWorkbook = Nothing, wsheet As SpreadsheetGear.IWorksheet = Nothing
                Dim MaxPos As Integer = 0

                'Add a default worksheet
                wbook = wbView.ActiveWorkbookSet.Workbooks.Add
                wsheet = wbook.Worksheets(0)

                ' Row and column headings are shown only when the estimate form allows editing.
                wsheet.WindowInfo.DisplayHeadings = frmEstimate.EditEnabled

                wsheet.Outline.SummaryRow = SpreadsheetGear.SummaryRow.Above
                wsheet.WindowInfo.DisplayOutline = False

                'first create the header frame
                MaxPos = CreateNomenFrame(wsheet)

                Me.Zoom(frmEstimate.NomenclaturesZoom)

                'and put the original definitions on the hidden sheet, so it becomes ready to take out of the current nomen-selection.
                'and put then the original on the header-sheet and continuation-header-sheet

                wsheet.Cells(0, 0, 9, MaxPos).Copy(clPageBreak.HiddenSheet.Cells(0, 0, 9, MaxPos), SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                ' Rows 0 to 9 (widths, mnemonics, positions) go to the hidden sheet in the same
                ' columns, values first and formats second, so the hidden sheet mirrors the frame
                ' definitions.
                wsheet.Cells(0, 0, 9, MaxPos).Copy(clPageBreak.HiddenSheet.Cells(0, 0, 9, MaxPos), SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)
                ' The two rows just below the titles are copied with everything into the title
                ' rows of the hidden sheet.
                wsheet.Cells(HeaderRow1 + 2, 0, HeaderRow2 + 2, MaxPos).Copy(clPageBreak.HiddenSheet.Cells(HeaderRow1, 0, HeaderRow2, MaxPos), SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)

                ' Header and continuation sheets receive the two title rows shifted left by 26
                ' columns, so report column 26 lands in their column 0; values, validation lists
                ' and formats are pasted as three separate passes.
                wsheet.Cells(HeaderRow1, 26, HeaderRow2, MaxPos).Copy(clPageBreak.HeaderSheet.Cells(0, 0, 1, MaxPos - 26), SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                wsheet.Cells(HeaderRow1, 26, HeaderRow2, MaxPos).Copy(clPageBreak.HeaderSheet.Cells(0, 0, 1, MaxPos - 26), SpreadsheetGear.PasteType.ValidationLists, SpreadsheetGear.PasteOperation.None, False, False)
                wsheet.Cells(HeaderRow1, 26, HeaderRow2, MaxPos).Copy(clPageBreak.HeaderSheet.Cells(0, 0, 1, MaxPos - 26), SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)
                ' --> Default Hat in headersheet
                WriteEndOfHeader(clPageBreak.HeaderSheet, 2, MaxPos, True)
                ' <-- Default Hat

                wsheet.Cells(HeaderRow1, 26, HeaderRow2, MaxPos).Copy(clPageBreak.NextSheet.Cells(0, 0, 1, MaxPos - 26), SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                wsheet.Cells(HeaderRow1, 26, HeaderRow2, MaxPos).Copy(clPageBreak.NextSheet.Cells(0, 0, 1, MaxPos - 26), SpreadsheetGear.PasteType.ValidationLists, SpreadsheetGear.PasteOperation.None, False, False)
                wsheet.Cells(HeaderRow1, 26, HeaderRow2, MaxPos).Copy(clPageBreak.NextSheet.Cells(0, 0, 1, MaxPos - 26), SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)

                ' --> Default Hat in headersheet
                WriteEndOfHeader(clPageBreak.NextSheet, 2, MaxPos, True)
                ' <-- Default Hat

                wsheet.Cells(HeaderRow1, 26, HeaderRow2, MaxPos).Copy(clPageBreak.BottomSheet.Cells(1, 0, 2, MaxPos - 26), SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)

                ' --> Default Cap in bottomsheet
                WriteEndOfHeader(clPageBreak.BottomSheet, 0, MaxPos, False)

                wsheet.Cells(HeaderRow1, 26, HeaderRow2, MaxPos).Copy(clPageBreak.WBSBottomSheet.Cells(1, 0, 2, MaxPos - 26), SpreadsheetGear.PasteType.Formats, SpreadsheetGear.PasteOperation.None, False, False)

                ' --> Default Cap in bottomsheet
                WriteEndOfHeader(clPageBreak.WBSBottomSheet, 0, MaxPos, False)

                '--- Copy to the report-workbook
                Dim ReportWbook As SpreadsheetGear.IWorkbook
                'add a named range to be able to adapt the widths of the repaginated wsheet tot those of the original worksheet
                ReportWbook = wbView.ActiveWorkbookSet.Workbooks(2)

                'we remove the existing names
                For Each defname As SpreadsheetGear.IName In ReportWbook.Names
                    defname.Delete()
                Next

                'then we add our name(s)
                If ReportWbook.Names("SYS_Lang_UI") Is Nothing Then
                    ReportWbook.Names.Add("SYS_Lang_UI", "=EN")
                End If
                If ReportWbook.Names("SYS_LANG_REPORT") Is Nothing Then
                    ReportWbook.Names.Add("SYS_LANG_REPORT", "=EN")
                End If
                estimate.FillWorkBookWithGlobalVariables(ReportWbook)

                'remove the addition-specific definitions from the sheets
                For i As Integer = MaxPos To 26 Step -1
                    Select Case MelneRia.frmSpecialColumn.GetSpecialColumnType(clPageBreak.HiddenSheet.Cells(7, i).Text, "")
                        Case MelneRia.frmSpecialColumn.SpecialColumnType.FunctionColumn, MelneRia.frmSpecialColumn.SpecialColumnType.LetterColumn
                            'we remove these columns from the template, and unmerge if necessary
                            Me.DeleteColumnAndUnmergeIfNeeded(i)
                    End Select
                Next

                ' We don't need the other sheets
                wbook.Close()
            Case Else
                'do nothing
        End Select
    End Sub

    ''' <summary>
    ''' Removes one report column from the hidden sheet and from all five page-break sheets. The
    ''' hidden sheet uses the report column index, the others the index minus 26; any merge spanning
    ''' several columns in the title row is undone first, with its alignment reset to general.
    ''' </summary>
    Private Sub DeleteColumnAndUnmergeIfNeeded(ByVal col As Object)
        If Me.clPageBreak.HeaderSheet.Cells(0, col - 26).MergeArea.ColumnCount > 1 Then
            LorsaTro.Common.CommonUtility.SafeUnMergeRange(Me.clPageBreak.HeaderSheet.Cells(0, col - 26).MergeArea)
            Me.clPageBreak.HeaderSheet.Cells(0, col - 26).MergeArea.HorizontalAlignment = SpreadsheetGear.HAlign.General
        End If
        If Me.clPageBreak.NextSheet.Cells(0, col - 26).MergeArea.ColumnCount > 1 Then
            LorsaTro.Common.CommonUtility.SafeUnMergeRange(Me.clPageBreak.NextSheet.Cells(0, col - 26).MergeArea)
            Me.clPageBreak.NextSheet.Cells(0, col - 26).MergeArea.HorizontalAlignment = SpreadsheetGear.HAlign.General
        End If
        ' On the option sheet the title merge is checked in row 1 rather than row 0.
        If Me.clPageBreak.OptionSheet.Cells(1, col - 26).MergeArea.ColumnCount > 1 Then
            LorsaTro.Common.CommonUtility.SafeUnMergeRange(Me.clPageBreak.OptionSheet.Cells(1, col - 26).MergeArea)
            Me.clPageBreak.OptionSheet.Cells(1, col - 26).MergeArea.HorizontalAlignment = SpreadsheetGear.HAlign.General
        End If
        ' Deletion comes after the unmerging because deleting a column from a multi-column merge
        ' is not done here on merged ranges.
        Me.clPageBreak.HiddenSheet.Cells(0, col).EntireColumn.Delete()
        Me.clPageBreak.HeaderSheet.Cells(0, col - 26).EntireColumn.Delete()
        Me.clPageBreak.NextSheet.Cells(0, col - 26).EntireColumn.Delete()
        Me.clPageBreak.OptionSheet.Cells(0, col - 26).EntireColumn.Delete()
        Me.clPageBreak.BottomSheet.Cells(0, col - 26).EntireColumn.Delete()
        Me.clPageBreak.WBSBottomSheet.Cells(0, col - 26).EntireColumn.Delete()
    End Sub

    ''' <summary>
    ''' Recomputes MaxCol and the not-allowed column list from the row-7 mnemonics of the expanded
    ''' worksheet. Scanning stops at the first empty mnemonic from column 26 on, so MaxCol is the
    ''' last column of the contiguous run; if column 26 is already empty MaxCol keeps its previous
    ''' value. Must be rerun whenever columns are inserted or removed.
    ''' </summary>
    Protected Overrides Sub FillColumnTables()
        NotAllowedCols = New List(Of Integer)()

        For col As Integer = 26 To 1000
            If (ExpandedWorksheet.Cells(7, col).Text = "") Then
                Exit For
            End If
            ' Admins see every column; for other users a column is blocked when its "N" column
            ' profile is not visible.
            If Not estimate.UserProfile.Admin AndAlso Not estimate.UserProfile.GetColumnProfile("N", ExpandedWorksheet.Cells(7, col).Text, "", "").Visible Then
                NotAllowedCols.Add(col)
            End If
            MaxCol = col
        Next
    End Sub

    ''' <summary>
    ''' Prepares a fill: refreshes the view selectors, sets the first target row and the first
    ''' source row, and for a normal fill has the nomenclature API write the complete listing into
    ''' the nomenclature sheet. The option-sheet fill only resets the counters.
    ''' </summary>
    Protected Overrides Sub FillInBooksInit(ByVal ForOptions As Boolean, ByVal FirstRowInExpanded As Integer)
        HandleNomenClaturesViewItems()

        FillVarsBase.CurrentRowInexpanded = FirstRowInExpanded
        ' Source copying starts at row 2 of the nomenclature sheet.
        FillVars.RowInTbl = 2
        Dim Spacing As Integer = ReportSettings.Spacing

        ' The row just above the first report row is hidden and gets the number 7 in column 15.
        ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded - 1, 0).EntireRow.Hidden = True : DetailedValues.SetNumber(FillVarsBase.CurrentRowInexpanded - 1, 15, 7)

        If ForOptions = False Then
            FillVars.FirstBlock = True

            Try
                ' Calculation stays manual while the listing is written and is restored to
                ' automatic, with a full calculation, in the finally block even if writing fails.
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual

                FillColumnTables()

                '20101116: Alternative quick implementation:
                Dim NomenSettings As New QDAPI.clNomenAPI.NomenSettings

                NomenSettings.NomenclaturesColor = ReportSettings.NomenclaturesColor
                NomenSettings.NomenclaturesShowColorMarkers = ReportSettings.ReportColorMakers
                NomenSettings.NomenclaturesFilter1 = ReportSettings.NomenclaturesFilter1
                NomenSettings.NomenclaturesFontName = ReportSettings.NomenclaturesFontName
                NomenSettings.NomenclaturesFontSize = ReportSettings.NomenclaturesFontSize
                NomenSettings.NomenclaturesGridlines = ReportSettings.ReportGridLines
                NomenSettings.NomenclaturesGroupBy = ReportSettings.NomenclaturesGroupBy
                NomenSettings.NomenclaturesIncludeHat = ReportSettings.NomenclaturesIncludeHat
                NomenSettings.NomenclaturesMode = ReportSettings.NomenclaturesMode
                NomenSettings.NomenclaturesSortBy = ReportSettings.NomenclaturesSortBy
                NomenSettings.NomenclaturesTask = ReportSettings.NomenclaturesTask
                NomenSettings.NomenclaturesTaskColor = ReportSettings.NomenclaturesTaskColor
                NomenSettings.NomenclaturesLanguage = ReportSettings.ReportLanguage
                NomenSettings.NomenclaturesCulture = ReportSettings.ReportCulture
                NomenSettings.ViewType = ReportSettings.NomenclaturesViewType

                Dim NomenclaturesApi As New QDAPI.clNomenAPI
                ' The API fills NomenWsheet; FillInBooksNext later reads its visible rows and
                ' outline levels.
                NomenclaturesApi.WriteNomenclaturesWbook(estimate, NomenSettings, clPageBreak.HiddenSheet, NomenWsheet)

                wbView.BackgroundCalculation = False

                ' Unprotect and Protect bracket the change of the zero display setting on the
                ' protected expanded sheet.
                Unprotect()

                ExpandedWorksheet.WindowInfo.DisplayZeros = False

                Protect()

            Catch ex As Exception
                MdlCommonQDV.MyError(ex, True)
            Finally
                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Automatic
                wbView.ActiveWorkbookSet.Calculate()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the next block of visible nomenclature rows into the expanded worksheet and lets the
    ''' pager insert page rows. Returns the final row count when the source is exhausted and -1
    ''' while rows remain, so the caller repeats the call. RowInTbl carries the resume point between
    ''' calls.
    ''' </summary>
    Protected Overrides Function FillInBooksNext() As Integer
        Dim Spacing As Integer = ReportSettings.Spacing

        With FillVars
            Dim ReturnResult As Integer

            ' The user's selection is saved here and restored in the outer finally block, since
            ' copying and paging move it.
            Dim SelectedRange As SpreadsheetGear.IRange = wbView.RangeSelection

            Try
                State = ClassState.Busy

                wbView.BeginUpdate()

                wbView.ActiveWorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual

                Unprotect()

                Dim TestReport As Boolean = False
                Dim TestMessage As String = ""

                Try
                    Dim FirstRowInexpanded As Integer = FillVarsBase.CurrentRowInexpanded
                    ' The loop variable is the stored field itself, so an early exit leaves it on
                    ' the row that still has to be copied, and a full run leaves it one past the
                    ' last used row.
                    For .RowInTbl = .RowInTbl To NomenWsheet.UsedRange.Row + NomenWsheet.UsedRange.RowCount - 1
                        If Not NomenWsheet.Cells(.RowInTbl, 0).EntireRow.Hidden Then
                            ' A block ends once 201 target rows have been written in this call:
                            ' the check runs before each copy, so rows First to First+200 are
                            ' filled before the exit.
                            If FillVarsBase.CurrentRowInexpanded > FirstRowInexpanded + 200 Then
                                Exit For
                            End If

                            ' Source columns 1 to MaxCol-25 map onto report columns 26 to MaxCol;
                            ' with MaxCol 30, source columns 1 to 5 fill columns 26 to 30. Values
                            ' and validation lists are pasted separately.
                            NomenWsheet.Cells(.RowInTbl, 1, .RowInTbl, MaxCol - 25).Copy(ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, 26, FillVarsBase.CurrentRowInexpanded, MaxCol), SpreadsheetGear.PasteType.Values, SpreadsheetGear.PasteOperation.None, False, False)
                            NomenWsheet.Cells(.RowInTbl, 1, .RowInTbl, MaxCol - 25).Copy(ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, 26, FillVarsBase.CurrentRowInexpanded, MaxCol), SpreadsheetGear.PasteType.ValidationLists, SpreadsheetGear.PasteOperation.None, False, False)

                            '20120912 Change Outline-level 
                            ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, 0).EntireRow.OutlineLevel = NomenWsheet.Cells(.RowInTbl, 0).EntireRow.OutlineLevel

                            '20120919 not authorized columns are blocked
                            For col As Integer = 26 To MaxCol
                                ' Blocked columns lose their copied content and get a gray hatch
                                ' instead.
                                If NotAllowedCols.Contains(col) Then
                                    ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, col).ClearContents()
                                    ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, col).Interior.PatternColor = SpreadsheetGear.Colors.Gray
                                    ExpandedWorksheet.Cells(FillVarsBase.CurrentRowInexpanded, col).Interior.Pattern = SpreadsheetGear.Pattern.Gray16
                                End If
                            Next

                            FillVarsBase.CurrentRowInexpanded += 1
                        End If
                    Next .RowInTbl
                Catch ex As Exception
                    ' Copy errors are only recorded here; the message box is shown after the sheet
                    ' has been protected again.
                    TestReport = True
                    TestMessage = ex.Message & vbCrLf & ex.StackTrace
                Finally
                    Protect()
                End Try

                If TestReport Then
                    Call MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.BoQ_Msg_Anomaly, vbCrLf & vbCrLf, vbCrLf & vbCrLf & TestMessage), vbCritical, My.Resources.Resources.General_Error, CType(0, MsgBoxResult))
                End If

                ' After the last block the pager starts from the last written row; between blocks
                ' it starts three rows up. PagerNext's result minus one minus that start row is
                ' the number of rows the pager added. Example: start row 100, PagerNext returns
                ' 105, so 105 - 1 - 100 = 4 rows and the row pointer moves on by 4.
                If .RowInTbl = (NomenWsheet.UsedRange.Row + NomenWsheet.UsedRange.RowCount) Then
                    ReturnResult = Me.clPageBreak.PagerNext(FillVarsBase.CurrentRowInexpanded - 1, clPageBreak.ETypeOfRows.NormalRows, ReportSettings) - 1 - (FillVarsBase.CurrentRowInexpanded - 1)
                Else
                    ReturnResult = Me.clPageBreak.PagerNext(FillVarsBase.CurrentRowInexpanded - 3, clPageBreak.ETypeOfRows.NormalRows, ReportSettings) - 1 - (FillVarsBase.CurrentRowInexpanded - 3)
                End If

                FillVarsBase.CurrentRowInexpanded += ReturnResult

                Dim XPane As Integer : Dim YPane As Integer : Dim ReferenceYPane As Integer

                Dim DisplayReference As String = ""
                ' The visible area runs from AA1 on workbook 1's first sheet to the MaxCol column
                ' letters and the current last row.
                DisplayReference &= wbView.ActiveWorkbookSet.Workbooks(1).Worksheets(0).Name & "!AA1:" & QDAPI.Common.GetColumnAsLetters(MaxCol) & FillVarsBase.CurrentRowInexpanded

                XPane = wbView.ActiveWorksheetWindowInfo.Panes.Count - 1
                YPane = wbView.ActiveWorksheetWindowInfo.Panes(XPane).ScrollRow

                ' The displayed range is widened only when the report is still short (under 300
                ' rows), on the first block, or when the user has scrolled within 200 rows of the
                ' end of the current display range, to avoid resetting the view on every block.
                If FillVarsBase.CurrentRowInexpanded < 300 OrElse .FirstBlock _
                    OrElse YPane > ExpandedWorksheet.Cells(wbView.DisplayReference.Replace("Report!", "")).RowCount - 200 _
                Then
                    wbView.DisplayReference = DisplayReference
                    If .FirstBlock Then
                        If uCPager IsNot Nothing Then
                            uCPager.Dispose()
                            uCPager = Nothing
                        End If

                        .FirstBlock = False
                    End If
                End If

                Dim HeaderRowsCount As Integer = clPageBreak.HeaderSheet.UsedRange.RowCount
                Dim BottomRowsCount As Integer = clPageBreak.BottomSheet.UsedRange.RowCount

                ' Rows written per source row so far, used to project the final length. Example:
                ' 1010 written rows with 10 header rows and RowInTbl 500 give 2.0, so 2000 source
                ' rows project to 10 + bottom rows + 4000.
                Dim VScrollExpected As Double = (FillVarsBase.CurrentRowInexpanded - HeaderRowsCount) / .RowInTbl

                FillVarsBase.ExpectedRows = HeaderRowsCount + BottomRowsCount + NomenWsheet.UsedRange.RowCount * VScrollExpected

                ' The vertical scroll bar is set only when this report is the one currently
                ' attached to the estimate form.
                If frmEstimate IsNot Nothing AndAlso frmEstimate.clReports Is Me Then
                    '20170930: only once per repaginate
                    frmEstimate.VScrollInit(FillVarsBase.ExpectedRows, HeaderRow1, 20, 1, YPane)
                End If

                If uCPager IsNot Nothing AndAlso Not uCPager.IsDisposed Then
                    ' The pager control gets the current page index and a page total scaled by the
                    ' projected rows over the rows written so far.
                    uCPager.Adapt(clPageBreak.NewPageIndex, clPageBreak.NewPageIndex * FillVarsBase.ExpectedRows / FillVarsBase.CurrentRowInexpanded)
                End If
                AdaptPagingLabelText("Paging " & MultiReport.GetCurrentPageIndex() & " / ?")

                If .RowInTbl = (NomenWsheet.UsedRange.Row + NomenWsheet.UsedRange.RowCount) Then
                    Return FillVarsBase.CurrentRowInexpanded
                Else
                    Return -1
                End If

            Finally
                wbView.Refresh()

                wbView.RangeSelection = SelectedRange

                wbView.EndUpdate()

                State = ClassState.Idle
            End Try
        End With
    End Function

    ''' <summary>
    ''' Reacts to a new selection unless the report is not initialized, a wizard runs or another
    ''' handler is busy; the Busy state also blocks re-entry from selection changes caused inside.
    ''' It adjusts edit behaviour, widens column selections to whole columns, and refreshes ribbon,
    ''' context menus and paging label.
    ''' </summary>
    Friend Overrides Sub RangeSelectionChanged()
        If Not Initialized OrElse WizardBusy OrElse State <> ClassState.Idle Then Exit Sub

        State = ClassState.Busy

        Dim SelectedRange As SpreadsheetGear.IRange = wbView.RangeSelection

        wbView.BeginUpdate()

        Unprotect()

        Try
            Dim ActiveExpandedWB As SpreadsheetGear.IWorksheet

            ActiveExpandedWB = ExpandedWorksheet

            ' Column-width mode ends as soon as the selection is no longer made of entire columns.
            If ColumnWidthMode And (Not wbView.RangeSelection.IsEntireColumns) Then
                ColumnWidthMode = False
                Protect()
            End If

            Dim ViewBehavior As MelneRia.MyWorkbookView.ViewBehavior = wbView.GetBehavior()

            ' Outside header editing the view handles editing itself; in header mode the control's
            ' own editing is used.
            ViewBehavior.NoDoubleClick = False
            ViewBehavior.OwnEdit = True
            ViewBehavior.ShowValueInEditControl = True

            If Header <> clReports.EHeader.NoHeader Then
                ViewBehavior.OwnEdit = False
                ViewBehavior.NoDoubleClick = False
            End If
            wbView.SetBehavior(ViewBehavior)

            Dim rngType As TypeOfRange = Me.RangeType

            Select Case rngType
                Case TypeOfRange.Columns
                    Dim rangeAddress As String = ""

                    ' All areas are joined with the list separator so a multi-area selection can
                    ' be widened to entire columns in one assignment.
                    rangeAddress = SelectedRange.Areas(0).Address
                    For i As Integer = 1 To SelectedRange.AreaCount - 1
                        rangeAddress &= QDAPI.Common.ListSeparator & SelectedRange.Areas(i).Address
                    Next

                    'ActiveCell is selected to avoid scrolling
                    Dim ActCell As SpreadsheetGear.IRange
                    ActCell = wbView.ActiveCell

                    ' Selecting entire columns would scroll to the top; re-activating the saved
                    ' active cell keeps the view in place.
                    wbView.RangeSelection = ActiveExpandedWB.Cells(rangeAddress).EntireColumn

                    ActCell.Activate()

                Case TypeOfRange.Sheet
                    'We save the selected range making it possible to format the columns in the heading easily
                    'In OnRangeSelectionChanged the range is reselected from the range containig the selected cells itself
                    'In the header this range is from a different workbook, but after RangeSelectionChanged we need to reassign the range to select it
                    'Easy way: remember it in a private variable
                    '20120904: change selection on full columns!
                    wbView.RangeSelection = ActiveExpandedWB.Cells(0, 0, 0, MaxCol).EntireColumn
                Case Else
                    'do nothing
            End Select

            AdaptRibbon()
            AdaptContextMenus()
            AdaptPagingLabel()

        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        Finally
            State = ClassState.Idle
            Protect()
            wbView.EndUpdate()
        End Try

        ' In header mode, a click made while the format painter is active pastes the copied
        ' formats onto the new selection and then switches the painter off through the
        ' cell-clicked flag.
        If Header <> clReports.EHeader.NoHeader Then
            If Elegant.Ui.MainForm.FormatPainterCellClicked Then
                Elegant.Ui.MainForm.FormatPainterActive = False
            End If

            '20090518: when rangeselectionchanged -> simulate a click on the button
            'we simulate because we don't want to change the value of the button.
            '20090714: Don't dislike that this is not working, because you need to check first if you are not
            'in format cells mode
            If Elegant.Ui.ApplicationCommands.FormatPainter.Data Then
                If Elegant.Ui.MainForm.FormatPainterCellClicked Then
                    CType(MyGuiConnector, MelneRia.clGuiConnector).PasteSpecial(wbView.RangeSelection, SpreadsheetGear.PasteType.All, SpreadsheetGear.PasteOperation.None, False, False)

                    AdaptRibbon()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pushes the edit mode, hat option and the font and colours of the selection into the estimate
    ''' form's ribbon state.
    ''' </summary>
    Protected Overrides Sub AdaptRibbonMain(ByVal ProfileInfo As List(Of String))
        If frmEstimate IsNot Nothing Then
            frmEstimate.CurrentSettings.EditMode = frmEstimate.EditEnabled

            frmEstimate.CurrentSettings.IncludeHat = ReportSettings.NomenclaturesIncludeHat

            Dim MyContext As QDAPI.Common.Context = GetContext()

            If wbView.RangeSelection IsNot Nothing Then
                Dim rangeSelection As SpreadsheetGear.IRange

                rangeSelection = wbView.RangeSelection

                '20111102 when full columns are selected -> only use the first row of the report
                If FirstRowInExpanded > 0 AndAlso rangeSelection.IsEntireColumns Then
                    ' Example: when columns 26 to 28 are selected whole and the report starts at
                    ' row 14, only cells 14/26 to 14/28 are inspected, so font and colour come
                    ' from the first report row.
                    rangeSelection = rangeSelection.Intersect(ExpandedWorksheet.Cells(FirstRowInExpanded, 0).EntireRow)
                End If

                If rangeSelection IsNot Nothing Then
                    frmEstimate.CurrentSettings.FontName = rangeSelection.Font.Name
                    frmEstimate.CurrentSettings.FontSize = CInt(rangeSelection.Font.Size)
                    frmEstimate.CurrentSettings.BackColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(rangeSelection.Interior.Color)
                    frmEstimate.CurrentSettings.ForeColor = SpreadsheetGear.Drawing.Color.GetDrawingColor(rangeSelection.Font.Color)

                    frmEstimate.AdaptRibbon(rangeSelection, rangeSelection, MyContext, Nothing, QDAPI.Common.Context.Nomenclatures, ProfileInfo, "")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the ribbon context for the selection. Header mode and a missing page breaker give
    ''' the plain nomenclatures context; a selection starting at row 0 gives the description context
    ''' when it is exactly the Description column, the item-titles context when it contains no
    ''' Description column, and the plain context otherwise. Any other start row keeps the plain
    ''' context.
    ''' </summary>
    Private Function GetContext() As QDAPI.Common.Context
        '20150902 clarification
        'used for adapting the ribbon
        'options and menu-items will only be enabled if we are adapting a free-column
        '-> header-column
        '-> column with pos=0 (description)
        '20150902: for Nomenclatures this is always the case
        Dim Context As QDAPI.Common.Context = QDAPI.Common.Context.Nomen

        If Header <> clReports.EHeader.NoHeader Then
            Return Context
        Else
            If clPageBreak Is Nothing Then
                Return Context
            End If

            If wbView.RangeSelection Is Nothing Then
                Return Nothing
            Else
                '20150902 Even if the range is fixed for Nomenclatures, this will make it easier to adapt later
                'for other purposes in case this different.
                If wbView.RangeSelection.Row = 0 Then
                    If RangeIsDescription() Then
                        Context = QDAPI.Common.Context.NomenDescription
                    Else
                        'If the selected range contains a Description-column (to become a header) then
                        'return also NomenDescription
                        'Else return default NomenCapItemTitles-context
                        If Not RangeContainsDescription() Then
                            'for Nomenclatures this is always true
                            '-> this is only in preparation of future changes
                            Context = QDAPI.Common.Context.NomenCapItemTitles
                        End If
                    End If
                End If
            End If
            Return Context
        End If

    End Function 'GetContext

    ''' <summary>
    ''' Classifies the selection for menus and selection handling: any header mode gives
    ''' HeaderSheet. Otherwise Columns is returned when every area starts no lower than three rows
    ''' below the first report row and reaches the end of the used range, starts right of column 0
    ''' and is not whole rows, or when the selection starts at cell 0/0. Remaining selections are
    ''' CellInBoQ for one cell and MultipleCells otherwise.
    ''' </summary>
    Private Function RangeType() As TypeOfRange
        Dim rangeSelection As SpreadsheetGear.IRange

        rangeSelection = wbView.RangeSelection

        If Header <> clReports.EHeader.NoHeader Then
            Return TypeOfRange.HeaderSheet
        End If

        With rangeSelection
            'With this test we check if the rangeselection is fully in the HeaderArea of the expanded wsheet
            Dim AreaIndex As Integer

            For AreaIndex = 0 To .AreaCount - 1
                With .Areas(AreaIndex)
                    ' An area fails the test when it starts too low or ends before the last used
                    ' row; the exit then leaves AreaIndex below AreaCount, which the next check
                    ' relies on.
                    If .Row > FirstRowInExpanded + 3 OrElse .Row + .RowCount < rangeSelection.Worksheet.UsedRange.Row + rangeSelection.Worksheet.UsedRange.RowCount Then
                        'not all cells selected are in the header
                        Exit For
                    End If
                End With
            Next AreaIndex

            If AreaIndex >= rangeSelection.AreaCount And .Column > 0 AndAlso Not .IsEntireRows Then
                Return TypeOfRange.Columns
            End If

            If (.Column = 0) And (.Row = 0) Then
                Return TypeOfRange.Columns
            End If
            'test if range is a single cell
            If .CellCount = 1 Then
                Return TypeOfRange.CellInBoQ
            Else
                Return TypeOfRange.MultipleCells
            End If
        End With
    End Function

    ''' <summary>
    ''' True only for a single-area, single-column selection starting at row 0 whose row-7 mnemonic
    ''' is "Description"; a missing selection gives False.
    ''' </summary>
    Private Function RangeIsDescription() As Boolean
        Dim rangeSelection As SpreadsheetGear.IRange

        rangeSelection = wbView.RangeSelection

        If (rangeSelection Is Nothing) OrElse rangeSelection.AreaCount > 1 OrElse rangeSelection.ColumnCount > 1 OrElse rangeSelection.Row > 0 OrElse ExpandedWorksheet.Cells(7, rangeSelection.Column).Text <> "Description" Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Tests each column of each area against the row-7 mnemonic "Description"; rows are ignored,
    ''' so any selected cell in that column counts.
    ''' </summary>
    Private Function RangeContainsDescription() As Boolean
        Dim rangeSelection As SpreadsheetGear.IRange

        rangeSelection = wbView.RangeSelection

        'We evaluate the situation where a single range contains multiple areas
        For Each rngArea As SpreadsheetGear.IRange In rangeSelection.Areas
            'Areas within areas are not supported: we treat the column-bands.
            For i As Integer = rngArea.Column To rngArea.Column + rngArea.ColumnCount - 1
                If ExpandedWorksheet.Cells(7, i).Text = "Description" Then
                    Return True
                End If
            Next
        Next

        'No Description-column found
        Return False
    End Function

    ''' <summary>
    ''' Opens the column insertion dialog at the mouse position when the active column is not merged
    ''' in the headers and insertion is allowed there; the dialog is skipped when it has no columns
    ''' to offer but is disposed in both cases.
    ''' </summary>
    Public Overrides Sub InsertColumnsWithBreakdown()
        Dim SelectedCols As New Dictionary(Of Integer, Boolean)
        SelectedCols.Add(wbView.RangeSelection.Column, True)

        If Not CheckIfMergedInHeaders(SelectedCols) AndAlso MelneRia.WbkViewColumns.CheckIsColumnsInsertAllowed(wbView.RangeSelection) Then
            Dim frmAddColumns As MelneRia.frmInsertColumns
            frmAddColumns = New MelneRia.frmInsertColumns(Me, MelneRia.frmInsertColumns.InsertType.DefaultColumns, Nothing)
            If frmAddColumns.ListByName.Count > 0 Then
                frmAddColumns.Location = Windows.Forms.Cursor.Position
                frmAddColumns.ShowDialog()
            End If
            frmAddColumns.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Inserts the columns for one field at the active column across the expanded sheet and all
    ''' page-break sheets, then writes the field's mnemonic into row 7 of each new column.
    ''' ColumnsInsert calls it with no items, no multiple columns and no replacement, which inserts
    ''' exactly one column. Nothing happens when the active column is 0.
    ''' </summary>
    Private Sub InsertColumnswithbreakdown1(ByVal BreakdownField As String, ByVal Field As String, ByVal FieldItems As List(Of String), ByVal MultipleColumns As Boolean, ByVal ShownFieldName As String, Optional ByVal ExpandedWBSColumn As Integer = -1, Optional ByVal ReplaceCurrentSelection As Boolean = False)
        If FieldItems Is Nothing Then FieldItems = New List(Of String)

        'Init FieldItems not needed: only used if MultipleColumns
        Dim ColCount As Integer

        'we want to separate by semicolon: multiple columns -> number of columns = number of items
        'we want to separate by comma = List-column = MultipleColumns = False: the number of columns = 1 
        '20120920: add the possibility to create just a single column when we are inserting by comma.
        ColCount = Math.Max(FieldItems.Count, 1)
        Dim ListAsString As String = ""
        If MultipleColumns = False Then
            For Each Item In FieldItems
                ListAsString &= Item & ","
            Next
            ListAsString = ListAsString.TrimEnd(","c)
            ColCount = 1
        End If

        Dim GroupColumnCount As Integer
        Dim MappedfromSelection As New Dictionary(Of Integer, Integer)

        GroupColumnCount = wbView.ActiveCell.Column
        ' In replace mode the selected columns form the band that may be reused; otherwise the
        ' band is empty.
        Dim ColumnsInsertedInBand% = If(ReplaceCurrentSelection = True, wbView.RangeSelection.ColumnCount, 0)

        If GroupColumnCount <> 0 Then
            Dim TotalColCount As Integer = Math.Max(ColCount, ColumnsInsertedInBand)
            Dim FirstAddressableCol As Integer = GroupColumnCount + ColumnsInsertedInBand

            '20120918: we need the expanded worksheet when expandedwbs is insert
            '20120919: If not necessary to avoid disasters: the active range will be modified
            Dim ActiveExpandedWB As SpreadsheetGear.IWorksheet

            '20120918: improved rangeSelection of expanded-wbs when inserting, 
            'rangeSelection in expanded expandedvbs
            'The outer columns will always be inserted
            Dim FirstCol As Integer = -1, LastCol As Integer = -1

            ActiveExpandedWB = wbView.ActiveWorksheet

            Unprotect()

            ' Only the shortfall beyond the reusable band is inserted, right after it. Example:
            ' active column 30, replace mode with 2 selected columns and 3 items gives FirstCol =
            ' LastCol = 32, so one column is inserted; without replace and one column, column 30
            ' itself is inserted and the old content moves right.
            If ColCount > ColumnsInsertedInBand Then
                ' The report is limited to 1000 columns; the sheet is protected again before
                ' leaving.
                If MaxCol + ColCount - ColumnsInsertedInBand > 1000 Then
                    Call MdlCommonQDV.MsgBox(My.Resources.Resources.BoQ_Msg_NumberOfColumnsIsLimited, vbOKOnly + vbExclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult)) : Protect() : Exit Sub
                End If

                FirstCol = FirstAddressableCol
                LastCol = FirstAddressableCol + ColCount - ColumnsInsertedInBand - 1

                commandLauncher.ExcelInsertMergedCells(ActiveExpandedWB.Range(0, FirstCol, 0, LastCol).EntireColumn)
                ' Page-break sheets receive the same insertion shifted left by 26 columns so they
                ' stay aligned with the report.
                commandLauncher.ExcelInsertMergedCells(Me.clPageBreak.HeaderSheet.Range(0, FirstCol - 26, 0, LastCol - 26).EntireColumn)
                commandLauncher.ExcelInsertMergedCells(Me.clPageBreak.NextSheet.Range(0, FirstCol - 26, 0, LastCol - 26).EntireColumn)
                commandLauncher.ExcelInsertMergedCells(Me.clPageBreak.OptionSheet.Range(0, FirstCol - 26, 0, LastCol - 26).EntireColumn)
                commandLauncher.ExcelInsertMergedCells(Me.clPageBreak.BottomSheet.Range(0, FirstCol - 26, 0, LastCol - 26).EntireColumn)
                commandLauncher.ExcelInsertMergedCells(Me.clPageBreak.WBSBottomSheet.Range(0, FirstCol - 26, 0, LastCol - 26).EntireColumn)

                ActiveExpandedWB.Range(0, FirstCol, 0, LastCol).EntireColumn.Locked = True
                ActiveExpandedWB.Range(0, FirstCol, 0, LastCol).EntireColumn.Hidden = False
            End If

            ' In replace mode, selected columns whose rows 8 and 9 already match the field and one
            ' of its items keep that item and get the field id in row 7; each item index is used
            ' at most once.
            If ReplaceCurrentSelection Then
                For ColNr As Integer = GroupColumnCount To FirstAddressableCol - 1
                    'For the case of insert with replace and multiple columns we loop trough the selection which should contain all
                    'breakdown-fields not yet present in the boq to look if the breakdownfield and the item are present in the mnemonics rows and where it is
                    Dim FieldMnemonic As String = ActiveExpandedWB.Cells(8, ColNr).Text
                    Dim ItemMnemonic As String = ActiveExpandedWB.Cells(9, ColNr).Text

                    For i As Integer = 0 To FieldItems.Count - 1
                        If FieldMnemonic = Field And ItemMnemonic = FieldItems(i) And Not MappedfromSelection.ContainsValue(i) And MultipleColumns Then
                            MappedfromSelection.Add(ColNr, i)
                            ActiveExpandedWB.Cells(7, ColNr).Value = BreakdownField
                            Exit For
                        End If
                    Next
                Next
            End If

            '20130426 force to select a column, just as we do before inserting 
            'this way the drop-down button is refilled, and all msg's updated
            Dim ColDef As QDAPI.ColumnDefiner
            ' BreakdownField must be a key of the definition map; an unknown key makes the indexer
            ' throw.
            ColDef = VarColsNomen(BreakdownField)

            'Still, we are unable to convert this to a list-box functionality
            'It is basically doable, but we don't really see the need, and for the moment it would mean a lot of work
            'Therefore, let's keep it for now that simple
            FillColumnTables()

            ' Every band column not yet mapped receives the first item index still free and is set
            ' up as the field's column. Example: with no items and one column, index 0 is free, so
            ' the column gets the field id and is formatted.
            For ColNr As Integer = GroupColumnCount To GroupColumnCount + TotalColCount - 1
                If Not MappedfromSelection.ContainsKey(ColNr) Then
                    For i As Integer = 0 To FieldItems.Count
                        '2013/11/27 fixed bug that caused crash when replace-insert was used when multiple columns 
                        If Not MappedfromSelection.ContainsValue(i) Then
                            ActiveExpandedWB.Cells(7, ColNr).Value = ColDef.ColumnId
                            FormatColumn(ActiveExpandedWB, ColNr, ColDef)

                            MappedfromSelection.Add(ColNr, i)
                            Exit For
                        Else
                            If i >= FieldItems.Count - 1 Then Exit For
                        End If
                    Next i
                End If
            Next

            '----Delete all columns from the band that are not mapped 
            For i As Integer = GroupColumnCount + TotalColCount - 1 To GroupColumnCount Step -1
                If Not MappedfromSelection.ContainsKey(i) Then
                    ActiveExpandedWB.Range(0, i).EntireColumn.Delete()
                End If
            Next

            Protect()
        End If
    End Sub

    ''' <summary>
    ''' Opens the format-cells dialog for the valid part of the selection, with tabs disabled
    ''' according to the context. The static category persists between calls, so the dialog reopens
    ''' on the tab last used unless the caller names one.
    ''' </summary>
    Friend Overrides Sub FormatCells(ByVal category As MelneRia.FormatCells.CategoryFlags)
        Static mFirstCategory As MelneRia.FormatCells.CategoryFlags = MelneRia.FormatCells.CategoryFlags.Alignment

        If category <> MelneRia.FormatCells.CategoryFlags.NoCategory Then mFirstCategory = category

        Dim RngSelection As SpreadsheetGear.IRange = GetValidRange(ValidRangeType.AllExceptFreeArea, Nothing)
        If RngSelection IsNot Nothing Then
            Dim myContext As QDAPI.Common.Context = GetContext()

            Dim DisabledTabCateg As MelneRia.FormatCells.CategoryFlags
            Dim DisabledAligncategory As MelneRia.ucFormatCellsAlignment.FormatDefinedFlags = MelneRia.ucFormatCellsAlignment.FormatDefinedFlags.General

            Select Case myContext
                Case QDAPI.Common.Context.NomenHeader
                    ' In the header context the whole set of categories is passed as disabled.
                    DisabledTabCateg = MelneRia.FormatCells.CategoryFlags.All
                Case QDAPI.Common.Context.NomenCapMinTotalTitles, QDAPI.Common.Context.NomenCapGranTotalTitles, QDAPI.Common.Context.NomenCapItemTitles, QDAPI.Common.Context.NomenCapSubTotalTitles
                    DisabledTabCateg = MelneRia.FormatCells.CategoryFlags.DerivedSubTotals
                Case QDAPI.Common.Context.NomenDescription
                    ' For the description context, the first tab is forced to Number unless Layout
                    ' was explicitly requested.
                    DisabledTabCateg = MelneRia.FormatCells.CategoryFlags.Layout Or MelneRia.FormatCells.CategoryFlags.Number

                    'To force the netto prices and prices col to have the default lorsatro layout when requested first.
                    If mFirstCategory <> MelneRia.FormatCells.CategoryFlags.Layout Then
                        mFirstCategory = MelneRia.FormatCells.CategoryFlags.Number
                    End If
                Case QDAPI.Common.Context.HatItemTitle
                    DisabledTabCateg = MelneRia.FormatCells.CategoryFlags.DerivedSubTotals
                    '20150304: when the report is totally selected, the headers will also
                    'be taken. In that case: fallback
                Case Else
                    ' Only in header mode does an unmatched context still open the dialog;
                    ' otherwise the call ends without showing it.
                    If Header <> clReports.EHeader.NoHeader Then
                        'When formatting columns in a header, we give access to every formatcells-item
                        DisabledTabCateg = MelneRia.FormatCells.CategoryFlags.All
                        DisabledAligncategory = MelneRia.ucFormatCellsAlignment.FormatDefinedFlags.None
                    Else
                        'fallback
                        Exit Sub
                    End If
            End Select

            Dim fC As New MelneRia.FormatCells.FormatCellsDialog(RngSelection, DisabledTabCateg, mFirstCategory)
            fC.DisabledAlignmentCategory = DisabledAligncategory
            If fC.ShowDialog = Windows.Forms.DialogResult.OK Then
                mFirstCategory = fC.SelectedCategory
                Try
                    Unprotect()

                    ' Totals are reformatted and the report repaginated only when the special
                    ' formatting reports that it changed something.
                    If commandLauncher.ExcelFormatCellsSpecial(RngSelection, fC.OutputFields) Then
                        FormatAllTotalRows()
                        Repaginate(False, 0)
                    End If

                    AdaptRibbon()

                Catch ex As Exception
                    MdlCommonQDV.MyError(ex, True)
                Finally
                    Protect()
                End Try
            End If
            fC.Dispose()
            fC = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Column deletion is refused as soon as any selected column's row-7 mnemonic is "Description".
    ''' </summary>
    Friend Overrides Function DeleteColumnsAllowed() As Boolean
        For Each Range As SpreadsheetGear.IRange In wbView.RangeSelection
            For ColNr As Integer = Range.Column To Range.Column + Range.ColumnCount - 1
                If wbView.ActiveWorksheet.Cells(7, ColNr).Value = "Description" Then
                    Return False
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Attaches the context menu matching the selection type. For column selections the header menu
    ''' is used with most insertion, hide and import entries disabled, and move, remove, width and
    ''' title entries enabled only when editing is allowed.
    ''' </summary>
    Private Sub AdaptContextMenus()
        If frmEstimate IsNot Nothing Then
            Dim ContextStrip As System.Windows.Forms.ContextMenuStrip
            Select Case RangeType()
                Case TypeOfRange.CellInAFormulaCellTitleSheet, TypeOfRange.CellPosTitleSheet
                    ContextStrip = Nothing
                Case TypeOfRange.CellInSpacingRow
                    MyContextMenuMain.AttachContextMenu()
                Case TypeOfRange.CellInBoQ, TypeOfRange.MultipleCells
                    'row is selected
                    MyContextMenuMain.AttachContextMenu()
                Case TypeOfRange.Columns
                    'text for first column in favorite buttons is adapted

                    wbView.ContextMenuStrip = frmEstimate.ContextMenuBoqHeaders

                    frmEstimate.InsertColumnFromExpandedWBSToolStripMenuItem.Visible = False
                    frmEstimate.InsertSpecialColumnToolStripMenuItem.Enabled = False
                    frmEstimate.PropertiesToolStripMenuItem.Enabled = False

                    frmEstimate.InsertColumnsToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.InsertFreeColumnsToolStripMenuItem.Enabled = False
                    frmEstimate.InsertColumnFromExpandedWBSToolStripMenuItem.Enabled = False
                    frmEstimate.RemoveColumnsToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.ColumnWidthToolStripMenuItem1.Enabled = frmEstimate.EditEnabled
                    frmEstimate.FormatCellsToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.FormatCells.Enabled
                    frmEstimate.MoveColumnsLeftToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.MoveColumnsRightToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.HideColumnsToolStripMenuItem.Enabled = False
                    frmEstimate.UnhideColumnsToolStripMenuItem.Enabled = False
                    frmEstimate.ToolStripSeparator63.Visible = False
                    frmEstimate.ImportAllColumnValuesFromColumnToolStripMenuItem.Visible = False
                    frmEstimate.ImportAllColumnValuesFromColumnToolStripMenuItem.Enabled = False

                    frmEstimate.NativeColumnTitlesToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                    frmEstimate.NativeColumnTitlesmultilanguageToolStripMenuItem.Enabled = frmEstimate.EditEnabled
                Case TypeOfRange.Sheet
                    'columns or rows are selected
                    wbView.ContextMenuStrip = Nothing
            End Select
        End If
    End Sub


#Region "View"
    ''' <summary>
    ''' File name of the profile that stores the last used nomenclatures report settings.
    ''' </summary>
    Protected Overrides ReadOnly Property LastUsedReportProfile() As String
        Get
            Return "LastUsedReportProfileNomen.pfl"
        End Get
    End Property

#End Region

#Region "IEditColumns"

    ''' <summary>
    ''' Saves the report profile before refilling, so the refill reads columns that follow the
    ''' just-changed user columns.
    ''' </summary>
    Private Sub FillUserColsInNomen()
        'A refill of the reports does not seem to refresh columns
        'adhering to user-defined columns only if the report profile is saved.
        'Therefore we first perform a savereportprofile, to be sure,
        'just to alleviate the refill-code.
        SaveProfile("")
        ReFill("", True, False)
    End Sub

    Public Sub ColumnsDefaultFormat() Implements MelneRia.IEditColumns.ColumnsDefaultFormat

    End Sub

    Public Sub ColumnsDefaultTitles() Implements MelneRia.IEditColumns.ColumnsDefaultTitles

    End Sub

    ''' <summary>
    ''' Inserts the named columns from last to first, each at the active column, so they end up in
    ''' the given order. Example: for "A","B", B goes to column 30 first and A then pushes it to 31.
    ''' Titles are refreshed for the selection after each insert, and the report is refilled once at
    ''' the end.
    ''' </summary>
    Public Sub ColumnsInsert(ByVal Columns() As String) Implements MelneRia.IEditColumns.ColumnsInsert
        '20130411 moved begin update to the beginning
        wbView.BeginUpdate()

        ' The undo stack is reset before the structural change.
        clUndo.InitUndoStack()

        Try
            For i As Integer = Columns.Count - 1 To 0 Step -1
                Dim name As String = Columns(i)
                Me.InsertColumnswithbreakdown1(name, "", Nothing, False, "", -1, False)
                FillColumnTables()
                NativeColumnTitles(False, False, True, 0, Nothing)
            Next

            FillUserColsInNomen()
        Catch ex As Exception
            ' A partial merge error is recognised by its message text and reported with a
            ' dedicated warning instead of the generic error handler.
            If ex.Message.Contains("Operation is not valid for a partial merged cell") Then
                MdlCommonQDV.MsgBox(My.Resources.Resources.InsertNotPossibleOnColumnWithPartialMergedCell_Report, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            Else
                MdlCommonQDV.MyError(ex, True)
            End If
        Finally
            wbView.EndUpdate()
        End Try
    End Sub

    Public Sub ColumnsLeft() Implements MelneRia.IEditColumns.ColumnsLeft

    End Sub

    Public Sub ColumnsPaste() Implements MelneRia.IEditColumns.ColumnsPaste

    End Sub

    Public Sub ColumnsRemove(ByVal cut As Boolean) Implements MelneRia.IEditColumns.ColumnsRemove

    End Sub

    Public Sub ColumnsRight() Implements MelneRia.IEditColumns.ColumnsRight

    End Sub

    Public Sub ColumnWidth() Implements MelneRia.IEditColumns.ColumnWidth

    End Sub

    ''' <summary>
    ''' ColumnsSaveLayout saves the column-widths to SheetLayout_<lang>.pfl
    ''' And should save the order of the columns to SheetColumnOrder_<lang>.pfl
    ''' and hidden status of the columns to SheetHiddenColumns_<lang>.pfl
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ColumnsSaveLayout() Implements MelneRia.IEditColumns.ColumnsSaveLayout

    End Sub

    Friend Sub ColumnsLoadLayout() Implements MelneRia.IEditColumns.ColumnsLoadLayout

    End Sub

    ''' <summary>
    ''' Returns every column of the nomenclatures definition map as a sorted list; on failure the
    ''' error is reported and Nothing is returned.
    ''' </summary>
    Public Function GetAllColumns() As SortedList(Of String, String) Implements MelneRia.IEditColumns.GetAllColumns
        Dim SortedCols As SortedList(Of String, String) = Nothing

        Try
            SortedCols = MelneRia.WbkViewColumns.GetAllColumns(VarColsNomen, False, False)
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try

        Return SortedCols
    End Function

    Public Function GetAllSetOfFields() As SortedList(Of String, String) Implements MelneRia.IEditColumns.GetAllSetOfFields
        Dim SortedCols As SortedList(Of String, String) = Nothing

        Try
            SortedCols = MelneRia.WbkViewColumns.GetAllSetOfFields(VarColsNomen)
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try

        Return SortedCols
    End Function

    Public Function GetColumnDefinitionMap() As Dictionary(Of String, QDAPI.ColumnDefiner) Implements MelneRia.IEditColumns.GetColumnDefinitionMap
        Return VarColsNomen
    End Function

    ''' <summary>
    ''' Starts from the full column list and removes each entry whose value equals a row-7 mnemonic
    ''' between column 26 and MaxCol, leaving the columns not shown in the report.
    ''' </summary>
    Public Function GetInvisibleColumns() As SortedList(Of String, String) Implements MelneRia.IEditColumns.GetInvisibleColumns
        Dim SortedCols As SortedList(Of String, String) = Nothing

        Try
            SortedCols = MelneRia.WbkViewColumns.GetAllColumns(VarColsNomen, False, False)
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try

        For ColNr As Integer = 26 To MaxCol
            Dim ColMnem As String = ExpandedWorksheet.Cells(7, ColNr).Text
            If ColMnem <> "" Then
                Dim Index As Integer = SortedCols.IndexOfValue(ColMnem)
                If Index >= 0 Then SortedCols.RemoveAt(Index)
            End If
        Next

        Return SortedCols
    End Function

    ''' <summary>
    ''' Builds its list the same way, starting from the full column list and removing the columns
    ''' present in the report.
    ''' </summary>
    Public Function GetInvisibleSetOfFields() As SortedList(Of String, String) Implements MelneRia.IEditColumns.GetInvisibleSetOfFields
        Dim SortedCols As SortedList(Of String, String) = Nothing

        Try
            SortedCols = MelneRia.WbkViewColumns.GetAllColumns(VarColsNomen, False, False)
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try

        For ColNr As Integer = 26 To MaxCol
            Dim ColMnem As String = ExpandedWorksheet.Cells(7, ColNr).Text
            If ColMnem <> "" Then
                Dim Index As Integer = SortedCols.IndexOfValue(ColMnem)
                If Index >= 0 Then SortedCols.RemoveAt(Index)
            End If
        Next

        Return SortedCols
    End Function
#End Region

    ''' <summary>
    ''' Each view-option handler maps the selected text through the estimate's lookup list, stores
    ''' the result in the report settings, saves the profile and refills so the listing is rebuilt
    ''' with the new option.
    ''' </summary>
    Friend Sub Filter1Changed(ByVal selection As String)
        ReportSettings.NomenclaturesFilter1 = ((CType(frmEstimate.MatchingEstimate.Filter1SortedList(selection), QDAPI.clNomenAPI.Filter1IDs)))

        SaveProfile("")
        ReFill("", True, False)
    End Sub

    Friend Sub ModeChanged(ByVal selection As String)
        ReportSettings.NomenclaturesMode = CType(frmEstimate.MatchingEstimate.ModeList(selection), QDAPI.clNomenAPI.ModeIds)

        SaveProfile("")
        ReFill("", True, False)
    End Sub

    Friend Sub GroupByChanged(ByVal selection As String)
        ReportSettings.NomenclaturesGroupBy = frmEstimate.MatchingEstimate.GroupbySortedList(selection)

        SaveProfile("")
        ReFill("", True, False)
    End Sub

    Friend Sub SortByChanged(ByVal selection As String)
        ReportSettings.NomenclaturesSortBy = frmEstimate.MatchingEstimate.SortBySortedListReport(selection)

        SaveProfile("")
        ReFill("", True, False)
    End Sub

    Friend Sub ViewColorChanged(ByVal selection As String)
        ReportSettings.NomenclaturesColor = CType(frmEstimate.MatchingEstimate.ColorSortedList(selection), QDAPI.ColorIdx)

        SaveProfile("")
        ReFill("", True, False)
    End Sub

    ''' <summary>
    ''' Both the task id and its shown text are stored, the text being what
    ''' HandleNomenClaturesViewItems later passes to the main form.
    ''' </summary>
    Friend Sub TaskChanged(ByVal SelectedTask As String, ByVal SelectedText As String)
        ReportSettings.NomenclaturesTask = SelectedTask
        ReportSettings.NomenclaturesText = SelectedText

        SaveProfile("")
        ReFill("", True, False)
    End Sub

    ''' <summary>
    ''' Deletes the row that would otherwise hold the grand totals, so this report shows none.
    ''' </summary>
    Protected Overrides Sub FillGrandTotals(ByRef CurrentRow As Integer)
        ' this is to take out the grand totals row in Nomenclatures report
        ' 27.02.2019 the procedure was moved entirely here to Nomenclatures report, calling it via a hack from base report
        ExpandedWorksheet.Cells(CurrentRow, 0).EntireRow.Delete()
    End Sub

    ''' <summary>
    ''' Syncs the estimate form's selectors with the report settings. A saved group-by id that no
    ''' longer exists in the definition map falls back to "Manufacturer" and a missing sort-by id is
    ''' cleared before the selectors are filled; nothing happens without an estimate form.
    ''' </summary>
    Friend Sub HandleNomenClaturesViewItems()
        'saved profile still refers to an id; check if the corresponding field still exists.
        If frmEstimate IsNot Nothing Then
            If ReportSettings.NomenclaturesGroupBy <> "" AndAlso Not VarColsNomen.ContainsKey(ReportSettings.NomenclaturesGroupBy) Then
                ReportSettings.NomenclaturesGroupBy = "Manufacturer"
            End If
            frmEstimate.FillNomenGroupBy(ReportSettings.NomenclaturesGroupBy)
            If ReportSettings.NomenclaturesSortBy <> "" AndAlso Not VarColsNomen.ContainsKey(ReportSettings.NomenclaturesSortBy) Then
                ReportSettings.NomenclaturesSortBy = ""
            End If
            frmEstimate.FillNomenSortByForReport(ReportSettings.NomenclaturesSortBy)
            frmEstimate.FillNomenColor(CInt(ReportSettings.NomenclaturesColor))
            frmEstimate.FillNomenFilter(CInt(ReportSettings.NomenclaturesFilter1))
            frmEstimate.FillNomenMode(CInt(ReportSettings.NomenclaturesMode))

            If MdlCommonQDV.Mainform IsNot Nothing Then
                MdlCommonQDV.Mainform.FillNomenTask(ReportSettings.NomenclaturesText)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the hat option, saves the profile and refills so the listing is rebuilt with or
    ''' without the hat.
    ''' </summary>
    Friend Sub HatInNomenclatures(ByVal IncludeHat As Boolean)
        ReportSettings.NomenclaturesIncludeHat = IncludeHat
        SaveProfile("")
        ReFill("", True, False)
    End Sub

    ''' <summary>
    ''' Rewrites the header titles of the report columns in the report language or in all languages,
    ''' for all columns from 26 to MaxCol or only those in the current selection. Titles are
    ''' unmerged first and merged again after recalculation; letter and function columns and
    ''' nomenclature-table fields keep their titles. With RepaintReport the profile is saved and the
    ''' report refilled.
    ''' </summary>
    Friend Overrides Sub NativeColumnTitles(ByVal Multilang As Boolean, ByVal RepaintReport As Boolean, ByVal SelectionOnly As Boolean, Optional ByVal MaxCol1 As Integer = Nothing, Optional ByVal ExpWorksheet As SpreadsheetGear.IWorksheet = Nothing)
        'For the report-column-profile, the order of the columns is not saved
        '
        'Fix the columns in the order they were selected

        UnMergeHeaderTitles(0)
        For Col As Integer = 26 To MaxCol
            Dim FieldName As String = ""
            Dim ShownFieldName As String = ""
            ' Example: a selection over columns 28 to 30 with SelectionOnly processes 28, 29 and
            ' 30 only.
            If SelectionOnly = False OrElse (Col >= ExpandedWorksheet.WindowInfo.RangeSelection.Column AndAlso Col < ExpandedWorksheet.WindowInfo.RangeSelection.Column + ExpandedWorksheet.WindowInfo.RangeSelection.ColumnCount) Then
                Dim ColMnem As String = ExpandedWorksheet.Cells(7, Col).Text

                If ColMnem <> "" Then

                    Dim ShownColMnem As String = ""
                    Select Case MelneRia.frmSpecialColumn.GetSpecialColumnType(ColMnem, ShownColMnem)
                        Case MelneRia.frmSpecialColumn.SpecialColumnType.LetterColumn
                            FieldName = ""

                        Case MelneRia.frmSpecialColumn.SpecialColumnType.FunctionColumn
                            FieldName = ""
                        Case Else
                            If VarColsNomen.ContainsKey(ColMnem) Then
                                Dim coldef = VarColsNomen(ColMnem)
                                ' Fields from the nomenclatures table are skipped entirely,
                                ' leaving their titles as written by the frame.
                                If coldef.FromWhichTable = QDAPI.FromWhichTableEnum.Nomenclatures Then
                                    Continue For
                                End If

                                If Multilang Then
                                    FieldName = coldef.ParentNameMultiLang
                                    ShownFieldName = coldef.ShownFieldNameMultilang(True)
                                Else
                                    FieldName = coldef.ParentNameL(ReportSettings.ReportLanguage)
                                    ShownFieldName = coldef.ShownFieldNameLCur(ReportSettings.ReportLanguage, True, False)
                                End If
                            End If
                    End Select

                    'Don't overwrite the mnemonics!
                    If (FieldName <> "") OrElse (ShownFieldName <> "") Then
                        WriteHeaderTitles(Col, FieldName, ShownFieldName, 0)
                    End If
                End If
            End If
        Next
        wbView.ActiveWorkbookSet.Calculate()
        MergeHeaderTitles(0)
        If RepaintReport Then
            SaveProfile("")
            ReFill("", True, False)
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the row-7 mnemonic of every non-empty report column into the header sheets, leaving
    ''' empty columns untouched.
    ''' </summary>
    Friend Overrides Sub AdaptMnemonicsInHeaders()
        For Col As Integer = 26 To MaxCol
            'Don't overwrite the mnemonics!
            Dim Mnemonic As String = ExpandedWorksheet.Cells(7, Col).Text
            If Mnemonic <> "" Then
                WriteMnemonic(Col, Mnemonic, 0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Exports through the base report but always without formulas, whatever the caller asks for.
    ''' </summary>
    Friend Overrides Function GetExportWorkbook(ByVal Full As Boolean, ByVal WithFormulas As Boolean, ByRef UseXLS As Boolean) As SpreadsheetGear.IWorkbook
        Return MyBase.GetExportWorkbook(Full, False, UseXLS)
    End Function

End Class
End Namespace
