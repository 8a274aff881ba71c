' Saves single-report and multi-report profiles, switches the view between the main report and one
' of five header or footer sheets, and handles dragging and dropping page-break markers. Each save
' runs the same steps: clear the display reference, unprotect, write the hidden sheet, save the
' settings, protect, then restore the display reference and the selection. SelectHeader and
' UnSelectHeader move between workbook 1 and the header sheets in workbook 2. MarkChangesDone
' records edits in a changed flag for each header, and UnSelectHeader reads those flags to choose
' between a full refill, a repagination or just a ribbon refresh. Drag and drop read marker texts
' in column 11 of the expanded worksheet, or column MaxCol-26+2 of a header sheet, and write
' <MANUAL_BREAK> into column 13 or MaxCol-26+1. The scroll, pager and end-of-report methods share
' EngineVars.ScrollTo, which DisposePager uses to decide where the view lands.
Imports Elegant.Ui
Imports QDV_Editor
Imports LorsaTro.ManagementBridge

Imports LorsaTroAPI
Imports MelneRia
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports System.ComponentModel
Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Imports System.Threading
Imports LorsaTro.Common

Namespace Quick_Devis.NET
Partial Public MustInherit Class clReports
    Inherits clReportsBase
    Implements ISpecialCommands

#Region "Variables"

#Region "Special flags"

#End Region

