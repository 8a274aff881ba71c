' Splits the first sheet of the workbook at index 1 into printed pages. It adds up row heights in
' millimetres, scaled by a zoom-derived factor, and when a page fills or a manual-break marker is
' met it records the page range and inserts break or header rows copied from template sheets in
' the workbook at index 2. Text markers drive the state: column 11 flags header and break rows,
' column 10 flags free, total and option areas, column 13 holds manual breaks, column 14 receives
' page numbers and column 12 flags closed frames. PagerInit must run first, then PagerNext is
' called block by block, and PagerInitRepaginate can rewind to a page so only later pages are
' rebuilt. The Remove and Replace methods strip or rebuild the inserted rows afterwards.
Imports System.Drawing.Imaging
Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes

Namespace Quick_Devis.NET
''' <summary>
''' Holds pagination state across calls, so one instance must serve a whole pass: PagerInit, then
''' the PagerNext calls, then any Remove or Replace call that reads Rows.
''' </summary>
Friend Class clPageBreak

    ''' <summary>
    ''' Set of workbooks: index 1 holds the sheet being paginated and index 2 holds the template
    ''' sheets reached through the properties below.
    ''' </summary>
    Private ActiveWorkbookSet As IWorkbookSet
    ''' <summary>
    ''' Sheet that every pager method reads markers from and inserts rows into; printable content on
    ''' it begins at column 26.
    ''' </summary>
    Dim mBOQUser As IWorksheet
    ''' <summary>
    ''' Row boundaries of each report area, discovered while paging; a value of 0 means the boundary
    ''' has not been reached yet.
    ''' </summary>
    Public Rows As clRows = New clRows()
    ''' <summary>
    ''' Zoom percentage fitted to the paper width, never above 100; it is set by PagerInit.
    ''' </summary>
    Public ZoomFactor As Integer
    ''' <summary>
    ''' Lets the too-tall-row message appear once per PagerInit instead of once per offending row.
    ''' </summary>
    Dim MessageAlreadyShown As Boolean = False

    ''' <summary>
    ''' reference row to be used for copying borders of vertical lines at extremities when inserting headers (once it has been used, it is stored here for use in further headers)
    ''' </summary>
    ''' <remarks></remarks>
    Private HeaderRefRow As Integer = 0

    ''' <summary>
    ''' starting row of the actual frame that is being considered in the sheet
    ''' </summary>
    ''' <remarks></remarks>
    Private StartingRowOfFrame As Integer = 0

    ''' <summary>
    ''' Sheet address of each page, filled from index 1 up; index 0 stays empty and the first empty
    ''' entry after it marks the end of the list.
    ''' </summary>
    Friend PageAreas(10000) As String

    ''' <summary>
    ''' Range of each page; index 0 holds Nothing so that list positions match the page numbers used
    ''' in PageAreas.
    ''' </summary>
    Friend Printables As List(Of IPrintable)
    ''' <summary>
    ''' Height of each page in scaled millimetres, aligned with Printables through the same dummy
    ''' entry at index 0.
    ''' </summary>
    Friend Heights As List(Of Double)

    ''' <summary>
    ''' First row of the page being filled; AddOnePage uses it as the page top, and inserting a
    ''' header or break moves it below the inserted break row.
    ''' </summary>
    Friend LastStartPageRow As Integer = 1
    ''' <summary>
    ''' Number of pages recorded so far; AddOnePage increments it before storing, so the first page
    ''' gets number 1.
    ''' </summary>
    Friend NewPageIndex As Integer = 0

    ''' <summary>
    ''' State carried from one PagerNext call to the next, so a report can be paginated in several
    ''' row blocks without losing the running height or the area flags.
    ''' </summary>
    Friend Structure PagerVariables
        Dim MaxCol As Integer 'columns considered in tab
        Dim MaxColPrint As Integer
        ''' <summary>
        ''' Paper height less top and bottom margins, in unscaled millimetres; the running height is
        ''' compared to it.
        ''' </summary>
        Dim AvailableHeight As Double 'height available for printing
        ''' <summary>
        ''' Scale applied to every row height: the zoom ratio plus 1 percent, capped at 1.01.
        ''' </summary>
        Dim Factor As Double
        ''' <summary>
        ''' Row where the next PagerNext call resumes.
        ''' </summary>
        Dim CurrentRow As Integer
        Dim HeightOfMargins As Double
        ''' <summary>
        ''' Running height of the current page in scaled millimetres, reset to 0 after every page
        ''' break.
        ''' </summary>
        Dim height As Double
        ''' <summary>
        ''' True once the optional area has started, so later breaks insert option headers rather
        ''' than normal ones.
        ''' </summary>
        Dim WereInOptions As Boolean
        ''' <summary>
        ''' True while the rows being measured belong to a header or bottom block; such blocks get a
        ''' simple break instead of a new header.
        ''' </summary>
        Dim InAHeader As Boolean
        ''' <summary>
        ''' True inside a free area, where only simple breaks are inserted.
        ''' </summary>
        Dim InFreeArea As Boolean
    End Structure

    Friend PagerVars As PagerVariables

    ''' <summary>
    ''' The template sheets are found by fixed position in the workbook at index 2, so the sheet
    ''' order there must not change; positions 0 to 8 are used.
    ''' </summary>
    Friend ReadOnly Property HeaderSheet() As IWorksheet
        Get
            Return ActiveWorkbookSet.Workbooks(2).Worksheets(0)
        End Get
    End Property

    Friend ReadOnly Property NextSheet() As IWorksheet
        Get
            Return ActiveWorkbookSet.Workbooks(2).Worksheets(1)
        End Get
    End Property

    Friend ReadOnly Property BottomSheet() As IWorksheet
        Get
            Return ActiveWorkbookSet.Workbooks(2).Worksheets(2)
        End Get
    End Property

    Friend ReadOnly Property OptionSheet() As IWorksheet
        Get
            Return ActiveWorkbookSet.Workbooks(2).Worksheets(3)
        End Get
    End Property

    Friend ReadOnly Property SettingsSheet() As IWorksheet
        Get
            Return ActiveWorkbookSet.Workbooks(2).Worksheets(4)
        End Get
    End Property

    Friend ReadOnly Property PageBreakSheet() As IWorksheet
        Get
            Return ActiveWorkbookSet.Workbooks(2).Worksheets(5)
        End Get
    End Property

    Friend ReadOnly Property HiddenSheet() As IWorksheet
        Get
            Return ActiveWorkbookSet.Workbooks(2).Worksheets(6)
        End Get
    End Property

    Friend ReadOnly Property WBSBottomSheet() As IWorksheet
        Get
            Return ActiveWorkbookSet.Workbooks(2).Worksheets(7)
        End Get
    End Property

    Friend ReadOnly Property TreeStructureSheet() As IWorksheet
        Get
            Return ActiveWorkbookSet.Workbooks(2).Worksheets(8)
        End Get
    End Property

    Public Enum HeaderType
        MainHeader
        HeaderNormal
        HeaderOption
        BottomPages
        SimplePageBreak
        None
        WBSBottom
        HeaderOptionWithoutPageBreak
    End Enum

    ''' <summary>
    ''' Second workbook must end up with nine sheets because TreeStructureSheet reads position 8;
    ''' with 7 sheets both checks fire (7 to 8 to 9), with 8 only the second does.
    ''' </summary>
    Public Sub New(ByVal ActiveWorkbookSet As IWorkbookSet)
        Me.ActiveWorkbookSet = ActiveWorkbookSet
        mBOQUser = ActiveWorkbookSet.Workbooks(1).Worksheets(0)
        If ActiveWorkbookSet.Workbooks(2).Worksheets.Count = 7 Then
            'Current UI version is unable to save hidden sheets --> workaround to add the missing chart sheet
            ActiveWorkbookSet.Workbooks(2).Worksheets.Add()
        End If
        If ActiveWorkbookSet.Workbooks(2).Worksheets.Count = 8 Then
            'Current UI version is unable to save hidden sheets --> workaround to add the missing chart sheet
            ActiveWorkbookSet.Workbooks(2).Worksheets.Add()
        End If
    End Sub

    ''' <summary>
    ''' Joins the addresses of pages FromPage to ToPage, numbered from 1, with the list separator.
    ''' Example: with four pages stored, FromPage 2 and ToPage 3 give the addresses of pages 2 and 3
    ''' joined, and a FromPage past the last page gives an empty string.
    ''' </summary>
    Friend Function GetMultiplePrintArea(ByVal FromPage As Integer, ByVal ToPage As Integer) As String

        Dim StringAddress As String = ""
        Dim k As Integer = 1
        Dim p As Integer

        ' k follows p one for one, so page numbers equal array indexes; the walk stops at the
        ' first empty slot.
        For p = 1 To 10000

            If PageAreas(p) = "" Then
                'end of page collection is found
                Exit For
            End If
            If k >= FromPage And k <= ToPage Then
                If StringAddress <> "" Then
                    StringAddress &= QDAPI.Common.ListSeparator & PageAreas(p)
                Else
                    StringAddress = PageAreas(p)
                End If
            End If
            k += 1
        Next p

        Return StringAddress
    End Function

    ''' <summary>
    ''' Width in points of the printable columns 26 to MaxCol: the left edge of column MaxCol + 1
    ''' minus the left edge of column 26.
    ''' </summary>
    Friend Function GetDocWidth2(MaxCol As Integer) As Double

        Dim Threshold As Double = mBOQUser.WindowInfo.ColumnToPoints(26)
        Return mBOQUser.WindowInfo.ColumnToPoints(MaxCol + 1) - Threshold

    End Function

    ''' <summary>
    ''' Resets every pager store and computes zoom, scale factor and usable height; it has to run
    ''' before PagerNext or PagerInitRepaginate, which rely on the lists it creates. Paper sizes
    ''' arrive in hundredths of an inch and margins in points, and all are converted to millimetres.
    ''' </summary>
    Friend Sub PagerInit(ByVal PaperHeight As Double, ByVal PaperWidth As Double, ByVal ReportSettings As clReportSettings, ByVal MaxCol As Integer)

        Dim ReportWidth As Double

        MessageAlreadyShown = False

        'Option correction when changing the paper size in the print properties ==> as of 1.00.19
        PaperWidth = Convert100thInches2MM(PaperWidth)
        PaperHeight = Convert100thInches2MM(PaperHeight)

        'calculate zoom factor in function of print margins in excel and print settings in Quick Devis
        ReportWidth = GetDocWidth2(MaxCol)

        'get the docwith in millimeters
        Dim docwidthMM As Double = ConvertPoints2MM(ReportWidth)

        'increase the docwidth with 1% to add some safety and avoid extra page
        docwidthMM *= 1.01

        'get the user defined reportwidth in millimeters by taking into account the left and right margins specified by the user in print settings
        Dim customReportWidth As Double = PaperWidth - ConvertPoints2MM(ReportSettings.LeftMargin) - ConvertPoints2MM(ReportSettings.RightMargin)
        ' Usable height stays unscaled while row heights are scaled by Factor, so a smaller zoom
        ' fits more rows on a page.
        PagerVars.AvailableHeight = PaperHeight - ConvertPoints2MM(ReportSettings.TopMargin) - ConvertPoints2MM(ReportSettings.BottomMargin)

        'calculate the suitable zoom
        Dim suitableZoomTemp As Double = If(docwidthMM > 0, customReportWidth / docwidthMM, 1)
        ' Subtracting 0.5 before CInt makes the rounding act like truncation, so the fit is not
        ' overestimated: 86.38 minus 0.5 is 85.88, which CInt turns into 86, never 87. A ratio
        ' above 1 is capped at 100.
        ZoomFactor = Math.Min(100, CInt(suitableZoomTemp * 100 - 0.5))

        ' With ZoomFactor 86 the factor is 0.86 × 1.01 = 0.8686; at 100 percent the cap leaves it
        ' at 1.01.
        PagerVars.Factor = Math.Min(1.01, ZoomFactor / 100 * 1.01)
        PagerVars.MaxCol = MaxCol
        PagerVars.MaxColPrint = MaxCol
        PagerVars.CurrentRow = 0 '0: first row of range

        'reset the page areas properties
        ReDim PageAreas(10000)

        'MULTIPLE PAGES PRINTING
        Printables = New List(Of IPrintable)
        ' Dummy entry so that page n sits at index n, matching PageAreas and the numbers written
        ' into column 14.
        Printables.Add(Nothing)

        Heights = New List(Of Double)
        Heights.Add(0)

        PagerVars.HeightOfMargins = ConvertPoints2MM(ReportSettings.TopMargin + ReportSettings.BottomMargin) * PagerVars.Factor

        'starting engine
        PagerVars.height = 0
        ' Starts at row 0, so the first page begins at the top of the sheet.
        LastStartPageRow = 0
        NewPageIndex = 0
        PagerVars.WereInOptions = False
        PagerVars.InAHeader = False
        PagerVars.InFreeArea = False

        ' Fresh boundaries, so PagerNext can set each one again; it only writes a boundary that is
        ' still 0.
        Rows = New clRows
        HeaderRefRow = 0
        StartingRowOfFrame = 0
    End Sub

    ''' <summary>
    ''' Init pager engine to start repaginating from a row (specified in RowInExpanded parameter). The purpose is to repaginate only the pages after RowInExpanded and keep untouched the pages before.
    ''' The repagination will start from the header, or the simple page break, in charge of printing the sub-section consisting in RowInExpanded
    ''' </summary>
    ''' <param name="RowInExpanded"></param>
    ''' <param name="ReportSettings"></param>
    Friend Function PagerInitRepaginate(ByVal RowInExpanded As Integer, ByVal ReportSettings As clReportSettings) As Integer

        If RowInExpanded > 0 Then
            'RowInExpanded contains the item number in merged area, 0 otherwise.
            'ITEM_NUMBER now starts at 1
            For k As Integer = RowInExpanded To 0 Step -1
                If mBOQUser.Cells(k, 14) IsNot Nothing AndAlso mBOQUser.Cells(k, 14).Value > 0 Then
                    'reinit from the key row until the end of range ppties
                    Dim KeyPage As Integer = CInt(mBOQUser.Cells(k, 14).Value)
                    ' Steps back one page so that the page before the edited one is rebuilt too;
                    ' page 1 cannot step back.
                    If KeyPage > 1 Then
                        KeyPage -= 1
                    End If

                    ' Page top comes from the first cell of the stored address. Example: column 14
                    ' holds 5 on the row found, so KeyPage is 4, the pager restarts at page 4's
                    ' first row and NewPageIndex 3 makes the next AddOnePage write page 4 again.
                    LastStartPageRow = mBOQUser.Cells(PageAreas(KeyPage)).Row
                    NewPageIndex = KeyPage - 1

                    PagerVars.CurrentRow = LastStartPageRow
                    PagerVars.height = 0

                    '02.22 change (to restore context in special sections like option and total headers) 
                    If LastStartPageRow >= 0 And (Rows.EndFirstHeader = 0 Or LastStartPageRow <= Rows.EndFirstHeader) Then
                        'first header
                        PagerVars.WereInOptions = False
                        PagerVars.InAHeader = True
                        PagerVars.InFreeArea = False
                    ElseIf LastStartPageRow >= Rows.StartNormalArea And (Rows.EndTotalHeader = 0 Or LastStartPageRow <= Rows.EndTotalHeader) Then
                        PagerVars.WereInOptions = False
                        PagerVars.InAHeader = False
                        PagerVars.InFreeArea = False
                    ElseIf LastStartPageRow >= Rows.StartFreeArea And (Rows.EndFreeArea = 0 Or LastStartPageRow <= Rows.EndFreeArea) Then
                        PagerVars.WereInOptions = False                     ''----- reset this var as they're no more needed
                        ' Same rule as PagerNext uses on entering a free area, so measuring
                        ' resumes with the same header state.
                        PagerVars.InAHeader = Not ReportSettings.ReportBottomAreaOfWBS
                        PagerVars.InFreeArea = True
                    ElseIf LastStartPageRow >= Rows.StartOptionalArea And (Rows.EndOptionalArea = 0 Or LastStartPageRow <= Rows.EndOptionalArea) Then
                        PagerVars.WereInOptions = True
                        PagerVars.InAHeader = False
                        PagerVars.InFreeArea = False
                    ElseIf LastStartPageRow >= Rows.StartBottomPage And (Rows.EndBottomPage = 0 Or LastStartPageRow <= Rows.EndBottomPage) Then
                        'in last ressource we do consider that we are in a normal header
                        PagerVars.WereInOptions = False
                        PagerVars.InAHeader = True
                        PagerVars.InFreeArea = False
                    End If

                    ' Empties stored addresses from the restart page up to the first empty slot,
                    ' so GetMultiplePrintArea stops at the restart point.
                    For I As Integer = KeyPage To 10000
                        If PageAreas(I) = "" Then
                            'end of page collection is found
                            Exit For
                        Else
                            PageAreas(I) = ""
                        End If
                    Next I

                    '----------------------------------------------------------------------------------------------------
                    '-------------------------------- NEW SCENARIO WITH PBS FUNCTIONALITY -------------------------------
                    '----------------------------------------------------------------------------------------------------

                    'clear the multiple pages layout afterwards
                    Do Until KeyPage >= Printables.Count
                        Printables.RemoveAt(KeyPage)
                        Heights.RemoveAt(KeyPage) 'index is zero based
                    Loop

                    'replace all the references from the Key row
                    mBOQUser.Cells(LastStartPageRow, 14, mBOQUser.UsedRange.Row + mBOQUser.UsedRange.RowCount - 1, 14).ClearContents()

                    '02.28 change (remove all flags forward from the reinit point otherwise the area properties computation will fail)
                    If Rows.StartNormalArea >= LastStartPageRow Then
                        Rows.StartNormalArea = 0
                    End If
                    If Rows.StartTotalHeader >= LastStartPageRow Then
                        Rows.StartTotalHeader = 0
                    End If
                    If Rows.StartFreeArea >= LastStartPageRow Then
                        Rows.StartFreeArea = 0
                    End If
                    If Rows.StartOptionalArea >= LastStartPageRow Then
                        Rows.StartOptionalArea = 0
                    End If
                    If Rows.StartBottomPage >= LastStartPageRow Then
                        Rows.StartBottomPage = 0
                    End If
                    If Rows.EndFirstHeader >= LastStartPageRow Then
                        Rows.EndFirstHeader = 0
                    End If
                    If Rows.EndNormalArea >= LastStartPageRow Then
                        Rows.EndNormalArea = 0
                    End If
                    If Rows.EndTotalHeader >= LastStartPageRow Then
                        Rows.EndTotalHeader = 0
                    End If
                    If Rows.EndFreeArea >= LastStartPageRow Then
                        Rows.EndFreeArea = 0
                    End If
                    If Rows.EndOptionalArea >= LastStartPageRow Then
                        Rows.EndOptionalArea = 0
                    End If
                    If Rows.EndBottomPage >= LastStartPageRow Then
                        Rows.EndBottomPage = 0
                    End If

                    'retrieve the row position of the headers
                    If LastStartPageRow > 0 Then
                        Select Case mBOQUser.Cells(LastStartPageRow - 1, 11).Text
                            'scenario with headers
                            Case "<OPTION_HEADER>", "<NORMAL_HEADER>", "<SIMPLE_PAGE_BREAK>"
                                'retrieve the start page row
                                'retrieve the corresponding header and header-reference-row at the same time
                                StartingRowOfFrame = LastStartPageRow
                                Dim K0 As Integer
                                For K0 = LastStartPageRow - 2 To 0 Step -1
                                    'in a normal header
                                    Select Case mBOQUser.Cells(K0, 11).Text
                                        Case "<END_OPTION_HEADER>", "<END_NORMAL_HEADER>", "<END_FIRST_HEADER>"
                                            'end of the header frame found
                                            HeaderRefRow = K0
                                            Exit For
                                    End Select
                                Next K0
                                ' When the loop runs out K0 ends at -1, and a marker found at row
                                ' 0 is also treated as missing, so HeaderRefRow is 0 in both
                                ' cases.
                                If K0 <= 0 Then HeaderRefRow = 0

                                'scenario without headers (typically free area)
                            Case Else
                                ' No break row precedes the restart point, so the search goes
                                ' downward to the next end-of-header marker; the frame starts just
                                ' below it, and if none is found HeaderRefRow keeps its earlier
                                ' value.
                                For K0 As Integer = LastStartPageRow To mBOQUser.UsedRange.RowCount - 1
                                    'in a normal header
                                    Select Case mBOQUser.Cells(K0, 11).Text
                                        Case "<END_OPTION_HEADER>", "<END_NORMAL_HEADER>"
                                            'end of the header frame found
                                            HeaderRefRow = K0
                                            StartingRowOfFrame = K0 + 1
                                            Exit For
                                    End Select
                                Next K0
                        End Select
                    Else
                        StartingRowOfFrame = 0
                        HeaderRefRow = 0
                    End If

                    Return LastStartPageRow
                End If
            Next k
        Else
            'full reinit from beginning
            LastStartPageRow = 0
            NewPageIndex = 0

            PagerVars.CurrentRow = LastStartPageRow
            PagerVars.height = 0
            PagerVars.WereInOptions = False
            PagerVars.InAHeader = True
            PagerVars.InFreeArea = False
            HeaderRefRow = 0
            StartingRowOfFrame = 0

            Rows = New clRows
            ReDim PageAreas(10000)

            Printables.Clear()
            Printables.Add(Nothing)
            Heights.Clear()
            Heights.Add(0)
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Measures rows from CurrentRow up to ToRow, or ToRow + 1 for the Bottom type, breaking a page
    ''' when the height reaches the usable height or a manual break applies. At each break it
    ''' records the page, then inserts a break or header row. ToRow grows by the rows inserted so
    ''' the block still ends on the same content row. It returns the row where the next call must
    ''' resume, which it also stores in CurrentRow.
    ''' </summary>
    Friend Function PagerNext(ByVal ToRow As Integer, ByVal TypeOfRows As ETypeOfRows, ByVal ReportSettings As clReportSettings) As Integer

        Dim TempExtraRows As Integer = 0
        Dim LastMainHeaderHeight As Double

        With PagerVars

            ' Working row; it advances by the number of rows measured, which can be more than one
            ' when a merged block is counted as a whole.
            Dim r0 As Integer = .CurrentRow
            Do

                '------------------------------------------------------------------------------------
                '--------------------------- computing for pager calculation ------------------------
                '------------------------------------------------------------------------------------
                Dim Rowtoconsider As Integer = 1
                Dim additionalHeight As Double = 0

                ' And binds tighter than OrElse, so non-bottom blocks stop after ToRow while a
                ' Bottom block also measures ToRow + 1.
                If r0 > ToRow + 1 OrElse r0 > ToRow And Not (TypeOfRows = ETypeOfRows.Bottom) Then Exit Do

                ' Height before the current row is added; when this row triggers a break, the page
                ' ends on the row above, so this is the height stored for that page.
                LastMainHeaderHeight = .height

                ' Hidden rows and header-start or break marker rows add no height.
                If mBOQUser.Cells(r0, 0).EntireRow.Hidden = False AndAlso mBOQUser.Cells(r0, 11).Text <> "<START_NORMAL_HEADER>" And mBOQUser.Cells(r0, 11).Text <> "<START_OPTION_HEADER>" And
                        mBOQUser.Cells(r0, 11).Text <> "<NORMAL_HEADER>" And mBOQUser.Cells(r0, 11).Text <> "<OPTION_HEADER>" Then
                    'determine the highest merged rowcount which contains r0
                    'replaces  mBOQUser.Cells(r0, .MaxCol) but Maxcol has issue if columns are hidden
                    Select Case TypeOfRows
                        ' For these row types a vertical merge is measured as one block so a break
                        ' cannot fall inside it. Example: a merge spanning rows 40 to 43 seen at
                        ' row 41 gives 4 + 40 − 41 = 3, so rows 41 to 43 are added together and r0
                        ' jumps by 3.
                        Case ETypeOfRows.MainHeader, ETypeOfRows.OptionHeader, ETypeOfRows.Bottom, ETypeOfRows.FreeArea
                            'to increase rowcount and avoid some manual pagebreaks
                            Dim tempMergerange As IRange = mBOQUser.UsedRange.Intersect(mBOQUser.Cells(r0, 0).EntireRow)
                            If tempMergerange IsNot Nothing Then
                                For Each element As IRange In tempMergerange
                                    If element.MergeArea.RowCount > Rowtoconsider Then
                                        Dim newrowToConsider As Integer = element.MergeArea.RowCount + element.MergeArea.Row - r0
                                        If newrowToConsider > Rowtoconsider Then Rowtoconsider = newrowToConsider
                                    End If
                                Next
                            End If
                    End Select

                    For RowIncrementor As Integer = 0 To Rowtoconsider - 1
                        additionalHeight += ConvertPoints2MM(mBOQUser.Cells(r0 + RowIncrementor, 0).EntireRow.RowHeight) * .Factor
                    Next RowIncrementor
                    .height += additionalHeight
                End If

                '------------------------------------------------------------------------------------
                '------------------------------------ end -------------------------------------------
                '------------------------------------------------------------------------------------

                If r0 > 1 Then
                    Select Case mBOQUser.Cells(r0 - 1, 10).Text
                        Case "<FREE_AREA>", "<END_FREE_AREA>"
                            .InFreeArea = False
                    End Select
                    Select Case mBOQUser.Cells(r0 - 1, 11).Text

                        Case "<FIRST_HEADER>", "<BOTTOM_PAGES>", "<OPTION_HEADER_NOBREAK>",
                            "<NORMAL_HEADER>", "<OPTION_HEADER>"
                            .InAHeader = False

                        Case "<END_NORMAL_HEADER>", "<END_OPTION_HEADER>"
                            .InAHeader = False

                        Case "<END_BOTTOM_PAGES>"
                            Rows.EndBottomPage = r0 - 1

                        ' End of the first header fixes where the normal area begins, and gives
                        ' CloseFrame its first border reference row.
                        Case "<END_FIRST_HEADER>"
                            .InAHeader = False
                            Rows.EndFirstHeader = r0 - 1
                            HeaderRefRow = r0 - 1 'so that the border style and color can be picked from here
                            Rows.StartNormalArea = r0 'first normal area row

                    End Select
                End If

                ' Column 10 carries area markers; the first free-area or total marker met fixes
                ' the end of the area before it.
                Select Case mBOQUser.Cells(r0, 10).Text
                    Case "<FREE_AREA>", "<START_FREE_AREA>"
                        .InFreeArea = True ''------ it looks a bit strange as it is, as the InFreeArea var is not reset
                        .InAHeader = Not ReportSettings.ReportBottomAreaOfWBS
                        If Rows.StartFreeArea = 0 Then
                            Rows.StartFreeArea = r0 : Rows.EndTotalHeader = r0 - 1
                        End If
                        ' End of the normal area is only set here when nothing set it earlier.
                        If Rows.EndNormalArea = 0 Then
                            'necessary as the default end normal area is the end of the last sub-total which is not necessarily the end of the normal area that has triggered the total header
                            Rows.EndNormalArea = r0 - 1
                        End If
                    Case "<START_TOTAL_AREA>"
                        If Rows.StartTotalHeader = 0 Then
                            Rows.StartTotalHeader = r0 : Rows.EndNormalArea = r0 - 1
                        End If
                End Select

                ' Column 11 header markers raise InAHeader, so a break falling inside a header
                ' becomes a simple break rather than a new header.
                Select Case mBOQUser.Cells(r0, 11).Text
                    Case "<FIRST_HEADER>", "<OPTION_HEADER_NOBREAK>",
                        "<NORMAL_HEADER>", "<OPTION_HEADER>"

                        .InAHeader = True

                    Case "<START_BOTTOM_PAGES>", "<BOTTOM_PAGES>"
                        'line below added to handle the case where "<BOTTOM_PAGES>" row is included in an uninterrupted area of free area (02.28)
                        .InAHeader = True

                        ' First bottom-page marker closes whichever area was open before it:
                        ' optional area first, then free area, then the total header.
                        If Rows.StartBottomPage = 0 Then
                            Rows.StartBottomPage = r0
                            If Rows.StartOptionalArea > 0 Then
                                Rows.EndOptionalArea = r0 - 1
                            ElseIf Rows.StartFreeArea > 0 Then
                                Rows.EndFreeArea = r0 - 1
                            Else
                                Rows.EndTotalHeader = r0 - 1
                            End If
                        End If
                        If Rows.EndNormalArea = 0 Then Rows.EndNormalArea = r0 - 1

                    Case "<START_NORMAL_HEADER>", "<START_OPTION_HEADER>", "<START_FIRST_HEADER>", "<START_OPTION_HEADER_NOBREAK>"
                        '02.22 - added start option header with option without break header type
                        .InAHeader = True

                End Select

                ' Three triggers for a break: the page is full; a manual break in column 13
                ' outside a header when the row above has no column 11 marker; or, inside a
                ' header, a manual break in column MaxCol + 1 or 13 unless the row above is
                ' already a simple break. The row-above checks keep a break from being doubled
                ' right after an inserted one.
                If .height >= .AvailableHeight OrElse
                    (Not .InAHeader AndAlso mBOQUser.Cells(r0, 13).Text = "<MANUAL_BREAK>" AndAlso (r0 = 0 OrElse mBOQUser.Cells(r0 - 1, 11).Text = "")) OrElse
                    (.InAHeader AndAlso (mBOQUser.Cells(r0, .MaxCol + 1).Text = "<MANUAL_BREAK>" OrElse mBOQUser.Cells(r0, 13).Text = "<MANUAL_BREAK>") AndAlso (r0 = 0 OrElse mBOQUser.Cells(r0 - 1, 11).Text <> "<SIMPLE_PAGE_BREAK>")) Then

                    ' Page full while still on its first row or first header rows: the row alone
                    ' is taller than the page. No page is cut and height is not reset; only the
                    ' message is shown.
                    If .height >= .AvailableHeight AndAlso r0 - 1 < (LastStartPageRow + TempExtraRows - 1) Then '-1 to remove 'Page' string
                        'only one VeryHighRow message is shown to avoid too many error messages
                        If MessageAlreadyShown = False Then
                            MdlCommonQDV.MsgBox(My.Resources.Resources.VeryHighRowFound, MsgBoxStyle.Critical, My.Resources.Resources.General_Error, 0)
                            MessageAlreadyShown = True
                        End If
                    Else

                        ' Page ends on the row above r0; the header type then depends on the area:
                        ' free area or header block get a simple break, normal rows a normal
                        ' header, and option rows an option header.
                        AddOnePage(r0 - 1, .MaxColPrint, LastMainHeaderHeight)
                        If .InFreeArea Then
                            If .height < .AvailableHeight OrElse ReportSettings.ReportNoHeadersInExport = False Then
                                ' A simple break is still inserted when headers are suppressed for
                                ' export if it comes from a manual break, that is when height is
                                ' below the usable height.
                                ToRow += InsertAHeader(mBOQUser, r0, HeaderType.SimplePageBreak, .MaxCol)
                            End If
                        ElseIf Not .WereInOptions Then
                            If .InAHeader Then
                                If .height < .AvailableHeight OrElse ReportSettings.ReportNoHeadersInExport = False Then
                                    ToRow += InsertAHeader(mBOQUser, r0, HeaderType.SimplePageBreak, .MaxCol)
                                End If
                            Else
                                If ReportSettings.ReportNoHeadersInExport = False Then
                                    ' TempExtraRows keeps the header's row count, so the
                                    ' too-tall-row test allows for these rows at the top of the
                                    ' new page.
                                    TempExtraRows = InsertAHeader(mBOQUser, r0, HeaderType.HeaderNormal, .MaxCol) : ToRow += TempExtraRows
                                End If
                            End If
                        Else
                            If .InAHeader Then
                                If .height < .AvailableHeight OrElse ReportSettings.ReportNoHeadersInExport = False Then
                                    ToRow += InsertAHeader(mBOQUser, r0, HeaderType.SimplePageBreak, .MaxCol)
                                End If
                            Else
                                If ReportSettings.ReportNoHeadersInExport = False Then
                                    TempExtraRows = InsertAHeader(mBOQUser, r0, HeaderType.HeaderOption, .MaxCol) : ToRow += TempExtraRows
                                End If
                            End If
                        End If
                        ' Height restarts at 0 and r0 then steps by one onto the first inserted
                        ' row, so the header rows and the row that triggered the break are
                        ' measured on the new page.
                        .height = 0
                        Rowtoconsider = 1
                    End If
                End If

                ' Start of the optional area is handled only once, because WereInOptions is set
                ' straight after.
                If Not .WereInOptions AndAlso mBOQUser.Cells(r0, 10).Text = "<START_OPTION_AREA>" Then

                    If Rows.StartOptionalArea = 0 Then
                        'MULTIPLE PAGES PRINTING
                        Rows.StartOptionalArea = r0
                        If Rows.StartFreeArea > 0 Then Rows.EndFreeArea = r0 - 1 Else Rows.EndTotalHeader = r0 - 1
                    End If

                    .WereInOptions = True
                    ' Page ends on the row above the option area and an option header with its
                    ' break row is inserted at r0.
                    If ReportSettings.ReportPageBreakBeforeOptions Then
                        AddOnePage(r0 - 1, .MaxColPrint, LastMainHeaderHeight)

                        ToRow += InsertAHeader(mBOQUser, r0, HeaderType.HeaderOption, .MaxCol)

                        .height = 0
                        Rowtoconsider = 1
                    Else
                        ' Header is inserted at r0 without a break, pushing row r0 down. Its
                        ' height is taken back and Rowtoconsider is 0, so the loop reads r0 again
                        ' and measures the inserted header rows first. WereInOptions stops this
                        ' branch from firing again.
                        ToRow += InsertAHeader(mBOQUser, r0, HeaderType.HeaderOptionWithoutPageBreak, .MaxCol)
                        .height -= additionalHeight 'rows number taken in function of merge area
                        Rowtoconsider = 0

                    End If
                End If
                r0 += Rowtoconsider
            Loop

            ' Closing block of the report: open area ends are set to the last row, the frame gets
            ' its bottom border and the final page, bottom rows included, is recorded.
            If TypeOfRows = ETypeOfRows.Bottom Then
                If Rows.EndBottomPage = 0 Then
                    'MULTIPLE PAGES PRINTING
                    If Rows.StartOptionalArea > 0 And Rows.EndOptionalArea = 0 Then Rows.EndOptionalArea = r0 - 1
                    If Rows.StartFreeArea > 0 And Rows.EndFreeArea = 0 Then Rows.EndFreeArea = r0 - 1
                    If Rows.EndTotalHeader = 0 Then Rows.EndTotalHeader = r0 - 1
                End If

                '02.22 - include bottom page in the last page
                CloseFrame(r0 - 2, .MaxCol)
                AddOnePage(r0 - 2, .MaxColPrint, LastMainHeaderHeight)
            End If
            ' For the Bottom block the extra row measured is given back, so the stored row is the
            ' one after ToRow.
            .CurrentRow = If(TypeOfRows = ETypeOfRows.Bottom, r0 - 1, r0)

            If TypeOfRows = ETypeOfRows.Bottom AndAlso Rows.EndNormalArea = 0 Then Rows.EndNormalArea = .CurrentRow - 1

            Return .CurrentRow

        End With 'PagerVars

    End Function

    ''' <summary>
    ''' Pages one of the template sheets at index 0, 2 or 7 and inserts a simple break row at every
    ''' manual-break marker; the main sheet is refused with a message, and other sheets pass through
    ''' untouched. Heights are summed like in PagerNext but only manual breaks cut pages here.
    ''' </summary>
    Friend Sub ApplyAutomaticPageBreaks(ByVal wsheet As IWorksheet, ByVal Landscape As Boolean, ByVal PaperHeight As Double, ByVal PaperWidth As Double, ByVal MaxCol As Integer, ByVal AlsoFirstHeader As Boolean, ByVal AlsoBottomPages As Boolean)

        PaperWidth = Convert100thInches2MM(PaperWidth)
        PaperHeight = Convert100thInches2MM(PaperHeight)

        Dim LeftMarginMM As Double = ConvertPoints2MM(mBOQUser.PageSetup.LeftMargin)
        Dim RightMarginMM As Double = ConvertPoints2MM(mBOQUser.PageSetup.RightMargin)
        Dim AvailableHeightMM As Double = PaperHeight - ConvertPoints2MM(mBOQUser.PageSetup.TopMargin) - ConvertPoints2MM(mBOQUser.PageSetup.BottomMargin)
        Dim Factor As Double = PagerVars.Factor

        Dim r0 As Integer = 0
        Dim rr As Integer
        ' Margin height is scaled by the Factor from the last PagerInit, so PagerInit must have
        ' run first.
        Dim HeightOfMargins As Double = ConvertPoints2MM(mBOQUser.PageSetup.TopMargin + mBOQUser.PageSetup.BottomMargin) * Factor
        Dim height As Double = HeightOfMargins
        Dim Rowtoconsider As Integer
        Dim additionalHeight As Double

        Dim WereInOptions As Boolean = False
        Dim WereInOptionalSection As Boolean = False
        Dim InAHeader As Boolean = False
        Dim InFreeArea As Boolean = False
        Dim InTotal As Boolean = False
        Dim TempExtraRows As Integer = 0

        If wsheet Is mBOQUser Then
            MdlCommonQDV.MsgBox("Info for development: this functionality should not be used; Use PagerNext, etc...", MsgBoxStyle.Exclamation, "", 0)
            Exit Sub
        End If

        If wsheet Is HeaderSheet Or wsheet Is BottomSheet Or wsheet Is WBSBottomSheet Then

            r0 = 0

            Do Until r0 >= wsheet.UsedRange.Row + wsheet.UsedRange.RowCount - 1
                Rowtoconsider = 1
                additionalHeight = 0

                If wsheet.Cells(r0, 0).EntireRow.Hidden = False Then
                    'determine the highest merged rowcount which contains r0
                    Dim tempMergerange As IRange = wsheet.UsedRange.Intersect(wsheet.Cells(r0, 0).EntireRow)

                    If tempMergerange IsNot Nothing Then
                        ' Here the merge height itself is used, whatever row the merge starts on.
                        For Each element As IRange In tempMergerange
                            If element.MergeArea.RowCount > Rowtoconsider Then Rowtoconsider = element.MergeArea.RowCount
                        Next
                    End If

                    For rr = 0 To Rowtoconsider - 1
                        additionalHeight += ConvertPoints2MM(wsheet.Cells(r0 + rr, 0).EntireRow.RowHeight) * Factor
                    Next
                    height += additionalHeight
                End If


                ' On template sheets the content starts at column 0 rather than 26, so marker
                ' columns shift by 26. Example: MaxCol 40 puts manual breaks in column 15 and
                ' break markers in column 16.
                If wsheet.Cells(r0, MaxCol - 26 + 1).Text = "<MANUAL_BREAK>" Then
                    If r0 = 0 OrElse wsheet.Cells(r0 - 1, MaxCol - 26 + 2).Text = "" Then
                        ' Break row is inserted at r0, pushing the marked row to r0 + 1; stepping
                        ' by one lands on the marked row again, whose row above now holds the
                        ' break marker, so no second break is added.
                        InsertAHeader(wsheet, r0, HeaderType.SimplePageBreak, MaxCol)

                        'reinit the cumuled height to avoid extra Page break after	
                        height = 0
                        Rowtoconsider = 1
                    End If
                End If
                r0 += Rowtoconsider
            Loop
        End If


    End Sub

    ''' <summary>
    ''' Records one page from LastStartPageRow to EndingRow over columns 26 to MaxCol and writes its
    ''' page number into column 14 of the page's first row, which PagerInitRepaginate looks for.
    ''' Nothing is recorded when EndingRow is above the page start or at row 11 or earlier.
    ''' LastStartPageRow is not moved here; inserting the next break row does that.
    ''' </summary>
    Friend Sub AddOnePage(ByVal EndingRow As Integer, ByVal MaxCol As Integer, ByVal Height As Double)

        'with new range properties (column 26 added) the minimum number of rows should be raised to 11

        If EndingRow >= LastStartPageRow AndAlso EndingRow > 11 Then
            NewPageIndex += 1
            'MULTIPLE PAGES PRINTING
            PageAreas(NewPageIndex) = mBOQUser.Range(LastStartPageRow, 26, EndingRow, MaxCol).Address
            Printables.Add(mBOQUser.Range(LastStartPageRow, 26, EndingRow, MaxCol))
            Heights.Add(Height)

            mBOQUser.Cells(LastStartPageRow, 14).Value = NewPageIndex

        End If
    End Sub

    ''' <summary>
    ''' Deletes pictures whose top-left cell lies between FromRow and ToRow, except those between
    ''' SkipFrom and SkipTo; a SkipFrom of 0 turns the exception off. Example: rows 10 to 200 with
    ''' skip 50 to 60 keep pictures anchored on rows 50 to 60. Updates are suspended meanwhile and
    ''' resumed in Finally even if a deletion throws.
    ''' </summary>
    Friend Sub RemovePictures(ByVal FromRow As Integer, ByVal ToRow As Integer, ByVal SkipFrom As Integer, ByVal SkipTo As Integer)

        Dim TopRow As Integer
        'save Imported pictures
        ActiveWorkbookSet.BeginUpdate()

        Try

            For Each p As SpreadsheetGear.Shapes.IShape In mBOQUser.Shapes
                TopRow = p.TopLeftCell.Row
                If TopRow >= FromRow Then
                    If TopRow <= ToRow Then
                        If SkipFrom = 0 OrElse TopRow < SkipFrom OrElse TopRow > SkipTo Then
                            p.Delete()
                        End If
                    End If
                End If
            Next

        Finally
            ActiveWorkbookSet.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the rows that pagination inserted and returns how many were deleted. The optional
    ''' row limits are passed by reference: toRow is lowered by each deletion so the caller keeps
    ''' the same end of content. For the main report, whole headers, break rows and the bottom block
    ''' are removed; for other sheets only the single simple-break rows in the shifted marker column
    ''' go.
    ''' </summary>
    Friend Function RemoveAllPageBreaks(ByVal wsheet As IWorksheet, ByVal MaxCol As Integer, ByVal AlsoFirstHeader As Boolean, ByVal AlsoBottomPages As Boolean, ByVal MainReport As Boolean, Optional ByRef fromRow As Integer = -1, Optional ByRef toRow As Integer = -1, Optional ByVal ForExport As Boolean = False) As Integer
        '==============================================================================
        'purpose: remove all pagebreak rows on "thesheet" from "FromRow" till "ToRow" (if specified) or to end of ws
        '==============================================================================

        Dim rr As Integer = 0
        Dim BottomStartRow As Integer = 0
        Dim BottomEndRow As Integer = 0
        Dim LastHeaderstartRow As Integer 'added for the removal of the first header
        Dim Count As Integer = 0
        Dim FoundEndOptionHeader As Boolean = False

        LastHeaderstartRow = -1

        If MainReport Then

            'modif 02.22. Remove the whole rows including pictures for the main report, not the simple page break rows
            'these lines will remove all page papaphernalia and the expand columns.

            If fromRow <> -1 Then rr = fromRow
            ' With a toRow given the walk goes on past it while a header start is pending, so a
            ' header that straddles the end of the range is removed whole.
            Do Until (toRow <> -1 And rr > toRow And LastHeaderstartRow = -1) OrElse (toRow = -1 And rr >= wsheet.UsedRange.Row + wsheet.UsedRange.RowCount)

                'Adding wrong pagebreak to remove borders
                If wsheet.Cells(rr, 12).Text = "<FRAME_CLOSED>" Then
                    'Display thick border
                    wsheet.Cells(rr, 0).EntireRow.Borders(BordersIndex.EdgeBottom).LineStyle = SpreadsheetGear.LineStyle.None
                    wsheet.Cells(rr, 12).Value = ""
                End If

                'code below added to avoid the display of rowmarks for bottom pages when pagebreaks are inactived (progressive display mode)
                If wsheet.Cells(rr, 11).Text = "<START_BOTTOM_PAGES>" Then
                    BottomStartRow = rr
                    '02.22
                ElseIf wsheet.Cells(rr, 11).Text = "<END_BOTTOM_PAGES>" Then
                    BottomEndRow = rr
                    '02.22 - expanded header type
                ElseIf wsheet.Cells(rr, 11).Text = "<BOTTOM_PAGES>" Then
                    BottomStartRow = rr
                    BottomEndRow = rr
                End If

                Select Case wsheet.Cells(rr, 11).Text

                    Case "<NORMAL_HEADER>", "<OPTION_HEADER>", "<SIMPLE_PAGE_BREAK>", "<OPTION_HEADER_NOBREAK>"

                        wsheet.Cells((rr + 1) & ":" & (rr + 1)).EntireRow.Delete(DeleteShiftDirection.Up)
                        If toRow <> -1 Then toRow -= 1
                        Count += 1

                    Case "<FIRST_HEADER>"
                        If AlsoFirstHeader Then
                            wsheet.Cells((rr + 1) & ":" & (rr + 1)).EntireRow.Delete(DeleteShiftDirection.Up)
                            If toRow <> -1 Then toRow -= 1
                            Count += 1
                        Else
                            rr += 1
                        End If

                    ' First header is kept unless AlsoFirstHeader is set, so its start is recorded
                    ' only then.
                    Case "<START_FIRST_HEADER>" 'let's not remove the first header in progressive display mode
                        If AlsoFirstHeader Then LastHeaderstartRow = rr
                        rr += 1

                    Case "<START_NORMAL_HEADER>", "<START_OPTION_HEADER>", "<START_OPTION_HEADER_NOBREAK>"
                        LastHeaderstartRow = rr
                        rr += 1

                    Case "<END_NORMAL_HEADER>"

                        If LastHeaderstartRow <> -1 Then

                            ' Deletes the whole header from its break row to its end marker.
                            ' Example: start at 50 and end at 53 deletes 4 rows, lowers toRow by 4
                            ' and moves rr back to 50.
                            wsheet.Cells((LastHeaderstartRow + 1) & ":" & (rr + 1)).EntireRow.Delete(DeleteShiftDirection.Up)
                            If toRow <> -1 Then toRow -= (rr - LastHeaderstartRow + 1)
                            Count += (rr - LastHeaderstartRow + 1)
                            rr = LastHeaderstartRow 'reinit the rr var to the correct row position
                            LastHeaderstartRow = -1
                        Else
                            rr += 1
                        End If

                    Case "<END_OPTION_HEADER>"
                        If LastHeaderstartRow <> -1 Then
                            ' For export, the first option header met loses only its break row and
                            ' keeps its content; every later one is removed whole.
                            If Not ForExport OrElse FoundEndOptionHeader Then

                                wsheet.Cells((LastHeaderstartRow + 1) & ":" & (rr + 1)).EntireRow.Delete(DeleteShiftDirection.Up)
                                If toRow <> -1 Then toRow -= (rr - LastHeaderstartRow + 1)
                                Count += (rr - LastHeaderstartRow + 1)
                                rr = LastHeaderstartRow 'reinit the rr var to the correct row position
                                LastHeaderstartRow = -1
                            Else
                                wsheet.Cells((LastHeaderstartRow + 1) & ":" & (LastHeaderstartRow + 1)).EntireRow.Delete(DeleteShiftDirection.Up)
                                If toRow <> -1 Then toRow -= 1
                                Count += 1
                                rr = LastHeaderstartRow
                                LastHeaderstartRow = -1
                            End If
                        Else
                            rr += 1
                        End If
                        ' Set after any end-of-option marker, even one with no pending start, so
                        ' every later option header is removed whole.
                        FoundEndOptionHeader = True

                    Case "<END_FIRST_HEADER>"
                        If AlsoFirstHeader And LastHeaderstartRow <> -1 Then

                            wsheet.Cells((LastHeaderstartRow + 1) & ":" & (rr + 1)).EntireRow.Delete(DeleteShiftDirection.Up)
                            If toRow <> -1 Then toRow -= (rr - LastHeaderstartRow + 1)
                            Count += (rr - LastHeaderstartRow + 1)
                            rr = LastHeaderstartRow 'reinit the rr var to the correct row position
                            LastHeaderstartRow = -1
                        Else
                            rr += 1
                        End If

                    Case Else
                        rr += 1

                End Select
            Loop

            'remove the added bottom pages
            If BottomEndRow > BottomStartRow Then
                '02.22
                If AlsoBottomPages Then
                    wsheet.Cells(BottomStartRow, 0, BottomEndRow, 0).EntireRow.Delete(DeleteShiftDirection.Up)
                    If toRow <> -1 Then toRow -= (BottomEndRow - BottomStartRow + 1)
                    Count += (BottomEndRow - BottomStartRow + 1)
                End If
            End If

        Else 'Mainreport = False

            'Remove only the simple page break rows not the rows including pictures for other WS, leaving other pagebreaks untouched

            Dim Maxrow As Integer = wsheet.UsedRange.Row + wsheet.UsedRange.RowCount - 1

            rr = 0
            Do While rr <= Maxrow
                Select Case wsheet.Cells(rr, MaxCol - 26 + 2).Text
                    Case "<SIMPLE_PAGE_BREAK>"
                        wsheet.Cells((rr + 1) & ":" & (rr + 1)).EntireRow.Delete(DeleteShiftDirection.Up)
                End Select
                rr += 1
            Loop
        End If


        Return Count

    End Function

    ''' <summary>
    ''' Turns each marker row into a real sheet page break: the marker row is deleted and a
    ''' horizontal break is added above the row that moved into its place. rr stays put after a
    ''' deletion for the same reason.
    ''' </summary>
    Friend Sub ReplaceWithRealPageBreaks(ByVal wsheet As IWorksheet)

        Dim rr As Integer = 0

        'remove the complete header rows

        'added start type headers because otherwise below code does not find the start of the main header
        Do Until rr >= wsheet.UsedRange.Row + wsheet.UsedRange.RowCount
            Select Case wsheet.Cells(rr, 11).Text

                Case "<NORMAL_HEADER>", "<OPTION_HEADER>", "<SIMPLE_PAGE_BREAK>", "<START_NORMAL_HEADER>", "<START_OPTION_HEADER>"

                    wsheet.Cells((rr + 1) & ":" & (rr + 1)).EntireRow.Delete(DeleteShiftDirection.Up)

                    wsheet.HPageBreaks.Add(wsheet.Cells((rr + 1) & ":" & (rr + 1)).EntireRow)

                Case Else
                    rr += 1

            End Select
        Loop

    End Sub

    ''' <summary>
    ''' Finds marker rows in column 10 and 11, scanning bottom-up so each field ends up holding the
    ''' topmost occurrence. Fields not found stay at -1, except the first header, which falls back
    ''' to start 10 and end 9, an empty range at the row where the main header is inserted.
    ''' </summary>
    Friend Function GetRowPositions(ByRef SourceSheet As IWorksheet) As RowPositions

        Dim RowPos As New RowPositions

        'retrieve the row positions of headers
        For r0 As Integer = SourceSheet.UsedRange.RowCount - 1 To 0 Step -1
            Select Case SourceSheet.Cells(r0, 10).Text
                Case "<START_TOTAL_AREA>"
                    RowPos.START_TOTAL_AREA = r0
                Case "<START_OPTION_AREA>"
                    RowPos.START_OPTION_AREA = r0
            End Select
        Next r0

        'search for the row index in range from the bottom up to the top
        For r0 As Integer = SourceSheet.UsedRange.RowCount - 1 To 0 Step -1
            Select Case SourceSheet.Cells(r0, 11).Text
                ' Single-row first header: start and end are the same row.
                Case "<FIRST_HEADER>"
                    RowPos.START_FIRST_HEADER = r0
                    RowPos.END_FIRST_HEADER = r0

                Case "<START_FIRST_HEADER>"
                    RowPos.START_FIRST_HEADER = r0

                Case "<END_FIRST_HEADER>"
                    RowPos.END_FIRST_HEADER = r0

                ' Every option header form counts, so the topmost one of any kind is the one
                ' RemoveHeaders leaves in place.
                Case "<OPTION_HEADER>", "<START_OPTION_HEADER>",
                    "<OPTION_HEADER_NOBREAK>", "<START_OPTION_HEADER_NOBREAK>"
                    RowPos.START_OPTION_HEADER = r0
            End Select
        Next r0

        If RowPos.START_FIRST_HEADER = -1 Then RowPos.START_FIRST_HEADER = 10
        If RowPos.END_FIRST_HEADER = -1 Then RowPos.END_FIRST_HEADER = 9

        Return RowPos

    End Function

    ''' <summary>
    ''' Deletes pictures anchored below the first header and above the bottom block, then removes
    ''' inserted headers and break rows walking bottom-up, so deletions never shift rows not yet
    ''' visited. The topmost option header is kept, and before each removal the bottom border of the
    ''' row above is cleared. The end of the first header comes from Rows, so the pager must have
    ''' run.
    ''' </summary>
    Friend Sub RemoveHeaders(ByVal SourceSheet As IWorksheet)

        Dim RowPos As RowPositions

        For Each p As SpreadsheetGear.Shapes.IShape In SourceSheet.Shapes
            Dim TopRow As Integer = p.TopLeftCell.Row
            ' Pictures in the first header and, once its start is known, in the bottom block are
            ' kept.
            If TopRow > Rows.EndFirstHeader AndAlso Not (Rows.StartBottomPage > 0 And TopRow >= Rows.StartBottomPage) Then
                p.Delete()
            End If
        Next

        'retrieve the row positions of headers
        RowPos = GetRowPositions(SourceSheet)

        'search for the row index in range from the bottom up to the top
        For r0 As Integer = SourceSheet.UsedRange.RowCount - 1 To 0 Step -1
            Select Case SourceSheet.Cells(r0, 11).Text

                ' Multi-row header: searches down for its end marker and deletes the whole block,
                ' unless this is the topmost option header.
                Case "<START_NORMAL_HEADER>", "<START_OPTION_HEADER>"

                    'found start of header, search for end of header
                    For rr As Integer = r0 + 1 To SourceSheet.UsedRange.RowCount - 1
                        Select Case SourceSheet.Cells(rr, 11).Text
                            Case "<END_NORMAL_HEADER>", "<END_OPTION_HEADER>"
                                '   4/10/2010: Display thick border
                                'in the case of the option header, don't remove the page break
                                If r0 = RowPos.START_OPTION_HEADER Then Exit For

                                SourceSheet.Range(r0 - 1, 0, r0 - 1, 0).EntireRow.Borders(BordersIndex.EdgeBottom).LineStyle = SpreadsheetGear.LineStyle.None
                                'here we want to delete the totals
                                SourceSheet.Range(r0, 0, rr, 0).EntireRow.Delete(DeleteShiftDirection.Up)
                                Exit For
                        End Select
                    Next rr

                ' Single break row is deleted unless it is the topmost option header.
                Case "<NORMAL_HEADER>", "<OPTION_HEADER>"
                    'here we want to delete the page breaks
                    'in the case of the option header, don't remove the page break
                    If r0 <> RowPos.START_OPTION_HEADER Then
                        '   4/10/2010: Display thick border
                        SourceSheet.Range(r0 - 1, 0, r0 - 1, 0).EntireRow.Borders(BordersIndex.EdgeBottom).LineStyle = SpreadsheetGear.LineStyle.None
                        SourceSheet.Range(r0, 0).EntireRow.Delete(DeleteShiftDirection.Up)
                    End If

            End Select
        Next r0

    End Sub

    Friend Sub RemoveRealPageBreaks(ByVal wsheet As IWorksheet)

        Dim rr As Integer = 0

        'remove the complete header rows

        'added start type headers because otherwise below code does not find the start of the main header
        Do Until rr >= wsheet.UsedRange.Row + wsheet.UsedRange.RowCount
            Select Case wsheet.Cells(rr, 11).Text

                Case "<NORMAL_HEADER>", "<OPTION_HEADER>", "<SIMPLE_PAGE_BREAK>", "<FIRST_HEADER>",
                    "<START_NORMAL_HEADER>", "<START_OPTION_HEADER>"

                    wsheet.Cells((rr + 1) & ":" & (rr + 1)).EntireRow.Delete(DeleteShiftDirection.Up)

                Case Else
                    rr += 1

            End Select
        Loop

    End Sub

    ''' <summary>
    ''' Closes the current frame at row Where. The frame starts at StartingRowOfFrame, and the left
    ''' and right border styles of the reference row HeaderRefRow are copied down the frame's outer
    ''' and inner columns. A bottom line is then drawn across row Where when both outer edges match.
    ''' It reads StartingRowOfFrame before InsertAHeader replaces it, so it must be called before a
    ''' new header is inserted.
    ''' </summary>
    Private Sub CloseFrame(ByVal Where As Integer, ByVal MaxCol As Integer)
        '==============================================================================
        'purpose: close current frame by copying borders of header at bottom
        '==============================================================================
        Dim LeftColumn As Integer = 0
        Dim RightColumn As Integer = 0
        Dim TempStartingRow As Integer
        Dim TempEndingRow As Integer

        ' Frame never starts inside the first header.
        If StartingRowOfFrame < Rows.EndFirstHeader + 1 Then StartingRowOfFrame = Rows.EndFirstHeader + 1

        If Rows.StartBottomPage > 0 Then
            ' Frame may not run into the bottom block or a free area; Where is pulled back to the
            ' row just before them.
            If Where > Rows.StartBottomPage - 1 Then Where = Rows.StartBottomPage - 1
        End If

        If Rows.StartFreeArea > 0 AndAlso Where >= Rows.StartFreeArea Then
            If Rows.EndFreeArea = 0 OrElse Where <= Rows.EndFreeArea Then Where = Rows.StartFreeArea - 1
        End If

        TempStartingRow = StartingRowOfFrame
        TempEndingRow = Where

        '02.28 - Take the borders from the last header if any
        If HeaderRefRow > 0 Then

            ' Frame starting inside a free area gets no inner borders (temporary rows set to 0); a
            ' frame running into one stops its inner borders at the row before it.
            If Rows.StartFreeArea > 0 Then
                If StartingRowOfFrame >= Rows.StartFreeArea Then
                    If StartingRowOfFrame <= Rows.EndFreeArea OrElse Rows.EndFreeArea = 0 Then
                        TempStartingRow = 0
                        TempEndingRow = 0
                        GoTo changeRow
                    End If
                End If

                If Where >= Rows.StartFreeArea Then
                    If Where <= Rows.EndFreeArea OrElse Rows.EndFreeArea = 0 Then TempEndingRow = Rows.StartFreeArea - 1
                End If
            End If
