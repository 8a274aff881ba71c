' Shows an outlined list, copied from a source worksheet, in a pop-up form placed over a cell of a
' host workbook view, and lets the user pick one entry from it. The Load handler copies the rows
' between row 11 and a marker row into the form's own protected sheet. It then filters them
' against an optional allowed list, sizes and places the form, and reveals the path to a
' preselected mnemonic. Mouse and keyboard handlers then expand or collapse outline branches,
' unprotecting the sheet only while each change runs, or pick a leaf row. Each closing path in
' this class goes through QuitTimer: its Tag holds the picked mnemonic and name to write back
' through the host view, or Nothing to close without writing.
Imports SpreadsheetGear
Imports SpreadsheetGear.Controls
Imports SpreadsheetGear.Windows.Forms

Public Class StructuredListBox
    ''' <summary>
    ''' Carries the picked mnemonic and name in QuitTimer.Tag until the tick handler writes them to
    ''' the host view.
    ''' </summary>
    Private Class timerinfo
        Public Mnemonic As String = ""
        Public Name As String = ""
        Public Sub New(Mnemonic As String, Name As String)
            Me.Mnemonic = Mnemonic
            Me.Name = Name
        End Sub
    End Class


    ''' <summary>
    ''' Load makes each shape by hiding columns. Columns 0 and 2 both hold mnemonics and column 1
    ''' holds names, so NamesAndMnemonics, for example, hides column 0 and shows names followed by
    ''' the column-2 copy of the mnemonic.
    ''' </summary>
    Public Enum DataShapeInList
        MnemonicsOnly
        MnemonicsAndNames
        NamesOnly
        NamesAndMnemonics
        ' The names the estimate windows (part 037) use for the same shapes; a kind or ID is a
        ' mnemonic. The WBS names follow the list box settings 2 to 5 as the others do.
        OnlyID = MnemonicsOnly
        KindID = MnemonicsOnly
        KindsAndIDsAndParentIDs = MnemonicsOnly
        IDAndName = MnemonicsAndNames
        KindName = MnemonicsAndNames
        KindsAndParentIDs = MnemonicsAndNames
        NameAndID = NamesAndMnemonics
        NameKind = NamesAndMnemonics
        IDsAndKinds = NamesAndMnemonics
        OnlyName = NamesOnly
        Name = NamesOnly
        KindsAndIDs = NamesOnly
    End Enum
    ''' <summary>
    ''' Source worksheet the list is read from; this class only reads it.
    ''' </summary>
    Private Sheet As IWorksheet

    Private ShowWhat As DataShapeInList = DataShapeInList.MnemonicsAndNames
    ''' <summary>
    ''' Stays Nothing until Load runs, which is why MouseDown checks it before touching the sheet.
    ''' </summary>
    Private Target As IWorksheet = Nothing
    ''' <summary>
    ''' Set only at the very end of a complete Load; KeyDown, SelectFullRow and ProtectTimer do
    ''' nothing until then, so a Load that stops early leaves those paths inert.
    ''' </summary>
    Private Initialized As Boolean = False
    Private ZoomFactor As Integer = 100
    ''' <summary>
    ''' Matched trimmed and case-insensitively against column 0.
    ''' </summary>
    Private SelectMnemonic As String = ""
    ''' <summary>
    ''' Host view: it supplies the active-cell coordinates used to size and place the form, and it
    ''' receives the picked values through SetTextInCell.
    ''' </summary>
    Private wbView As MyWorkbookView
    ''' <summary>
    ''' Kept because the DoubleClick handler receives no mouse position of its own.
    ''' </summary>
    Private LastMouseX As Integer = 0
    ''' <summary>
    ''' Set by a leaf pick or by Escape; losing focus or finding no marker row leaves them as they
    ''' were.
    ''' </summary>
    Friend ReturnedMnemonic As String = ""
    Friend ReturnedName As String = ""
    Friend Canceled As Boolean = False

    ''' <summary>
    ''' When Nothing, rows are not filtered by value and only rows blank in column 0 are dropped.
    ''' </summary>
    Dim AllowedValues As List(Of String)


    ''' <summary>
    ''' Only stores the arguments; all sheet work waits for Load, which needs the sheet of
    ''' WorkbookView1.
    ''' </summary>
    Sub New(SheetToReadFrom As IWorksheet, ShowWhat As DataShapeInList, ZoomFactor As Integer, SelectMnemonic As String,
            wbview As MyWorkbookView, Optional AllowedValues As List(Of String) = Nothing)

        InitializeComponent()
        Sheet = SheetToReadFrom
        Me.ShowWhat = ShowWhat
        Me.ZoomFactor = ZoomFactor
        Me.SelectMnemonic = SelectMnemonic
        wbView = wbview
        Me.AllowedValues = AllowedValues


    End Sub

    Private Sub StructuredListBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Target = WorkbookView1.ActiveSheet
        Target.WorkbookSet.BackgroundCalculation = False
        Target.WindowInfo.DisplayHeadings = False
        Target.Workbook.WindowInfo.DisplayWorkbookTabs = False
        Target.WindowInfo.DisplayOutline = True
        Target.Outline.SummaryRow = SummaryRow.Above
        WorkbookView1.ExtraColor = Color.White

        ' Only these five texts in cell IV2 of the source sheet make a list; for any other text
        ' Load stops before anything is copied or Initialized is set.
        Dim ListType As String = Sheet.Cells("IV2").Text
        If ListType = "MATERIAL" OrElse ListType = "WORKFORCE" OrElse ListType = "TIMEFRAMEM" OrElse
           ListType = "TIMEFRAMEW" OrElse ListType = "LIST BOX" Then
        Else
            Exit Sub
        End If

        'Find Last Row
        Dim LastRow As Integer = 0
        ' LastRow stays 0 when no marker is found, which is why 0 serves as the not-found value
        ' below.
        For i As Integer = 12 To Sheet.UsedRange.RowCount - 1
            If Sheet.Cells(i, 255).Text = "TOTAL CORE ESTIMATE" Then
                LastRow = i
                Exit For
            End If
        Next

        ' Without a marker row the form closes on the next QuitTimer tick, and the Nothing Tag
        ' means nothing is written back.
        If LastRow = 0 Then
            'there was na list box module
            QuitTimer.Tag = Nothing
            QuitTimer.Enabled = True
            Exit Sub
        End If

        'Copy content
        CopyMnemonics(Sheet, Target, 0, LastRow - 2)
        ' Source rows 11 to LastRow-2 land at target rows 0 to LastRow-13; for example, a marker
        ' at row 20 copies rows 11..18 into rows 0..7.
        CopyNames(Sheet, Target, 1, LastRow - 2)
        CopyMnemonics(Sheet, Target, 2, LastRow - 2)
        Target.Range(0, 0, LastRow - 2 - 11, 0).EntireRow.AutoFit()
        Target.Range(0, 0, LastRow - 2 - 11, 2).Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle.None
        Target.Range(0, 0, LastRow - 2 - 11, 2).Borders(BordersIndex.EdgeTop).LineStyle = LineStyle.None
        Target.Range(0, 0, LastRow - 2 - 11, 2).Borders(BordersIndex.EdgeBottom).LineStyle = LineStyle.None
        ' The columns are autofitted last, so their widths follow the copied content rather than
        ' the widths set in CopyMnemonics and CopyNames.
        Target.Range(0, 0, LastRow - 2 - 11, 2).EntireColumn.AutoFit()
        Select Case ShowWhat
            Case DataShapeInList.MnemonicsOnly
                Target.Range(0, 1, 0, 2).EntireColumn.Hidden = True
            Case DataShapeInList.MnemonicsAndNames
                Target.Range(0, 2, 0, 2).EntireColumn.Hidden = True
            Case DataShapeInList.NamesOnly
                Target.Range(0, 0, 0, 0).EntireColumn.Hidden = True
                Target.Range(0, 2, 0, 2).EntireColumn.Hidden = True
            Case DataShapeInList.NamesAndMnemonics
                Target.Range(0, 0, 0, 0).EntireColumn.Hidden = True
        End Select

        'Set Indent distance (so we can see what to collapse and what to expand
        Dim MaximumLevel As Integer = 1
        ' Outline levels are copied row by row with the same 11-row offset, because the copies
        ' above carry only formats and values. MaximumLevel later widens the form for deeper
        ' outlines.
        For i As Integer = 11 To LastRow - 2

            Target.Range(i - 11, 0).EntireRow.OutlineLevel = Sheet.Range(i, 0).EntireRow.OutlineLevel
            If MaximumLevel < Target.Range(i - 11, 0).EntireRow.OutlineLevel() Then MaximumLevel = Target.Range(i - 11, 0).EntireRow.OutlineLevel()
        Next
        Target.UsedRange.Locked = True

        ' The filter walks upward from the last row, so deleting a run below row i never shifts
        ' rows still to be visited. EndOfDelete marks the bottom of the current run of unwanted
        ' rows and StartOfDelete its top. The run is deleted once a kept row is reached above it.
        ' Row 0 is never a candidate, so any run still pending when the walk reaches row 0 is
        ' deleted there.
        Dim StartOfDelete As Integer = -1
        Dim EndOfDelete As Integer = -1
        ' Outline levels of ancestors still owed to a kept row. Each kept row adds every level
        ' below its own, so a kept level-3 row adds 0, 1 and 2.
        Dim ValuesFound As New List(Of Integer)

        For i = Target.UsedRange.RowCount - 1 To 0 Step -1
            If (i > 0) AndAlso ((Target.Range(i, 0).Text.Trim = "") OrElse (AllowedValues IsNot Nothing AndAlso Not AllowedValues.Contains(Target.Range(i, 0).Text))) Then
                ' An unwanted row whose level is owed is the nearest ancestor above a kept row, so
                ' it stays as a header. Its level is removed so that only one row per level is
                ' kept. For example, above a kept level-3 row, an unlisted level-2 row stays,
                ' while an unlisted level-3 row further up is deleted.
                If AllowedValues IsNot Nothing AndAlso ValuesFound.Contains(Target.Range(i, 0).EntireRow.OutlineLevel) Then
                    'We hebben een danger, de eerste lijn, die nog in waarden filter voorkomt

                    'Delete previous empty lines
                    If StartOfDelete > -1 And EndOfDelete >= StartOfDelete Then _
                        Target.Range(StartOfDelete, 0, EndOfDelete, 0).EntireRow.Delete(DeleteShiftDirection.Up)
                    EndOfDelete = -1
                    ValuesFound.Remove(Target.Range(i, 0).EntireRow.OutlineLevel)
                    Continue For
                End If

                'end or start of deletion
                If EndOfDelete = -1 Then EndOfDelete = i
                StartOfDelete = i
            Else
                'his line must remain
                'Copy from endofdelete to startofdelete
                If StartOfDelete > -1 And EndOfDelete >= StartOfDelete Then _
                    Target.Range(StartOfDelete, 0, EndOfDelete, 0).EntireRow.Delete(DeleteShiftDirection.Up)
                EndOfDelete = -1
                If AllowedValues IsNot Nothing Then
                    For l As Integer = 0 To Target.Range(i, 0).EntireRow.OutlineLevel - 1
                        If Not ValuesFound.Contains(l) Then ValuesFound.Add(l)
                    Next
                End If
            End If
        Next

        ' Hidden columns count as zero width, so the required width covers only the visible
        ' columns.
        Dim wr0 As Integer = Target.Range(0, 0).EntireColumn.Width
        Dim w1 As Integer = Target.Range(0, 1).EntireColumn.Width
        Dim w2 As Integer = Target.Range(0, 2).EntireColumn.Width
        If Target.Range(0, 0).EntireColumn.Hidden Then wr0 = 0
        If Target.Range(0, 1).EntireColumn.Hidden Then w1 = 0
        If Target.Range(0, 2).EntireColumn.Hidden Then w2 = 0

        Target.Workbook.WindowInfo.DisplayHorizontalScrollBar = False

        Target.WindowInfo.Zoom = ZoomFactor
        Dim Margins As Double = 0
        Dim FrameMargin As Double = 4
        ' A flat outline adds no margin; otherwise the margin is 4 plus 13 per level, so
        ' MaximumLevel 3 gives 43.
        If MaximumLevel > 1 Then Margins = 4 + MaximumLevel * 13
        Target.Workbook.WindowInfo.DisplayVerticalScrollBar = True

        ' The summed row height is held between 21 and 380 before the zoom scales it.
        Dim TotalHeight As Double = 0
        For l As Integer = 0 To Target.UsedRange.RowCount - 1
            TotalHeight += Target.Range(l, 0).EntireRow.Height
        Next
        If TotalHeight > 380 Then TotalHeight = 380
        FrameMargin += 17


        If TotalHeight < 21 Then TotalHeight = 21

        Dim CellX As Integer
        Dim MaxX As Integer
        Dim CellY As Integer
        Dim MaxY As Integer
        ' wbView fills CellX, MaxX, CellY and MaxY; MaxX minus CellX is the width the form may
        ' use.
        wbView.GetCoordinatesOfActivecell(CellX, MaxX, CellY, MaxY, Nothing)

        Dim AvailableWidthMax As Integer = MaxX - CellX

        ' Example: widths 30, 60 and 0 with one outline level at zoom 100 give (90*4/3+0)*1+21 =
        ' 141.
        Dim requiredWidth As Integer = ((wr0 + w1 + w2) * (4 / 3) + Margins) * (ZoomFactor / 100) + FrameMargin

        ' While the form would be narrower than allowed, all visible columns grow in 10% steps
        ' until the width reaches the available width. With the 141 example and 200 available, the
        ' factor stops near 1.5 and the width is about 201, just past the limit.
        If requiredWidth < AvailableWidthMax Then
            Dim FactorPerformed As Double = 1
            While requiredWidth < AvailableWidthMax
                FactorPerformed += 0.1
                requiredWidth = ((wr0 * FactorPerformed + w1 * FactorPerformed + w2 * FactorPerformed) * (4 / 3) + Margins) * (ZoomFactor / 100) + FrameMargin
            End While
            If wr0 > 0 Then Target.Range(0, 0).EntireColumn.ColumnWidth = Target.Range(0, 0).EntireColumn.ColumnWidth * FactorPerformed
            If w1 > 0 Then Target.Range(0, 1).EntireColumn.ColumnWidth = Target.Range(0, 1).EntireColumn.ColumnWidth * FactorPerformed
            If w2 > 0 Then Target.Range(0, 2).EntireColumn.ColumnWidth = Target.Range(0, 2).EntireColumn.ColumnWidth * FactorPerformed
            ' Rows are refit because wider columns change the height of wrapped text.
            Target.Range(0, 0, Target.UsedRange.RowCount - 1, 0).EntireRow.AutoFit()

            Me.Width = requiredWidth
        Else

            ' Otherwise the natural width is used even when it exceeds the available width.
            Me.Width = ((wr0 + w1 + w2) * (4 / 3) + Margins) * (ZoomFactor / 100) + FrameMargin
        End If
        ' Only middle heights get the 4/3 factor: at zoom 100, a height of 100 gives 133, while 21
        ' and 200 stay as they are.
        If (TotalHeight <= 21) Or (TotalHeight >= 180) Then
            Me.Height = (TotalHeight) * (ZoomFactor / 100)
        Else
            Me.Height = (TotalHeight) * (ZoomFactor / 100) * (4 / 3)
        End If

        For l As Integer = 0 To Target.UsedRange.RowCount - 1
            Dim tmp As Integer = Target.Range(l, 0).EntireRow.OutlineLevel
        Next



        ' Everything collapses to the top level; the search below then unhides only the path to
        ' the preselected row.
        Target.Outline.ShowLevels(1, 0)
        Dim RowToSelect As Integer = 0

        ' Row 0 holds source row 11. It is blanked and forced visible, and it stays the selection
        ' when no mnemonic matches.
        Target.Cells(0, 0).Value = ""
        Target.Cells(0, 1).Value = ""
        Target.Cells(0, 2).Value = ""
        Target.Range(0, 0).EntireRow.Hidden = False
        If SelectMnemonic.Trim <> "" Then
            Dim Lastrowsofar As Integer = -1
            For i As Integer = 0 To Target.UsedRange.RowCount - 1
                If Target.Range(i, 0).Text.ToLower.Trim = SelectMnemonic.ToLower.Trim Then

                    'Laat alle Rows met OutlineLevel = 1 zien van visible tot mnemonic
                    Dim CurrentDepth = Target.Range(i, 0).EntireRow.OutlineLevel
                    Dim LowestVisibleLineSofar As Integer = CurrentDepth
                    ' Walks upward and unhides rows no deeper than the shallowest level seen so
                    ' far, stopping at the first level-1 row, which is recorded. For a level-3
                    ' match, a level-3 row above is shown, then a level-2 row, a deeper row above
                    ' that is skipped, and the level-1 row ends the walk.
                    For j As Integer = i To 0 Step -1
                        If Target.Range(j, 0).EntireRow.OutlineLevel = 1 Then
                            Target.Range(j, 0).EntireRow.Hidden = False
                            Lastrowsofar = j
                            Exit For
                        ElseIf Target.Range(j, 0).EntireRow.OutlineLevel <= LowestVisibleLineSofar Then
                            Target.Range(j, 0).EntireRow.Hidden = False
                            LowestVisibleLineSofar = Target.Range(j, 0).EntireRow.OutlineLevel
                        End If
                    Next

                    'Laat alle Rows zien van Mnemonic tot End
                    LowestVisibleLineSofar = CurrentDepth
                    ' Rows at the current level are shown. A shallower row is shown only if the
                    ' nearest earlier row at its level is visible, and it then sets the current
                    ' level. The walk stops at the first shallower row left hidden, and deeper
                    ' rows stay collapsed.
                    For j As Integer = i + 1 To Target.UsedRange.RowCount - 1
                        If Target.Range(j, 0).EntireRow.OutlineLevel < LowestVisibleLineSofar Then
                            'We zoeken eerste gelijke hierboven, Als die niet hidden is, dan deze tonen, anders niet
                            For k As Integer = j - 1 To 0 Step -1

                                If Target.Range(j, 0).EntireRow.OutlineLevel = Target.Range(k, 0).EntireRow.OutlineLevel Then
                                    If Target.Range(k, 0).EntireRow.Hidden Then
                                        Exit For
                                    Else
                                        Target.Range(j, 0).EntireRow.Hidden = False
                                        LowestVisibleLineSofar = Target.Range(j, 0).EntireRow.OutlineLevel
                                        Exit For 'volgende Row
                                    End If
                                End If
                            Next
                            If Target.Range(j, 0).EntireRow.Hidden Then Exit For
                        ElseIf Target.Range(j, 0).EntireRow.OutlineLevel = LowestVisibleLineSofar Then
                            Target.Range(j, 0).EntireRow.Hidden = False
                        End If
                    Next

                    Target.Range(i, 0).EntireRow.Hidden = False
                    RowToSelect = i
                    Exit For
                End If
            Next

            ' Below the level-1 ancestor, every level-2 row is also shown, up to the next row
            ' shallower than level 2.
            If Lastrowsofar > -1 Then
                'if level 2 items are after it, expand them too
                For i = Lastrowsofar + 1 To Target.UsedRange.RowCount - 1
                    If Target.Range(i, 0).EntireRow.OutlineLevel < 2 Then Exit For
                    If Target.Range(i, 0).EntireRow.OutlineLevel = 2 Then Target.Range(i, 0).EntireRow.Hidden = False
                Next
            End If
        End If

        ' The loop starts at 1 because row 0 was blanked on purpose above.
        For l As Integer = 1 To Target.UsedRange.RowCount - 1
            'If there is an empty line, not at start, hide it
            If Target.Range(l, 0).Text.Trim = "" And Target.Range(l, 1).Text.Trim = "" And Target.Range(l, 2).Text.Trim = "" Then
                'A cleanup of empy lines
                Target.Range(l, 0).EntireRow.Hidden = True
            End If
        Next

        ' Indexes 16383 and 1048575 are the last column and the last row of a worksheet, so
        ' everything outside the three columns and the used rows is hidden.
        Target.Range(0, 3, 0, 16383).EntireColumn.Hidden = True
        Target.Range(Target.UsedRange.RowCount, 0, 1048575, 0).EntireRow.Hidden = True
        ' The clamp uses the form's Size, so the width and height must be set first. It keeps the
        ' form inside the host view, with 0 as the lowest position, and the result is offset from
        ' the view's screen origin.
        If CellX + Size.Width > wbView.Size.Width Then CellX = System.Math.Max(0, wbView.Size.Width - Size.Width)
        If CellY + Size.Height > wbView.Size.Height Then CellY = System.Math.Max(0, wbView.Size.Height - Size.Height)
        Dim NewLocation = wbView.PointToScreen(New Point(0, 0))
        Me.Location = New Point(NewLocation.X + CellX, NewLocation.Y + CellY)
        ' Selection errors are swallowed so that protection and Initialized are still set below.
        Try
            WorkbookView1.HollowSelection = True
            Target.Range(RowToSelect, 0, RowToSelect, 2).Select()
            Target.WindowInfo.ScrollRow = RowToSelect
            WorkbookView1.Focus()
        Catch

        End Try
        ' The protection password is empty; the handlers that change hidden rows unprotect and
        ' re-protect with the same empty password.
        Target.Protect("")
        Initialized = True
        SelectFullRow()
    End Sub

    ''' <summary>
    ''' Always copies column 0 of Sheet, formats first and then values, into Column; Source only
    ''' supplies the starting column width. LastRow is inclusive, and target rows sit 11 above
    ''' source rows.
    ''' </summary>
    Private Sub CopyMnemonics(Source As IWorksheet, Target As IWorksheet, Column As Integer, LastRow As Integer)
        Target.Range(0, Column).EntireColumn.ColumnWidth = Source.Range(0, Column).EntireColumn.ColumnWidth
        Sheet.Range(11, 0, LastRow, 0).Copy(Target.Range(0, Column, LastRow - 11, Column), PasteType.Formats, PasteOperation.None, False, False)
        Sheet.Range(11, 0, LastRow, 0).Copy(Target.Range(0, Column, LastRow - 11, Column), PasteType.Values, PasteOperation.None, False, False)

    End Sub

    ''' <summary>
    ''' Same as CopyMnemonics, but copies source column 1.
    ''' </summary>
    Private Sub CopyNames(Source As IWorksheet, Target As IWorksheet, Column As Integer, LastRow As Integer)
        Target.Range(0, Column).EntireColumn.ColumnWidth = Source.Range(0, Column).EntireColumn.ColumnWidth
        Sheet.Range(11, 1, LastRow, 1).Copy(Target.Range(0, Column, LastRow - 11, Column), PasteType.Formats, PasteOperation.None, False, False)
        Sheet.Range(11, 1, LastRow, 1).Copy(Target.Range(0, Column, LastRow - 11, Column), PasteType.Values, PasteOperation.None, False, False)
    End Sub

    ''' <summary>
    ''' The timer is disabled first so that it fires once. The Close runs on this tick rather than
    ''' inside the handler that asked for it, and the Tag decides whether anything is written back.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles QuitTimer.Tick
        QuitTimer.Enabled = False
        If QuitTimer.Tag IsNot Nothing Then
            Dim ti As timerinfo = CType(QuitTimer.Tag, timerinfo)
            wbView.SetTextInCell(ti.Mnemonic, ti.Name)
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Losing focus closes the form without writing and without touching the outcome fields.
    ''' </summary>
    Private Sub WorkbookView1_LostFocus(sender As Object, e As EventArgs) Handles WorkbookView1.LostFocus
        QuitTimer.Tag = Nothing
        QuitTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' The x position returned for the first cell, or for the heading corner when headings show, is
    ''' the boundary. A left click to its left unprotects the sheet until the next ProtectTimer
    ''' tick. LastMouseX is stored for every button.
    ''' </summary>
    Private Sub WorkbookView1_MouseDown(sender As Object, e As MouseEventArgs) Handles WorkbookView1.MouseDown
        If (e.Button = MouseButtons.Left) AndAlso (Not IsNothing(Target)) Then
            Dim HelpButtonWidth As Double
            Dim HelpButtonHeight As Double
            If WorkbookView1.ActiveWorksheetWindowInfo.DisplayHeadings Then
                WorkbookView1.RangeToLocation(-1, -1, HelpButtonWidth, HelpButtonHeight, RangeLocationFlags.Overlap)
            Else
                WorkbookView1.RangeToLocation(0, 0, HelpButtonWidth, HelpButtonHeight)
            End If

            If e.X < HelpButtonWidth Then
                Target.Unprotect("")
                ProtectTimer.Enabled = True
            End If
        End If

        LastMouseX = e.X
    End Sub

    ''' <summary>
    ''' Only a double click whose preceding mouse-down was right of the boundary expands a row or
    ''' picks it.
    ''' </summary>
    Private Sub WorkbookView1_DoubleClick(sender As Object, e As EventArgs) Handles WorkbookView1.DoubleClick
        Dim HelpButtonWidth As Double
        Dim HelpButtonHeight As Double
        If WorkbookView1.ActiveWorksheetWindowInfo.DisplayHeadings Then
            WorkbookView1.RangeToLocation(-1, -1, HelpButtonWidth, HelpButtonHeight, RangeLocationFlags.Overlap)
        Else
            WorkbookView1.RangeToLocation(0, 0, HelpButtonWidth, HelpButtonHeight)
        End If

        If LastMouseX > HelpButtonWidth Then ExpandOrReturn()

    End Sub
    ''' <summary>
    ''' A header row toggles its branch; any other row is picked and the form closes.
    ''' </summary>
    Private Sub ExpandOrReturn()
        Dim Row As Integer = Target.WindowInfo.RangeSelection.Row
        If IsHeaderOfARow(Row) Then
            Dim ItemSourceLevel As Integer = Target.Range(Row, 0).EntireRow.OutlineLevel

            ' If any direct child is hidden, the branch expands; otherwise it collapses. Visible
            ' direct children skip the exit check, and the scan ends at the first row not deeper
            ' than the header.
            Dim ShowNext As Boolean = False
            For r As Integer = Row + 1 To Target.UsedRange.RowCount - 1
                If Target.Range(r, 0).EntireRow.OutlineLevel = ItemSourceLevel + 1 Then
                    If Target.Range(r, 0).EntireRow.Hidden Then
                        ShowNext = True
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                If Target.Range(r, 0).EntireRow.OutlineLevel <= ItemSourceLevel Then Exit For
            Next

            Target.Unprotect("")

            Try


                ' Expanding shows only the direct children and leaves deeper rows as they were;
                ' collapsing hides every descendant. The Finally block re-protects the sheet even
                ' if a change throws.
                For r As Integer = Row + 1 To Target.UsedRange.RowCount - 1
                    If Target.Range(r, 0).EntireRow.OutlineLevel <= ItemSourceLevel Then
                        'Stopping, we are going back
                        Exit For
                    End If
                    'Showing the ChildNames
                    If (Target.Range(r, 0).EntireRow.OutlineLevel = ItemSourceLevel + 1) Or Not ShowNext Then
                        If ShowNext Then
                            Target.Range(r, 0).EntireRow.Hidden = False
                        Else
                            Target.Range(r, 0).EntireRow.Hidden = True

                        End If
                        'else not show - then the program is toggling ..

                    End If
                Next
            Finally
                Target.Protect("")
            End Try

        Else
            'Return Item and close window
            GetNameAndMnemonic()
            ' The picked values travel in the Tag and are written on the tick.
            Canceled = False
            QuitTimer.Tag = New timerinfo(ReturnedMnemonic, ReturnedName)
            QuitTimer.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Always reads column 0 and column 1, whatever shape is shown.
    ''' </summary>
    Private Sub GetNameAndMnemonic()
        Dim Row As Integer = Target.WindowInfo.RangeSelection.Row
        ReturnedMnemonic = Target.Range(Row, 0).Text.Trim
        ReturnedName = Target.Range(Row, 1).Text.Trim
    End Sub
    Private Sub WorkbookView1_KeyDown(sender As Object, e As KeyEventArgs) Handles WorkbookView1.KeyDown
        If Initialized Then

            Select Case e.KeyCode
                ' These keys are left unhandled so the view moves the selection;
                ' RangeSelectionChanged then widens it to the full row.
                Case Keys.Prior, Keys.Next, Keys.Up, Keys.Down
                    Exit Sub
                Case Keys.Enter, Keys.Space

                    ExpandOrReturn()
                    e.Handled = True

                ' Cancels: the outcome is cleared and the form closes without writing anything.
                Case Keys.Escape
                    ReturnedMnemonic = ""
                    ReturnedName = ""
                    Canceled = True
                    QuitTimer.Tag = Nothing
                    QuitTimer.Enabled = True
                    e.Handled = True

                ' Hides every descendant of a header row, at any depth.
                Case Keys.Left
                    Dim Row As Integer = Target.WindowInfo.RangeSelection.Row

                    If IsHeaderOfARow(Row) Then
                        Target.Unprotect("")
                        Try
                            Dim ItemSourceLevel As Integer = Target.Range(Row, 0).EntireRow.OutlineLevel
                            For r As Integer = Row + 1 To Target.UsedRange.RowCount - 1
                                If Target.Range(r, 0).EntireRow.OutlineLevel <= ItemSourceLevel Then Exit For
                                Target.Range(r, 0).EntireRow.Hidden = True
                            Next
                        Finally
                            Target.Protect("")
                        End Try
                    End If
                    Exit Sub

                ' Shows every descendant at all depths, unlike ExpandOrReturn, which shows only
                ' direct children.
                Case Keys.Right
                    Dim Row As Integer = Target.WindowInfo.RangeSelection.Row
                    If IsHeaderOfARow(Row) Then
                        Target.Unprotect("")
                        Try
                            Dim ItemSourceLevel As Integer = Target.Range(Row, 0).EntireRow.OutlineLevel
                            For r As Integer = Row + 1 To Target.UsedRange.RowCount - 1
                                If Target.Range(r, 0).EntireRow.OutlineLevel <= ItemSourceLevel Then Exit For
                                Target.Range(r, 0).EntireRow.Hidden = False
                            Next
                        Finally
                            Target.Protect("")
                        End Try
                    End If
                    Exit Sub
                ' Home, End, Left and Right exit without setting Handled, so the view also sees
                ' these keys.
                Case Keys.Home
                    Target.Range(0, 0, 0, 2).Select() 'First Cell
                    Exit Sub
                Case Keys.End
                    Target.Range(Target.UsedRange.RowCount - 1, 0, Target.UsedRange.RowCount - 1, 2).Select() 'Last Cell
                    Exit Sub
                ' The IME keys and any key not listed reach e.Handled = True, so the view does not
                ' act on them.
                Case Keys.IMEConvert
                Case Keys.IMENonconvert
                Case Keys.IMEAccept
                Case Keys.IMEModeChange
            End Select
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' A row is a header when the row after it is deeper; for the last used row, the comparison is
    ''' with the first row past the used range.
    ''' </summary>
    Private Function IsHeaderOfARow(Row As Integer) As Boolean
        If Target.Range(Row + 1, 0).EntireRow.OutlineLevel > Target.Range(Row, 0).EntireRow.OutlineLevel Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Widens the selection to every used column of the selected row and scrolls back to the first
    ''' column.
    ''' </summary>
    Private Sub SelectFullRow()
        If Initialized Then
            Dim Columns As Integer = Target.UsedRange.ColumnCount
            Dim Row As Integer = Target.WindowInfo.RangeSelection.Row
            Target.WindowInfo.RangeSelection = Target.Range(Row, 0, Row, Columns - 1)
            Target.WindowInfo.ScrollColumn = 0
        End If
    End Sub

    Private Sub WorkbookView1_RangeSelectionChanged(sender As Object, e As RangeSelectionChangedEventArgs) Handles WorkbookView1.RangeSelectionChanged
        SelectFullRow()
    End Sub

    ''' <summary>
    ''' Fires once per MouseDown unprotect and restores protection.
    ''' </summary>
    Private Sub ProtectTimer_Tick(sender As Object, e As EventArgs) Handles ProtectTimer.Tick
        ProtectTimer.Enabled = False
        If Initialized Then Target.Protect("")
    End Sub

    ''' <summary>
    ''' Marks every error from the view as handled.
    ''' </summary>
    Private Sub WorkbookView1_ShowError(sender As Object, e As ShowErrorEventArgs) Handles WorkbookView1.ShowError
        e.Handled = True
    End Sub
End Class
