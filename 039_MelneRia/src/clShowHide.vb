Imports System.Windows.Forms
Imports SpreadsheetGear
Imports SpreadsheetGear.Controls
Imports SpreadsheetGear.Windows.Forms
Imports QDAPI

''' <summary>
''' Shows and hides rows and columns of protected estimate sheets. A mouse-down on the outline area
''' records the hidden rows or columns and unprotects the sheet. Mouse-up starts a 20 ms timer,
''' whose tick reprotects the sheet and compares hidden states to move the italic level marker.
''' </summary>
Public Class clShowHide
    Private WhichSheet As EWhichSheet
    Enum EWhichSheet
        Overhead
        OverheadReport
        Nomenclatures
        ' The names the estimate windows (part 037) use for the same sheets: the overhead views
        ' (their active sheet, all their sheets), the nomenclatures, the overhead reports.
        ActiveSheet = Overhead
        AllSheets = Overhead
        Nomen = Nomenclatures
        Report = OverheadReport
    End Enum
    Private m_wbView As MyWorkbookView
    Private m_estimate As Estimate
    Private password As String = ""
    Public Delegate Sub SetActionBusyDelegate(ByVal SetBusy As Boolean)
    Public Delegate Sub ShowHideInUserColumnsDelegate()
    Private SheetLeftUnprotected As IWorksheet
    Private MustProtectWhenTimerExpires As Boolean = False
    Private WithEvents ProtectSheetTimer As New Timer
    Private SetActionBusy As SetActionBusyDelegate
    Private IsActionBusy As IsActionBusyDelegate
    Private ShowHideInUserColumns As ShowHideInUserColumnsDelegate
    Public Delegate Function GetNotAllowedSheetsDelegate() As List(Of String)
    Private GetNotAllowedSheets As GetNotAllowedSheetsDelegate
    Public Delegate Function IsActionBusyDelegate() As Boolean
    Private PreviouslyHiddenRows As New List(Of Integer)
    Private CurrentlyHiddenRows As New List(Of Integer)
    Private PreviouslyHiddenColumns As New List(Of Integer)
    Private CurrentlyHiddenColumns As New List(Of Integer)
    ''' <summary>
    ''' These flags are set at mouse-down and cleared by HandleOutlineStorage.
    ''' </summary>
    Private CheckOutlineRowThumbNails As Boolean = False
    Private CheckOutlineColumnThumbNails As Boolean = False
    Private CheckOutlineRows As Boolean = False
    Private CheckOutlineColumns As Boolean = False
    Public Sub New(ByVal WhichSheet As EWhichSheet,
                   ByVal wbview As MyWorkbookView,
                   ByVal estimate As Estimate,
                   Optional ByVal SetActionBusy As SetActionBusyDelegate = Nothing,
                   Optional ByVal IsActionBusy As IsActionBusyDelegate = Nothing,
                   Optional ByVal ShowHideInUserColumns As ShowHideInUserColumnsDelegate = Nothing,
                   Optional ByVal GetNotAllowedSheets As GetNotAllowedSheetsDelegate = Nothing)
        Me.m_wbView = wbview
        Me.m_estimate = estimate
        Me.WhichSheet = WhichSheet
        ' Only OverheadReport sheets use a password. Every other kind uses the empty default.
        If WhichSheet = EWhichSheet.OverheadReport Then
            password = "<SHEET_PROTECTION_PASSWORD>"
        End If
        ' A 20 ms delay after mouse-up. The tick handler disables the timer, so each start gives
        ' one tick.
        ProtectSheetTimer.Interval = 20
        Me.SetActionBusy = SetActionBusy
        Me.IsActionBusy = IsActionBusy
        Me.ShowHideInUserColumns = ShowHideInUserColumns
        Me.GetNotAllowedSheets = GetNotAllowedSheets
        wbview.AFterMouseUp = AddressOf AfterMouseUp
    End Sub
    ''' <summary>
    ''' Starts the timer only if a mouse-down in the heading area recorded a sheet. The tick then
    ''' runs after the click has been handled.
    ''' </summary>
    Public Sub AfterMouseUp()
        If Not IsNothing(SheetLeftUnprotected) Then
            ProtectSheetTimer.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Editing or forced unhide shows all scanned rows. Only a forced unhide also unhides
    ''' user-sheet rows and columns outside the visible area.
    ''' </summary>
    Public Sub ShowHideInUserColumns1(ByVal ForceUnhide As Boolean, ByVal CurrentlyEditing As Boolean, ByVal Currentsheet As IWorksheet)
        If IsNothing(m_wbView) OrElse m_wbView.IsDisposed Then
            Exit Sub
        End If
        ' Calculation is set to manual while rows change, then restored in Finally. BeginUpdate is
        ' always paired with EndUpdate.
        Dim oldCalc As Calculation = m_wbView.ActiveWorkbookSet.Calculation
        Try
            m_wbView.BeginUpdate()
            m_wbView.ActiveWorkbookSet.Calculation = Calculation.Manual
            Dim b As Boolean = ForceUnhide Or CurrentlyEditing
            If b Then
                m_estimate.ShowHideInUserColumns(m_wbView.ActiveWorkbook, password, b)
                HideShowDependingOnValues(CurrentlyEditing, Currentsheet, , b, True)
                UnhideUserSheets(, ForceUnhide)
            Else
                m_estimate.ShowHideInUserColumns(m_wbView.ActiveWorkbook, password, b)
                HideShowDependingOnValues(CurrentlyEditing, Currentsheet, , b, True)
            End If
        Finally
            If oldCalc <> 0 Then
                m_wbView.ActiveWorkbookSet.Calculation = oldCalc
            End If
            m_wbView.EndUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' With Sheet = Nothing, every user sheet is handled. Rows above and below
    ''' QDV_System_VisibleArea, and columns left and right of it, are unhidden; the area itself is
    ''' left as it is. Each sheet's protection is restored afterwards.
    ''' </summary>
    Public Sub UnhideUserSheets(Optional ByVal Sheet As IWorksheet = Nothing, Optional ByVal ForcedUnhide As Boolean = False)
        If IsNothing(m_wbView) Then
            Exit Sub
        End If
        ' Without a forced unhide the bounds stay at 65536 rows and 256 columns. A forced unhide
        ' extends them to the workbook set's maximums.
        Dim CurrentMaxRow As Integer = 65536
        Dim CurrentMaxCol As Integer = 256
        If ForcedUnhide Then
            CurrentMaxRow = m_wbView.ActiveWorkbookSet.MaxRows
            CurrentMaxCol = m_wbView.ActiveWorkbookSet.MaxColumns
        End If
        For Each sheet1 As IWorksheet In m_wbView.ActiveWorkbook.Worksheets()
            If Not IsNothing(Sheet) AndAlso Sheet IsNot sheet1 Then
                Continue For
            End If
            If Not Estimate.IsUserSheet(sheet1) Then
                Continue For
            End If
            Dim Protect As Boolean = sheet1.ProtectContents
            If Protect Then
                sheet1.Unprotect(password)
            End If
            'OK, here we have a user sheet which needs unhiding 
            Dim visiblearea As IName = sheet1.Names("QDV_System_VisibleArea")
            If Not IsNothing(visiblearea) Then
                If Not IsNothing(visiblearea.RefersToRange) Then
                    If Not IsNothing(visiblearea) AndAlso Not IsNothing(visiblearea.RefersToRange) Then
                        If visiblearea.RefersToRange.Row > 0 Then
                            Dim r As IRange = sheet1.Cells(0, 0, visiblearea.RefersToRange.Row - 1, 0)
                            r.EntireRow.Hidden = False
                        End If
                        If visiblearea.RefersToRange.Column > 0 Then
                            Dim r As IRange = sheet1.Cells(0, 0, 0, visiblearea.RefersToRange.Column - 1)
                            r.EntireColumn.Hidden = False
                        End If
                        ' s1 and s2 are the last row and column of the area. Example: Row = 10 and
                        ' RowCount = 5 give s1 = 14, so rows from 15 to the bound are unhidden.
                        Dim s1 As Integer = visiblearea.RefersToRange.Row + visiblearea.RefersToRange.RowCount - 1
                        Dim s2 As Integer = visiblearea.RefersToRange.Column + visiblearea.RefersToRange.ColumnCount - 1
                        If s1 < CurrentMaxRow - 1 Then
                            Dim r As IRange = sheet1.Cells(s1 + 1, 0, CurrentMaxRow - 1, 0)
                            r.EntireRow.Hidden = False
                        End If
                        If s2 < CurrentMaxCol - 1 Then
                            Dim r As IRange = sheet1.Cells(0, s2 + 1, 0, CurrentMaxCol - 1)
                            r.EntireColumn.Hidden = False
                        End If
                    End If
                Else
                    If ForcedUnhide Then
                        ' Without a visible area, only rows and columns beyond the 65536 x 256
                        ' grid are unhidden, so hiding inside that grid is kept.
                        Dim r As IRange = sheet1.Cells(65536, 0, CurrentMaxRow - 1, 0)
                        r.EntireRow.Hidden = False
                        r = sheet1.Cells(0, 256, 0, CurrentMaxCol - 1)
                        r.EntireColumn.Hidden = False
                    End If
                End If
            Else
                If ForcedUnhide Then
                    Dim r As IRange = sheet1.Cells(65536, 0, CurrentMaxRow - 1, 0)
                    r.EntireRow.Hidden = False
                    r = sheet1.Cells(0, 256, 0, CurrentMaxCol - 1)
                    r.EntireColumn.Hidden = False
                End If
            End If
            If Protect Then
                sheet1.Protect(password)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Visits visible sheets, or only worksheet when given, and dispatches on the IV2 marker. Each
    ''' sheet's protection state is restored afterwards.
    ''' </summary>
    Public Sub HideShowDependingOnValues(ByVal CurrentlyEditing As Boolean, ByVal CurrentSheet As IWorksheet,
                                                Optional ByVal worksheet As IWorksheet = Nothing, Optional ByVal ForcedShow As Boolean = False, Optional ByVal AllowUnhide As Boolean = True)
        If IsNothing(m_wbView) OrElse m_wbView Is Nothing OrElse m_wbView.ActiveWorkbook Is Nothing Then
            Exit Sub
        End If
        Try
            m_wbView.BeginUpdate()
            For Each sheet As IWorksheet In m_wbView.ActiveWorkbook.Worksheets()
                If sheet.Visible <> SheetVisibility.Visible Then
                    Continue For
                End If
                If Not IsNothing(worksheet) AndAlso worksheet IsNot sheet Then
                    Continue For
                End If

                Dim b As String = sheet.Cells("IV2").Text
                If b = "MATERIAL" OrElse b = "WORKFORCE" OrElse b = "TIMEFRAMEM" OrElse b = "TIMEFRAMEW" Then
                    Dim CurrentlyProtected As Boolean = sheet.ProtectContents
                    Dim num_rows As Integer = m_estimate.GetNbOfRows(sheet)
                    If CurrentlyProtected Then
                        sheet.Unprotect(password)
                    End If
                    ' Zero-based selection column: 2 by default, 8 for WORKFORCE, 7 for
                    ' TIMEFRAMEW.
                    Dim ColSelected As Integer = 2 'Col "Item"
                    If sheet.Cells("IV2").Text = "WORKFORCE" Then
                        ColSelected = 8 'Col "Selected" for workforce
                    ElseIf sheet.Cells("IV2").Text = "TIMEFRAMEW" Then
                        ColSelected = 7
                    End If

                    For section As Integer = 0 To 2 'first subsection = materials,secondary subsection= labor, third = extras
                        ' 100 means no collapsed level is in effect. An italic cell in column 255
                        ' marks its row's level as collapsed. Deeper rows after it are hidden
                        ' until a non-italic row at the same or a shallower level resets the
                        ' value.
                        Dim LowestHiddenRow As Integer = 100
                        ' The three subsections are stacked num_rows + 3 rows apart from row 11.
                        ' Example: with num_rows = 20 they start at rows 11, 34 and 57, and the
                        ' scanned rows are 12-30, 35-53 and 58-76.
                        Dim SubSectionStartRow As Integer = 11 + (num_rows + 3) * section
                        ' The second subsection is skipped when Hat is False.
                        If m_estimate.Hat = False And section = 1 Then
                            Continue For
                        End If
                        Dim FirstRowOfSection As Integer = SubSectionStartRow + 1
                        Dim LastRowOfSection As Integer = SubSectionStartRow + num_rows - 1
                        For SubTotalRow As Integer = FirstRowOfSection To LastRowOfSection
                            If sheet.UsedRange(SubTotalRow, 255).Font.Italic() Then
                                If LowestHiddenRow > sheet.UsedRange(SubTotalRow, ColSelected).EntireRow.OutlineLevel Then
                                    LowestHiddenRow = sheet.UsedRange(SubTotalRow, ColSelected).EntireRow.OutlineLevel
                                End If
                            Else
                                If LowestHiddenRow >= sheet.UsedRange(SubTotalRow, ColSelected).EntireRow.OutlineLevel Then
                                    LowestHiddenRow = 100
                                End If
                            End If
                            If sheet.UsedRange(SubTotalRow, ColSelected).EntireRow.OutlineLevel > LowestHiddenRow Then
                                If sheet.UsedRange(SubTotalRow, ColSelected).EntireRow.Hidden = False Then
                                    sheet.UsedRange(SubTotalRow, ColSelected).EntireRow.Hidden = True
                                End If
                            ElseIf sheet.Cells("IJ1").Value = 1 OrElse ForcedShow OrElse
                                (CurrentlyEditing AndAlso CurrentSheet Is sheet) OrElse sheet.Cells(SubTotalRow, ColSelected).Text <> "" Then
                                If AllowUnhide Then
                                    sheet.Cells(SubTotalRow, 0).EntireRow.Hidden = False
                                End If
                            Else
                                sheet.Cells(SubTotalRow, 0).EntireRow.Hidden = True
                            End If
                        Next
                    Next
                    If CurrentlyProtected Then
                        sheet.Protect(password)
                    End If
                    Continue For
                End If
                If b <> "CASHDATA" Then
                    Continue For
                End If
                Dim CurrentlyProtected0 As Boolean = sheet.ProtectContents
                If CurrentlyProtected0 Then
                    sheet.Unprotect(password)
                End If
                ' And binds tighter than Or, so this reads ForcedShow Or (CurrentlyEditing And
                ' CurrentSheet Is sheet).
                If ForcedShow Or CurrentlyEditing And CurrentSheet Is sheet Then
                    ' Shows the rows from the last Header_Liabilities before Total_Outcome through
                    ' Total_Outcome, searching column 8 from row 11. If either marker is missing
                    ' or out of order, nothing is shown.
                    Dim headerCount As Integer = 0
                    Dim totalCount As Integer = 0
                    For i As Integer = 11 To sheet.UsedRange.RowCount - 1
                        If sheet.Cells(i, 8).Text = "Header_Liabilities" Then
                            headerCount = i
                        ElseIf sheet.Cells(i, 8).Text = "Total_Outcome" Then
                            totalCount = i
                            Exit For
                        End If
                    Next
                    If headerCount > 0 And totalCount > headerCount Then
                        sheet.Range(headerCount, 0, totalCount, 0).EntireRow.Hidden = False
                    End If
                Else
                    ' Hides rows flagged HIDEROW in column 17, only inside the liabilities and
                    ' outcome blocks. A header row is checked too, but a total row is not. Rows
                    ' are never unhidden here.
                    Dim InLiabilities As Boolean = False
                    For i As Integer = 11 To sheet.UsedRange.RowCount - 1
                        If sheet.Cells(i, 8).Text = "Header_Liabilities" Then
                            InLiabilities = True
                        ElseIf sheet.Cells(i, 8).Text = "Total_Liabilities" Then
                            InLiabilities = False
                        ElseIf sheet.Cells(i, 8).Text = "Header_Outcome" Then
                            InLiabilities = True
                        ElseIf sheet.Cells(i, 8).Text = "Total_Outcome" Then
                            InLiabilities = False
                            Exit For
                        End If
                        If InLiabilities AndAlso sheet.Cells(i, 17).Text = "HIDEROW" Then
                            sheet.Range(i, 0).EntireRow.Hidden = True
                        End If
                    Next
                End If
                If CurrentlyProtected0 Then
                    sheet.Protect(password)
                End If
            Next
        Finally
            m_wbView.EndUpdate()
        End Try
    End Sub

    Public Sub HandleMouseDownForOutlines(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If IsNothing(m_wbView) OrElse e.Button <> System.Windows.Forms.MouseButtons.Left OrElse IsNothing(m_wbView.ActiveWorksheet) _
            OrElse m_wbView.ActiveWorksheet.WindowInfo.DisplayOutline = False Then
            Exit Sub
        End If
        If Not GetNotAllowedSheets Is Nothing Then
            Dim notallowedsheets As List(Of String) = GetNotAllowedSheets.Invoke()
            If notallowedsheets.Contains(m_wbView.ActiveWorksheet.Name) Then
                Exit Sub
            End If
        End If
        ' The bottom 18 pixels count as the tab strip when tabs are shown, so clicks there are
        ' ignored.
        If m_wbView.ActiveWorkbookWindowInfo.DisplayWorkbookTabs AndAlso e.Y > m_wbView.Size.Height - 18 Then
            Exit Sub
        End If
        Dim ColumnHeadHeightInPix As Double
        Dim ColumnHeadWidthInPix As Double
        Dim RowHeadWidthInPix As Double
        Dim RowHeadHeightInPix As Double
        If m_wbView.ActiveWorksheetWindowInfo.DisplayHeadings Then
            m_wbView.RangeToLocation(m_wbView.ActiveWorksheetWindowInfo.ScrollRow, m_wbView.ActiveWorksheetWindowInfo.ScrollColumn, RowHeadWidthInPix, RowHeadHeightInPix, RangeLocationFlags.ColumnHeadings)
            m_wbView.RangeToLocation(-1, -1, ColumnHeadWidthInPix, ColumnHeadHeightInPix, RangeLocationFlags.ColumnHeadings)
        Else
            m_wbView.RangeToLocation(m_wbView.ActiveWorksheetWindowInfo.ScrollRow, m_wbView.ActiveWorksheetWindowInfo.ScrollColumn,
                                            ColumnHeadWidthInPix, ColumnHeadHeightInPix)
        End If
        ' Nomenclatures and WBS sheets take no hidden-state snapshot, but still get the temporary
        ' unprotect below.
        If WhichSheet <> EWhichSheet.Nomenclatures AndAlso m_wbView.ActiveWorksheet.Cells("IV2").Text <> "WBS" Then
            If m_wbView.ActiveWorksheetWindowInfo.DisplayHeadings Then
                If e.X < ColumnHeadWidthInPix AndAlso e.Y < ColumnHeadHeightInPix Then
                    'must protect and remember sheet in timer
                ElseIf e.X < ColumnHeadWidthInPix AndAlso e.Y > ColumnHeadHeightInPix AndAlso e.Y < RowHeadHeightInPix Then
                    'Mouse click on an outline button element to the left of the first row
                    'the thing to do is find out what are the currently hidden rows to compare to the ones hidden after the user click on the outline button,
                    'and store them
                    CheckOutlineRowThumbNails = True
                    GetCurrentlyHiddenRows(m_wbView.ActiveWorksheet, PreviouslyHiddenRows)
                ElseIf e.Y < ColumnHeadHeightInPix AndAlso e.X > ColumnHeadWidthInPix AndAlso e.X < RowHeadWidthInPix Then
                    'exactly the same thing but with a click on a "column button thumbnail"
                    CheckOutlineColumnThumbNails = True
                    GetCurrentlyHiddenColumns(m_wbView.ActiveWorksheet, PreviouslyHiddenColumns)
                ElseIf e.X < ColumnHeadWidthInPix Then
                    'Mouse click on a + or - above the RowHead
                    CheckOutlineRows = True
                    GetCurrentlyHiddenRows(m_wbView.ActiveWorksheet, PreviouslyHiddenRows)
                ElseIf e.Y < ColumnHeadHeightInPix Then
                    'Last case: mouse click on a + or - to the left of the ColumnHead
                    CheckOutlineColumns = True
                    GetCurrentlyHiddenColumns(m_wbView.ActiveWorksheet, PreviouslyHiddenColumns)
                End If
            Else
                If e.X < ColumnHeadWidthInPix AndAlso e.Y < ColumnHeadHeightInPix Then
                Else
                    If e.X < ColumnHeadWidthInPix Then
                        CheckOutlineRows = True
                        GetCurrentlyHiddenRows(m_wbView.ActiveWorksheet, PreviouslyHiddenRows)
                    ElseIf e.Y < ColumnHeadHeightInPix Then
                        CheckOutlineColumns = True
                        GetCurrentlyHiddenColumns(m_wbView.ActiveWorksheet, PreviouslyHiddenColumns)
                    End If
                End If
            End If
        End If
        ' Any click left of or above the heading bounds unprotects the sheet so the view can apply
        ' the outline change. The sheet is recorded even when it was unprotected, so the timer
        ' still runs HandleOutlineStorage. Only sheets that were protected are reprotected.
        If e.X < ColumnHeadWidthInPix OrElse e.Y < ColumnHeadHeightInPix Then
            Dim protect As Boolean = m_wbView.ActiveWorksheet.ProtectContents
            If protect Then
                m_wbView.ActiveWorksheet.Unprotect(password)
                MustProtectWhenTimerExpires = True
                SheetLeftUnprotected = m_wbView.ActiveWorksheet
            Else
                MustProtectWhenTimerExpires = False
                SheetLeftUnprotected = m_wbView.ActiveWorksheet
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the list, then scans from row 0 to the last used row. When summary rows are below,
    ''' the scan runs bottom-up. HandleOutlineStorage acts only on the first newly hidden or newly
    ''' shown entry, so this order decides which summary row gets marked.
    ''' </summary>
    Private Sub GetCurrentlyHiddenRows(ByVal worksheet As IWorksheet, ByVal ListOfHiddenRows As List(Of Integer))
        ListOfHiddenRows.Clear()
        Dim start As Integer = 0
        Dim [end] As Integer = worksheet.UsedRange.Row + worksheet.UsedRange.RowCount - 1
        Dim step1 As Integer = 1
        If worksheet.Outline.SummaryRow = SummaryRow.Below Then
            start = [end]
            [end] = 0
            step1 = -1
        End If
        For i As Integer = start To [end] Step step1
            If worksheet.Cells(i, 0).EntireRow.Hidden Then
                ListOfHiddenRows.Add(i)
            End If
        Next
    End Sub

    Private Sub GetCurrentlyHiddenColumns(ByVal worksheet As IWorksheet, ByVal ListOfHiddenColumns As List(Of Integer))
        ListOfHiddenColumns.Clear()
        Dim start As Integer = 0
        Dim [end] As Integer = worksheet.UsedRange.Column + worksheet.UsedRange.ColumnCount - 1
        Dim step1 As Integer = 1
        If worksheet.Outline.SummaryColumn = SummaryColumn.Right Then
            start = [end]
            [end] = 0
            step1 = -1
        End If
        For i As Integer = start To [end] Step step1
            If worksheet.Cells(0, i).EntireColumn.Hidden Then
                ListOfHiddenColumns.Add(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Compares the hidden rows or columns recorded at mouse-down with the state after the click.
    ''' At most one flag is handled, in the order row thumbnails, column thumbnails, row +/-, column
    ''' +/-. The Finally block reprotects the sheet and clears every flag, including after the Exit
    ''' Sub exits below.
    ''' </summary>
    Friend Sub HandleOutlineStorage()
        Dim worksheet As IWorksheet = Me.SheetLeftUnprotected
        If worksheet Is Nothing Then
            Exit Sub
        End If
        Dim ForceProtect As Boolean = worksheet.ProtectContents
        Try
            If ForceProtect Then
                worksheet.Unprotect(password)
            End If
            If CheckOutlineRowThumbNails Then
                'OK,the procedure should be as follows: we first get the new list of hidden rows/
                'then, we look at which are the shown rows: this might mean new shown rows or formerly hidden rows are just shown
                'new hidden rows might just be shown rows of higher OutlineLevel. In this case one can do nothing
                'reformerly hidden rows might be anywhere in the list and might be of lower or higher OutlineLevel if they are gone.
                'Thus,with two subcases : a) the lowest outline level of they first hidden rows is higher than the newly hidden ones. 
                'in that case, show the new level as it is the lowest of hidden rows (example : shown ,show, show, shown -> shown, show, shown, shown 
                '(use the latter)
                'if in case (a) the smallest outline level of the former hidden rows is higher than the smallest outline level of the newly shown rows,
                'in that case do not do anything (this is the condition detailed in the following paragraph)
                'else (case b)  if the smallest outline level of the previously hidden rows is higher than the newly hidden ones,
                ' show the former in that level (example show show shown shown -> show shown shown, so show ==> shown shown shown use this one)
                'example 4 : previously : show shown shown shown shown, newly show shown shown shown show : 
                'here one shows former and does not show anything if new ones have higher levels
                'If none of the previously shown rows is now shown, do nothing. This is not possible, thus dDoing nothing can be skipped.



                'to summarise: we get which rows are newly shown, only detect new hidden row if lower than the lowest of the previously hidden rows and in that case
                'show the previous rows at the lower level. If the lowest single previuosly hidden row has a higher level than the largest one of the shwon rows
                'then also show the previously hidden row with lowest level
                GetCurrentlyHiddenRows(worksheet, CurrentlyHiddenRows)
                ' 100 means nothing is newly hidden. Otherwise the value is one less than the
                ' shallowest newly hidden level. Example: newly hidden rows at levels 3 and 2 give
                ' 1, and ShowLevelChangedForRow marks level 1.
                Dim LowestShownLevel As Integer = 100
                For Each n As Integer In CurrentlyHiddenRows
                    If PreviouslyHiddenRows.Contains(n) Then
                        Continue For
                    End If
                    Dim level As Integer = worksheet.Cells(n, 0).EntireRow.OutlineLevel
                    If LowestShownLevel > level - 1 Then
                        LowestShownLevel = level - 1
                    End If
                Next
                If LowestShownLevel < 100 Then
                    ShowLevelChangedForRow(worksheet, LowestShownLevel)
                Else
                    ' Nothing was newly hidden, so the deepest newly shown level is used. If it
                    ' stays 0, nothing changed and nothing is marked.
                    LowestShownLevel = 0

                    For Each n As Integer In PreviouslyHiddenRows
                        If CurrentlyHiddenRows.Contains(n) Then
                            Continue For
                        End If
                        Dim level As Integer = worksheet.Cells(n, 0).EntireRow.OutlineLevel
                        If LowestShownLevel < level Then
                            LowestShownLevel = level
                        End If
                    Next
                    If LowestShownLevel > 0 Then
                        ShowLevelChangedForRow(worksheet, LowestShownLevel)
                    End If
                End If
            ElseIf CheckOutlineColumnThumbNails Then
                'Like with the rows above, we deal with a +/- button to the left of the first column.
                'Logically, the thing to do is the same : get the lists of previously and newly hidden columns and compare them. 
                'We follow the following procedure. We get which columns are newly shown, only detect new hidden column if lower than the lowest of the 
                'previously hidden columns and in that case
                'show the previous columns at the lower level. If the lowest single previuosly hidden column has a higher level than the largest one of the shwon columns
                'then also show the previously hidden column with lowest level
                GetCurrentlyHiddenColumns(worksheet, CurrentlyHiddenColumns)
                Dim LowestShownLevel As Integer = 100
                LowestShownLevel = 100
                For Each n As Integer In CurrentlyHiddenColumns
                    If PreviouslyHiddenColumns.Contains(n) Then
                        Continue For
                    End If
                    Dim level As Integer = worksheet.Cells(0, n).EntireColumn.OutlineLevel
                    If LowestShownLevel > level - 1 Then
                        LowestShownLevel = level - 1
                    End If
                Next
                If LowestShownLevel < 100 Then
                    ShowLevelChangedForColumn(worksheet, LowestShownLevel)
                Else
                    LowestShownLevel = 0

                    For Each n As Integer In PreviouslyHiddenColumns
                        If CurrentlyHiddenColumns.Contains(n) Then
                            Continue For
                        End If
                        Dim level As Integer = worksheet.Cells(0, n).EntireColumn.OutlineLevel
                        If LowestShownLevel < level Then
                            LowestShownLevel = level
                        End If
                    Next
                    If LowestShownLevel > 0 Then
                        ShowLevelChangedForColumn(worksheet, LowestShownLevel)
                    End If
                End If
            ElseIf CheckOutlineRows Then
                'In this case we clicked on a (+) or (-) sign so as to hide  or show one or several rows
                'We must determine the current level of hidden rows and compare them to one lower. IF we see some rows have been hidden, we compare whether 
                'there are more than in the initial list, then there must be a button to the left of the RowHead (the grey part) which has been cliked to get 
                'to more hidden rows. We then want to set the font to Italic for the outline level of the button which was clicked.
                'If the current number of hidden rows is smaller than previously, there must have been a mouse click on a button. If so, we set the font back
                'to Not Italic. How do we find which buton it is ? Well, it must be the level button which no longer hides rows. 
                'For instance, if Level 1 and 2 and 3 hide rows, a click which from 1 drops a level must have been on level2 button, which is the one which only shows rows now.
                'Similarly, clicking a + button which reveals the last level of rows, produces a new set of rows not hidden which are displayed and hides no rows, so the button which was clicked is
                'the one of one level lower and is not hiding the newly displayed rows. Thus its italic activation must be deactivated

                Dim VariableRow As Integer = -1
                ' VariableRow holds a column index. On user sheets it is the first column of the
                ' first used row whose text is {SCANROWS}. On the listed estimate sheets it is
                ' column 255.
                If Estimate.IsUserSheet(worksheet) Then
                    For c As Integer = 0 To worksheet.UsedRange.ColumnCount - 1
                        If Not IsNothing(worksheet.UsedRange(0, c)) AndAlso
                        worksheet.UsedRange(0, c).Text.ToUpper = "{SCANROWS}" Then
                            VariableRow = worksheet.UsedRange(0, c).Column
                            Exit For
                        End If

                    Next
                Else
                    Dim b1 As String = worksheet.Cells("IV2").Text
                    If b1 = "MATERIAL" Or b1 = "WORKFORCE" Or b1 = "TIMEFRAMEM" Or b1 = "TIMEFRAMEW" Or b1 = "LIST BOX" Then
                        VariableRow = 255
                    End If
                End If
                If VariableRow >= 0 Then
                    GetCurrentlyHiddenRows(worksheet, CurrentlyHiddenRows)
                    For Each n As Integer In CurrentlyHiddenRows
                        If PreviouslyHiddenRows.Contains(n) Then
                            Continue For
                        End If
                        ' The summary row sits next to the first newly hidden row: above it when
                        ' summaries are above, below it otherwise. Only that one summary row is
                        ' marked italic.
                        If worksheet.Outline.SummaryRow = SummaryRow.Above Then
                            worksheet.Cells(n - 1, VariableRow).Font.Italic() = True
                        Else
                            worksheet.Cells(n + 1, VariableRow).Font.Italic() = True
                        End If
                        Exit Sub
                    Next
                    ' Reached only when nothing was newly hidden. The summary row of the first
                    ' newly shown row loses its italic mark.
                    For Each n As Integer In PreviouslyHiddenRows
                        If CurrentlyHiddenRows.Contains(n) Then
                            Continue For
                        End If
                        If worksheet.Outline.SummaryRow = SummaryRow.Above Then
                            worksheet.Cells(n - 1, VariableRow).Font.Italic() = False
                        Else
                            worksheet.Cells(n + 1, VariableRow).Font.Italic() = False
                        End If
                        Exit Sub
                    Next
                End If
            ElseIf CheckOutlineColumns Then
                ' VariableColumn holds the row index of {SCANCOLUMNS} in the first used column.
                ' With no Exit For, the last match wins.
                Dim VariableColumn As Integer = -1
                If Estimate.IsUserSheet(worksheet) Then
                    For r As Integer = 0 To worksheet.UsedRange.RowCount - 1
                        If Not IsNothing(worksheet.UsedRange(r, 0)) AndAlso
                        worksheet.UsedRange(r, 0).Text.ToUpper = "{SCANCOLUMNS}" Then
                            VariableColumn = worksheet.UsedRange(r, 0).Row
                        End If
                    Next
                End If
                If VariableColumn >= 0 Then
                    GetCurrentlyHiddenColumns(Me.SheetLeftUnprotected, CurrentlyHiddenColumns)
                    For Each n As Integer In CurrentlyHiddenColumns
                        If PreviouslyHiddenColumns.Contains(n) Then
                            Continue For
                        End If
                        If worksheet.Outline.SummaryColumn = SummaryColumn.Left Then
                            worksheet.Cells(VariableColumn, n - 1).Font.Italic() = True
                        Else
                            worksheet.Cells(VariableColumn, n + 1).Font.Italic() = True
                        End If
                        Exit Sub
                    Next
                    For Each n As Integer In PreviouslyHiddenColumns
                        If CurrentlyHiddenColumns.Contains(n) Then
                            Continue For
                        End If
                        If worksheet.Outline.SummaryColumn = SummaryColumn.Left Then
                            worksheet.Cells(VariableColumn, n - 1).Font.Italic() = False
                        Else
                            worksheet.Cells(VariableColumn, n + 1).Font.Italic() = False
                        End If
                        Exit Sub
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are reported, and the Finally block still restores protection and resets the
            ' flags, so the next click starts clean.
            Utility.MyError(ex, True)
        Finally
            'set the sheet protection status to protected
            If ForceProtect Then
                worksheet.Protect(password)
            End If
            CheckOutlineRowThumbNails = False
            CheckOutlineColumnThumbNails = False
            CheckOutlineRows = False
            CheckOutlineColumns = False
        End Try
    End Sub

    ''' <summary>
    ''' Marks rows at exactly this level italic in the marker column and clears the mark on
    ''' shallower rows; deeper rows are left untouched. Protection is restored before the overhead
    ''' step and the callback run.
    ''' </summary>
    Public Sub ShowLevelChangedForRow(ByVal worksheet As IWorksheet, ByVal level As Integer)
        Dim ForceProtect As Boolean = worksheet.ProtectContents
        Try
            If ForceProtect Then
                worksheet.Unprotect(password)
            End If
            Dim VariableRow As Integer = -1
            If Estimate.IsUserSheet(worksheet) Then
                For c As Integer = 0 To worksheet.UsedRange.ColumnCount - 1
                    If Not IsNothing(worksheet.UsedRange(0, c)) AndAlso
                        worksheet.UsedRange(0, c).Text.ToUpper = "{SCANROWS}" Then
                        ' With no Exit For, the last {SCANROWS} in the first used row wins.
                        VariableRow = c
                    End If
                Next
            Else
                Dim b1 As String = worksheet.Cells("IV2").Text
                If b1 = "MATERIAL" Or b1 = "WORKFORCE" Or b1 = "TIMEFRAMEM" Or b1 = "TIMEFRAMEW" Or b1 = "LIST BOX" Then
                    VariableRow = 255
                End If
            End If
            If VariableRow >= 0 Then
                Try
                    ' The busy flag brackets the loop, and Finally always resets it.
                    If Not SetActionBusy Is Nothing Then
                        SetActionBusy(True)
                    End If
                    For Each row As IRange In worksheet.UsedRange.Rows
                        If row.OutlineLevel < level Then
                            row.Cells(0, VariableRow).Font.Italic() = False
                        ElseIf row.OutlineLevel = level Then
                            row.Cells(0, VariableRow).Font.Italic() = True
                        End If
                    Next
                Finally
                    If Not SetActionBusy Is Nothing Then
                        SetActionBusy(False)
                    End If
                End Try
            End If
        Finally
            If ForceProtect Then
                worksheet.Protect(password)
            End If
        End Try
        ' Overhead task rows are re-evaluated only when Hat is False.
        If m_estimate.Hat = False Then
            Try
                If Not SetActionBusy Is Nothing Then
                    SetActionBusy(True)
                End If
                'hides rows for S' overhead
                m_estimate.ShowHideOverheadTaskRows(worksheet)
            Finally
                If Not SetActionBusy Is Nothing Then
                    SetActionBusy(False)
                End If
            End Try
        End If
        If Not ShowHideInUserColumns Is Nothing Then
            ShowHideInUserColumns()
        End If
    End Sub

    ''' <summary>
    ''' Column version of ShowLevelChangedForRow. It applies to user sheets only and uses the row
    ''' holding {SCANCOLUMNS}, last match wins. There is no busy flag and no overhead step.
    ''' </summary>
    Public Sub ShowLevelChangedForColumn(ByVal worksheet As IWorksheet, ByVal level As Integer)
        Dim ForceProtect As Boolean = worksheet.ProtectContents
        Try
            If ForceProtect Then
                worksheet.Unprotect(password)
            End If
            If Estimate.IsUserSheet(worksheet) Then
                Dim VariableRow As Integer = -1
                For r As Integer = 0 To worksheet.UsedRange.RowCount - 1
                    If Not IsNothing(worksheet.UsedRange(r, 0)) AndAlso
                        worksheet.UsedRange(r, 0).Text.ToUpper = "{SCANCOLUMNS}" Then
                        VariableRow = r
                    End If
                Next
                If VariableRow >= 0 Then
                    For Each column As IRange In worksheet.UsedRange.Columns
                        If column.OutlineLevel < level Then
                            column.Cells(VariableRow, 0).Font.Italic() = False
                        ElseIf column.OutlineLevel = level Then
                            column.Cells(VariableRow, 0).Font.Italic() = True
                        End If
                    Next
                End If
            End If
        Finally
            If ForceProtect Then
                worksheet.Protect(password)
            End If
        End Try
        If Not ShowHideInUserColumns Is Nothing Then
            ShowHideInUserColumns()
        End If
    End Sub

    ''' <summary>
    ''' One-shot: the timer is disabled before anything else. The sheet is reprotected first, so
    ''' HandleOutlineStorage finds it protected and wraps its own edits in an unprotect/protect
    ''' pair, leaving the sheet protected at the end. Exceptions here are swallowed.
    ''' SheetLeftUnprotected is always cleared, so later mouse-ups do not restart the timer.
    ''' </summary>
    Private Sub ProtectSheetTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProtectSheetTimer.Tick
        ProtectSheetTimer.Enabled = False
        If Not IsNothing(SheetLeftUnprotected) Then
            Try
                If MustProtectWhenTimerExpires Then
                    SheetLeftUnprotected.Protect(password)
                End If
                HandleOutlineStorage()
                If Not ShowHideInUserColumns Is Nothing Then
                    ShowHideInUserColumns()
                End If
            Catch ex As Exception
            End Try
        End If
        SheetLeftUnprotected = Nothing
    End Sub

End Class
