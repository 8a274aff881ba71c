' Lets the user view, fill and reuse numbered buffer slots (a glossary) for either the Minutes or
' the BoQ of the estimate that opened it, shown in a three-column grid of number, description and
' reference. The constructor picks the mode from where focus sits in frmEstimate. Load sizes the
' grid, and FillGrid writes every slot and then sorts it. Selection changes decide whether the
' main button reads into the selected slot or writes it back out. Buttons, double click, Enter and
' drag and drop all go through the same copy calls and then AdaptViewAndBufferImage, which
' refreshes the single affected row. Glossary files (*.glo) in the user path can be saved, removed
' or swapped in as the active buffer, and sort column, last row and last glossary are written to
' the main settings when the form is disposed.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Math
Imports MelneRia

Namespace Quick_Devis.NET
Public Class frmGlossary
    ' frmGlossary is used to copy data from various buffers (Minutes / BoQ)
    ' to a certain "record"


    Friend Enum ActionType
        Undefined = 0
        Minutes = 1                     ' Copy to frmEstimate.clBuffer (detail buffer) or from this buffer
        BoQ = 2                         ' Copy from frmEstimate.clBoQBuffer (Boq Buffer) or from this buffer
    End Enum


    ''' <summary>
    ''' Taken from frmEstimate in the constructor; CopyToBuffer and CopyFromBuffer on it move
    ''' Minutes rows to and from a slot.
    ''' </summary>
    Private clMinutes As clMinutes                                  ' Pointer of clminutes
    Private clBoQ As clBoQ                                          ' Pointer of clBoQ
    Private api As QDAPI.Common        ' api

    ''' <summary>
    ''' Base buffer file used whenever no named glossary is selected; copying it is how a new
    ''' glossary is first created.
    ''' </summary>
    Dim bufferFile As String                                        ' Name of buffer File
    ''' <summary>
    ''' Folder holding the *.glo files. File paths are built by plain concatenation with a file
    ''' name, and the save check trims a trailing backslash, so this is expected to end with a
    ''' separator.
    ''' </summary>
    Dim bufferPath As String                                        ' Path where to save buffers\glossaries
    ''' <summary>
    ''' Latest snapshot of the buffer slots; it is fetched again after each copy so the grid can be
    ''' refreshed from it.
    ''' </summary>
    Dim BufferImage As QDAPI.BufferImage

    ''' <summary>
    ''' Refers to the same active sheet as wsheet, seen as raw values: it is used for fast SetText
    ''' and for reading slot numbers, while wsheet handles ranges, formatting, protection and
    ''' selection.
    ''' </summary>
    Dim Cells As SpreadsheetGear.Advanced.Cells.IValues               ' Pointer to values/formulas of active sheet in grid
    Dim wsheet As SpreadsheetGear.IWorksheet                          ' Pointer active sheet of grid

    ''' <summary>
    ''' Fixed in the constructor and never changed afterwards; it drives which buffer, row count,
    ''' labels and user-profile tab apply.
    ''' </summary>
    Dim Type As ActionType                                          ' Parameter to determine form usage
    Dim frmEstimate As frmEstimate                                  ' Pointer to frmEstimate
    Dim estimate As QDAPI.Estimate                                         ' Actual estimate
    ''' <summary>
    ''' Grid column (0 number, 1 description, 2 reference) that rows are sorted by, that is
    ''' highlighted, and that txtField searches in.
    ''' </summary>
    Dim SortColumn As Integer = 0
    ''' <summary>
    ''' Full path of the glossary file currently assigned as buffer, or empty when the base buffer
    ''' file is in use.
    ''' </summary>
    Dim GlossaryInUse As String = ""
    ''' <summary>
    ''' Number of slot rows under the header row: 9999 for Minutes and 99 for BoQ, set in Load
    ''' before FillGrid uses it.
    ''' </summary>
    Dim NrOfRows As Integer = 0

    ''' <summary>
    ''' Set while txtField_TextChanged moves the selection, so the selection handler does not react
    ''' and overwrite the text being typed.
    ''' </summary>
    Dim ChangeBusy As Boolean = False                               ' busy flag
    ''' <summary>
    ''' Set while the selection handler writes txtField.Text, so that write does not start a new
    ''' search.
    ''' </summary>
    Dim RangeselectionChangeBusy As Boolean = False                 ' busy flag
    ''' <summary>
    ''' Raised by Sort or by a change of glossary; the Disposed handler then saves the settings.
    ''' </summary>
    Dim SettingsChanged As Boolean = False                          ' Parameters and settings changed (and need to be saved)
    Friend ToggleOption As Boolean = False                          ' handles the extra options


    ''' <summary>
    ''' Loads a blank grid template, hooks up the drag callbacks, and takes buffers and estimate
    ''' from frmEstimate. It then fixes the mode: a focused tree view means BoQ, otherwise the tab
    ''' letter from WhereAmI decides. In the tree view case SortColumn keeps its default of 0 and is
    ''' not read from the settings.
    ''' </summary>
    Friend Sub New(api As QDAPI.Common, frmEstimate As frmEstimate)
        ' Standard call

        InitializeComponent()

        'Disable threading
        WorkbookView1.BackgroundCalculation = False

        ' Close and reopen blank documents
        WorkbookView1.ActiveWorkbookSet.Workbooks.Close()
        ' The template supplies the layout and the three header cells; every open workbook is
        ' closed first so that the template is the only active one.
        WorkbookView1.ActiveWorkbookSet.Workbooks.Open(LorsaTro.Common.CommonUtility.ApplicationStartupPath() + "\frmGlossary.xlsx")

        Dim behavior As MelneRia.MyWorkbookView.ViewBehavior = WorkbookView1.GetBehavior()
        ' Clicks always select whole rows from row 1 down, so row 0 stays free to act as a
        ' clickable header that picks the sort column.
        behavior.SelectEntireRows = True
        behavior.MinRowForSelectedEntireRows = 1
        ' The grid asks these three callbacks whether a row may be dragged, what data it carries,
        ' and whether a drop target accepts the data.
        behavior.OnDropableDestination = AddressOf OnDropableDestination
        behavior.OnDragableObject = AddressOf OnDragableObject
        behavior.GetDragObject = AddressOf GetDragObject
        WorkbookView1.SetBehavior(behavior)

        ' Pass Pointer of frmEstimate (winForm) and clMinutes (ClassModule) 
        Me.api = api
        Me.frmEstimate = frmEstimate
        clMinutes = frmEstimate.clMinutes
        clBoQ = frmEstimate.clBoq

        bufferFile = api.GetBufferFileName()
        bufferPath = api.GetUserPath()

        ' Both fields point at the sheet that is active in the freshly opened template.
        Cells = WorkbookView1.ActiveSheet
        wsheet = WorkbookView1.ActiveSheet

        ' Pass a pointer of the current estimate
        estimate = frmEstimate.MatchingEstimate

        Type = ActionType.Undefined

        If frmEstimate.TreeView1.Focused Then
            ' Boq 
            Type = ActionType.BoQ
        Else
            ' Handler from the sub menu
            SortColumn = api.MainSettings.GlossarySortColumn
            ' Determine the tab where
            With frmEstimate
                ' The tab letter decides the mode: "A" or "B" mean BoQ, "M" means Minutes, and any
                ' other tab closes the form.
                Dim strTabPos As String = .WhereAmI(True, False)
                Select Case strTabPos
                    Case "A", "B"                       ' Boq
                        Type = ActionType.BoQ
                    Case "M"                            ' Minutes
                        Type = ActionType.Minutes
                    Case Else
                        Close()
                End Select
            End With
        End If
    End Sub

    ''' <summary>
    ''' Stores the glossary shown in the combo box as the one to reopen next time. Settings are
    ''' saved only if this value or something else (sort column, glossary choice) changed during the
    ''' session.
    ''' </summary>
    Private Sub frmGlossary_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Save settings
        If api.MainSettings.LatestUsedGlossary <> cmbGlossaries.Text Then
            api.MainSettings.LatestUsedGlossary = cmbGlossaries.Text
            SettingsChanged = True
        End If

        If SettingsChanged Then estimate.MyAPI.SaveQDVSettings(True)
    End Sub
    ''' <summary>
    ''' Sets captions by mode. In Minutes mode the second button and its label are hidden, because
    ''' copying to a next level exists only for BoQ. The text "': " + source' is appended to
    ''' lblTransfer, so this must run only once per form.
    ''' </summary>
    Private Sub Localize()
        ' Localize the contents of the form 

        ' Button to transfer data from minutes/boq to glossary (Settings first nr. button
        lblTo.Text = My.Resources.Resources.Glossary_Glossary
        lblTo2.Text = My.Resources.Resources.Glossary_NextLevel
        ' Label holding the text of the settings first button
        btnSens.ScreenTip.Caption = lblTransfer.Text        ' dit is je eerste button
        btnSens2.ScreenTip.Caption = lblTransfer.Text       ' dit is je tweede button  (enkel bij Boq)
        btnSens2.ScreenTip.Text = My.Resources.Resources.Glossary_WriteToBoQNextLevel

        ' Button to transfer data from glossary to minutes/boq (Settings first nr. button
        btnSens.Text = My.Resources.Resources.Glossary_Sens1
        btnSens2.Text = My.Resources.Resources.Glossary_Sens2

        Select Case Type
            Case ActionType.Minutes
                lblFrom.Text = My.Resources.Resources.Glossary_Minute
                lblTransfer.Text += ": " + lblFrom.Text
                lblTo2.Visible = False
                btnSens2.Visible = False
            Case ActionType.BoQ
                lblFrom.Text = My.Resources.Resources.Glossary_BOQ
                lblTransfer.Text += ": " + lblFrom.Text
                lblTo2.Visible = True
                btnSens2.Visible = True
        End Select

        ' Header texts go in row 0; Sort later adds " >>" to the header of the sorted column.
        wsheet.Cells(0, 0).Value = My.Resources.Resources.General_SymbolNumber
        wsheet.Cells(0, 1).Value = My.Resources.Resources.General_Description
        wsheet.Cells(0, 2).Value = My.Resources.Resources.General_Reference

        ResizeForm()
    End Sub
    ''' <summary>
    ''' Splits keyboard input between the search box and the grid. While typing in txtField, left
    ''' and right stay in the box, and paging or up/down keys move focus to the grid and are sent
    ''' again there, with "^" added when Ctrl was held. While the grid has focus, a letter or digit
    ''' moves focus to the search box and starts a new search with that character.
    ''' </summary>
    Private Sub frmGlossary_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' This event handles key down events and forwards them to the workbook view to
        ' have all kinds of shortcuts working

        If txtField.Focused Then
            Select Case e.KeyCode
                Case Keys.Left, Keys.Right
                    Exit Sub
                Case Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home,
                    Keys.Up, Keys.Down                                      ' Arrow up/down
                    WorkbookView1.Focus()                                   ' focus on gridview
                    Dim strMod As String = If(e.Control, "^", "")           ' check if the ctrl was pressed
                    ' The key's position in Utility.KEY_LIST picks the matching SendKeys string at
                    ' the same index in KEY_SENDKEY_LIST, so both lists must stay aligned.
                    SendKeys.Send(strMod + Utility.KEY_SENDKEY_LIST(Array.IndexOf(Utility.KEY_LIST, e.KeyCode)))
                    e.Handled = True
            End Select
        ElseIf WorkbookView1.Focused AndAlso Utility.KeyIsLetterOrDigit(e.KeyCode) Then
            ' Find for text search
            Dim lowercase As Char = Utility.CNumPadNumberToASCIINumber(e.KeyCode)

            ' Selecting all first means the character sent next replaces the old search text
            ' instead of adding to it.
            txtField.SelectAll()
            txtField.Focus()
            SendKeys.Send(CStr(Char.ToLower(lowercase)))
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Sizes the grid by mode and fills it; Timer1 then puts focus on the grid once the form is
    ''' showing. An undefined mode closes the form without filling it.
    ''' </summary>
    Private Sub frmGlossary_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Displays the form

        Try
            WorkbookView1.BackgroundCalculation = False
            Localize()

            cmbGlossaries.Text = api.MainSettings.LatestUsedGlossary

            Select Case Type
                Case ActionType.Minutes
                    ' 9999 slots need 10000 sheet rows with the header, which is why the display
                    ' range ends at row 10000; BoQ uses 99 slots and row 100.
                    NrOfRows = 9999
                    BufferImage = api.GetBufferImage(False, False, estimate)
                    WorkbookView1.DisplayReference = "$A$1:$C$10000"
                Case ActionType.BoQ
                    NrOfRows = 99
                    BufferImage = api.GetBufferImage(True, False, estimate)
                    WorkbookView1.DisplayReference = "$A$1:$C$100"
                Case Else
                    Close()
                    Exit Sub
            End Select

            FillGrid()

            Timer1.Enabled = True
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lists the file names, without their folder, of all *.glo files in bufferPath; the combo box
    ''' text is joined to bufferPath elsewhere to get full paths.
    ''' </summary>
    Private Sub FillGlossariesDropDown()
        cmbGlossaries.Items.Clear()

        Dim pathInfo As DirectoryInfo = New DirectoryInfo(bufferPath)
        Dim glossaryFiles As FileInfo() = pathInfo.GetFiles("*.glo")

        For Each glossaryFile As FileInfo In glossaryFiles
            cmbGlossaries.Items.Add(glossaryFile.Name)
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the whole grid. It clears the rows, numbers them 1..NrOfRows, checks that the
    ''' current glossary file still exists, and writes each slot into the row equal to its BufferID.
    ''' Because that write happens before sorting, row index and slot number still match at that
    ''' point. It then sorts, highlights the sort column and reselects the slot remembered in
    ''' settings. The sheet is unprotected for the duration and protected again at the end.
    ''' </summary>
    Private Sub FillGrid()
        ' Populate grid with relevant data

        ' Unlock worksheet
        wsheet.Unprotect(Nothing)

        ' Nullify grid
        wsheet.Cells(1, 0, NrOfRows, 0).EntireRow.ClearContents()

        ' fill the numbers of rows
        Dim unit As String
        For ii As Integer = 1 To NrOfRows
            ' Zero-padded format as wide as NrOfRows: with 9999 the format is "0000", so slot 7
            ' shows "0007"; with 99 it is "00", giving "07".
            unit = "".PadRight(Len(NrOfRows.ToString), "0"c)
            Cells.SetText(ii, 0, Format(ii, unit))
        Next ii

        ' Find the descriptions already in use
        FillGlossariesDropDown()

        ' Position in the glossary with the current being in use
        If cmbGlossaries.Text <> "" Then
            ' A remembered glossary that has since been deleted is dropped, so the grid shows the
            ' base buffer instead.
            If File.Exists(bufferPath + cmbGlossaries.Text) Then
                GlossaryInUse = bufferPath + cmbGlossaries.Text
                cmbGlossaries.SelectedItem = cmbGlossaries.Text
            Else
                cmbGlossaries.Text = "" ' current glossary does not exist anymore
            End If
        End If

        ' Retrieve the images of the respective buffer, supplement data in the grid. Use api to do so
        Select Case Type
            Case ActionType.Minutes
                BufferImage = api.GetBufferImage(False, False, estimate)
            Case ActionType.BoQ
                BufferImage = api.GetBufferImage(True, False, estimate)
        End Select
        If BufferImage IsNot Nothing Then
            For Each bufferImageDetail As BufferImage.BuffImage In BufferImage.Buffers
                ' Slot 0 is skipped because grid row 0 is the header.
                If bufferImageDetail.BufferID <> 0 Then
                    If bufferImageDetail.BufferDescription IsNot Nothing AndAlso bufferImageDetail.BufferDescription <> "" Then
                        Cells.SetText(bufferImageDetail.BufferID, 1, bufferImageDetail.BufferDescription)
                    Else
                        ' Slots without a description still get a placeholder. This matters
                        ' because elsewhere a row with both columns empty is treated as a free
                        ' slot.
                        Cells.SetText(bufferImageDetail.BufferID, 1, My.Resources.Resources.BlankDescription)
                    End If
                    If bufferImageDetail.BufferReference IsNot Nothing Then
                        Cells.SetText(bufferImageDetail.BufferID, 2, bufferImageDetail.BufferReference)
                    End If
                End If
            Next
        End If

        ' Sort the grid according to the desired 
        wsheet.Cells(0, 0).Value = My.Resources.Resources.General_SymbolNumber
        wsheet.Cells(0, 1).Value = My.Resources.Resources.General_Description
        wsheet.Cells(0, 2).Value = My.Resources.Resources.General_Reference
        ' Highlights the sort column from row 1 down; the header row is left out.
        wsheet.Cells(1, SortColumn, NrOfRows, SortColumn).Interior.Color = Colors.LightYellow
        Sort()

        ' presenting the current text box according to which is in use
        Select Case Type
            Case ActionType.Minutes
                If api.MainSettings.GlossaryMinutesRow <> 0 Then
                    For ii As Integer = 1 To NrOfRows
                        ' After sorting, rows are no longer in slot order, so the remembered slot
                        ' is found by comparing the number in column 0 rather than by row index.
                        If CInt(Cells(ii, 0).Text) = api.MainSettings.GlossaryMinutesRow Then
                            WorkbookView1.RangeSelection = wsheet.Cells(ii, 0).EntireRow
                            Exit For
                        End If
                    Next
                Else
                    ' No remembered slot: the first data row is selected.
                    wsheet.WindowInfo.RangeSelection = wsheet.Cells(1, 0).EntireRow
                End If
            Case ActionType.BoQ
                If api.MainSettings.GlossaryBoQRow <> 0 Then
                    For ii As Integer = 1 To NrOfRows
                        If CInt(Cells(ii, 0).Text) = api.MainSettings.GlossaryBoQRow Then
                            WorkbookView1.RangeSelection = wsheet.Cells(ii, 0).EntireRow
                            Exit For
                        End If
                    Next
                Else
                    wsheet.WindowInfo.RangeSelection = wsheet.Cells(1, 0).EntireRow
                End If
        End Select

        ' Lock worksheet
        wsheet.Protect(Nothing)
    End Sub

    ''' <summary>
    ''' The button caption sets the direction. With Sens1 (an empty slot), data is read from the
    ''' Minutes, or from the BoQ node selected in the tree, into the selected slot, and the row is
    ''' refreshed. With Sens2 (a filled slot), the slot is pasted into the Minutes or the BoQ, but
    ''' only while the matching paste command is enabled; otherwise a warning is shown. Row 0 is the
    ''' header and does nothing.
    ''' </summary>
    Private Sub btnSens_Click(sender As Object, e As EventArgs) Handles btnSens.Click
        ' determines direction of data between buffer file and buffer

        If wsheet.WindowInfo.ActiveCell.Row = 0 Then
            ' No active row
        Else
            Dim bufferID As Integer = CInt(Cells(wsheet.WindowInfo.ActiveCell.Row, 0).Text)

            If btnSens.Text = My.Resources.Resources.Glossary_Sens1 Then
                ' Load data from buffer file to Minutes
                Select Case Type
                    Case ActionType.Minutes
                        clMinutes.CopyToBuffer(bufferID)
                    Case ActionType.BoQ
                        ' The first 24 characters of the selected tree node's tag serve as the
                        ' estimate code; shorter tags are ignored and nothing is copied.
                        Dim estimateCode As String = Strings.Left(frmEstimate.TreeView1.SelectedNode.Tag, 24)
                        If Len(estimateCode) = 24 Then QDAPI.Estimate.CopyToBufferFromBoq(estimateCode, bufferID, False, estimate, estimate.DatabaseOfEstimate)
                End Select
                AdaptViewAndBufferImage(bufferID, wsheet.WindowInfo.ActiveCell.Row)
            Else
                ' Load data from Minutes to buffer file
                Select Case Type
                    Case ActionType.Minutes
                        If Elegant.Ui.ApplicationCommands.PasteRows.Enabled Then
                            clMinutes.CopyFromBuffer(bufferID)
                        Else
                            MsgBox(My.Resources.Resources.NotAllowedToPasteARow, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                        End If
                    Case ActionType.BoQ
                        With Elegant.Ui.ApplicationCommands.PasteTaskOrBranchSameLevel
                            If .Enabled Then
                                frmEstimate.PasteAbranch(bufferID, False)
                            Else
                                MsgBox(My.Resources.Resources.NotAllowedToPasteABranch, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                            End If
                        End With
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fetches the buffer snapshot again and rewrites only the description and reference of the
    ''' given grid row from the slot with the given id. It then runs the selection handler so button
    ''' captions and enablement reflect the now filled slot. The row is passed in because, after
    ''' sorting, grid row and slot id differ.
    ''' </summary>
    Private Sub AdaptViewAndBufferImage(bufferId As Integer, row As Integer)
        ' aadapt view and image based on copy back (minutes or boq) to buffer
        Select Case Type
            Case ActionType.Minutes
                BufferImage = api.GetBufferImage(False, False, estimate)
            Case ActionType.BoQ
                BufferImage = api.GetBufferImage(True, False, estimate)
        End Select

        If BufferImage IsNot Nothing Then
            ' BeginUpdate and EndUpdate keep the grid from redrawing until both cells are written.
            WorkbookView1.BeginUpdate()
            For Each bufferImageDetail As BufferImage.BuffImage In BufferImage.Buffers
                If bufferImageDetail.BufferID = bufferId Then
                    ' Update the parts that did change
                    If bufferImageDetail.BufferDescription IsNot Nothing AndAlso bufferImageDetail.BufferDescription <> "" Then
                        Cells.SetText(row, 1, bufferImageDetail.BufferDescription)
                    Else
                        Cells.SetText(row, 1, My.Resources.Resources.BlankDescription)
                    End If
                    If bufferImageDetail.BufferReference IsNot Nothing Then
                        Cells.SetText(row, 2, bufferImageDetail.BufferReference)
                    Else
                        Exit For
                    End If
                    Exit For
                End If
            Next
            WorkbookView1.EndUpdate()
        End If
        WorkbookView1_RangeSelectionChanged(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Pastes the selected slot one level below the current BoQ node, if the next-level paste
    ''' command is enabled; nothing happens in Minutes mode.
    ''' </summary>
    Private Sub btnSens2_Click(sender As Object, e As EventArgs) Handles btnSens2.Click
        ' Copy to next level

        If wsheet.WindowInfo.ActiveCell.Row = 0 Then
            Exit Sub
        End If

        Dim bufferID As Integer = CInt(Cells(wsheet.WindowInfo.ActiveCell.Row, 0).Text)

        Select Case Type
            Case ActionType.Minutes
                ' Do nothing
            Case ActionType.BoQ
                With Elegant.Ui.ApplicationCommands.PasteTaskOrBranchNextLevel
                    If .Enabled Then
                        frmEstimate.PasteAbranch(bufferID, True)
                    Else
                        MsgBox(My.Resources.Resources.NotAllowedToPasteABranch, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    End If
                End With
        End Select
    End Sub
    ''' <summary>
    ''' Moves the sort to the next column, wrapping 0→1→2→0, by activating that column's header
    ''' cell. This raises RangeSelectionChanged, which does the actual re-sort. SortColumn itself is
    ''' not changed here.
    ''' </summary>
    Private Sub btnSort_Click(sender As Object, e As EventArgs) Handles btnSort.Click
        ' Change sort order

        Dim numID As Integer = SortColumn

        ' Change sort order
        numID += 1
        If numID = 3 Then
            numID = 0
        End If
        wsheet.Cells(0, numID).Activate()
    End Sub
    ''' <summary>
    ''' A double click on an empty slot reads the current Minutes row or BoQ node into it. On a
    ''' filled slot in Minutes mode it pastes into the Minutes, if the user profile allows rows on
    ''' tab "M". For BoQ, pasting from a double click is refused and the user is directed to the
    ''' buttons, since the same-level or next-level choice must be made.
    ''' </summary>
    Private Sub WorkbookView1_MyDoubleClick() Handles WorkbookView1.MyDoubleClick
        ' Copy to sub-branch / minutes

        If wsheet.WindowInfo.ActiveCell.Row = 0 Then
            Exit Sub
        End If

        Dim bufferID As Integer = CInt(Cells(wsheet.WindowInfo.ActiveCell.Row, 0).Text)

        If wsheet.Cells(wsheet.WindowInfo.ActiveCell.Row, 1).Text = "" And wsheet.Cells(wsheet.WindowInfo.ActiveCell.Row, 2).Text = "" Then
            ' Load data from buffer file to Minutes
            Select Case Type
                Case ActionType.Minutes
                    ' If the task didn't exist => the task is inserted via the copyFromBuffer
                    clMinutes.CopyToBuffer(bufferID)
                    AdaptViewAndBufferImage(bufferID, wsheet.WindowInfo.ActiveCell.Row)
                Case ActionType.BoQ
                    ' If the task didn't exist => the task is inserted via the copyFromBuffer
                    Dim estimateCode As String = Strings.Left(frmEstimate.TreeView1.SelectedNode.Tag, 24)
                    If Len(estimateCode) = 24 Then
                        ' A double click passes False for the fourth argument, while btnSens_Click
                        ' passes estimate.DatabaseOfEstimate in that position.
                        QDAPI.Estimate.CopyToBufferFromBoq(estimateCode, bufferID, False, estimate, False)
                        AdaptViewAndBufferImage(bufferID, wsheet.WindowInfo.ActiveCell.Row)
                    End If
            End Select
        Else
            ' Copy the other way around 
            Select Case Type
                Case ActionType.Minutes
                    ' Check if the user is allowed to change the minutes
                    If Not frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed Then
                        Exit Sub
                    End If
                    clMinutes.CopyFromBuffer(bufferID)
                Case ActionType.BoQ
                    MsgBox(My.Resources.Resources.Glossary_UseButtons, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Enter runs the main button for the selected row, and Timer1 then gives focus back to the
    ''' grid. Escape closes the form through Timer2, so the close happens after this key event has
    ''' finished.
    ''' </summary>
    Private Sub WorkbookView1_MyKeyPress(sender As MelneRia.MyWorkbookView, e As KeyEventArgs) Handles WorkbookView1.KeyDown
        ' Clicking return = performs action of first button

        If wsheet.WindowInfo.ActiveCell.Row = 0 Then Exit Sub

        If e.KeyCode = Keys.Enter Then
            btnSens_Click(Nothing, Nothing)
            Timer1.Enabled = True
        ElseIf e.KeyCode = Keys.Escape Then
            Timer2.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Sorts all slot rows in ascending order on SortColumn, comparing numeric-looking text as
    ''' numbers, and records a changed sort column in settings. The sorted column's header text also
    ''' becomes the sort button caption with " &gt;&gt;" added. Callers must reset the header texts
    ''' before choosing another column, or the " &gt;&gt;" stays on the old header.
    ''' </summary>
    Private Sub Sort()
        ' Sorts the grid according the SortColumn

        If api.MainSettings.GlossarySortColumn <> SortColumn Then
            api.MainSettings.GlossarySortColumn = SortColumn
            SettingsChanged = True
        End If

        Dim sortingKey As New SortKey(SortColumn, SortOrder.Ascending, SortDataOption.TextAsNumbers)

        wsheet.Cells(1, 0, NrOfRows, 0).EntireRow.Sort(SortOrientation.Rows, False, sortingKey)

        btnSort.Text = wsheet.Cells(0, SortColumn).Text + " >>"
        wsheet.Cells(0, SortColumn).Value = btnSort.Text
    End Sub
    ''' <summary>
    ''' Runs on every selection change, and also directly from AdaptViewAndBufferImage with null
    ''' arguments. A single click on a header cell makes that column the sort column. The selection
    ''' is then widened to a whole data row, and the buttons are set up for an empty or a filled
    ''' slot. The search box shows the row's value in the sort column, and the slot number is stored
    ''' as the last used row for this mode.
    ''' </summary>
    Private Sub WorkbookView1_RangeSelectionChanged(sender As Object, e As RangeSelectionChangedEventArgs) Handles WorkbookView1.RangeSelectionChanged
        ' Determine the range 
        If ChangeBusy OrElse wsheet Is Nothing Then Exit Sub

        Try
            RangeselectionChangeBusy = True

            ' Unlock worksheet
            wsheet.Unprotect(Nothing)

            ' A single cell in row 0 is a header click. Without this check, clicks on data rows
            ' would also re-sort.
            If wsheet.WindowInfo.RangeSelection.CellCount = 1 AndAlso wsheet.WindowInfo.RangeSelection.Row = 0 Then
                ' Ready to reposition a column
                wsheet.Cells(1, SortColumn, NrOfRows, SortColumn).Interior.Color = Colors.Transparent

                wsheet.Cells(0, 0).Value = My.Resources.Resources.General_SymbolNumber
                wsheet.Cells(0, 1).Value = My.Resources.Resources.General_Description
                wsheet.Cells(0, 2).Value = My.Resources.Resources.General_Reference
                wsheet.Cells(0, SortColumn).Font.Bold = False

                SortColumn = wsheet.WindowInfo.RangeSelection.Column
                Sort()

                wsheet.Cells(1, SortColumn, NrOfRows, SortColumn).Interior.Color = Colors.LightYellow
                wsheet.Cells(0, SortColumn).Font.Bold = True
            End If

            ' Making sure an entire row is selected
            Dim row As Integer = wsheet.WindowInfo.RangeSelection.Row
            ' A header click leaves row 0 selected, so the first data row is selected instead.
            If row = 0 Then row = 1
            wsheet.WindowInfo.RangeSelection = wsheet.Cells(row, 0).EntireRow

            ' Retrieve the current Id
            Dim bufferID As Integer = CInt(Cells(wsheet.WindowInfo.ActiveCell.Row, 0).Text)
            Select Case Type
                Case ActionType.Minutes
                    ' Empty slot: the only action offered is reading into it (Sens1, blue), and
                    ' there is nothing to remove.
                    If wsheet.Cells(wsheet.WindowInfo.ActiveCell.Row, 1).Text = "" And wsheet.Cells(wsheet.WindowInfo.ActiveCell.Row, 2).Text = "" Then
                        lblFrom.Text = My.Resources.Resources.Glossary_Minute
                        btnSens.Text = My.Resources.Resources.Glossary_Sens1
                        btnSens.Enabled = True
                        btnSens.ForeColor = System.Drawing.Color.SteelBlue
                        btnSens.ScreenTip.Text = My.Resources.Resources.Glossary_ReadFromMinutes
                        lblTo2.Visible = False
                        btnSens2.Visible = False
                        btnRemove.Enabled = False
                    Else
                        lblFrom.Text = My.Resources.Resources.Glossary_Minute
                        btnSens.Text = My.Resources.Resources.Glossary_Sens2
                        ' Filled slot: writing back (Sens2, red) is enabled only if the user
                        ' profile allows row edits on the Minutes tab "M".
                        btnSens.Enabled = frmEstimate.clUserProfile.GetTabProfile("M", False).RowsAllowed
                        btnSens.ForeColor = System.Drawing.Color.Crimson
                        btnSens.ScreenTip.Text = My.Resources.Resources.Glossary_WriteToMinutes
                        lblTo2.Visible = False
                        btnSens2.Visible = False
                        btnRemove.Enabled = True
                    End If
                Case ActionType.BoQ
                    If wsheet.Cells(wsheet.WindowInfo.ActiveCell.Row, 1).Text = "" And wsheet.Cells(wsheet.WindowInfo.ActiveCell.Row, 2).Text = "" Then
                        lblFrom.Text = My.Resources.Resources.Glossary_BOQ
                        btnSens.Text = My.Resources.Resources.Glossary_Sens1
                        btnSens.Enabled = True
                        btnSens.ForeColor = System.Drawing.Color.SteelBlue
                        btnSens.ScreenTip.Text = My.Resources.Resources.Glossary_ReadFromBoQ
                        lblTo2.Visible = False
                        btnSens2.Visible = False
                        btnRemove.Enabled = False
                    Else
                        lblFrom.Text = My.Resources.Resources.Glossary_SameLevel
                        btnSens.Text = My.Resources.Resources.Glossary_Sens2
                        ' BoQ uses the profile of tab "B", and the next-level button follows the
                        ' same permission as the same-level one.
                        btnSens.Enabled = frmEstimate.clUserProfile.GetTabProfile("B", False).RowsAllowed
                        btnSens2.Enabled = btnSens.Enabled
                        btnSens.ForeColor = System.Drawing.Color.Crimson
                        btnSens.ScreenTip.Text = My.Resources.Resources.Glossary_WriteToBoQSameLevel
                        lblTo2.Text = My.Resources.Resources.Glossary_NextLevel
                        lblTo2.Visible = True
                        btnSens2.Visible = True
                        btnRemove.Enabled = True
                    End If
            End Select

            ' Update TextBox
            txtField.Text = wsheet.Cells(row, SortColumn).Text

            ' Store the previously selected value
            Select Case Type
                Case ActionType.Minutes
                    api.MainSettings.GlossaryMinutesRow = bufferID
                Case ActionType.BoQ
                    api.MainSettings.GlossaryBoQRow = bufferID
            End Select

        Catch ex As Exception
            MyError(ex, True)
        Finally
            ' Lock worksheet
            wsheet.Protect(Nothing)

            RangeselectionChangeBusy = False

        End Try
    End Sub
    ''' <summary>
    ''' Deletes the selected slot from the detail or BoQ buffer of the estimate, clears its two text
    ''' cells, and resets the buttons to the empty-slot state without calling the selection handler.
    ''' The slot number in column 0 is kept, so the row stays in the grid as a free slot.
    ''' </summary>
    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        ' Remove the contents of the current row

        Try
            If wsheet.WindowInfo.ActiveCell.Row = 0 Then
                Exit Sub
            End If
            ' Unlock worksheet
            wsheet.Unprotect(Nothing)

            Dim bufferID As Integer = CInt(Cells(wsheet.WindowInfo.ActiveCell.Row, 0).Text)

            Select Case Type
                Case ActionType.Minutes
                    estimate.DeleteFromDetailBuffer(bufferID, False)
                Case ActionType.BoQ
                    estimate.DeleteFromBoqBuffer(bufferID, False)
            End Select

            wsheet.Cells(wsheet.WindowInfo.ActiveCell.Row, 1).Value = ""
            wsheet.Cells(wsheet.WindowInfo.ActiveCell.Row, 2).Value = ""
            btnRemove.Enabled = False
            btnSens.Text = My.Resources.Resources.Glossary_Sens1
            btnSens.ForeColor = System.Drawing.Color.SteelBlue
            lblTo2.Visible = False
            btnSens2.Visible = False
        Catch ex As Exception
            MyError(ex, True)
        Finally
            wsheet.Protect(Nothing)
        End Try
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Close form

        Close()
    End Sub
    ''' <summary>
    ''' Saves the active buffer under a new glossary name. If no glossary is selected, the base
    ''' buffer file is copied; otherwise the selected glossary file is copied. An existing target is
    ''' deleted first so the copy can overwrite it. Saving to the file already in use does nothing.
    ''' Targets outside bufferPath are refused, because glossaries are looked up only by name inside
    ''' that folder.
    ''' </summary>
    Private Sub btnSaveGlossary_Click(sender As Object, e As EventArgs) Handles btnSaveGlossary.Click
        ' Save glossary as..

        Try
            With SaveFileDialog1
                .AddExtension = True
                .RestoreDirectory = True
                .Title = My.Resources.Resources.Glossary_Dlg_TitleSaveGlossary
                .DefaultExt = "glo"
                .Filter = My.Resources.Resources.Glossary_Dlg_FilterGlossaries
                .InitialDirectory = bufferPath
            End With

            If SaveFileDialog1.ShowDialog() = DialogResult.OK Then

                Dim newGlossary As String = SaveFileDialog1.FileName

                If (bufferPath + cmbGlossaries.Text).ToLower() = newGlossary.ToLower() Then Exit Sub

                ' do not allow a change of path
                If Path.GetDirectoryName(newGlossary).ToLower() <> bufferPath.ToLower().TrimEnd("\"c) Then
                    MsgBox(My.Resources.Resources.Glossary_Msg_NotAllowedToChangeDir, MsgBoxStyle.Exclamation, My.Resources.Resources.General_Warning, CType(0, MsgBoxResult))
                    Exit Sub
                End If

                ' The last segment after the final backslash is the bare file name shown in the
                ' combo box.
                Dim JustTheGlossaryName As Object = newGlossary.Split("\"c)(newGlossary.Split("\"c).Length - 1)

                If cmbGlossaries.Text = "" Then
                    ' Save the buffer file itself
                    If IO.File.Exists(newGlossary) Then
                        File.Delete(newGlossary)
                    End If
                    File.Copy(bufferFile, newGlossary)
                Else
                    ' Save the current glossary
                    If File.Exists(newGlossary) Then
                        File.Delete(newGlossary)
                    End If
                    File.Copy(bufferPath + cmbGlossaries.Text, newGlossary)
                End If
                cmbGlossaries.Text = JustTheGlossaryName
                FillGlossariesDropDown()
            End If
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user pick a glossary file and deletes it. If it is the one in use, the estimate is
    ''' first switched back to the base buffer file and the grid is rebuilt, so the deleted file is
    ''' no longer assigned. A failed delete is reported by its own handler, and the drop-down is
    ''' still refreshed afterwards.
    ''' </summary>
    Private Sub btnRemoveGlossary_Click(sender As Object, e As EventArgs) Handles btnRemoveGlossary.Click
        ' Remove a glossary

        Try
            ' Make selection for a glossary to remove
            With OpenFileDialog1
                .AddExtension = True
                .RestoreDirectory = True
                .Title = My.Resources.Resources.Glossary_Dlg_TitleRemoveGlossary
                .DefaultExt = "glo"
                .Filter = My.Resources.Resources.Glossary_Dlg_FilterGlossaries
            End With

            ' Remove if authorized
            If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
                ' Change to bufferFile in case the glossary to remove is the current one
                If GlossaryInUse = OpenFileDialog1.FileName Then
                    ' Current glossary is to be removed-> Assign buffer file to estimate
                    estimate.AssignBuffer(bufferFile)
                    cmbGlossaries.Text = ""
                    FillGrid()
                End If
                ' Remove file 
                Try
                    File.Delete(OpenFileDialog1.FileName)
                Catch ex As Exception
                    MyError(ex, True)
                End Try
            End If
            FillGlossariesDropDown()
        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Switches the estimate's buffer to the chosen glossary, but only when the choice differs from
    ''' the one in use. A missing file, or one that UpgradeEstimateOrGlossary cannot upgrade, falls
    ''' back to the base buffer file. An empty selection leaves the assignment unchanged but still
    ''' rebuilds the grid.
    ''' </summary>
    Private Sub cmbGlossaries_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbGlossaries.SelectedIndexChanged
        ' Select a glossary

        Try
            If GlossaryInUse <> bufferPath + cmbGlossaries.Text Then
                ' Do not change when a null-string is chosen (pressing enter while ddl is empty)
                If cmbGlossaries.Text <> "" Then
                    If Not File.Exists(bufferPath + cmbGlossaries.Text) Then
                        cmbGlossaries.Text = ""
                    ElseIf Not QDAPI.Common.UpgradeEstimateOrGlossary(bufferPath + cmbGlossaries.Text) Then
                        MsgBox(My.Resources.Resources.GlossaryCannotBeUpgraded, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, My.Resources.Resources.General_Error, CType(0, MsgBoxResult))
                        cmbGlossaries.Text = ""
                    End If

                    ' Load the glossary into the detail buffer
                    Dim Buffer As String = ""
                    If cmbGlossaries.Text = "" Then
                        Buffer = bufferFile
                    Else
                        Buffer = bufferPath + cmbGlossaries.Text
                    End If
                    ' The assignment goes through frmEstimate's handler, so the estimate reads
                    ' from and writes to this file from now on; FillGrid then shows its slots.
                    frmEstimate.EstimateHandler.AssignBuffer(Buffer)
                    If cmbGlossaries.Text <> "" Then
                        GlossaryInUse = bufferPath + cmbGlossaries.Text
                        cmbGlossaries.SelectedItem = cmbGlossaries.Text
                    End If
                End If

                FillGrid()
            End If

        Catch ex As Exception
            MyError(ex, True)
        End Try
    End Sub
    ''' <summary>
    ''' Incremental search in the sort column. When sorting by number, numeric input selects that
    ''' row position clamped to 1..NrOfRows; for example, "150" in BoQ mode selects row 99, and
    ''' "2.6" rounds to row 3. For the other columns, the first row whose text starts with the
    ''' input, ignoring case, is selected. ChangeBusy stops the selection handler from writing back
    ''' into the box while typing.
    ''' </summary>
    Private Sub txtField_TextChanged(sender As Object, e As EventArgs) Handles txtField.TextChanged
        ' Changes current location

        If RangeselectionChangeBusy Then Exit Sub

        ChangeBusy = True

        Try
            If txtField.Text = "" Then
                Exit Sub
            End If

            ' Row position equals slot number here only because a sort on column 0 puts row ii at
            ' slot ii.
            If SortColumn = 0 Then
                If IsNumeric(txtField.Text.ToLower) Then
                    ' Let the user choose any number - we know the maximum number of rows (NrOfRows)
                    Dim lookup As Double = txtField.Text.ToLower
                    If (lookup > NrOfRows) Then
                        lookup = NrOfRows
                    End If
                    If (lookup < 1) Then
                        lookup = 1
                    End If
                    Dim ii As Integer = CInt(lookup)
                    WorkbookView1.RangeSelection = wsheet.Cells(ii, 0).EntireRow
                End If
            Else
                ' Locate the cell and position becoming visible and active
                For ii As Integer = 1 To NrOfRows
                    If Not Cells(ii, SortColumn) Is Nothing AndAlso Not Cells(ii, SortColumn).Text Is Nothing AndAlso Cells(ii, SortColumn).Text.ToLower.StartsWith(txtField.Text.ToLower) Then
                        WorkbookView1.RangeSelection = wsheet.Cells(ii, 0).EntireRow
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            MyError(ex, True)
        Finally
            ChangeBusy = False
        End Try
    End Sub
    ''' <summary>
    ''' Spreadsheet error dialogs from the grid are suppressed.
    ''' </summary>
    Private Sub WorkbookView1_ShowError(sender As Object, e As ShowErrorEventArgs) Handles WorkbookView1.ShowError
        e.Handled = True
    End Sub

    Private Sub BtnOption_Click(sender As Object, e As EventArgs) Handles BtnOption.Click
        ToggleOption = Not ToggleOption
        ResizeForm()
    End Sub
    ''' <summary>
    ''' Switches between the compact and the expanded size, which shows or hides the extra options;
    ''' the button caption shows the action the next click will take.
    ''' </summary>
    Private Sub ResizeForm()
        If Not ToggleOption Then
            BtnOption.Text = My.Resources.Resources.Search_MaxOptions
            Height = 574
            Panel1.Height = 487
        Else
            BtnOption.Text = My.Resources.Resources.Search_MinOptions
            Height = 654
            Panel1.Height = 545
        End If
    End Sub

    ''' <summary>
    ''' One-shot timer: it focuses the grid after the current event has finished, then turns itself
    ''' off.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        WorkbookView1.Focus()
        Timer1.Enabled = False
    End Sub
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Close()
        Timer2.Enabled = False
    End Sub

#Region "Drag & Drop functions"

    ''' <summary>
    ''' Only filled slots can be dragged out of the glossary; empty rows, with no description and no
    ''' reference, are refused.
    ''' </summary>
    Friend Function OnDragableObject(SelectedRange As IRange, MouseDown As Boolean) As Boolean
        If SelectedRange IsNot Nothing Then
            Return wsheet.Cells(SelectedRange.Row, 1).Text <> "" OrElse wsheet.Cells(SelectedRange.Row, 2).Text <> ""
        End If

        Return False
    End Function

    ''' <summary>
    ''' Carries just the slot number of the active row, in the DragBufferID format, so the drop
    ''' target can paste from that slot.
    ''' </summary>
    Friend Function GetDragObject() As DataObject
        Dim bufferID As Integer = CInt(Cells(WorkbookView1.ActiveCell.Row, 0).Text)

        Dim dataObj As New DataObject()
        Dim dragFormat As DataFormats.Format = DataFormats.GetFormat(MelneRia.DragDrop.DragBufferID)
        dataObj.SetData(dragFormat.Name, bufferID)

        Return dataObj
    End Function
    ''' <summary>
    ''' Accepts BoQ cells, BoQ branches and Minutes cells, and only onto an empty slot row, so a
    ''' drop never overwrites a filled slot.
    ''' </summary>
    Friend Function OnDropableDestination(data As IDataObject, selection As IRange, ByRef PositionToDrop As MelneRia.MyWorkbookView.DropPosition) As Boolean

        If data.GetDataPresent(MelneRia.DragDrop.DragWBVCell) OrElse data.GetDataPresent(MelneRia.DragDrop.DragBranches) _
                OrElse data.GetDataPresent(MelneRia.DragDrop.DragMinutesCell) Then
            PositionToDrop = MelneRia.MyWorkbookView.DropPosition.Cell
            Return wsheet.Cells(selection.Row, 1).Text = "" And wsheet.Cells(selection.Row, 2).Text = ""
        End If

        Return False
    End Function

    ''' <summary>
    ''' Handles drops onto a slot. A BoQ cell or branch drag is read from the selected tree node;
    ''' DragBranches is checked second and wins if both formats are present. A Minutes drag uses
    ''' clMinutes. The copy happens only when the drag started in the same frmEstimate that opened
    ''' this form. On success the target row is refreshed and completed is True; every other path
    ''' reports completed as False.
    ''' </summary>
    Private Sub WorkbookView1_MyDragDrop(sender As MelneRia.MyWorkbookView, data As IDataObject, range As IRange, ByRef completed As Boolean) Handles WorkbookView1.MyDragDrop
        Dim WBV As MelneRia.MyWorkbookView = Nothing
        If data.GetDataPresent(MelneRia.DragDrop.DragWBVCell) Then
            ' In case the drag comes from within the BoQ
            WBV = CType(data.GetData(MelneRia.DragDrop.DragWBVCell), MelneRia.MyWorkbookView)
        End If
        If data.GetDataPresent(MelneRia.DragDrop.DragBranches) Then
            ' In case the drag comes from within the Boq => treat as tasks
            WBV = CType(data.GetData(MelneRia.DragDrop.DragBranches), MelneRia.MyWorkbookView)
        End If
        If WBV IsNot Nothing Then
            Dim DragFormSheet As frmEstimate = CType(WBV.FindForm(), frmEstimate)
            If frmEstimate Is DragFormSheet Then
                ' It is the same form, so the data will be moved
                Dim bufferID As Integer = CInt(Cells(range.Row, 0).Text)
                ' Check if the task exist for a copy, if not =>  insert before in the gridview
                Dim estimateCode As String = Strings.Left(frmEstimate.TreeView1.SelectedNode.Tag, 24)
                If Len(estimateCode) = 24 Then
                    QDAPI.Estimate.CopyToBufferFromBoq(estimateCode, bufferID, False, estimate, False)
                    AdaptViewAndBufferImage(bufferID, range.Row)
                    completed = True
                    Exit Sub
                End If
            End If
        Else
            If data.GetDataPresent(MelneRia.DragDrop.DragMinutesCell) Then
                WBV = CType(data.GetData(MelneRia.DragDrop.DragMinutesCell), MelneRia.MyWorkbookView)
                Dim DragFormSheet As frmEstimate = CType(WBV.FindForm(), frmEstimate)
                If frmEstimate Is DragFormSheet Then
                    ' It is the same form (between different canvas), so the data will be moved
                    Dim bufferID As Integer = CInt(Cells(range.Row, 0).Text)
                    clMinutes.CopyToBuffer(bufferID)
                    AdaptViewAndBufferImage(bufferID, range.Row)
                    completed = True
                    Exit Sub
                End If
            End If
        End If
        completed = False
    End Sub

#End Region

    ''' <summary>
    ''' Opens the help topic for glossaries and marks the request as handled, so the event is not
    ''' passed on further.
    ''' </summary>
    Private Sub frmGlossary_HelpRequested(sender As Object, hlpevent As HelpEventArgs) Handles MyBase.HelpRequested
        clHelp.GetHelp(Me, "glossaries", "")
        hlpevent.Handled = True
    End Sub

End Class
End Namespace