#End Region
    ''' <summary>
    ''' With no filename, the profile goes to LastUsedMultiReport.pfl in the user path; a given
    ''' filename is also stored as the multi-report's OriginalFileName. Each part writes its hidden
    ''' sheet and settings first, so the saved profile holds the current state of every part.
    ''' </summary>
    Friend Sub SaveMultiProfile(Optional filename As String = "")
        If Initialized AndAlso frmEstimate IsNot Nothing Then
            ColumnWidthMode = False
            If filename = "" Then
                filename = MyAPI.GetUserPath & "LastUsedMultiReport.pfl"
            Else
                MultiReport.MultiReportSettings.CommonSettings.OriginalFileName = filename
            End If
            ' Parts are processed in the order GetSortedParts returns them.
            Dim parts = MultiReport.GetSortedParts
            For Each part In parts.Values
                Dim rep As clReports = part.Report
                With rep.wbView
                    ' The selection is captured before DisplayReference is cleared so it can be
                    ' restored afterwards; if reselecting fails, the error is ignored so the save
                    ' still finishes.
                    Dim currentrange = .RangeSelection
                    .DisplayReference = ""
                    ' The sheets are written only between Unprotect and Protect, so the writes
                    ' happen while protection is off.
                    rep.Unprotect()
                    rep.WriteHiddenSheet()
                    rep.ReportSettings.SaveSettings(rep.clPageBreak.SettingsSheet)
                    rep.Protect()
                    rep.AdaptDisplayReference()
                    Try
                        currentrange.Select()
                    Catch ex As Exception
                    End Try
                End With
            Next
            MultiReport.SaveMultiReportProfile(filename)
        End If
    End Sub
    ''' <summary>
    ''' The base class saves first. An empty filename falls back to LastUsedReportProfile in the
    ''' user path.
    ''' </summary>
    Friend Overrides Sub SaveProfile(Optional filename As String = "")
        If Initialized AndAlso frmEstimate IsNot Nothing Then
            MyBase.SaveProfile(filename)
            ColumnWidthMode = False

            If filename = "" Then
                filename = MyAPI.GetUserPath & LastUsedReportProfile
            End If
            Dim currentrange = wbView.RangeSelection
            wbView.DisplayReference = ""
            Unprotect()
            WriteHiddenSheet()

            ReportSettings.SaveSettings(clPageBreak.SettingsSheet)

            Protect()
            'Wichtig, falls man die Datei gerade im Multi-Report-Modus bearbeitet hat... Report-Profil kann nicht unter einem anderen Namen gespeichert werden!
            wbView.ActiveWorkbookSet.Workbooks(2).SaveAs(filename, FileFormat.OpenXMLWorkbook)
            wbView.ActiveWorkbookSet.Workbooks(2).FullName = "ReportProfile"
            AdaptDisplayReference()
            ' A selection that can no longer be restored is ignored.
            Try
                currentrange.Select()
            Catch ex2 As Exception

            End Try
        End If

    End Sub

    ''' <summary>
    ''' One setting, ReportGridLines, controls on-screen gridlines on the expanded worksheet and all
    ''' five header sheets, and printed gridlines on the expanded worksheet only.
    ''' </summary>
    Friend Overrides Sub AdaptGridlines()
        ExpandedWorksheet.WindowInfo.DisplayGridlines = ReportSettings.ReportGridLines
        ExpandedWorksheet.PageSetup.PrintGridlines = ReportSettings.ReportGridLines
        clPageBreak.HeaderSheet.WindowInfo.DisplayGridlines = ReportSettings.ReportGridLines
        clPageBreak.NextSheet.WindowInfo.DisplayGridlines = ReportSettings.ReportGridLines
        clPageBreak.OptionSheet.WindowInfo.DisplayGridlines = ReportSettings.ReportGridLines
        clPageBreak.BottomSheet.WindowInfo.DisplayGridlines = ReportSettings.ReportGridLines
        clPageBreak.WBSBottomSheet.WindowInfo.DisplayGridlines = ReportSettings.ReportGridLines
    End Sub

    ''' <summary>
    ''' The undo header, GUI connector and header context menu are each created only once and reused
    ''' on later calls; only the connecting and refreshing run every time.
    ''' </summary>
    Public Overrides Sub ConnectToGUI()
        If frmEstimate IsNot Nothing Then
            If clUndoHeader Is Nothing Then
                clUndoHeader = New clUndoHeader(frmEstimate)
            End If
            If MyGuiConnector Is Nothing Then
                MyGuiConnector = New clGuiConnectorReport(estimate.MyAPI, Mainform, Me, wbView, clUndoHeader)
            End If
            If MyContextMenuHeader Is Nothing Then
                MyContextMenuHeader = New frmContextMenuReportHeader(MyGuiConnector, Me)
            End If
            MyGuiConnector.ConnectAll(False)
            MyContextMenuHeader.AttachContextMenu()
            clUndoHeader.InitUndoStack()
            clUndoHeader.RefreshRibbon()
            AdaptRibbon()
            ' The page-break menu items copy the enabled state of the ribbon commands, so
            ' AdaptRibbon has to run before these lines.
            MyContextMenuHeader.InsertPagebreakToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.ReportAddPageBreak.Enabled
            MyContextMenuHeader.RemovePagebreakToolStripMenuItem.Enabled = Elegant.Ui.ApplicationCommands.ReportRemovePageBreak.Enabled
            ' The first header allows both header-row marks and the mnemonics row; the next and
            ' option headers allow only the header-row marks; the two bottom sheets allow none.
            ' MainReport matches no case and leaves the items unchanged.
            Select Case Header
                Case clReportsBase.EHeader.FirstHeader
                    MyContextMenuHeader.MarkRowAsHeaderRow1ToolStripMenuItem.Enabled = True
                    MyContextMenuHeader.MarkRowAsHeaderRow2ToolStripMenuItem.Enabled = True
                    MyContextMenuHeader.MarkRowToReceiveMnemonicsToolStripMenuItem.Enabled = True
                Case clReportsBase.EHeader.NextHeader, clReportsBase.EHeader.OptionHeader
                    MyContextMenuHeader.MarkRowAsHeaderRow1ToolStripMenuItem.Enabled = True
                    MyContextMenuHeader.MarkRowAsHeaderRow2ToolStripMenuItem.Enabled = True
                    MyContextMenuHeader.MarkRowToReceiveMnemonicsToolStripMenuItem.Enabled = False
                Case clReportsBase.EHeader.WBSBottomHeader, clReportsBase.EHeader.BottomHeader
                    MyContextMenuHeader.MarkRowAsHeaderRow1ToolStripMenuItem.Enabled = False
                    MyContextMenuHeader.MarkRowAsHeaderRow2ToolStripMenuItem.Enabled = False
                    MyContextMenuHeader.MarkRowToReceiveMnemonicsToolStripMenuItem.Enabled = False
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Only the connector is disconnected; the context menu and undo header objects stay alive for
    ''' the next ConnectToGUI.
    ''' </summary>
    Public Overrides Sub DisConnectFromGui()

        If MyGuiConnector IsNot Nothing Then
            MyGuiConnector.DisConnectAll()
        End If

    End Sub

    ''' <summary>
    ''' Moves the connector's ChangesDone into the changed flag of the header currently shown
    ''' (_Header), then clears the connector flag so each change is counted once. forced sets the
    ''' flag even without a connector. On MainReport no flag is set, but the connector flag is still
    ''' cleared.
    ''' </summary>
    Private Sub MarkChangesDone(forced As Boolean)
        If (MyGuiConnector IsNot Nothing AndAlso MyGuiConnector.ChangesDone) Or forced Then
            Select Case _Header
                Case clReportsBase.EHeader.FirstHeader
                    FirstChanged = True
                Case clReportsBase.EHeader.NextHeader
                    NextChanged = True
                Case clReportsBase.EHeader.OptionHeader
                    OptionChanged = True
                Case clReportsBase.EHeader.BottomHeader
                    BottomChanged = True
                Case clReportsBase.EHeader.WBSBottomHeader
                    WBSBottomChanged = True
            End Select
            If MyGuiConnector IsNot Nothing Then
                MyGuiConnector.ChangesDone = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets or clears all five header changed flags at once.
    ''' </summary>
    Public Sub MarkAllChanged(Changed As Boolean)
        FirstChanged = Changed
        NextChanged = Changed
        OptionChanged = Changed
        BottomChanged = Changed
        WBSBottomChanged = Changed
    End Sub
    ''' <summary>
    ''' Does nothing if the requested header is already shown or no estimate form is attached.
    ''' </summary>
    Private Sub SelectHeader(header As clReportsBase.EHeader)
        If _Header = header OrElse frmEstimate Is Nothing Then
            Exit Sub
        End If
        Try
            ' SelectingHeader stays True for the whole switch and is reset in Finally, even if the
            ' switch fails.
            SelectingHeader = True
            wbView.EndEdit()
            ' Pending changes must be recorded before _Header changes, because MarkChangesDone
            ' credits them to the header in _Header.
            MarkChangesDone(False)

            ' When switching from one header to another, the old header sheet loses its page
            ' breaks and its column widths are written back to the main report first.
            If _Header <> clReportsBase.EHeader.MainReport Then
                clPageBreak.RemoveAllPageBreaks(wbView.ActiveWorksheet, MaxCol, False, False, False, -1, -1, False)
                AdaptColumnWidthsInMainReport()
            End If

            _Header = header
            wbView.DisplayReference = ""
            ' Command events and the tab control stay off while a header is edited; UnSelectHeader
            ' turns them back on.
            frmEstimate.UnSubscribeCommandsEvents()
            frmEstimate.TabControl1.Enabled = False
            frmEstimate.InfoPanelTop.Visible = True
            frmEstimate.lblInfoTop.Text = My.Resources.Resources.ReportHeaderWorksheet
            wbView.ContextMenuStrip = Nothing
            ' The header sheets live in the second workbook of the set; the main report is
            ' workbook 1.
            wbView.ActiveWorkbook = wbView.ActiveWorkbookSet.Workbooks(2)
            Select Case header
                Case clReportsBase.EHeader.FirstHeader
                    clPageBreak.HeaderSheet.Select()
                Case clReportsBase.EHeader.NextHeader
                    clPageBreak.NextSheet.Select()
                Case clReportsBase.EHeader.BottomHeader
                    clPageBreak.BottomSheet.Select()
                Case clReportsBase.EHeader.OptionHeader
                    clPageBreak.OptionSheet.Select()
                Case clReportsBase.EHeader.WBSBottomHeader
                    clPageBreak.WBSBottomSheet.Select()
            End Select
            Unprotect()

            ' Header column c matches expanded-report column c+26. With MaxCol = 50, header
            ' columns 0 to 24 are unhidden, set to width 10 and then given the widths of report
            ' columns 26 to 50.
            wbView.ActiveWorksheet.Cells(0, 0, 0, MaxCol - 26).EntireColumn.Hidden = False
            wbView.ActiveWorksheet.Cells(0, 0, 0, MaxCol - 26).EntireColumn.ColumnWidth = 10
            Try
                ExpandedWorksheet.Cells(0, 26, 0, MaxCol).EntireColumn.Copy(wbView.ActiveWorksheet.Cells(0, 0, 0, MaxCol - 26).EntireColumn, PasteType.ColumnWidths, PasteOperation.None, False, False)
                AllowColumnWidth = True
            Catch ex As Exception
                ' If the widths cannot be copied, a warning is shown and AllowColumnWidth becomes
                ' False; editing the header goes on with the default widths.
                MdlCommonQDV.MsgBox(String.Format(My.Resources.Resources.ColumnWidthsCouldNotBeApplied, vbCrLf), MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning)
                AllowColumnWidth = False
            End Try
            ' Existing page breaks on the header sheet are cleared before automatic breaks are
            ' recomputed for it.
            clPageBreak.RemoveAllPageBreaks(wbView.ActiveWorksheet, MaxCol, False, False, False, -1, -1, False)
            ApplyAutomaticPageBreaks(wbView.ActiveWorksheet, False, False)

            Protect()
            ConnectToGUI()
            AdaptDisplayReference()
            frmEstimate.AdaptControlsToSelectedTab()
            wbView.AllowSums = True
        Catch ex As Exception
            ' On failure the view goes back to the main report before the error is reported.
            UnSelectHeader()
            MdlCommonQDV.MyError(ex, True)
        Finally
            SelectingHeader = False
        End Try

    End Sub

    ''' <summary>
    ''' Header bearbeiten beenden
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UnSelectHeader()
        ' Nothing to do when the main report is already shown.
        If _Header = clReportsBase.EHeader.MainReport OrElse frmEstimate Is Nothing Then
            Exit Sub
        End If
        wbView.EndEdit()
        wbView.AllowSums = False
        SelectingHeader = True
        Unprotect()
        ' Page breaks are removed from the header sheet and its column widths are copied back to
        ' the main report while protection is off.
        clPageBreak.RemoveAllPageBreaks(wbView.ActiveWorksheet, MaxCol, False, False, False, -1, -1, False)
        AdaptColumnWidthsInMainReport()
        Protect()

        SelectingHeader = False


        ' Called before _Header is reset, so pending edits are credited to the header being left.
        MarkChangesDone(False)

        _Header = clReportsBase.EHeader.MainReport
        wbView.DisplayReference = ""
        DisConnectFromGui()
        frmEstimate.TabControl1.Enabled = True
        frmEstimate.InfoPanelTop.Visible = False

        ' Returns to the main report workbook and its first tab.
        wbView.ActiveWorkbook = wbView.ActiveWorkbookSet.Workbooks(1)
        wbView.ActiveTabIndex = 0

        frmEstimate.SubscribeCommandsEvents()
        AdaptRibbon()
        AdaptDisplayReference()
        frmEstimate.AdaptControlsToSelectedTab()
        ' Shapes are nudged whenever any header changed; mnemonics are refreshed only for a
        ' first-header change, and a bottom change flags the bottom for replacement.
        If FirstChanged Or NextChanged Or OptionChanged Or BottomChanged Or WBSBottomChanged Then
            AdaptPositionOfShapesInHeaders()
        End If
        If FirstChanged Then
            AdaptMnemonicsInHeaders()
        End If
        If BottomChanged Then
            EngineVars.BottomMustBeReplaced = True
        End If
        ' The most costly follow-up wins. A WBS bottom change saves the profile and refills
        ' completely. A first or next header change repaginates from row 0. An option or bottom
        ' change repaginates from EndNormalArea, and only if that is above 0. With no changes,
        ' nothing is repaginated.
        If WBSBottomChanged Then
            SaveProfile()
            ReFill("", True, False)
        ElseIf FirstChanged Or NextChanged Then
            Repaginate(True, 0)
        ElseIf (OptionChanged Or BottomChanged) AndAlso clPageBreak.Rows.EndNormalArea > 0 Then
            Repaginate(False, clPageBreak.Rows.EndNormalArea)
        End If
        ' After any header change the flags are cleared and the main undo stack is reset; the
        ' ribbon is refreshed in every case.
        If FirstChanged Or NextChanged Or OptionChanged Or BottomChanged Or WBSBottomChanged Then
            MarkAllChanged(False)
            clUndo.InitUndoStack()
        End If

        clUndo.RefreshRibbon()


    End Sub
    ''' <summary>
    ''' Applies the shape adjustment to all five header sheets.
    ''' </summary>
    Private Sub AdaptPositionOfShapesInHeaders()
        AdaptPositionOfShapesInHeader(clPageBreak.HeaderSheet)
        AdaptPositionOfShapesInHeader(clPageBreak.NextSheet)
        AdaptPositionOfShapesInHeader(clPageBreak.OptionSheet)
        AdaptPositionOfShapesInHeader(clPageBreak.BottomSheet)
        AdaptPositionOfShapesInHeader(clPageBreak.WBSBottomSheet)
    End Sub
    ''' <summary>
    ''' A shape whose Top or Left is exactly 0 is moved to 1; any other position is left unchanged.
    ''' </summary>
    Private Sub AdaptPositionOfShapesInHeader(sheet As IWorksheet)

        For Each shape As SpreadsheetGear.Shapes.IShape In sheet.Shapes
            If shape.Top = 0 Then
                shape.Top = shape.Top + 1
            End If
            If shape.Left = 0 Then
                shape.Left = shape.Left + 1
            End If
        Next

    End Sub

#Region "Set Header/Footer text"

    ''' <summary>
    ''' Returns False whatever columns are passed.
    ''' </summary>
    Protected Function CheckIfMergedInHeaders(cols As Dictionary(Of Integer, Boolean)) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Scans rows 0 to the last used row. Returns True if a cell in Column belongs to a merge area
    ''' that starts further left; for example, with B1:D1 merged and Column = 2, MergeArea.Column is
    ''' 1, so the result is True. When Insert is False, it is also True if a merge area starting at
    ''' Column spans more than one column.
    ''' </summary>
    Private Function CheckMerged(wsheet As IWorksheet,
                                 Column As Integer,
                                 Insert As Boolean) As Boolean


        For Rw = 0 To wsheet.UsedRange.Row + wsheet.UsedRange.RowCount - 1
            If wsheet.Cells(Rw, Column).MergeArea.Column < Column Then
                Return True
            End If
            If Insert = False And wsheet.Cells(Rw, Column).MergeArea.ColumnCount > 1 Then
                Return True
            End If
        Next
        Return False

    End Function