changeRow:
            ' Only visible columns from 26 count: the first one gets the left edge, and the last
            ' one seen gets the right edge after the loop.
            For c0 As Integer = 26 To MaxCol
                If mBOQUser.Cells(0, c0).EntireColumn.Hidden = False Then
                    If LeftColumn = 0 Then
                        LeftColumn = c0
                        If StartingRowOfFrame <= Where Then

                            mBOQUser.Cells(StartingRowOfFrame, LeftColumn, Where, LeftColumn).Borders(BordersIndex.EdgeLeft).LineStyle = mBOQUser.Cells(HeaderRefRow, LeftColumn).Borders(BordersIndex.EdgeLeft).LineStyle
                            mBOQUser.Cells(StartingRowOfFrame, LeftColumn, Where, LeftColumn).Borders(BordersIndex.EdgeLeft).Weight = mBOQUser.Cells(HeaderRefRow, LeftColumn).Borders(BordersIndex.EdgeLeft).Weight
                            mBOQUser.Cells(StartingRowOfFrame, LeftColumn, Where, LeftColumn).Borders(BordersIndex.EdgeLeft).Color = mBOQUser.Cells(HeaderRefRow, LeftColumn).Borders(BordersIndex.EdgeLeft).Color
                        End If
                    End If

                    RightColumn = c0

                    ' Inner borders: every visible column gets both edges copied over the
                    ' temporary row range.
                    If TempStartingRow > 0 And TempEndingRow >= TempStartingRow Then

                        mBOQUser.Cells(TempStartingRow, c0, TempEndingRow, c0).Borders(BordersIndex.EdgeLeft).LineStyle = mBOQUser.Cells(HeaderRefRow, c0).Borders(BordersIndex.EdgeLeft).LineStyle
                        mBOQUser.Cells(TempStartingRow, c0, TempEndingRow, c0).Borders(BordersIndex.EdgeLeft).Weight = mBOQUser.Cells(HeaderRefRow, c0).Borders(BordersIndex.EdgeLeft).Weight
                        mBOQUser.Cells(TempStartingRow, c0, TempEndingRow, c0).Borders(BordersIndex.EdgeLeft).Color = mBOQUser.Cells(HeaderRefRow, c0).Borders(BordersIndex.EdgeLeft).Color

                        mBOQUser.Cells(TempStartingRow, c0, TempEndingRow, c0).Borders(BordersIndex.EdgeRight).LineStyle = mBOQUser.Cells(HeaderRefRow, c0).Borders(BordersIndex.EdgeRight).LineStyle
                        mBOQUser.Cells(TempStartingRow, c0, TempEndingRow, c0).Borders(BordersIndex.EdgeRight).Weight = mBOQUser.Cells(HeaderRefRow, c0).Borders(BordersIndex.EdgeRight).Weight
                        mBOQUser.Cells(TempStartingRow, c0, TempEndingRow, c0).Borders(BordersIndex.EdgeRight).Color = mBOQUser.Cells(HeaderRefRow, c0).Borders(BordersIndex.EdgeRight).Color
                    End If
                End If
            Next c0
            If RightColumn >= LeftColumn Then
                If StartingRowOfFrame <= Where Then
                    mBOQUser.Cells(StartingRowOfFrame, RightColumn, Where, RightColumn).Borders(BordersIndex.EdgeRight).LineStyle = mBOQUser.Cells(HeaderRefRow, RightColumn).Borders(BordersIndex.EdgeRight).LineStyle
                    mBOQUser.Cells(StartingRowOfFrame, RightColumn, Where, RightColumn).Borders(BordersIndex.EdgeRight).Weight = mBOQUser.Cells(HeaderRefRow, RightColumn).Borders(BordersIndex.EdgeRight).Weight
                    mBOQUser.Cells(StartingRowOfFrame, RightColumn, Where, RightColumn).Borders(BordersIndex.EdgeRight).Color = mBOQUser.Cells(HeaderRefRow, RightColumn).Borders(BordersIndex.EdgeRight).Color
                End If
            End If
        End If

        'draw a ligne on both the right and left bottom corners

        Dim L As SpreadsheetGear.LineStyle
        Dim R As SpreadsheetGear.LineStyle
        Dim C As System.Drawing.Color
        Dim C2 As System.Drawing.Color
        Dim WL As Integer
        Dim WR As Integer

        L = mBOQUser.Cells(Where, LeftColumn).Borders(BordersIndex.EdgeLeft).LineStyle
        R = mBOQUser.Cells(Where, RightColumn).Borders(BordersIndex.EdgeRight).LineStyle
        C = SpreadsheetGear.Drawing.Color.GetDrawingColor(mBOQUser.Cells(Where, LeftColumn).Borders(BordersIndex.EdgeLeft).Color)
        C2 = SpreadsheetGear.Drawing.Color.GetDrawingColor(mBOQUser.Cells(Where, RightColumn).Borders(BordersIndex.EdgeRight).Color)
        WL = mBOQUser.Cells(Where, LeftColumn).Borders(BordersIndex.EdgeLeft).Weight
        WR = mBOQUser.Cells(Where, RightColumn).Borders(BordersIndex.EdgeRight).Weight

        'border color and width check
        If L = R And L <> SpreadsheetGear.LineStyle.None And C = C2 And WL = WR Then
            ' Moves up past hidden rows so the bottom line lands on the last visible row of the
            ' frame.
            While Where >= 0
                If mBOQUser.Cells(Where, 0).EntireRow.Hidden Then Where -= 1 Else Exit While
            End While
            If Where >= 0 Then
                'SPG_550 - When the horizontal border (row left on focus in the loop because hidden row) preceding the row to be designated as bottom frame already exists and is applied till a cell before the 26th, include the situation where this upper horizontal border is at thick level by evaluating the presence of a line style
                If Where >= Rows.StartTotalHeader - 1 AndAlso Where <= Rows.EndTotalHeader OrElse (mBOQUser.Cells(Where, LeftColumn, Where, RightColumn).Borders(BordersIndex.EdgeBottom).LineStyleDefined AndAlso mBOQUser.Cells(Where, LeftColumn, Where, RightColumn).Borders(BordersIndex.EdgeBottom).LineStyle = SpreadsheetGear.LineStyle.None) Then
                    mBOQUser.Cells(Where, LeftColumn, Where, RightColumn).Borders(BordersIndex.EdgeBottom).LineStyle = L
                    mBOQUser.Cells(Where, LeftColumn, Where, RightColumn).Borders(BordersIndex.EdgeBottom).Color = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(C)
                    mBOQUser.Cells(Where, LeftColumn, Where, RightColumn).Borders(BordersIndex.EdgeBottom).Weight = WL
                    mBOQUser.Cells(Where, 12).Value = "<FRAME_CLOSED>"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies every picture of the template sheet tied to the header type onto the main sheet. Each
    ''' copy is shifted 26 columns right and FirstInsertionRow rows down, and keeps its offset
    ''' inside its cell and its picture settings. Every caller passes a type mapped below. Pictures
    ''' whose target row is hidden are skipped.
    ''' </summary>
    Private Sub PlaceImages(ByVal WhichHeader As HeaderType, ByVal FirstInsertionRow As Integer)

        Dim TargetSheet As IWorksheet = Nothing

        Dim Im As System.Drawing.Image
        Select Case WhichHeader
            Case HeaderType.MainHeader
                TargetSheet = HeaderSheet
            Case HeaderType.HeaderNormal
                TargetSheet = NextSheet
            Case HeaderType.HeaderOption, HeaderType.HeaderOptionWithoutPageBreak
                TargetSheet = OptionSheet
            Case HeaderType.BottomPages
                TargetSheet = BottomSheet
            Case HeaderType.WBSBottom
                TargetSheet = WBSBottomSheet
        End Select

        For Each p As SpreadsheetGear.Shapes.IShape In TargetSheet.Shapes

            ' Shapes that are not pictures give Nothing here and are skipped.
            Im = SpreadsheetGear.Drawing.Image.GetImage(p.PictureFormat)

            If Not IsNothing(Im) Then

                Dim PicBrightness As Double = p.PictureFormat.Brightness
                Dim PicColorType As Integer = p.PictureFormat.ColorType
                Dim PicContrast As Double = p.PictureFormat.Contrast
                Dim PicCropBottom As Double = p.PictureFormat.CropBottom
                Dim PicCropLeft As Double = p.PictureFormat.CropLeft
                Dim PicCropRight As Double = p.PictureFormat.CropRight
                Dim PicCropTop As Double = p.PictureFormat.CropTop
                Dim PicTransparencyColor As System.Drawing.Color = SpreadsheetGear.Drawing.Color.GetDrawingColor(p.PictureFormat.TransparencyColor)

                Dim PicHeight As Double = p.Height
                Dim PicWidth As Double = p.Width
                Dim SourceCell As IRange = p.TopLeftCell
                Dim oInfo As IWorksheetWindowInfo = TargetSheet.WindowInfo
                'Get the source object's top and left distance relative to it's parent cell
                Dim PicRowTop As Double = oInfo.RowToPoints(SourceCell.Row)
                Dim PicColumnLeft As Double = oInfo.ColumnToPoints(SourceCell.Column)
                ' Offsets from the cell corner keep the picture's exact position when its cell is
                ' moved to another sheet.
                Dim PicTopOffset As Double = p.Top - PicRowTop
                Dim PicLeftOffset As Double = p.Left - PicColumnLeft
                Dim SourceRow = SourceCell.Row
                Dim SourceColumn = SourceCell.Column
                Dim LineColorIndex As Integer = SourceCell.Interior.ColorIndex
                Dim ImageStream As IO.MemoryStream = New IO.MemoryStream()
                Dim ImageByteArray() As Byte
                Dim DestRow As Integer
                Dim DestColumn As Integer
                Dim myShape As SpreadsheetGear.Shapes.IShape

                ' Re-encoded as PNG bytes, which the AddPicture call below accepts.
                Im.Save(ImageStream, ImageFormat.Png) 'Need to do a conversion as PictureFormat.BlackAndWhite does not work - very suprising and not usual behaviour
                ImageByteArray = ImageStream.GetBuffer()

                'Paste the picture at the destination cell in the current sheet
                DestColumn = SourceColumn + 26
                DestRow = SourceRow + FirstInsertionRow

                If Not mBOQUser.Cells(DestRow, 0).EntireRow.Hidden Then

                    ' Position is the target cell's top-left corner plus the offset measured on
                    ' the template.
                    Dim DestCellRow As Double = mBOQUser.WindowInfo.RowToPoints(DestRow) + PicTopOffset
                    Dim DestCellCol As Double = mBOQUser.WindowInfo.ColumnToPoints(DestColumn) + PicLeftOffset

                    'Preserve The Picture Format
                    myShape = mBOQUser.Shapes.AddPicture(ImageByteArray, DestCellCol, DestCellRow, PicWidth, PicHeight)
                    myShape.PictureFormat.Brightness = PicBrightness
                    myShape.PictureFormat.ColorType = CType(PicColorType, PictureColorType)
                    myShape.PictureFormat.Contrast = PicContrast
                    myShape.PictureFormat.CropBottom = PicCropBottom
                    myShape.PictureFormat.CropLeft = PicCropLeft
                    myShape.PictureFormat.CropRight = PicCropRight
                    myShape.PictureFormat.CropTop = PicCropTop
                    myShape.PictureFormat.TransparencyColor = SpreadsheetGear.Drawing.Color.GetSpreadsheetGearColor(PicTransparencyColor)
                    myShape.PrintObject = True
                    myShape.Line.Visible = False

                    myShape.Placement = SpreadsheetGear.Shapes.Placement.FreeFloating
                End If
                ' Disposed for every picture read, placed or not.
                Im.Dispose()

            End If

        Next
    End Sub

    ''' <summary>
    ''' Returns a copy of the template sheet with all rows and columns shown; the caller must delete
    ''' it. When the template's used range is whole rows, each whole-row merge is first remade
    ''' across only the first NbCols columns, and columns from NbCols + 20 onward are deleted, so
    ''' copies stay within the report width. Callers pass MaxCol + 1 − 26 as NbCols.
    ''' </summary>
    Private Function AdaptMergingInHeaderSheetAndCreateTempSheet(ByVal HeaderSheet As IWorksheet, ByVal NbRows As Integer, ByVal NbCols As Integer) As IWorksheet
        If HeaderSheet.UsedRange.IsEntireRows Then

            For Each element As IRange In HeaderSheet.Cells(0, 0, NbRows - 1, NbCols - 1)
                If element.MergeArea.IsEntireRows Then
                    Dim TempArea As IRange = element.MergeArea
                    element.MergeArea.UnMerge()
                    HeaderSheet.Cells(TempArea.Row, 0, TempArea.Row + TempArea.RowCount - 1, NbCols - 1).Merge()
                End If
            Next
            HeaderSheet.Cells(0, NbCols + 20, 0, HeaderSheet.WorkbookSet.MaxColumns - 1).EntireColumn.Delete()
        End If

        Dim TempSheet As IWorksheet = CType(HeaderSheet.CopyAfter(HeaderSheet), IWorksheet)
        QDAPI.Common.ShowHideRowsAndColumns(TempSheet, "", True, False, False, "A1", False)

        Return TempSheet
    End Function

    ''' <summary>
    ''' Inserts a header, bottom block or break row of type WhichHeader at row Where and returns the
    ''' number of rows inserted, which PagerNext adds to its ToRow. Header row counts come from
    ''' GetNbRows of the template. Address strings such as "a:b" are 1-based, so "Where + 1" names
    ''' 0-based row Where. The main header ignores Where and always goes at row 10.
    ''' </summary>
    Friend Function InsertAHeader(ByVal wsheet As IWorksheet, ByVal Where As Integer, ByVal WhichHeader As HeaderType, ByVal MaxCol As Integer) As Integer
        '==============================================================================
        'purpose: insert the header type "WhichHeader" at row "Where" in worksheet 'wsheet'
        '         returns the count of rows inserted
        '==============================================================================

        'premature ending of frame
        Dim FrameHeight As Integer
        Dim TempSheet As IWorksheet = Nothing
        Dim NbCols As Integer = MaxCol + 1


        Select Case WhichHeader
            ' Main header goes at fixed row 10 (A1 row 11), matching the default StartFirstHeader
            ' of clRows.
            Case HeaderType.MainHeader
                FrameHeight = GetNbRows(HeaderSheet)

                If FrameHeight > 0 Then
                    'reinit starting row of frame
                    StartingRowOfFrame = 0

                    mBOQUser.Cells("11:" & 11 + FrameHeight - 1).EntireRow.Insert(InsertShiftDirection.Down)

                    Try
                        TempSheet = AdaptMergingInHeaderSheetAndCreateTempSheet(HeaderSheet, FrameHeight, NbCols - 26)

                        ' Ten rows and 26 columns are added to the copy so its cells line up with
                        ' main-sheet coordinates, letting one copy carry merges and formats.
                        TempSheet.Cells("1:10").EntireRow.Insert()
                        TempSheet.Cells("A:Z").EntireColumn.Insert()

                        TempSheet.Cells(10, 26, 10 + FrameHeight - 1, NbCols).Copy(mBOQUser.Cells(10, 26, 10 + FrameHeight - 1, NbCols))

                        For k As Integer = 10 To 10 + FrameHeight - 1
                            Dim sheetRowHeight As Double = TempSheet.Cells(k, 0).RowHeight
                            mBOQUser.Cells(k, 0).EntireRow.RowHeight = sheetRowHeight
                        Next

                    Catch ex As Exception
                        ' Fallback if the adapted copy fails: the template is copied straight,
                        ' without the realigned merges.
                        HeaderSheet.Cells(0, 0, FrameHeight - 1, NbCols - 26).Copy(mBOQUser.Cells(10, 26, 10 + FrameHeight - 1, NbCols))

                        For k As Integer = 0 To FrameHeight - 1
                            Dim sheetRowHeight As Double = HeaderSheet.Cells(k, 0).RowHeight
                            mBOQUser.Cells(k + 10, 0).EntireRow.RowHeight = sheetRowHeight
                        Next
                    Finally
                        If TempSheet IsNot Nothing Then
                            TempSheet.Delete()
                        End If
                    End Try

                    ' Multi-row headers get start and end markers; a one-row header gets a single
                    ' marker, which PagerNext and the Remove methods both recognise.
                    If FrameHeight > 1 Then
                        mBOQUser.Cells(10, 11).Value = "<START_FIRST_HEADER>"
                        mBOQUser.Cells(10 + FrameHeight - 1, 11).Value = "<END_FIRST_HEADER>"
                    Else
                        mBOQUser.Cells(10, 11).Value = "<FIRST_HEADER>"
                    End If
                    mBOQUser.Cells("11:" & 11 + FrameHeight - 1).EntireRow.Locked = True
                End If


                PlaceImages(WhichHeader, 10)
                Return FrameHeight
            ' Normal header: the frame above is closed first, then FrameHeight + 1 rows are
            ' inserted. Example: Where 200 and 4 template rows give break row 200 (5 points high),
            ' header rows 201 to 204 ending at 204, content resuming at 205 and a return of 5. The
            ' next page starts at 201.
            Case HeaderType.HeaderNormal

                'terminate previous frame so as to copy borders of header from this row
                CloseFrame(Where - 1, MaxCol)

                FrameHeight = GetNbRows(NextSheet)

                StartingRowOfFrame = Where + FrameHeight + 1

                mBOQUser.Cells(Where + 1 & ":" & Where + FrameHeight + 1).EntireRow.Insert(InsertShiftDirection.Down)

                PageBreakSheet.Cells(0, 0, 0, NbCols - 26).Copy(mBOQUser.Cells(Where, 26, Where, NbCols))

                'reinit height after this header
                mBOQUser.Cells(Where, 0).EntireRow.RowHeight = 5

                If FrameHeight > 0 Then
                    'memorize last used header border style for replication in closed frames
                    HeaderRefRow = Where + FrameHeight

                    NextSheet.Cells(0, 0, FrameHeight - 1, NbCols - 26).Copy(mBOQUser.Cells(Where + 1, 26, Where + FrameHeight, NbCols))
                    mBOQUser.Cells(Where, 11).Value = "<START_NORMAL_HEADER>"
                    mBOQUser.Cells(Where + FrameHeight, 11).Value = "<END_NORMAL_HEADER>"

                    For K As Integer = (Where + 1) To (Where + FrameHeight)
                        Dim sheetRowHeight As Double = NextSheet.Cells(K - (Where + 1), 0).RowHeight
                        mBOQUser.Cells(K, 0).EntireRow.RowHeight = sheetRowHeight
                    Next
                Else
                    ' Empty template: only the break row is inserted, marked as a single-row
                    ' header.
                    mBOQUser.Cells(Where, 11).Value = "<NORMAL_HEADER>"
                End If

                mBOQUser.Cells(Where + 1 & ":" & Where + FrameHeight + 1).EntireRow.Locked = True
                LastStartPageRow = Where + 1
                PlaceImages(WhichHeader, Where + 1)
                Return FrameHeight + 1

            ' Same layout as the normal header, using the option template.
            Case HeaderType.HeaderOption

                'terminate previous frame so as to copy borders of header from this row
                CloseFrame(Where - 1, MaxCol)

                FrameHeight = GetNbRows(OptionSheet)

                StartingRowOfFrame = Where + FrameHeight + 1

                mBOQUser.Cells(Where + 1 & ":" & Where + FrameHeight + 1).EntireRow.Insert(InsertShiftDirection.Down)

                PageBreakSheet.Cells(0, 0, 0, NbCols - 26).Copy(mBOQUser.Cells(Where, 26, Where, NbCols))

                'reinit height after this header
                mBOQUser.Cells(Where, 0).EntireRow.RowHeight = 5

                'duplicate the start of frame row height
                If FrameHeight > 0 Then
                    'memorize last used header border style for replication in closed frames
                    HeaderRefRow = Where + FrameHeight

                    OptionSheet.Cells(0, 0, FrameHeight - 1, NbCols - 26).Copy(mBOQUser.Cells(Where + 1, 26, Where + FrameHeight, NbCols))
                    mBOQUser.Cells(Where, 11).Value = "<START_OPTION_HEADER>"
                    mBOQUser.Cells(Where + FrameHeight, 11).Value = "<END_OPTION_HEADER>"

                    For K As Integer = (Where + 1) To (Where + FrameHeight)
                        Dim sheetRowHeight As Double = OptionSheet.Cells(K - (Where + 1), K - (Where + 1)).EntireRow.RowHeight
                        mBOQUser.Cells(K, 0).EntireRow.RowHeight = sheetRowHeight
                    Next K

                Else
                    mBOQUser.Cells(Where, 11).Value = "<OPTION_HEADER>"
                End If

                mBOQUser.Cells(Where + 1 & ":" & Where + FrameHeight + 1).EntireRow.Locked = True
                LastStartPageRow = Where + 1
                PlaceImages(WhichHeader, Where + 1)
                Return FrameHeight + 1

            'this sub is similar to case above except that it does not include the page break
            Case HeaderType.HeaderOptionWithoutPageBreak

                'terminate previous frame so as to copy borders of header from this row
                CloseFrame(Where - 1, MaxCol)

                FrameHeight = GetNbRows(OptionSheet)

                StartingRowOfFrame = Where + FrameHeight

                'duplicate the start of frame row height
                If FrameHeight > 0 Then
                    'memorize last used header border style for replication in closed frames
                    HeaderRefRow = Where + FrameHeight - 1

                    ' Content formerly at Where moves to Where + FrameHeight, the new frame start.
                    mBOQUser.Cells(Where + 1 & ":" & Where + FrameHeight).EntireRow.Insert(InsertShiftDirection.Down)

                    OptionSheet.Cells(0, 0, FrameHeight - 1, NbCols - 26).Copy(mBOQUser.Cells(Where, 26, Where + FrameHeight - 1, NbCols))     'duplicated on 04.54 to include the first row
                    If FrameHeight > 1 Then
                        mBOQUser.Cells(Where, 11).Value = "<START_OPTION_HEADER_NOBREAK>"
                        mBOQUser.Cells(Where + FrameHeight - 1, 11).Value = "<END_OPTION_HEADER>"
                    Else
                        mBOQUser.Cells(Where, 11).Value = "<OPTION_HEADER_NOBREAK>"
                    End If

                    For K As Integer = Where To Where + FrameHeight - 1
                        Dim sheetRowHeight As Double = OptionSheet.Cells(K - Where, 0).EntireRow.RowHeight
                        mBOQUser.Cells(K, 0).EntireRow.RowHeight = sheetRowHeight
                    Next

                    mBOQUser.Cells(Where + 1 & ":" & Where + FrameHeight).EntireRow.Locked = True
                    PlaceImages(WhichHeader, Where)
                End If

                Return FrameHeight

            ' Bottom block: no rows are inserted; the template is copied over rows starting at
            ' Where, which the caller takes past the used range. The temporary copy gets Where
            ' rows and 26 columns added so its coordinates match.
            Case HeaderType.BottomPages

                FrameHeight = GetNbRows(BottomSheet)
                If FrameHeight > 0 Then

                    Dim TempBottomSheet As IWorksheet = Nothing
                    Try
                        TempBottomSheet = AdaptMergingInHeaderSheetAndCreateTempSheet(BottomSheet, FrameHeight, NbCols - 26)
                        TempBottomSheet.Cells(0, 0, Where - 1, 0).EntireRow.Insert()
                        TempBottomSheet.Cells("A:Z").EntireColumn.Insert()
                        TempBottomSheet.Cells(Where, 26, Where + FrameHeight - 1, NbCols).Copy(mBOQUser.Cells(Where, 26, Where + FrameHeight - 1, NbCols))

                        For K As Integer = Where To Where + FrameHeight - 1
                            Dim sheetRowHeight As Double = TempBottomSheet.Cells(K, 0).EntireRow.RowHeight
                            mBOQUser.Cells(K, 0).EntireRow.RowHeight = sheetRowHeight
                        Next

                    Catch ex As Exception
                        ' Fallback copy straight from the template if preparing the temporary
                        ' sheet fails.
                        BottomSheet.Cells(0, 0, FrameHeight - 1, NbCols - 26).Copy(mBOQUser.Cells(Where, 26, Where + FrameHeight - 1, NbCols))

                        For K As Integer = Where To Where + FrameHeight - 1
                            Dim sheetRowHeight As Double = BottomSheet.Cells(K - Where, 0).EntireRow.RowHeight
                            mBOQUser.Cells(K, 0).EntireRow.RowHeight = sheetRowHeight
                        Next

                    Finally
                        If TempBottomSheet IsNot Nothing Then
                            TempBottomSheet.Delete()
                        End If
                    End Try

                    If FrameHeight > 1 Then
                        mBOQUser.Cells(Where, 11).Value = "<START_BOTTOM_PAGES>"
                        mBOQUser.Cells(Where + FrameHeight - 1, 11).Value = "<END_BOTTOM_PAGES>"
                    Else
                        mBOQUser.Cells(Where, 11).Value = "<BOTTOM_PAGES>"
                    End If

                    mBOQUser.Cells(Where + 1 & ":" & Where + FrameHeight).EntireRow.Locked = True

                End If
                PlaceImages(WhichHeader, Where)
                Return FrameHeight

            ' Same as the bottom block, using the WBS bottom template, but its rows are flagged
            ' with free-area markers in column 10, so PagerNext treats them as a free area.
            Case HeaderType.WBSBottom

                FrameHeight = GetNbRows(WBSBottomSheet)

                If FrameHeight > 0 Then

                    Dim TempBottomSheet As IWorksheet = Nothing
                    Try
                        TempBottomSheet = AdaptMergingInHeaderSheetAndCreateTempSheet(WBSBottomSheet, FrameHeight, NbCols - 26)
                        TempBottomSheet.Cells(0, 0, Where - 1, 0).EntireRow.Insert()
                        TempBottomSheet.Cells("A:Z").EntireColumn.Insert()
                        TempBottomSheet.Cells(Where, 26, Where + FrameHeight - 1, NbCols).Copy(mBOQUser.Cells(Where, 26, Where + FrameHeight - 1, NbCols))

                        For K As Integer = Where To Where + FrameHeight - 1
                            Dim sheetRowHeight As Double = TempBottomSheet.Cells(K, 0).EntireRow.RowHeight
                            mBOQUser.Cells(K, 0).EntireRow.RowHeight = sheetRowHeight
                        Next

                    Catch ex As Exception
                        WBSBottomSheet.Cells(0, 0, FrameHeight - 1, NbCols - 26).Copy(mBOQUser.Cells(Where, 26, Where + FrameHeight - 1, NbCols))

                        For K As Integer = Where To Where + FrameHeight - 1
                            Dim sheetRowHeight As Double = WBSBottomSheet.Cells(K - Where, 0).EntireRow.RowHeight
                            mBOQUser.Cells(K, 0).EntireRow.RowHeight = sheetRowHeight
                        Next

                    Finally
                        If TempBottomSheet IsNot Nothing Then
                            TempBottomSheet.Delete()
                        End If
                    End Try

                    If FrameHeight > 1 Then
                        mBOQUser.Cells(Where, 10).Value = "<START_FREE_AREA>"
                        mBOQUser.Cells(Where + FrameHeight - 1, 10).Value = "<END_FREE_AREA>"
                    Else
                        mBOQUser.Cells(Where, 10).Value = "<FREE_AREA>"
                    End If

                    mBOQUser.Cells(Where + 1 & ":" & Where + FrameHeight).EntireRow.Locked = True

                End If
                PlaceImages(WhichHeader, Where)
                Return FrameHeight

            ' Single break row of 5 points with the break template. On the main sheet it closes
            ' the frame and starts the next page below it; on other sheets the row is laid out
            ' from column 0 and flagged in the shifted column MaxCol − 26 + 2.
            Case HeaderType.SimplePageBreak

                If wsheet Is mBOQUser Then
                    'terminate previous frame so as to copy borders of header from this row
                    CloseFrame(Where - 1, MaxCol)

                    'only for main report (pages separated) there is a specific treatment when there is a pagebreak in 26th column
                    If Where + 1 > StartingRowOfFrame Then StartingRowOfFrame = Where + 1

                    wsheet.Cells(Where + 1 & ":" & Where + 1).EntireRow.Insert(InsertShiftDirection.Down)

                    PageBreakSheet.Cells(0, 0, 0, NbCols - 26).Copy(wsheet.Cells(Where, 26, Where, NbCols))

                    wsheet.Cells(Where, 11).Value = "<SIMPLE_PAGE_BREAK>"

                    'reinit height after this header
                    wsheet.Cells(Where, 0).EntireRow.RowHeight = 5

                    LastStartPageRow = Where + 1

                Else
                    'progressive display (on view 'Page by page') on main report + other sheets
                    wsheet.Cells(Where + 1 & ":" & Where + 1).EntireRow.Insert(InsertShiftDirection.Down)
                    PageBreakSheet.Cells(0, 0, 0, NbCols - 26).Copy(wsheet.Cells(Where, 0, Where, NbCols - 26))
                    wsheet.Cells(Where, MaxCol - 26 + 2).Value = "<SIMPLE_PAGE_BREAK>"

                    'reinit height after this header
                    wsheet.Cells(Where, 0).EntireRow.RowHeight = 5
                End If
                ' One row is inserted in either case.
                Return 1

            Case Else
                Return 0

        End Select

    End Function

    ''' <summary>
    ''' Index of the last used row, not a count: used rows 0 to 4 give 4. Header copies take
    ''' template rows 0 to this value minus 1.
    ''' </summary>
    Friend Function GetNbRows(ByVal Sheet As IWorksheet) As Integer
        Return Sheet.UsedRange.Row + Sheet.UsedRange.RowCount - 1
    End Function

    'As printing uses points format and user inputs mm values in print settings, so 1 inch = 25.4 mm (setup is based in imperial system)
    Friend Function ConvertMM2Points(mm As Double) As Double
        ' 72 points per inch and 25.4 mm per inch: 10 mm gives 28.35 points.
        Return mm * 72 / 25.4
    End Function

    Friend Function ConvertPoints2MM(points As Double) As Double
        ' 36 points give 12.7 mm.
        Return points * 25.4 / 72
    End Function

    Friend Function Convert100thInches2MM(HundredthOfInches As Double) As Double
        ' 827 hundredths of an inch give 210.06 mm.
        Return HundredthOfInches / 100 * 25.4
    End Function

    ''' <summary>
    ''' Recopies the current template content onto headers already inserted between the start of the
    ''' normal area and the last paged row, without inserting rows. The result lines up only when
    ''' each header has the same row count as its template now has. Updates are suspended meanwhile
    ''' and always resumed.
    ''' </summary>
    Public Sub RepaintHeaders()
        Dim MaxCol As Integer = PagerVars.MaxCol
        Dim NbRowsInNextSheet As Integer = GetNbRows(NextSheet)
        Dim NbRowsInOptionSheet As Integer = GetNbRows(OptionSheet)
        ActiveWorkbookSet.BeginUpdate()
        Try
            For K As Integer = Rows.StartNormalArea To PagerVars.CurrentRow 'Last row for which dynamic calculation of area properties has been done
                Select Case mBOQUser.Cells(K, 11).Text
                    Case "<NORMAL_HEADER>", "<OPTION_HEADER>"
                        ' Single break rows get the break template only.
                        PageBreakSheet.Cells(0, 0, 0, MaxCol - 26).Copy(mBOQUser.Cells(K, 26, K, MaxCol))
                    Case "<START_NORMAL_HEADER>"
                        PageBreakSheet.Cells(0, 0, 0, MaxCol - 26).Copy(mBOQUser.Cells(K, 26, K, MaxCol))
                        NextSheet.Cells(0, 0, NbRowsInNextSheet - 1, MaxCol - 26).Copy(mBOQUser.Cells(K + 1, 26, K + NbRowsInNextSheet, MaxCol))
                    Case "<START_OPTION_HEADER>"
                        PageBreakSheet.Cells(0, 0, 0, MaxCol - 26).Copy(mBOQUser.Cells(K, 26, K, MaxCol))
                        OptionSheet.Cells(0, 0, NbRowsInOptionSheet - 1, MaxCol - 26).Copy(mBOQUser.Cells(K + 1, 26, K + NbRowsInOptionSheet, MaxCol))
                    ' Option headers without a break start on the marker row itself, so the
                    ' template is copied from K rather than K + 1.
                    Case "<START_OPTION_HEADER_NOBREAK>", "<OPTION_HEADER_NOBREAK>"
                        OptionSheet.Cells(0, 0, NbRowsInOptionSheet - 1, MaxCol - 26).Copy(mBOQUser.Cells(K, 26, K + NbRowsInOptionSheet - 1, MaxCol))
                End Select
            Next K
        Finally
            ActiveWorkbookSet.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the first header with the current template and returns the net row change. Example:
    ''' an old header on rows 10 to 15 (6 rows) replaced by 4 template rows returns −2. Rows
    ''' boundaries are not updated here, so the caller must apply the returned change.
    ''' </summary>
    Friend Function ReplaceMainheader(ByVal Maxcol As Integer) As Integer
        Dim NbInsertedRows As Integer

        Try
            ActiveWorkbookSet.BeginUpdate()
            NbInsertedRows = 0
            ' With no first header recorded nothing is deleted and the result is just the inserted
            ' row count.
            If Rows.EndFirstHeader > 0 Then
                NbInsertedRows -= (Rows.EndFirstHeader - Rows.StartFirstHeader + 1)
                mBOQUser.Cells(Rows.StartFirstHeader, 0, Rows.EndFirstHeader, 0).EntireRow.Delete()
            End If


            NbInsertedRows += InsertAHeader(mBOQUser, Rows.StartFirstHeader, HeaderType.MainHeader, Maxcol)

            ' Pastes the formats of the new header rows onto themselves; the range spans from
            ' StartFirstHeader to the old end plus the net change, here rows 10 to 13.
            If Rows.EndFirstHeader + NbInsertedRows >= Rows.StartFirstHeader Then
                'use of entirerows to avoid excluding merge pictures starting in column A
                Dim TempMergerange As IRange = mBOQUser.UsedRange.Intersect(mBOQUser.Cells(Rows.StartFirstHeader, 0, Rows.EndFirstHeader + NbInsertedRows, 0).EntireRow)

                If TempMergerange IsNot Nothing Then
                    TempMergerange.Copy(TempMergerange, PasteType.Formats, PasteOperation.None, False, False)
                End If
            End If
        Finally
            ActiveWorkbookSet.EndUpdate()
        End Try
        Return NbInsertedRows

    End Function

    ''' <summary>
    ''' Deletes the bottom block and appends the current bottom template at the first row after the
    ''' used range, then re-pastes its formats onto itself. It returns the row where the block
    ''' starts, or 0 when the template is empty.
    ''' </summary>
    Friend Function ReplaceBottomPages() As Integer
        Dim StartBottomPages As Integer
        'original code was 'SERVER_GetMaxColumn() + 1, changed to MaxCol+1 not to overflow in case of zoom
        Dim CurrentColumn As Integer = PagerVars.MaxCol + 1

        If Rows.StartBottomPage > 0 Then
            mBOQUser.Cells(Rows.StartBottomPage, 0, mBOQUser.UsedRange.RowCount - 1, 0).EntireRow.Delete()
        End If

        StartBottomPages = mBOQUser.UsedRange.RowCount
        ' Passing MaxCol + 1 makes the copied block one column wider than the pages the pager
        ' records.
        If InsertAHeader(mBOQUser, StartBottomPages, HeaderType.BottomPages, CurrentColumn) > 0 Then

            Dim TempMergerange As IRange = mBOQUser.UsedRange.Intersect(mBOQUser.Cells(StartBottomPages, 0, mBOQUser.UsedRange.Row + mBOQUser.UsedRange.RowCount - 1, 0).EntireRow)

            If TempMergerange IsNot Nothing Then
                TempMergerange.Copy(TempMergerange, PasteType.Formats, PasteOperation.None, False, False)
            End If

            Return StartBottomPages
        Else
            Return 0
        End If


    End Function
    ''' <summary>
    ''' Entire rows of the free area when both of its boundaries are known; Nothing otherwise, and
    ''' also when any call here throws.
    ''' </summary>
    Friend Function GetFreeArea() As IRange
        Try
            If mBOQUser IsNot Nothing AndAlso Rows IsNot Nothing AndAlso Rows.StartFreeArea > 0 AndAlso Rows.EndFreeArea > 0 Then
                Return mBOQUser.Range(Rows.StartFreeArea, 0, Rows.EndFreeArea, 0).EntireRow
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Area boundaries as 0-based rows, where 0 means not found yet; the first header start
    ''' defaults to 10, the fixed insertion row of the main header.
    ''' </summary>
    Public Class clRows
        Public StartFirstHeader As Integer = 10
        Public EndFirstHeader As Integer = 0
        Public StartNormalArea As Integer = 0
        Public EndNormalArea As Integer = 0
        Public StartTotalHeader As Integer = 0
        Public EndTotalHeader As Integer = 0
        Public StartFreeArea As Integer = 0
        Public EndFreeArea As Integer = 0
        Public StartOptionalArea As Integer = 0
        Public EndOptionalArea As Integer = 0
        Public StartBottomPage As Integer = 0
        Public EndBottomPage As Integer = 0

    End Class

    ''' <summary>
    ''' Marker rows found by GetRowPositions; -1 means not found.
    ''' </summary>
    Public Class RowPositions
        Friend START_TOTAL_AREA As Integer = -1
        Friend START_OPTION_AREA As Integer = -1
        Friend START_FIRST_HEADER As Integer = -1
        Friend END_FIRST_HEADER As Integer = -1
        Friend START_OPTION_HEADER As Integer = -1
    End Class

    ''' <summary>
    ''' Kinds of row block passed to PagerNext; it treats MainHeader, OptionHeader, Bottom and
    ''' FreeArea as merge-aware, and Bottom also as the closing block.
    ''' </summary>
    Public Enum ETypeOfRows
        MainHeader
        OptionHeader
        Bottom
        NormalRows
        OptionRows
        FreeArea
        OptionBottom
        WbsBottom
    End Enum

End Class
End Namespace