#End Region
    ''' <summary>
    ''' On the expanded worksheet, a row can be dragged when column 11 holds a header-start or
    ''' simple-page-break marker. On header sheets, only a simple page break in column MaxCol-26+2
    ''' can be dragged.
    ''' </summary>
    Friend Function OnDragableObject(SelectedRange As IRange, MouseDown As Boolean) As Boolean
        If SelectedRange IsNot Nothing Then
            Dim AreaStart As String
            If SelectedRange.Worksheet Is ExpandedWorksheet Then
                AreaStart = SelectedRange.Worksheet.Cells(SelectedRange.Row, 11).Text
                If AreaStart = "<NORMAL_HEADER>" _
                    OrElse AreaStart = "<START_NORMAL_HEADER>" _
                    OrElse AreaStart = "<OPTION_HEADER>" _
                    OrElse AreaStart = "<START_OPTION_HEADER>" _
                    OrElse AreaStart = "<SIMPLE_PAGE_BREAK>" Then
                    Return True
                End If
            Else
                AreaStart = SelectedRange.Worksheet.Cells(SelectedRange.Row, MaxCol - 26 + 2).Text
                If AreaStart = "<SIMPLE_PAGE_BREAK>" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Packs the workbook view under the DragPageBreak format; the drop methods use it to check
    ''' that the drag came from this form.
    ''' </summary>
    Friend Function GetDragObject() As DataObject
        Dim data As New DataObject()
        Dim fmt As DataFormats.Format

        fmt = DataFormats.GetFormat(MelneRia.DragDrop.DragPageBreak)
        data.SetData(fmt.Name, wbView)
        Return data
    End Function
    ''' <summary>
    ''' Accepts only page-break drags from a view on the same form; PositionToDrop is set to Above
    ''' before the row is checked.
    ''' </summary>
    Friend Function OnDropableDestination(data As IDataObject, selection As IRange, ByRef PositionToDrop As MyWorkbookView.DropPosition) As Boolean
        If frmEstimate Is Nothing Then
            Return False
        End If
        If data.GetDataPresent(MelneRia.DragDrop.DragPageBreak) Then
            If CType(data.GetData(MelneRia.DragDrop.DragPageBreak), MyWorkbookView).FindForm Is frmEstimate Then
                PositionToDrop = MyWorkbookView.DropPosition.Above
                If selection.Worksheet Is ExpandedWorksheet Then
                    ' A missing DetailedValues entry counts as 0. A row with a non-zero value in
                    ' column 15 is accepted.
                    If CInt(If(DetailedValues(selection.Row, 15) Is Nothing, 0, DetailedValues(selection.Row, 15).Number)) <> 0 Then
                        Return True
                    ElseIf (selection.Row < clPageBreak.Rows.StartFirstHeader OrElse selection.Row > clPageBreak.Rows.EndFirstHeader) AndAlso
                        (selection.Row < clPageBreak.Rows.StartBottomPage OrElse selection.Row > clPageBreak.Rows.EndBottomPage) AndAlso
                        (selection.Row < clPageBreak.Rows.StartFreeArea OrElse selection.Row > clPageBreak.Rows.EndFreeArea) OrElse
                            selection.Worksheet.Cells(selection.Row, 11).Text = "<SIMPLE_PAGE_BREAK>" Then

                    Else
                        Return True
                    End If
                Else 'SIMPLE Page break im header einfügen/löschen
                    ' On a header sheet, any row except one already marked as a simple page break
                    ' is accepted.
                    If selection.Worksheet.Cells(selection.Row, MaxCol - 26 + 2).Text = "<SIMPLE_PAGE_BREAK>" Then
                        Return False
                    Else
                        Return True
                    End If
                End If

            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True on every path.
    ''' </summary>
    Friend Overrides Function DragDrop(sender As MyWorkbookView, data As IDataObject, range As IRange) As Boolean
        If frmEstimate Is Nothing Then
            Return True
        End If
        If data.GetDataPresent(MelneRia.DragDrop.DragPageBreak) Then
            If CType(data.GetData(MelneRia.DragDrop.DragPageBreak), MyWorkbookView).FindForm Is frmEstimate Then
                Unprotect()
                If sender.ActiveWorksheet Is ExpandedWorksheet Then
                    Dim i = sender.ActiveCell.Row
                    ' i is declared outside the loop, so it keeps its value afterwards. If no
                    ' marker turns up within 101 rows, i ends at the active row + 101.
                    For i = sender.ActiveCell.Row To sender.ActiveCell.Row + 100
                        Dim AreaStart = sender.ActiveCell.Worksheet.Cells(i, 11).Text
                        If AreaStart = "<NORMAL_HEADER>" _
                            OrElse AreaStart = "<END_NORMAL_HEADER>" _
                            OrElse AreaStart = "<OPTION_HEADER>" _
                            OrElse AreaStart = "<END_OPTION_HEADER>" _
                            OrElse AreaStart = "<SIMPLE_PAGE_BREAK>" Then

                            ' Clears the manual break in column 13 of the row just after the first
                            ' marker found.
                            sender.ActiveCell.Worksheet.Cells(i + 1, 13).Value = ""
                            Exit For
                        End If
                    Next
                    ' For example: active row 40, marker at 45, drop on row 30. Row 46 is cleared,
                    ' row 30 is marked, and repagination starts at row 30, the lower of 45 and 30.
                    sender.ActiveCell.Worksheet.Cells(range.Row, 13).Value = "<MANUAL_BREAK>"

                    Repaginate(False, Math.Min(i, range.Row))
                Else
                    ' On a header sheet, the break in the row below the active cell is cleared,
                    ' the drop row is marked, and AdaptHeaders recomputes the layout.
                    sender.ActiveCell.Worksheet.Cells(sender.ActiveCell.Row + 1, MaxCol - 26 + 1).Value = ""
                    sender.ActiveCell.Worksheet.Cells(range.Row, MaxCol - 26 + 1).Value = "<MANUAL_BREAK>"
                    AdaptHeaders(sender.ActiveWorksheet, False, False)
                End If
                Protect()
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Reads the scroll row of the last pane. The vertical scrollbar is re-initialised only when
    ''' more than 10 rows are expected, the view is above ExpectedRows, and this report is the one
    ''' shown on the form.
    ''' </summary>
    Friend Overrides Sub ScrollPositionChanged()
        Dim c = wbView.ActiveWorksheetWindowInfo.Panes.Count - 1
        Dim CurrentScrollRow = wbView.ActiveWorksheetWindowInfo.Panes.Item(c).ScrollRow
        If FillVarsBase.ExpectedRows > 10 And FillVarsBase.ExpectedRows > CurrentScrollRow AndAlso frmEstimate IsNot Nothing AndAlso frmEstimate.clReports Is Me Then
            frmEstimate.VScrollInit(FillVarsBase.ExpectedRows, 10, 20, 1, CurrentScrollRow)
        End If
    End Sub

    ''' <summary>
    ''' With a form: shows the pager, resets the state to Idle, drops the other multi-report parts
    ''' when complete is True, reloads the settings, publishes the report language as the read-only
    ''' global SYS_LANG_REPORT, builds the default template and starts the engine timer. Without a
    ''' form, the profile is marked invalid and the timer is stopped. The base method runs in both
    ''' cases.
    ''' </summary>
    Friend Overrides Sub LoadDefaultReport(ByVal complete As Boolean)
        If frmEstimate IsNot Nothing Then
            'Report
            ShowPager(My.Resources.Resources.CurrentlyPagingPleaseWait, True)
            EngineVars.State = clReports.EFillState.Idle
            If complete Then
                MultiReport.RemoveAllOtherParts(Me.Guid)
            End If
            ReportSettings.InitSettings(True)
            estimate.WriteGlobalVariable("SYS_LANG_REPORT", QDAPI.Estimate.EGlobalVarType.VarText, ReportSettings.ReportLanguage, QDAPI.Estimate.EGlobalVarAccess.ReadOnly, False, True, False, False)

            CreateDefaultTemplate()
            AdaptRibbon()
            Initialized = True
            EngineVars.State = clReports.EFillState.Initialized
            EngineTimer.Enabled = True
        Else
            InvalidProfile = True
            Initialized = False
            EngineVars.State = clReports.EFillState.Ready
            EngineTimer.Enabled = False
        End If
        MyBase.LoadDefaultReport(complete)
    End Sub

    Friend Overrides Sub Scrollpos(e As ScrollEventArgs)
        ScrollPositionChanged()
        ' IsScrolling stays True until the EndScroll event arrives.
        IsScrolling = e.Type <> ScrollEventType.EndScroll
        Dim newpos = e.NewValue

        Try
            ' The row count of the displayed range is taken from DisplayReference with "Report!"
            ' removed. For a 500-row range, maxrows is 499.
            Dim maxrows = ExpandedWorksheet.Cells(wbView.DisplayReference.Replace("Report!", "")).RowCount - 1

            ' Targets inside the range scroll at once. Targets beyond it are handled only on
            ' EndScroll: the pager is shown and the target is stored in ScrollTo. For example,
            ' NewValue 600 is stored as ScrollTo = 600.
            If newpos < maxrows Then
                wbView.ActiveWorksheetWindowInfo.ScrollRow = newpos
            Else
                If e.Type = ScrollEventType.EndScroll Then
                    ShowPager("", False)
                    EngineVars.ScrollTo = newpos
                End If
            End If
        Catch ex As Exception
            MdlCommonQDV.MyError(ex, True)
        End Try

    End Sub

    Friend Overrides Sub MoveToEnd()
        ' Only on the main report while the engine is not Ready; a ScrollTo of -1 tells
        ' DisposePager to land at the end.
        If _Header = clReportsBase.EHeader.MainReport AndAlso EngineVars.State <> clReports.EFillState.Ready Then
            ShowPager("", False)
            EngineVars.ScrollTo = -1
        End If
    End Sub

    ''' <summary>
    ''' Acts only when this report is the active one on the form, and creates a new control only if
    ''' none exists or the old one was disposed; an existing pager keeps its text. displaytext is
    ''' used only when TextOnly is True.
    ''' </summary>
    Private Sub ShowPager(Optional displaytext As String = "", Optional TextOnly As Boolean = False)
        If frmEstimate IsNot Nothing AndAlso frmEstimate.clReports Is Me Then
            If uCPager Is Nothing OrElse uCPager.IsDisposed Then
                uCPager = New ucPaginating
                If TextOnly Then
                    uCPager.Init(displaytext, True)
                Else
                    uCPager.Init(My.Resources.Resources.CurrentlyPaging & vbCrLf & My.Resources.Resources.WhenClosingThePagingContinuesInBackground, False)
                End If
                frmEstimate.Panel6.Controls.Add(uCPager)
                uCPager.Dock = DockStyle.Fill
                uCPager.BringToFront()
            End If
        End If
    End Sub
    ''' <summary>
    ''' After disposing the pager, the scroll position is restored. With 1000 used rows, a ScrollTo
    ''' of -1 or 990 lands on row 980 (the row count minus 20, at least 0); a ScrollTo of 300 lands
    ''' on row 300.
    ''' </summary>
    Private Sub DisposePager()
        If uCPager IsNot Nothing AndAlso uCPager.IsDisposed = False Then
            uCPager.Dispose()
            uCPager = Nothing
            If wbView.ActiveWorksheetWindowInfo IsNot Nothing Then
                Dim c = wbView.ActiveWorksheetWindowInfo.Panes.Count - 1
                If EngineVars.ScrollTo = -1 Or EngineVars.ScrollTo > ExpandedWorksheet.UsedRange.RowCount - 20 Then
                    wbView.ActiveWorksheetWindowInfo.Panes.Item(c).ScrollRow = Math.Max(ExpandedWorksheet.UsedRange.RowCount - 20, 0)
                Else
                    wbView.ActiveWorksheetWindowInfo.Panes.Item(c).ScrollRow = EngineVars.ScrollTo
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks every row of every area of a multi-area selection for the simple-page-break marker in
    ''' the column for that sheet type.
    ''' </summary>
    Friend Function CurrentRangeContainsPageBreaks(selection As IRange) As Boolean
        If selection IsNot Nothing Then
            For Each Area As IRange In selection.Areas
                For r As Integer = Area.Row To Area.Row + Area.RowCount - 1
                    If selection.Worksheet Is ExpandedWorksheet Then
                        If selection.Worksheet.Cells(r, 11).Text = "<SIMPLE_PAGE_BREAK>" Then
                            Return True
                        End If
                    Else 'PageBreak im header einfügen/löschen
                        If selection.Worksheet.Cells(r, MaxCol - 26 + 2).Text = "<SIMPLE_PAGE_BREAK>" Then
                            Return True
                        End If
                    End If
                Next
            Next
        End If
        ' Also True when the selection reaches the end of the used range. For example, used rows 0
        ' to 199 and a selection starting at row 195 with 5 rows give 200 >= 200, so the result is
        ' True.
        If selection IsNot Nothing AndAlso selection.Row + selection.RowCount >= selection.Worksheet.UsedRange.Row + selection.Worksheet.UsedRange.RowCount Then
            Return True
        End If
        Return False
    End Function

End Class
End Namespace
